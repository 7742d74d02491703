/*
 * Holds the surface mesh settings of a 3-D chart group: switches for showing column and row mesh
 * lines and two integer filters for how often those lines are drawn. Each setter ignores a value
 * equal to the current one and otherwise stores it and raises OnPropertyChanged with the setting's
 * name constant. A single static props table writes and reads the four backing fields under those
 * same names, and IsDefault and AssignFrom compare or copy the same four fields. The filters take
 * any int, negative included, with no range check before storing or serializing.
 */
using System.ComponentModel;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Chart;

namespace C1.Win.FlexReport.Chart
{
  /// <summary>
  /// Represents surface appearance settings of a 3-D Chart.
  /// </summary>
  public class Chart3DSurface : ChartObject
  {
    /// <summary>
    /// No access modifier, so private; set once by the constructor, exposed through Group, and
    /// never copied by AssignFrom or written by the props table.
    /// </summary>
    Chart3DGroup _owner;

    /// <summary>
    /// Filters default to 0 and, having no validation in this class, keep whatever int is assigned
    /// or read.
    /// </summary>
    private const int DEFAULT_COLUMN_MESH_FILTER = 0;
    private const string NAME_COLUMN_MESH_FILTER = "ColumnMeshFilter";
    private int _columnMeshFilter = DEFAULT_COLUMN_MESH_FILTER;

    private const bool DEFAULT_IS_COLUMN_MESH_SHOWING = true;
    private const string NAME_IS_COLUMN_MESH_SHOWING = "IsColumnMeshShowing";
    private bool _isColumnMeshShowing = DEFAULT_IS_COLUMN_MESH_SHOWING;

    private const bool DEFAULT_IS_ROW_MESH_SHOWING = true;
    private const string NAME_IS_ROW_MESH_SHOWING = "IsRowMeshShowing";
    private bool _isRowMeshShowing = DEFAULT_IS_ROW_MESH_SHOWING;

    private const int DEFAULT_ROW_MESH_FILTER = 0;
    private const string NAME_ROW_MESH_FILTER = "RowMeshFilter";
    private int _rowMeshFilter = DEFAULT_ROW_MESH_FILTER;

    /// <summary>
    /// Internal, so only code in this assembly can create a surface and attach it to its group.
    /// </summary>
    internal Chart3DSurface(Chart3DGroup owner)
    {
      _owner = owner;
    }

    internal Chart3DGroup Group
    {
      get { return _owner; }
    }

    /// <summary>
    /// Gets or sets the frequency with which column mesh lines are drawn.
    /// </summary>
    /// <completionlist cat="Settings"/>
    [C1Description("Chart3DSurface.ColumnMeshFilter", "The frequency with which column mesh lines are drawn.")]
    [DefaultValue(DEFAULT_COLUMN_MESH_FILTER)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public int ColumnMeshFilter
    {
      get
      {
        return _columnMeshFilter;
      }

      set
      {
        // The equality check keeps repeated assignments of the same filter from raising
        // OnPropertyChanged.
        if (_columnMeshFilter == value)
        {
          return;
        }

        _columnMeshFilter = value;
        OnPropertyChanged(NAME_COLUMN_MESH_FILTER);
      }
    }


    /// <summary>
    /// Gets or sets whether the column mesh lines should appear.
    /// </summary>
    /// <completionlist cat="Settings"/>
    [C1Description("Chart3DSurface.IsColumnMeshShowing", "Indicates whether the column mesh lines should appear.")]
    [DefaultValue(DEFAULT_IS_COLUMN_MESH_SHOWING)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public bool IsColumnMeshShowing
    {
      get
      {
        return _isColumnMeshShowing;
      }

      set
      {
        if (_isColumnMeshShowing == value)
        {
          return;
        }

        _isColumnMeshShowing = value;
        OnPropertyChanged(NAME_IS_COLUMN_MESH_SHOWING);
      }
    }


    /// <summary>
    /// Gets or sets whether the row mesh lines should appear.
    /// </summary>
    /// <completionlist cat="Settings"/>
    [C1Description("Chart3DSurface.IsRowMeshShowing", "Indicates whether the row mesh lines should appear.")]
    [DefaultValue(DEFAULT_IS_ROW_MESH_SHOWING)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public bool IsRowMeshShowing
    {
      get
      {
        return _isRowMeshShowing;
      }

      set
      {
        if (_isRowMeshShowing == value)
        {
          return;
        }

        _isRowMeshShowing = value;
        OnPropertyChanged(NAME_IS_ROW_MESH_SHOWING);
      }
    }


    /// <summary>
    /// Gets or sets the frequency with which row mesh lines are drawn.
    /// </summary>
    /// <completionlist cat="Settings"/>
    [C1Description("Chart3DSurface.RowMeshFilter", "The frequency with which row mesh lines are drawn.")]
    [DefaultValue(DEFAULT_ROW_MESH_FILTER)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public int RowMeshFilter
    {
      get
      {
        return _rowMeshFilter;
      }

      set
      {
        if (_rowMeshFilter == value)
        {
          return;
        }

        _rowMeshFilter = value;
        OnPropertyChanged(NAME_ROW_MESH_FILTER);
      }
    }


    internal override bool IsDefault
    {
      get
      {
        // True only when the base object is default and all four settings equal their defaults;
        // the owner is not part of the test.
        return
          base.IsDefault &&
          _columnMeshFilter == DEFAULT_COLUMN_MESH_FILTER &&
          _isColumnMeshShowing == DEFAULT_IS_COLUMN_MESH_SHOWING &&
          _isRowMeshShowing == DEFAULT_IS_ROW_MESH_SHOWING &&
          _rowMeshFilter == DEFAULT_ROW_MESH_FILTER;
      }
    }


    public override void AssignFrom(ChartObject source)
    {
      // Base state is copied first; a source of another ChartObject type contributes only that
      // base state.
      base.AssignFrom(source);

      Chart3DSurface sourceSrf = source as Chart3DSurface;
      if (sourceSrf == null)
      {
        return;
      }

      // Direct field writes, so copying raises no change notifications for these four settings.
      _columnMeshFilter = sourceSrf._columnMeshFilter;
      _isColumnMeshShowing = sourceSrf._isColumnMeshShowing;
      _isRowMeshShowing = sourceSrf._isRowMeshShowing;
      _rowMeshFilter = sourceSrf._rowMeshFilter;
    }

    /// <summary>
    /// Built once per type and returned by GetPropsTable for every instance.
    /// </summary>
    private static readonly SurfacePropsTable _defaultPropsTable = new SurfacePropsTable();

    internal override IC1PropsTable GetPropsTable()
    {
      return _defaultPropsTable;
    }

    private class SurfacePropsTable : C1PropsTable<Chart3DSurface>
    {
      public SurfacePropsTable()
      {
        #region Chart3DSurface

        {
          // The two show switches are registered before the two filters; each reader assigns the
          // field directly, bypassing the setters' equality check and notification.
          RegisterProp(
            NAME_IS_COLUMN_MESH_SHOWING,
            delegate(C1WriterBase w, Chart3DSurface o)
            {
              w.WriteBool(NAME_IS_COLUMN_MESH_SHOWING, o._isColumnMeshShowing,
                DEFAULT_IS_COLUMN_MESH_SHOWING);
            },
            delegate(C1ReaderBase r, Chart3DSurface o)
            {
              o._isColumnMeshShowing = r.ReadBool();
            });

          RegisterProp(
            NAME_IS_ROW_MESH_SHOWING,
            delegate(C1WriterBase w, Chart3DSurface o)
            {
              w.WriteBool(NAME_IS_ROW_MESH_SHOWING, o._isRowMeshShowing,
                DEFAULT_IS_ROW_MESH_SHOWING);
            },
            delegate(C1ReaderBase r, Chart3DSurface o)
            {
              o._isRowMeshShowing = r.ReadBool();
            });

          RegisterProp(
            NAME_COLUMN_MESH_FILTER,
            delegate(C1WriterBase w, Chart3DSurface o)
            {
              w.WriteInt(NAME_COLUMN_MESH_FILTER, o._columnMeshFilter,
                DEFAULT_COLUMN_MESH_FILTER);
            },
            delegate(C1ReaderBase r, Chart3DSurface o)
            {
              // The int read is stored as is, with the same lack of range checking as the
              // ColumnMeshFilter setter.
              o._columnMeshFilter = r.ReadInt();
            });

          RegisterProp(
            NAME_ROW_MESH_FILTER,
            delegate(C1WriterBase w, Chart3DSurface o)
            {
              w.WriteInt(NAME_ROW_MESH_FILTER, o._rowMeshFilter,
                DEFAULT_ROW_MESH_FILTER);
            },
            delegate(C1ReaderBase r, Chart3DSurface o)
            {
              o._rowMeshFilter = r.ReadInt();
            });
        }

        #endregion
      }
    }
  }
}
