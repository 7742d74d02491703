using System.ComponentModel;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// An axis of a 2D chart area: its title, visibility, grid lines and value labels.
	/// </summary>
	public class Chart2DAxis : ChartObject
	{
		private const string VisibleProp = "Visible";
		private const string TextProp = "Text";
		private const string GridMajorProp = "GridMajor";
		private const string GridMinorProp = "GridMinor";
		private const string ValueLabelsProp = "ValueLabels";

		private readonly ChartCompass compass;
		private bool inverted;
		private readonly bool defaultVisible;
		private bool visible;
		private string text = string.Empty;
		private readonly Chart2DGridStyle gridMajor = new Chart2DGridStyle();
		private readonly Chart2DGridStyle gridMinor = new Chart2DGridStyle();
		private readonly Chart2DValueLabelsCollection valueLabels = new Chart2DValueLabelsCollection();

		internal Chart2DAxis(Chart2DArea area, ChartAxisId axisId, ChartCompass compass)
		{
			this.compass = compass;
			// The second Y axis is hidden until it is asked for.
			visible = defaultVisible = axisId != ChartAxisId.Y2;
			gridMajor.PropertyChanged += (s, e) => OnPropertyChanged(GridMajorProp);
			gridMinor.PropertyChanged += (s, e) => OnPropertyChanged(GridMinorProp);
			valueLabels.CollectionChanged += (s, e) => OnPropertyChanged(ValueLabelsProp);
		}

		/// <summary>
		/// Swaps the sides of the axes when the X and Y axes are swapped.
		/// </summary>
		internal void SetInverted(bool value)
		{
			inverted = value;
		}

		/// <summary>
		/// Gets the side of the chart area the axis is drawn on.
		/// </summary>
		[Browsable(false)]
		public ChartCompass Compass
		{
			get
			{
				if (!inverted)
					return compass;
				switch (compass)
				{
					case ChartCompass.South: return ChartCompass.West;
					case ChartCompass.West: return ChartCompass.South;
					case ChartCompass.East: return ChartCompass.North;
					default: return ChartCompass.East;
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the axis is drawn.
		/// </summary>
		[C1Description("Chart2DAxis.Visible", "Specifies whether the axis is drawn.")]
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

		private bool ShouldSerializeVisible()
		{
			return visible != defaultVisible;
		}

		/// <summary>
		/// Gets or sets the title of the axis.
		/// </summary>
		[C1Description("Chart2DAxis.Text", "The title of the axis.")]
		[DefaultValue("")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public string Text
		{
			get { return text; }
			set
			{
				if (text == value)
					return;
				text = value;
				OnPropertyChanged(TextProp);
			}
		}

		/// <summary>Gets the major grid lines.</summary>
		[C1Description("Chart2DAxis.GridMajor", "The major grid lines.")]
		public Chart2DGridStyle GridMajor => gridMajor;

		/// <summary>Gets the minor grid lines.</summary>
		[C1Description("Chart2DAxis.GridMinor", "The minor grid lines.")]
		public Chart2DGridStyle GridMinor => gridMinor;

		/// <summary>Gets the labels shown at axis values instead of the values.</summary>
		[C1Description("Chart2DAxis.ValueLabels", "The labels shown at axis values instead of the values.")]
		public Chart2DValueLabelsCollection ValueLabels => valueLabels;

		internal override bool IsDefault
		{
			get
			{
				return base.IsDefault && !ShouldSerializeVisible() && string.IsNullOrEmpty(text)
					&& gridMajor.IsDefault && gridMinor.IsDefault && valueLabels.Count == 0;
			}
		}

		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			Chart2DAxis a = source as Chart2DAxis;
			if (a == null)
				return;
			visible = a.visible;
			text = a.text;
			gridMajor.AssignFrom(a.gridMajor);
			gridMinor.AssignFrom(a.gridMinor);
			valueLabels.AssignFrom(a.valueLabels);
		}

		private static readonly Chart2DAxisPropsTable propsTable = new Chart2DAxisPropsTable();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		private class Chart2DAxisPropsTable : C1PropsTable<Chart2DAxis>
		{
			public Chart2DAxisPropsTable()
			{
				RegisterProp(VisibleProp, (w, o) => { if (o.ShouldSerializeVisible()) w.WriteBool(VisibleProp, o.visible); }, (r, o) => o.visible = r.ReadBool());
				RegisterProp(TextProp, (w, o) => w.WriteIfNotNullOrEmpty(TextProp, o.text), (r, o) => o.text = r.ReadString());
				RegisterProp(GridMajorProp, (w, o) => { if (!o.gridMajor.IsDefault) w.WriteObject(GridMajorProp, o.gridMajor); }, (r, o) => r.ReadObject(o.gridMajor));
				RegisterProp(GridMinorProp, (w, o) => { if (!o.gridMinor.IsDefault) w.WriteObject(GridMinorProp, o.gridMinor); }, (r, o) => r.ReadObject(o.gridMinor));
				RegisterProp(ValueLabelsProp, (w, o) => { if (o.valueLabels.Count > 0) w.WriteCollection(ValueLabelsProp, o.valueLabels, false, false, false, true); }, (r, o) => r.ReadCollection(o.valueLabels));
			}
		}
	}

	/// <summary>
	/// The plot area of a 2D chart area, where the data is charted: its colors and alarm zones.
	/// </summary>
	public class Chart2DPlotArea : ChartObject
	{
		private const string StyleProp = "Style";
		private const string AlarmZonesProp = "AlarmZones";

		private readonly ChartStyle style = new ChartStyle();
		private readonly ChartAlarmZonesCollection alarmZones;

		internal Chart2DPlotArea(Chart2DArea area)
		{
			style.SetBaseStyle(area.Style);
			alarmZones = new ChartAlarmZonesCollection(this);
			style.PropertyChanged += (s, e) => OnPropertyChanged(StyleProp);
			alarmZones.CollectionChanged += (s, e) => OnPropertyChanged(AlarmZonesProp);
		}

		/// <summary>
		/// Gets the colors of the plot area (the alarm zones take theirs from it).
		/// </summary>
		[C1Description("Chart2DPlotArea.Style", "The colors of the plot area.")]
		public ChartStyle Style => style;

		/// <summary>
		/// Gets the alarm zones.
		/// </summary>
		[C1Description("Chart2DPlotArea.AlarmZones", "The alarm zones of the plot area.")]
		public ChartAlarmZonesCollection AlarmZones => alarmZones;

		internal override bool IsDefault
		{
			get { return base.IsDefault && style.IsDefault && alarmZones.Count == 0; }
		}

		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			Chart2DPlotArea p = source as Chart2DPlotArea;
			if (p == null)
				return;
			style.AssignFrom(p.style);
			alarmZones.AssignFrom(p.alarmZones);
		}

		private static readonly PlotAreaPropsTable propsTable = new PlotAreaPropsTable();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		private class PlotAreaPropsTable : C1PropsTable<Chart2DPlotArea>
		{
			public PlotAreaPropsTable()
			{
				RegisterProp(StyleProp, (w, o) => { if (!o.style.IsDefault) w.WriteObject(StyleProp, o.style); }, (r, o) => r.ReadObject(o.style));
				RegisterProp(AlarmZonesProp, (w, o) => { if (o.alarmZones.Count > 0) w.WriteCollection(AlarmZonesProp, o.alarmZones, false, false, false, true); }, (r, o) => r.ReadCollection(o.alarmZones));
			}
		}
	}
}
