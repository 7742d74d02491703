/*
 * Holds the chart-group settings of a 2D chart field and the normal curve drawn over histograms,
 * built as trees of ChartObject that report changes upward and read and write themselves through
 * one static property table per class. Each nested settings object (bar, pie, polar, radar, normal
 * curve, line and fill style) is created once with its owner and never replaced, and a change
 * raised inside it is forwarded as a change of the owner property named for it. IsDefault is true
 * only when an object's own values and every child are default. The property tables use these same
 * tests to skip writing default children. AssignFrom copies values into the existing children
 * rather than swapping them.
 */
using System.ComponentModel;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// The chart group of a 2D chart field: its chart type and the settings of the bar, pie, polar
	/// and radar charts and of the normal curve of histograms.
	/// </summary>
	public class Chart2DGroup : ChartObject
	{
		/// <summary>
		/// Each name is both the element name the property table writes and reads and the name
		/// passed to OnPropertyChanged, so renaming one changes the saved format as well as the
		/// change notifications.
		/// </summary>
		private const string ChartTypeProp = "ChartType";
		private const string StackedProp = "Stacked";
		private const string BarProp = "Bar";
		private const string PieProp = "Pie";
		private const string PolarProp = "Polar";
		private const string RadarProp = "Radar";
		private const string NormalCurveProp = "NormalCurve";

		/// <summary>
		/// Used as the field initializer, the DefaultValue attribute, the IsDefault test and the
		/// default given to WriteEnum. All four must agree, or a reset in the designer, the
		/// skipping of default values on write and IsDefault would disagree about what counts as
		/// default.
		/// </summary>
		private const Chart2DType DefaultChartType = Chart2DType.XYPlot;

		private readonly ChartField chartField;
		private Chart2DType chartType = DefaultChartType;
		private bool stacked;
		private readonly ChartBar bar;
		private readonly ChartPie pie;
		private readonly ChartPolar polar;
		private readonly ChartRadar radar;
		private readonly ChartNormalCurve normalCurve;

		/// <summary>
		/// The children get this group as their owner before their events are hooked. Any change
		/// inside a child becomes one change of the group property named for that child: for
		/// example, any pie setting that changes raises PieProp, whichever pie property it was.
		/// </summary>
		internal Chart2DGroup(ChartField field)
		{
			chartField = field;
			bar = new ChartBar(this);
			pie = new ChartPie(this);
			polar = new ChartPolar(this);
			radar = new ChartRadar(this);
			normalCurve = new ChartNormalCurve(this);
			bar.PropertyChanged += (s, e) => OnPropertyChanged(BarProp);
			pie.PropertyChanged += (s, e) => OnPropertyChanged(PieProp);
			polar.PropertyChanged += (s, e) => OnPropertyChanged(PolarProp);
			radar.PropertyChanged += (s, e) => OnPropertyChanged(RadarProp);
			normalCurve.PropertyChanged += (s, e) => OnPropertyChanged(NormalCurveProp);
		}

		/// <summary>
		/// The chart field the group belongs to.
		/// </summary>
		internal ChartField Parent
		{
			get { return chartField; }
		}

		/// <summary>
		/// Gets or sets the chart type.
		/// </summary>
		[C1Description("Chart2DGroup.ChartType", "The chart type.")]
		[DefaultValue(DefaultChartType)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public Chart2DType ChartType
		{
			get { return chartType; }
			set
			{
				// Assigning the current value raises nothing, so listeners only see real changes.
				if (chartType == value)
					return;
				chartType = value;
				OnPropertyChanged(ChartTypeProp);
			}
		}

		/// <summary>
		/// Gets or sets whether the series are stacked.
		/// </summary>
		[C1Description("Chart2DGroup.Stacked", "Specifies whether the series are stacked.")]
		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public bool Stacked
		{
			get { return stacked; }
			set
			{
				if (stacked == value)
					return;
				stacked = value;
				OnPropertyChanged(StackedProp);
			}
		}

		/// <summary>Gets the bar chart settings.</summary>
		[C1Description("Chart2DGroup.Bar", "The bar chart settings.")]
		public ChartBar Bar => bar;

		/// <summary>Gets the pie chart settings.</summary>
		[C1Description("Chart2DGroup.Pie", "The pie chart settings.")]
		public ChartPie Pie => pie;

		/// <summary>Gets the polar chart settings.</summary>
		[C1Description("Chart2DGroup.Polar", "The polar chart settings.")]
		public ChartPolar Polar => polar;

		/// <summary>Gets the radar chart settings.</summary>
		[C1Description("Chart2DGroup.Radar", "The radar chart settings.")]
		public ChartRadar Radar => radar;

		/// <summary>Gets the normal curve drawn over histograms.</summary>
		[C1Description("Chart2DGroup.NormalCurve", "The normal curve drawn over histograms.")]
		public ChartNormalCurve NormalCurve => normalCurve;

		internal override bool IsDefault
		{
			get
			{
				// A single non-default child makes the whole group non-default. For example, pie
				// settings with one changed value are enough, even when the chart type is still
				// XYPlot and nothing is stacked.
				return base.IsDefault && chartType == DefaultChartType && !stacked
					&& bar.IsDefault && pie.IsDefault && polar.IsDefault && radar.IsDefault && normalCurve.IsDefault;
			}
		}

		/// <summary>
		/// Fields are written directly rather than through the setters, so this method itself
		/// raises no ChartType or Stacked change. Children are filled in place, which keeps the
		/// handlers attached in the constructor.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			// A source of another ChartObject type copies only the base part and then returns.
			Chart2DGroup g = source as Chart2DGroup;
			if (g == null)
				return;
			chartType = g.chartType;
			stacked = g.stacked;
			bar.AssignFrom(g.bar);
			pie.AssignFrom(g.pie);
			polar.AssignFrom(g.polar);
			radar.AssignFrom(g.radar);
			normalCurve.AssignFrom(g.normalCurve);
		}

		/// <summary>
		/// One table is shared by every group. Its delegates take the instance as an argument, so
		/// they hold no per-object state.
		/// </summary>
		private static readonly Chart2DGroupPropsTable propsTable = new Chart2DGroupPropsTable();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		private class Chart2DGroupPropsTable : C1PropsTable<Chart2DGroup>
		{
			public Chart2DGroupPropsTable()
			{
				// The read delegates set the fields directly, so loading a chart type or stacked
				// flag raises no change event. The write calls get the default to compare against.
				RegisterProp(ChartTypeProp, (w, o) => w.WriteEnum(ChartTypeProp, o.chartType, DefaultChartType), (r, o) => o.chartType = r.ReadEnum<Chart2DType>());
				RegisterProp(StackedProp, (w, o) => w.WriteBool(StackedProp, o.stacked, false), (r, o) => o.stacked = r.ReadBool());
				// A child element is written only when that child is not default. Reading fills
				// the existing child through ReadObject, so a missing element leaves the child
				// with whatever values it already had.
				RegisterProp(BarProp, (w, o) => { if (!o.bar.IsDefault) w.WriteObject(BarProp, o.bar); }, (r, o) => r.ReadObject(o.bar));
				RegisterProp(PieProp, (w, o) => { if (!o.pie.IsDefault) w.WriteObject(PieProp, o.pie); }, (r, o) => r.ReadObject(o.pie));
				RegisterProp(PolarProp, (w, o) => { if (!o.polar.IsDefault) w.WriteObject(PolarProp, o.polar); }, (r, o) => r.ReadObject(o.polar));
				RegisterProp(RadarProp, (w, o) => { if (!o.radar.IsDefault) w.WriteObject(RadarProp, o.radar); }, (r, o) => r.ReadObject(o.radar));
				RegisterProp(NormalCurveProp, (w, o) => { if (!o.normalCurve.IsDefault) w.WriteObject(NormalCurveProp, o.normalCurve); }, (r, o) => r.ReadObject(o.normalCurve));
			}
		}
	}

	/// <summary>
	/// The normal curve a histogram chart draws over its bars.
	/// </summary>
	public class ChartNormalCurve : ChartObject
	{
		private const string VisibleProp = "Visible";
		private const string LineStyleProp = "LineStyle";
		private const string FillStyleProp = "FillStyle";

		/// <summary>
		/// The owning group, which is set once. The line style is created with no owner, while the
		/// fill style is given this curve.
		/// </summary>
		private readonly Chart2DGroup group;
		private bool visible;
		private readonly ChartLineStyle lineStyle = new ChartLineStyle();
		private readonly ChartFillStyle fillStyle;

		/// <summary>
		/// The fill style needs a reference to this curve, so it is created here and not in its
		/// field initializer.
		/// </summary>
		internal ChartNormalCurve(Chart2DGroup group)
		{
			this.group = group;
			fillStyle = new ChartFillStyle(this);
			lineStyle.PropertyChanged += (s, e) => OnPropertyChanged(LineStyleProp);
			fillStyle.PropertyChanged += (s, e) => OnPropertyChanged(FillStyleProp);
		}

		/// <summary>
		/// The chart group the curve belongs to.
		/// </summary>
		internal Chart2DGroup Parent
		{
			get { return group; }
		}

		/// <summary>
		/// Gets or sets whether the curve is drawn.
		/// </summary>
		[C1Description("ChartNormalCurve.Visible", "Specifies whether the normal curve is drawn.")]
		[DefaultValue(false)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public bool Visible
		{
			get { return visible; }
			set
			{
				if (visible == value)
					return;
				visible = value;
				OnPropertyChanged(VisibleProp);
			}
		}

		/// <summary>Gets the style of the curve's line.</summary>
		[C1Description("ChartNormalCurve.LineStyle", "The style of the curve's line.")]
		public ChartLineStyle LineStyle => lineStyle;

		/// <summary>Gets the fill under the curve.</summary>
		[C1Description("ChartNormalCurve.FillStyle", "The fill under the curve.")]
		public ChartFillStyle FillStyle => fillStyle;

		internal override bool IsDefault
		{
			// A curve that is only made visible is still non-default, so it is written in full
			// through its owner's NormalCurve element.
			get { return base.IsDefault && !visible && lineStyle.IsDefault && fillStyle.IsDefault; }
		}

		/// <summary>
		/// The same in-place copy as the group's: a source of another type leaves everything except
		/// the base part unchanged.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			ChartNormalCurve c = source as ChartNormalCurve;
			if (c == null)
				return;
			visible = c.visible;
			lineStyle.AssignFrom(c.lineStyle);
			fillStyle.AssignFrom(c.fillStyle);
		}

		private static readonly NormalCurvePropsTable propsTable = new NormalCurvePropsTable();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		private class NormalCurvePropsTable : C1PropsTable<ChartNormalCurve>
		{
			public NormalCurvePropsTable()
			{
				// Visible is written only when it differs from false. On reading, the field is set
				// directly, without raising a change.
				RegisterProp(VisibleProp, (w, o) => w.WriteBool(VisibleProp, o.visible, false), (r, o) => o.visible = r.ReadBool());
				RegisterProp(LineStyleProp, (w, o) => { if (!o.lineStyle.IsDefault) w.WriteObject(LineStyleProp, o.lineStyle); }, (r, o) => r.ReadObject(o.lineStyle));
				RegisterProp(FillStyleProp, (w, o) => { if (!o.fillStyle.IsDefault) w.WriteObject(FillStyleProp, o.fillStyle); }, (r, o) => r.ReadObject(o.fillStyle));
			}
		}
	}
}
