/*
 * Holds the pie-specific settings of a chart group: drawing direction, inner radius, pie offset,
 * starting angle, legend layout and slice detachment. Each property setter stores a new value only
 * when it differs, then raises OnPropertyChanged with the property name. AssignFrom copies all six
 * fields from another ChartPie directly, without notifications. IsDefault and the nested
 * serialization table both compare against the same default constants, and one static table
 * instance serves every ChartPie through GetPropsTable.
 */
using System.ComponentModel;

namespace C1.Win.FlexReport.Chart
{
  /// <summary>
  /// Configures Pie chart.
  /// </summary>
  public class ChartPie : ChartObject
  {
    #region Constructors
    /// <summary>
    /// Internal, so only library code creates a pie, passing the owning group; nothing else in this
    /// class assigns _parent afterwards.
    /// </summary>
    internal ChartPie(Chart2DGroup group)
    {
      _parent = group;
    }
    #endregion

    #region Default values
    /// <summary>
    /// These constants feed the DefaultValue attributes, IsDefault and the serializer
    /// defaults, so changing one changes all three together.
    /// </summary>
    private const bool DefaultClockwise = false;
    private const int DefaultInnerRadius = 0;
    private const int DefaultOtherOffset = 0;
    private const int DefaultStart = 0;
    private const ChartPieLegendLayout DefaultLegendLayout = ChartPieLegendLayout.None;
    private const ChartPieSliceDetachment DefaultSliceDetachment = ChartPieSliceDetachment.NoDetachment;
    #endregion

    #region Properties and fields

    /// <summary>
    /// Left at false by the runtime, which equals DefaultClockwise, so a new instance already
    /// counts as default for this setting.
    /// </summary>
    private bool _clockwise;
    /// <summary>
    /// Specifies whether each series is drawn in clockwise or counter-clockwise direction.
    /// </summary>
    [C1Description("ChartPie.Clockwise", "Specifies whether each series is drawn in clockwise or counter-clockwise direction.")]
    [DefaultValue(DefaultClockwise)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public bool Clockwise
    {
      get { return _clockwise; }
      set
      {
        // Assigning the current value again is a no-op: no field write and no change notification.
        if (_clockwise != value)
        {
          _clockwise = value;
          OnPropertyChanged("Clockwise");
        }
      }
    }

    /// <summary>
    /// Starts at 0, matching DefaultInnerRadius; the setter stores any int as given with no range
    /// check here.
    /// </summary>
    private int _innerRadius;
    /// <summary>
    /// The inner radius used for doughnut charts.
    /// </summary>
    [C1Description("ChartPie.InnerRadius", "The inner radius used for doughnut charts.")]
    [DefaultValue(DefaultInnerRadius)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public int InnerRadius
    {
      get { return _innerRadius; }
      set
      {
        // Same change-only pattern as Clockwise, so OnPropertyChanged fires once per real change.
        if (_innerRadius != value)
        {
          _innerRadius = value;
          OnPropertyChanged("InnerRadius");
        }
      }
    }

    /// <summary>
    /// Starts at 0, matching DefaultOtherOffset; negative values are stored unchanged.
    /// </summary>
    private int _otherOffset;
    /// <summary>
    /// The offset value used to vary diameter of the pie within
    /// the charting area. 
    /// </summary>
    [C1Description("ChartPie.OtherOffset", "The offset value used to vary diameter of the pie within the charting area.")]
    [DefaultValue(DefaultOtherOffset)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public int OtherOffset
    {
      get { return _otherOffset; }
      set
      {
        if (_otherOffset != value)
        {
          _otherOffset = value;
          OnPropertyChanged("OtherOffset");
        }
      }
    }
    /// <summary>
    /// Starts at 0, matching DefaultStart; the value is not normalized here, so 450 stays 450
    /// rather than becoming 90.
    /// </summary>
    private int _start;
    /// <summary>
    /// The starting angle of the first Pie slice, in degrees. 
    /// </summary>
    [C1Description("ChartPie.Start", "The starting angle of the first Pie slice, in degrees.")]
    [DefaultValue(DefaultStart)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public int Start
    {
      get { return _start; }
      set
      {
        if (_start != value)
        {
          _start = value;
          OnPropertyChanged("Start");
        }
      }
    }

    private ChartPieLegendLayout _legendLayout;
    /// <summary>
    /// The append content of each legend item.
    /// </summary>
    [C1Description("ChartPie.LegendLayout", "The append content of each legend item.")]
    [DefaultValue(DefaultLegendLayout)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public ChartPieLegendLayout LegendLayout
    {
      get { return _legendLayout; }
      set
      {
        // The comparison is on the enum value, so assigning the same layout again raises nothing.
        if (_legendLayout != value)
        {
          _legendLayout = value;
          OnPropertyChanged("LegendLayout");
        }
      }
    }

    private ChartPieSliceDetachment _sliceDetachment;
    /// <summary>
    /// Specifies which slice would be detached from the single pie chart.
    /// </summary>
    [C1Description("ChartPie.SliceDetachment", "Specifies which slice would be detached from the single pie chart.")]
    [DefaultValue(DefaultSliceDetachment)]
    [NotifyParentProperty(true)]
    [RefreshProperties(RefreshProperties.All)]
    public ChartPieSliceDetachment SliceDetachment
    {
      get { return _sliceDetachment; }
      set
      {
        // Same change-only rule: only a different detachment value is stored and announced.
        if (_sliceDetachment != value)
        {
          _sliceDetachment = value;
          OnPropertyChanged("SliceDetachment");
        }
      }
    }
    #endregion

    #region ChartObject members

    /// <summary>
    /// True only when the base part is default and all six pie fields still equal their constants;
    /// a single change such as Start = 90 makes the whole object non-default.
    /// </summary>
    internal override bool IsDefault
    {
      get
      {
        return base.IsDefault &&
         _clockwise == DefaultClockwise &&
         _innerRadius == DefaultInnerRadius &&
         _otherOffset == DefaultOtherOffset &&
         _start == DefaultStart &&
         _legendLayout == DefaultLegendLayout &&
         _sliceDetachment == DefaultSliceDetachment;
      }
    }
    private Chart2DGroup _parent;
    /// <summary>
    /// Read-only access to the group passed to the constructor.
    /// </summary>
    internal Chart2DGroup ParentGroup { get { return _parent; } }
    /// <exclude />
    public override void AssignFrom(ChartObject source)
    {
      // Base state is copied first even when source is not a ChartPie; the early return then
      // leaves the pie fields untouched.
      base.AssignFrom(source);
      var pie = source as ChartPie;
      if(pie == null)
      {
        return;
      }
      // Fields are written directly rather than through the setters, so copying raises no
      // OnPropertyChanged.
      _clockwise = pie._clockwise;
      _innerRadius = pie._innerRadius;
      _otherOffset = pie._otherOffset;
      _start = pie._start;
      _legendLayout = pie._legendLayout;
      _sliceDetachment = pie._sliceDetachment;
    }
    /// <summary>
    /// Keys under which each field is registered for serialization; they match the names passed to
    /// OnPropertyChanged.
    /// </summary>
    private const string ClockwiseProp = "Clockwise";
    private const string InnerRadiusProp = "InnerRadius";
    private const string OtherOffsetProp = "OtherOffset";
    private const string StartProp = "Start";
    private const string LegendLayoutProp = "LegendLayout";
    private const string SliceDetachmentProp = "SliceDetachment";

    #region Serialization

    /// <summary>
    /// Built once when the type initializes and shared by every ChartPie instance.
    /// </summary>
    static readonly PiePropsTable _propsTable = new PiePropsTable();

    private class PiePropsTable : C1.Win.Document.Serialization.C1PropsTable<ChartPie>
    {
      /// <summary>
      /// Reader lambdas assign the backing fields directly, so loading a pie raises no change
      /// notifications.
      /// </summary>
      public PiePropsTable()
      {
        // Register each new field with the same name as its constant and with the same default
        // used by IsDefault, so the value written for it and the value read back agree.
        RegisterProp(ClockwiseProp,
                      (w, o) => w.WriteBool(ClockwiseProp, o._clockwise, DefaultClockwise),
                      (r, o) => o._clockwise = r.ReadBool());
        RegisterProp(InnerRadiusProp,
                      (w, o) => w.WriteInt(InnerRadiusProp, o._innerRadius, DefaultInnerRadius),
                      (r, o) => o._innerRadius = r.ReadInt());
        RegisterProp(OtherOffsetProp,
                      (w, o) => w.WriteInt(OtherOffsetProp, o._otherOffset, DefaultOtherOffset),
                      (r, o) => o._otherOffset = r.ReadInt());
        RegisterProp(StartProp,
                      (w, o) => w.WriteInt(StartProp, o._start, DefaultStart),
                      (r, o) => o._start = r.ReadInt());
        RegisterProp(LegendLayoutProp,
                      (w, o) => w.WriteEnum(LegendLayoutProp, o._legendLayout, DefaultLegendLayout),
                      (r, o) => o._legendLayout = r.ReadEnum<ChartPieLegendLayout>());
        RegisterProp(SliceDetachmentProp,
                      (w, o) => w.WriteEnum(SliceDetachmentProp, o._sliceDetachment, DefaultSliceDetachment),
                      (r, o) => o._sliceDetachment = r.ReadEnum<ChartPieSliceDetachment>());
      }
    }
    /// <summary>
    /// Returns the shared static table, so every instance serializes through the same
    /// registrations.
    /// </summary>
    internal override C1.Win.Document.Serialization.IC1PropsTable GetPropsTable()
    {
      return _propsTable;
    }
    #endregion

    #endregion
  }

}
