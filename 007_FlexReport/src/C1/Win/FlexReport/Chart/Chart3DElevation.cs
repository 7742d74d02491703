/*
 * Holds the elevation look of a 3-D chart group: depth-dependent point sizes, drop lines, mesh and
 * shading switches, four mesh and shaded colors, and a transparency byte. Each public setter
 * ignores a value equal to the current one and otherwise stores it and raises OnPropertyChanged
 * with that setting's name constant. The same name constants key a single static props table whose
 * writer and reader delegates persist the backing fields directly. IsDefault and AssignFrom
 * compare or copy those same fields. The colors use ShouldSerialize and Reset method pairs in
 * place of the DefaultValue attribute the bool and byte settings carry.
 */
using System.ComponentModel;
using System.Drawing;
using C1.Win.Interop;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Chart;

namespace C1.Win.FlexReport.Chart
{
  /// <summary>
  /// Represents elevation appearance settings of a 3-D chart.
  /// </summary>
  public class Chart3DElevation : ChartObject
  {
    /// <summary>
    /// Group set once by the constructor and exposed read-only through Group; neither AssignFrom
    /// nor the props table touches it, so a copied or loaded object keeps its own owner.
    /// </summary>
    private Chart3DGroup _owner;

    /// <summary>
    /// Each setting is a triple of default constant, name string and backing field; the field
    /// starts at its default, so this class's part of IsDefault holds for a new object.
    /// </summary>
    private const bool DEFAULT_DEPTH_CUR = false;
    private const string NAME_DEPTH_CUR = "DepthCur";
    private bool _depthCur = DEFAULT_DEPTH_CUR;

    private const bool DEFAULT_DROP_LINES = false;
    private const string NAME_DROP_LINES = "DropLines";
    private bool _dropLines = DEFAULT_DROP_LINES;

    private const bool DEFAULT_IS_MESHED = true;
    private const string NAME_IS_MESHED = "IsMeshed";
    private bool _isMeshed = DEFAULT_IS_MESHED;

    private const bool DEFAULT_IS_SHADED = true;
    private const string NAME_IS_SHADED = "IsShaded";
    private bool _isShaded = DEFAULT_IS_SHADED;

    /// <summary>
    /// Color values are not compile-time constants, so the color defaults are static readonly
    /// fields and cannot appear in a DefaultValue attribute, which is why the color properties rely
    /// on ShouldSerialize and Reset methods instead.
    /// </summary>
    private static readonly Color DEFAULT_MESH_BOTTOM_COLOR = C1Colors.Black;
    private const string NAME_MESH_BOTTOM_COLOR = "MeshBottomColor";
    private Color _meshBottomColor = DEFAULT_MESH_BOTTOM_COLOR;

    private static readonly Color DEFAULT_MESH_TOP_COLOR = C1Colors.Black;
    private const string NAME_MESH_TOP_COLOR = "MeshTopColor";
    private Color _meshTopColor = DEFAULT_MESH_TOP_COLOR;

    private static readonly Color DEFAULT_SHADED_BOTTOM_COLOR = C1Colors.FromRgb(169, 169, 169);
    private const string NAME_SHADED_BOTTOM_COLOR = "ShadedBottomColor";
    private Color _shadedBottomColor = DEFAULT_SHADED_BOTTOM_COLOR;

    private static readonly Color DEFAULT_SHADED_TOP_COLOR = C1Colors.White;
    private const string NAME_SHADED_TOP_COLOR = "ShadedTopColor";
    private Color _shadedTopColor = DEFAULT_SHADED_TOP_COLOR;

    /// <summary>
    /// 255 is the opaque end of the documented 0 to 255 range, so chart data starts fully opaque.
    /// </summary>
    private const byte DEFAULT_TRANSPARENCY = 255;
    private const string NAME_TRANSPARENCY = "Transparency";
    private byte _transparency = DEFAULT_TRANSPARENCY;

    /// <summary>
    /// Internal, so only code in this assembly can create an elevation and bind it to its group.
    /// </summary>
    internal Chart3DElevation(Chart3DGroup owner)
    {
      _owner = owner;
    }

    internal Chart3DGroup Group
    {
      get { return _owner; }
    }

    /// <summary>
    /// Gets or sets whether Scatter Chart point sizes 
    /// are dependant upon their distance from the eye.
    /// </summary>
    /// <completionlist cat="Settings"/>
    [C1Description("Chart3DElevation.DepthCur", "Indicates whether a scatter chart's point sizes are dependant upon their distance from the eye.")]
    [DefaultValue(DEFAULT_DEPTH_CUR)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public bool DepthCur
    {
      get
      {
        return _depthCur;
      }

      set
      {
        // The early return keeps no-op assignments silent, e.g. setting DepthCur to false on a new
        // object raises no OnPropertyChanged.
        if (_depthCur == value)
        {
          return;
        }

        _depthCur = value;
        // The name passed here is the same key the props table registers, so change notifications
        // and serialized entries share one identifier.
        OnPropertyChanged(NAME_DEPTH_CUR);
      }
    }

    /// <summary>
    /// Gets or sets whether Scatter Chart points should have drop lines.
    /// </summary>
    /// <completionlist cat="Settings"/>
    [C1Description("Chart3DElevation.DropLines", "Indicates whether a scatter chart's points should have drop lines.")]
    [DefaultValue(DEFAULT_DROP_LINES)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public bool DropLines
    {
      get
      {
        return _dropLines;
      }

      set
      {
        if (_dropLines == value)
        {
          return;
        }

        _dropLines = value;
        OnPropertyChanged(NAME_DROP_LINES);
      }
    }

    /// <summary>
    /// Gets or sets whether the surface is meshed, or whether the bars have outlines.
    /// </summary>
    /// <completionlist cat="Settings"/>
    [C1Description("Chart3DElevation.IsMeshed", "Indicates whether surface charts are meshed, or whether bars in bar charts are outlined.")]
    [DefaultValue(DEFAULT_IS_MESHED)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public bool IsMeshed
    {
      get
      {
        return _isMeshed;
      }

      set
      {
        if (_isMeshed == value)
        {
          return;
        }

        _isMeshed = value;
        OnPropertyChanged(NAME_IS_MESHED);
      }
    }

    /// <summary>
    /// Gets or sets whether surface and bar charts should use shading.
    /// </summary>
    /// <completionlist cat="Settings"/>
    [C1Description("Chart3DElevation.IsShaded", "Indicates whether surface or bar charts use shading.")]
    [DefaultValue(DEFAULT_IS_SHADED)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public bool IsShaded
    {
      get
      {
        return _isShaded;
      }

      set
      {
        if (_isShaded == value)
        {
          return;
        }

        _isShaded = value;
        OnPropertyChanged(NAME_IS_SHADED);
      }
    }

    /// <summary>
    /// Gets or sets the bottom color of the mesh.
    /// </summary>
    /// <completionlist cat="Style"/>
    [C1Description("Chart3DElevation.MeshBottomColor", "The bottom color of a mesh.")]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public Color MeshBottomColor
    {
      get
      {
        return _meshBottomColor;
      }

      set
      {
        // The test goes through C1Colors.AreColorsEqual, the same check
        // ShouldSerializeMeshBottomColor uses against the default, so change detection and default
        // detection agree for colors.
        if (C1Colors.AreColorsEqual(_meshBottomColor, value))
        {
          return;
        }

        _meshBottomColor = value;
        OnPropertyChanged(NAME_MESH_BOTTOM_COLOR);
      }
    }

    /// <summary>
    /// Private and found by name under the System.ComponentModel ShouldSerialize convention; it is
    /// also reused by IsDefault, so changing the comparison changes both designer persistence and
    /// the default test.
    /// </summary>
    private bool ShouldSerializeMeshBottomColor()
    {
      return !C1Colors.AreColorsEqual(_meshBottomColor, DEFAULT_MESH_BOTTOM_COLOR);
    }

    /// <summary>
    /// Assigns through the property rather than the field, so a reset that changes the color raises
    /// OnPropertyChanged, while a reset of an already default color raises nothing.
    /// </summary>
    private void ResetMeshBottomColor()
    {
      MeshBottomColor = DEFAULT_MESH_BOTTOM_COLOR;
    }


    /// <summary>
    /// Gets or sets the top color of the mesh.
    /// </summary>
    /// <completionlist cat="Style"/>
    [C1Description("Chart3DElevation.MeshTopColor", "The top color of the mesh.")]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public Color MeshTopColor
    {
      get
      {
        return _meshTopColor;
      }

      set
      {
        if (C1Colors.AreColorsEqual(_meshTopColor, value))
        {
          return;
        }

        _meshTopColor = value;
        OnPropertyChanged(NAME_MESH_TOP_COLOR);
      }
    }

    private bool ShouldSerializeMeshTopColor()
    {
      return !C1Colors.AreColorsEqual(_meshTopColor, DEFAULT_MESH_TOP_COLOR);
    }

    private void ResetMeshTopColor()
    {
      MeshTopColor = DEFAULT_MESH_TOP_COLOR;
    }


    /// <summary>
    /// Gets or sets the bottom color of the shaded surface.
    /// </summary>
    /// <completionlist cat="Style"/>
    [C1Description("Chart3DElevation.ShadedBottomColor", "The bottom color of the shaded surface.")]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public Color ShadedBottomColor
    {
      get
      {
        return _shadedBottomColor;
      }

      set
      {
        if (C1Colors.AreColorsEqual(_shadedBottomColor, value))
        {
          return;
        }

        _shadedBottomColor = value;
        OnPropertyChanged(NAME_SHADED_BOTTOM_COLOR);
      }
    }

    private bool ShouldSerializeShadedBottomColor()
    {
      return !C1Colors.AreColorsEqual(_shadedBottomColor, DEFAULT_SHADED_BOTTOM_COLOR);
    }

    private void ResetShadedBottomColor()
    {
      ShadedBottomColor = DEFAULT_SHADED_BOTTOM_COLOR;
    }


    /// <summary>
    /// Gets or sets the top color of a shaded surface.
    /// </summary>
    /// <completionlist cat="Style"/>
    [C1Description("Chart3DElevation.ShadedTopColor", "The top color of a shaded surface.")]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public Color ShadedTopColor
    {
      get
      {
        return _shadedTopColor;
      }

      set
      {
        if (C1Colors.AreColorsEqual(_shadedTopColor, value))
        {
          return;
        }

        _shadedTopColor = value;
        OnPropertyChanged(NAME_SHADED_TOP_COLOR);
      }
    }

    private bool ShouldSerializeShadedTopColor()
    {
      return !C1Colors.AreColorsEqual(_shadedTopColor, DEFAULT_SHADED_TOP_COLOR);
    }

    private void ResetShadedTopColor()
    {
      ShadedTopColor = DEFAULT_SHADED_TOP_COLOR;
    }

    /// <summary>
    /// Gets or sets a value between 0  (transparent) and 255 (opaque) indicating the
    /// transparency of chart data. This property is used only for non-contoured and non-zoned charts.
    /// </summary>
    /// <completionlist cat="Settings"/>
    [C1Description("Chart3DElevation.Transparency", "The transparency of chart data, from 0 (transparent) to 255 (opaque). Used only for non-contoured and non-zoned charts.")]
    [DefaultValue(DEFAULT_TRANSPARENCY)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public byte Transparency
    {
      get
      {
        return _transparency;
      }

      set
      {
        if (_transparency == value)
        {
          return;
        }

        _transparency = value;
        OnPropertyChanged(NAME_TRANSPARENCY);
      }
    }


    /// <summary>
    /// True only when the base object is default and every setting here equals its default; the
    /// four colors are checked through their ShouldSerialize methods so they use the same color
    /// equality as the setters, and the owner is not considered.
    /// </summary>
    internal override bool IsDefault
    {
      get
      {
        return 
          base.IsDefault &&
          _depthCur == DEFAULT_DEPTH_CUR &&
          _dropLines == DEFAULT_DROP_LINES &&
          _isMeshed == DEFAULT_IS_MESHED &&
          _isShaded == DEFAULT_IS_SHADED &&
          !ShouldSerializeMeshBottomColor() &&
          !ShouldSerializeMeshTopColor() &&
          !ShouldSerializeShadedBottomColor() &&
          !ShouldSerializeShadedTopColor() &&
          _transparency == DEFAULT_TRANSPARENCY;
      }
    }


    public override void AssignFrom(ChartObject source)
    {
      // The base state is copied first; if the source is some other ChartObject type, only that
      // base state is copied and the fields below keep their values.
      base.AssignFrom(source);

      Chart3DElevation sourceEl = source as Chart3DElevation;
      if (sourceEl == null)
      {
        return;
      }

      // Fields are written directly instead of through the properties, so copying raises no
      // OnPropertyChanged for any of these settings.
      _depthCur = sourceEl._depthCur;
      _dropLines = sourceEl._dropLines;
      _isMeshed = sourceEl._isMeshed;
      _isShaded = sourceEl._isShaded;
      _meshBottomColor = sourceEl._meshBottomColor;
      _meshTopColor = sourceEl._meshTopColor;
      _shadedBottomColor = sourceEl._shadedBottomColor;
      _shadedTopColor = sourceEl._shadedTopColor;
      _transparency = sourceEl._transparency;
    }

    /// <summary>
    /// One table is built when the type is initialized and shared by every instance; GetPropsTable
    /// hands out this same object.
    /// </summary>
    private static readonly ElevationPropsTable _defaultPropsTable = new ElevationPropsTable();

    internal override IC1PropsTable GetPropsTable()
    {
      return _defaultPropsTable;
    }

    private class ElevationPropsTable : C1PropsTable<Chart3DElevation>
    {
      public ElevationPropsTable()
      {
        #region Chart3DElevation

        {
          // Each registration pairs a name with a writer delegate that passes the value together
          // with its default and a reader delegate that assigns the field directly, bypassing the
          // setter's equality check and change notification.
          RegisterProp( 
            NAME_DEPTH_CUR, 
            delegate(C1WriterBase w, Chart3DElevation o)
            {
              w.WriteBool(NAME_DEPTH_CUR, o._depthCur, DEFAULT_DEPTH_CUR);
            },
            delegate(C1ReaderBase r, Chart3DElevation o)
            {
              o._depthCur = r.ReadBool();
            } );

          RegisterProp( 
            NAME_DROP_LINES, 
            delegate(C1WriterBase w, Chart3DElevation o)
            {
              w.WriteBool(NAME_DROP_LINES, o._dropLines, DEFAULT_DROP_LINES);
            },
            delegate(C1ReaderBase r, Chart3DElevation o)
            {
              o._dropLines = r.ReadBool();
            } );

          RegisterProp( 
            NAME_IS_MESHED, 
            delegate(C1WriterBase w, Chart3DElevation o)
            {
              w.WriteBool(NAME_IS_MESHED, o._isMeshed, DEFAULT_IS_MESHED);
            },
            delegate(C1ReaderBase r, Chart3DElevation o)
            {
              o._isMeshed = r.ReadBool();
            } );

          RegisterProp( 
            NAME_IS_SHADED, 
            delegate(C1WriterBase w, Chart3DElevation o)
            {
              w.WriteBool(NAME_IS_SHADED, o._isShaded, DEFAULT_IS_SHADED);
            },
            delegate(C1ReaderBase r, Chart3DElevation o)
            {
              o._isShaded = r.ReadBool();
            } );

          RegisterProp( 
            NAME_TRANSPARENCY, 
            delegate(C1WriterBase w, Chart3DElevation o)
            {
              // Transparency is written as an int and narrowed back to byte on read; in an
              // unchecked context the cast keeps only the low 8 bits, e.g. a stored 300 loads as
              // 44.
              w.WriteInt(NAME_TRANSPARENCY, o._transparency, DEFAULT_TRANSPARENCY);
            },
            delegate(C1ReaderBase r, Chart3DElevation o)
            {
              o._transparency = (byte)r.ReadInt();
            } );

          RegisterProp( 
            NAME_MESH_BOTTOM_COLOR, 
            delegate(C1WriterBase w, Chart3DElevation o)
            {
              // Colors go through WriteColor and ReadColor with their static default, following
              // the same direct-field pattern as the bool settings.
              w.WriteColor(NAME_MESH_BOTTOM_COLOR, o._meshBottomColor, DEFAULT_MESH_BOTTOM_COLOR);
            },
            delegate(C1ReaderBase r, Chart3DElevation o)
            {
              o._meshBottomColor = r.ReadColor();
            } );

          RegisterProp( 
            NAME_MESH_TOP_COLOR, 
            delegate(C1WriterBase w, Chart3DElevation o)
            {
              w.WriteColor(NAME_MESH_TOP_COLOR, o._meshTopColor, DEFAULT_MESH_TOP_COLOR);
            },
            delegate(C1ReaderBase r, Chart3DElevation o)
            {
              o._meshTopColor = r.ReadColor();
            } );

          RegisterProp( 
            NAME_SHADED_BOTTOM_COLOR, 
            delegate(C1WriterBase w, Chart3DElevation o)
            {
              w.WriteColor(NAME_SHADED_BOTTOM_COLOR, o._shadedBottomColor, DEFAULT_SHADED_BOTTOM_COLOR);
            },
            delegate(C1ReaderBase r, Chart3DElevation o)
            {
              o._shadedBottomColor = r.ReadColor();
            } );

          RegisterProp( 
            NAME_SHADED_TOP_COLOR, 
            delegate(C1WriterBase w, Chart3DElevation o)
            {
              w.WriteColor(NAME_SHADED_TOP_COLOR, o._shadedTopColor, DEFAULT_SHADED_TOP_COLOR);
            },
            delegate(C1ReaderBase r, Chart3DElevation o)
            {
              o._shadedTopColor = r.ReadColor();
            } );
        }

        #endregion
      }
    }
  }
}
