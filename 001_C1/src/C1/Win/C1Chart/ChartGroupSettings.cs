using System.ComponentModel;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The base of the settings a chart group has for one chart type. A change repaints the chart.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public abstract class GroupSettings
	{
		internal ChartGroup m_group;

		internal GroupSettings(ChartGroup group)
		{
			m_group = group;
		}

		internal void NotifyChanges()
		{
			if (m_group != null)
				m_group.NotifyChanges();
		}
	}

	/// <summary>
	/// Represents the settings of pie charts.
	/// </summary>
	public class Pie : GroupSettings
	{
		private int m_start;
		private bool m_clockwise = true;
		private int m_innerRadius;
		private int m_otherOffset;

		internal Pie(ChartGroup group) : base(group) { }

		/// <summary>
		/// Gets or sets the angle in degrees at which the first slice starts.
		/// </summary>
		[DefaultValue(0), XmlAttribute]
		public int Start
		{
			get { return m_start; }
			set { m_start = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether the slices follow each other clockwise.
		/// </summary>
		[DefaultValue(true), XmlAttribute]
		public bool Clockwise
		{
			get { return m_clockwise; }
			set { m_clockwise = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the radius of the hole in the middle, in percent of the pie's radius.
		/// </summary>
		[DefaultValue(0), XmlAttribute]
		public int InnerRadius
		{
			get { return m_innerRadius; }
			set { m_innerRadius = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets how far the slice of the "other" values is moved out, in percent of the
		/// pie's radius.
		/// </summary>
		[DefaultValue(0), XmlAttribute]
		public int OtherOffset
		{
			get { return m_otherOffset; }
			set { m_otherOffset = value; NotifyChanges(); }
		}

		internal void CopyFrom(Pie p)
		{
			m_start = p.m_start;
			m_clockwise = p.m_clockwise;
			m_innerRadius = p.m_innerRadius;
			m_otherOffset = p.m_otherOffset;
		}
	}

	/// <summary>
	/// Represents the settings of bar charts.
	/// </summary>
	public class Bar : GroupSettings
	{
		private int m_clusterWidth = 50;
		private int m_clusterOverlap;
		private bool m_multiRow;
		private BarAppearanceEnum m_appearance = BarAppearanceEnum.Bar;

		internal Bar(ChartGroup group) : base(group) { }

		/// <summary>
		/// Gets or sets the width of a cluster of bars, in percent of the space between two X
		/// values.
		/// </summary>
		[DefaultValue(50), XmlAttribute]
		public int ClusterWidth
		{
			get { return m_clusterWidth; }
			set { m_clusterWidth = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets how much the bars of a cluster overlap, in percent of a bar's width.
		/// </summary>
		[DefaultValue(0), XmlAttribute]
		public int ClusterOverlap
		{
			get { return m_clusterOverlap; }
			set { m_clusterOverlap = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether each series is drawn in its own row of depth in the 3D view.
		/// </summary>
		[DefaultValue(false), XmlAttribute]
		public bool MultiRow
		{
			get { return m_multiRow; }
			set { m_multiRow = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the shape of the bars in the 3D view.
		/// </summary>
		[DefaultValue(BarAppearanceEnum.Bar), XmlAttribute]
		public BarAppearanceEnum Appearance
		{
			get { return m_appearance; }
			set { m_appearance = value; NotifyChanges(); }
		}

		internal void CopyFrom(Bar b)
		{
			m_clusterWidth = b.m_clusterWidth;
			m_clusterOverlap = b.m_clusterOverlap;
			m_multiRow = b.m_multiRow;
			m_appearance = b.m_appearance;
		}
	}

	/// <summary>
	/// Represents the settings of bubble charts.
	/// </summary>
	public class Bubble : GroupSettings
	{
		private double m_minimumSize = 5;
		private double m_maximumSize = 20;

		internal Bubble(ChartGroup group) : base(group) { }

		/// <summary>
		/// Gets or sets the size of the smallest bubble, in percent of the plot area's shorter
		/// side.
		/// </summary>
		[DefaultValue(5.0), XmlAttribute]
		public double MinimumSize
		{
			get { return m_minimumSize; }
			set { m_minimumSize = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the size of the largest bubble, in percent of the plot area's shorter
		/// side.
		/// </summary>
		[DefaultValue(20.0), XmlAttribute]
		public double MaximumSize
		{
			get { return m_maximumSize; }
			set { m_maximumSize = value; NotifyChanges(); }
		}

		/// <summary>
		/// The span between the smallest and the largest bubble size.
		/// </summary>
		internal double Range
		{
			get { return m_maximumSize - m_minimumSize; }
		}

		internal void CopyFrom(Bubble b)
		{
			m_minimumSize = b.m_minimumSize;
			m_maximumSize = b.m_maximumSize;
		}
	}

	/// <summary>
	/// Represents the settings of Gantt charts.
	/// </summary>
	public class Gantt : GroupSettings
	{
		private int m_width = 50;
		private GanttAxisLabelEnum m_axisLabelsSource = GanttAxisLabelEnum.XValues;
		private bool m_showSymbols;

		internal Gantt(ChartGroup group) : base(group) { }

		/// <summary>
		/// Gets or sets the width of the task bars, in percent of the space between two tasks.
		/// </summary>
		[DefaultValue(50), XmlAttribute]
		public int Width
		{
			get { return m_width; }
			set { m_width = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets which values label the task axis.
		/// </summary>
		[DefaultValue(GanttAxisLabelEnum.XValues), XmlAttribute]
		public GanttAxisLabelEnum AxisLabelsSource
		{
			get { return m_axisLabelsSource; }
			set { m_axisLabelsSource = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether the series symbols mark the start and the end of each task.
		/// </summary>
		[DefaultValue(false), XmlAttribute]
		public bool ShowSymbols
		{
			get { return m_showSymbols; }
			set { m_showSymbols = value; NotifyChanges(); }
		}

		internal void CopyFrom(Gantt g)
		{
			m_width = g.m_width;
			m_axisLabelsSource = g.m_axisLabelsSource;
			m_showSymbols = g.m_showSymbols;
		}
	}

	/// <summary>
	/// Represents the settings of HiLo, HiLoOpenClose and candle charts.
	/// </summary>
	public class HiLoData : GroupSettings
	{
		private bool m_fillFalling = true;
		private bool m_fillTransparent = true;

		internal HiLoData(ChartGroup group) : base(group) { }

		/// <summary>
		/// Gets or sets whether the candles of falling values (close below open) are filled.
		/// </summary>
		[DefaultValue(true), XmlAttribute]
		public bool FillFalling
		{
			get { return m_fillFalling; }
			set { m_fillFalling = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether the candles that are not filled show the background.
		/// </summary>
		[DefaultValue(true), XmlAttribute]
		public bool FillTransparent
		{
			get { return m_fillTransparent; }
			set { m_fillTransparent = value; NotifyChanges(); }
		}

		internal void CopyFrom(HiLoData h)
		{
			m_fillFalling = h.m_fillFalling;
			m_fillTransparent = h.m_fillTransparent;
		}
	}

	/// <summary>
	/// Represents the settings of histograms of a group.
	/// </summary>
	public class Histogram : GroupSettings
	{
		private bool m_normalized;
		private double m_normalizationInterval = 1;
		private NormalCurve m_normalDisplay;

		internal Histogram(ChartGroup group) : base(group) { }

		/// <summary>
		/// Gets or sets whether the counts are divided by the number of values, per
		/// normalization interval.
		/// </summary>
		[DefaultValue(false), XmlAttribute]
		public bool Normalized
		{
			get { return m_normalized; }
			set { m_normalized = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the width the normalized counts refer to.
		/// </summary>
		[DefaultValue(1.0), XmlAttribute]
		public double NormalizationInterval
		{
			get { return m_normalizationInterval; }
			set { m_normalizationInterval = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets the normal curve drawn over the histogram.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public NormalCurve NormalDisplay
		{
			get
			{
				if (m_normalDisplay == null)
					m_normalDisplay = new NormalCurve(this);
				return m_normalDisplay;
			}
		}

		internal void CopyFrom(Histogram h)
		{
			m_normalized = h.m_normalized;
			m_normalizationInterval = h.m_normalizationInterval;
			if (h.m_normalDisplay != null)
				NormalDisplay.CopyFrom(h.m_normalDisplay);
		}
	}

	/// <summary>
	/// Represents the settings of radar charts.
	/// </summary>
	public class Radar : GroupSettings
	{
		private bool m_filled;

		internal Radar(ChartGroup group) : base(group) { }

		/// <summary>
		/// Gets or sets whether the area inside each series is filled.
		/// </summary>
		[DefaultValue(false), XmlAttribute]
		public bool Filled
		{
			get { return m_filled; }
			set { m_filled = value; NotifyChanges(); }
		}

		internal void CopyFrom(Radar r)
		{
			m_filled = r.m_filled;
		}
	}
}
