/*
 * Holds the options chosen in a chart wizard for a chart group (chart type, lines, symbols, fit
 * and slicing) and pushes them onto data series. Reset sets a new chart type and restores the
 * other four options to their defaults. ApplyTo then turns the options into line pattern, symbol
 * shape, fit type and offset on one ChartDataSeries, reading the parent group's chart type.
 * Setters raise no change notifications, and IsDefault and the serialization table use the same
 * default constants.
 */
using System.ComponentModel;

namespace C1.Win.FlexReport.Chart
{
  /// <summary>
  /// Represents the properties of Chart Wizard.
  /// </summary>
  [EditorBrowsable(EditorBrowsableState.Never)]
  public class ChartWizardProps : ChartObject
  {
    #region Default values
    private const Chart2DType DefaultType = Chart2DType.XYPlot;
    private const bool DefaultLines = true;
    private const bool DefaultSymbols = true;
    private const bool DefaultSliced = false;
    private const ChartFitType DefaultFit = ChartFitType.Line;
    #endregion

    #region Properties

    /// <summary>
    /// No initializer, unlike _lines, _symbols and _sliced, so until Reset or AssignFrom runs it
    /// holds the enum's zero value.
    /// </summary>
    private Chart2DType _type;
    /// <summary>
    /// Specifies chart type.
    /// </summary>
    [DefaultValue(DefaultType)]
    public Chart2DType ChartType
    {
      get { return _type; }
      set { _type = value; }
    }

    private bool _lines = DefaultLines;
    /// <summary>
    /// Specifies whether the series should be drawn with lines.
    /// </summary>
    [DefaultValue(DefaultLines)]
    public bool Lines
    {
      get { return _lines; }
      set { _lines = value; }
    }

    private bool _symbols = DefaultSymbols;
    /// <summary>
    /// Specifies whether series item symbols should be drawn.
    /// </summary>
    [DefaultValue(DefaultSymbols)]
    public bool Symbols
    {
      get { return _symbols; }
      set { _symbols = value; }
    }

    /// <summary>
    /// Also uninitialized, so it holds the enum's zero value until Reset or AssignFrom sets it.
    /// </summary>
    private ChartFitType _fit;
    /// <summary>
    /// Gets or sets a fit type of series item.
    /// </summary>
    [DefaultValue(DefaultFit)]
    public ChartFitType Fit
    {
      get { return _fit; }
      set { _fit = value; }
    }

    private bool _sliced = DefaultSliced;
    /// <summary>
    /// Specifies whether a gap between bars or symbols should be added or not.
    /// </summary>
    [DefaultValue(DefaultSliced)]
    public bool Sliced
    {
      get { return _sliced; }
      set { _sliced = value; }
    }

    /// <summary>
    /// Read by ApplyTo to check whether the group is an Area chart.
    /// </summary>
    private readonly Chart2DGroup _parent;
    /// <exclude />
    [EditorBrowsable(EditorBrowsableState.Never)]
    public Chart2DGroup Parent
    {
      get { return _parent; }
    }
    #endregion

    /// <exclude />
    public ChartWizardProps(Chart2DGroup group)
    {
      _parent = group;
    }

    #region Methods
    /// <exclude />
    public void Reset(Chart2DType chartType)
    {
      // Only the chart type comes from the argument; for example, Reset(Area) gives Area with
      // lines and symbols on, no slicing and a Line fit.
      _type = chartType;
      _lines = DefaultLines;
      _symbols = DefaultSymbols;
      _sliced = DefaultSliced;
      _fit = DefaultFit;
    }

    /// <exclude />
    public void ApplyTo(ChartDataSeries series)
    {
      // Turning lines on keeps an existing pattern such as Dash and only replaces None with Solid;
      // turning them off always clears the pattern.
      if (_lines)
      {
        if (series.LineStyle.Pattern == ChartLinePattern.None)
        {
          series.LineStyle.Pattern = ChartLinePattern.Solid;
        }
      }
      else
      {
        series.LineStyle.Pattern = ChartLinePattern.None;
      }

      // Symbols follow the same rule: an existing shape is kept, None becomes Dot, and turning
      // symbols off forces None.
      if (_symbols)
      {
        if (series.SymbolStyle.Shape == ChartSymbolShape.None)
        {
          series.SymbolStyle.Shape = ChartSymbolShape.Dot;
        }
      }
      else
      {
        series.SymbolStyle.Shape = ChartSymbolShape.None;
      }

      // Fit type is copied only when lines are on or the parent group is an Area chart; otherwise
      // the series keeps its current FitType.
      if (_lines || _parent.ChartType == Chart2DType.Area)
        series.FitType = _fit;

      // Slicing maps to a fixed offset: true gives 20, false resets the offset to 0.
      series.Offset = _sliced ? 20 : 0;
    }
    #endregion

    #region ChartObject members

    /// <summary>
    /// True only when the base part and all five wizard fields equal their default constants.
    /// </summary>
    internal override bool IsDefault
    {
      get
      {
        return
          (base.IsDefault && 
          _type == DefaultType &&
          _lines == DefaultLines && 
          _symbols == DefaultSymbols && 
          _sliced == DefaultSliced && 
          _fit == DefaultFit);
      }
    }

    /// <exclude />
    public override void AssignFrom(ChartObject source)
    {
      // Base state is copied even for a foreign source; only a ChartWizardProps source also
      // supplies the five option fields.
      base.AssignFrom(source);
      var widget = source as ChartWizardProps;
      if(widget == null)
      {
        return;
      }
      _type = widget._type;
      _lines = widget._lines;
      _symbols = widget._symbols;
      _sliced = widget._sliced;
      _fit = widget._fit;
    }

    private const string TypeProp = "ChartType";
    private const string LinesProp = "Lines";
    private const string SymbolsProp = "Symbols";
    private const string FitProp = "Fit";
    private const string SlicedProp = "Sliced";

    #region Serialization

    static readonly WizardPropsTable _propsTable = new WizardPropsTable();

    private class WizardPropsTable : C1.Win.Document.Serialization.C1PropsTable<ChartWizardProps>
    {
      public WizardPropsTable()
      {
        // The literal XYPlot equals DefaultType, so the written default agrees with IsDefault.
        RegisterProp(TypeProp,
                      (w, o) => w.WriteEnum(TypeProp, o._type, Chart2DType.XYPlot),
                      (r, o) => o._type = r.ReadEnum<Chart2DType>());
        RegisterProp(LinesProp,
                      (w, o) => w.WriteBool(LinesProp, o._lines, DefaultLines),
                      (r, o) => o._lines = r.ReadBool());
        RegisterProp(SymbolsProp,
                      (w, o) => w.WriteBool(SymbolsProp, o._symbols, DefaultSymbols),
                      (r, o) => o._symbols = r.ReadBool());
        RegisterProp(SlicedProp,
                      (w, o) => w.WriteBool(SlicedProp, o._sliced, DefaultSliced),
                      (r, o) => o._sliced = r.ReadBool());
        RegisterProp(FitProp,
                      (w, o) => w.WriteEnum(FitProp, o._fit, DefaultFit),
                      (r, o) => o._fit = r.ReadEnum<ChartFitType>());
      }
    }
    /// <summary>
    /// Returns the one static table shared by every ChartWizardProps.
    /// </summary>
    internal override C1.Win.Document.Serialization.IC1PropsTable GetPropsTable()
    {
      return _propsTable;
    }
    #endregion

    #endregion
  }
}
