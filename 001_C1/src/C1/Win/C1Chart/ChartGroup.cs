using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents a group of data series drawn with one chart type. The chart has two groups: the
	/// first is drawn against the Y axis, the second against the Y2 axis.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class ChartGroup
	{
		#region fields

		internal ChartGroups m_owner;
		private ChartData m_data;
		private Chart2DTypeEnum m_chartType = Chart2DTypeEnum.XYPlot;
		private string m_name = "";
		private bool m_visible = true;
		private bool m_stacked;
		private bool m_is100Percent;
		private bool m_use3D;
		private bool m_showOutline = true;
		private Color m_outlineColor = Color.Empty;
		private bool m_legendReversed;
		private bool m_hideValueLabels;
		private int m_drawingOrder;
		private Pie m_pie;
		private Bar m_bar;
		private Bubble m_bubble;
		private Gantt m_gantt;
		private HiLoData m_hiLo;
		private Histogram m_histogram;
		private Radar m_radar;

		// the renderer that drew the group last; it maps and hit-tests the drawn data
		internal GroupRenderer Mapper;
		// the geometry of the pies drawn last
		// data outside the axis ranges is still mapped to the screen
		internal bool AllowOutOfRange;

		#endregion

		#region ctor

		/// <summary>
		/// Creates a group that is not part of a chart; a loaded chart copies it into its own.
		/// </summary>
		internal ChartGroup()
		{
			InitSettings();
			m_data = new ChartData(this);
		}

		internal ChartGroup(ChartGroups owner, int index)
		{
			m_owner = owner;
			m_drawingOrder = index;
			m_name = "Group" + index.ToString();
			InitSettings();
			m_data = new ChartData(this);
		}

		private void InitSettings()
		{
			m_pie = new Pie(this);
			m_bar = new Bar(this);
			m_bubble = new Bubble(this);
			m_gantt = new Gantt(this);
			m_hiLo = new HiLoData(this);
			m_histogram = new Histogram(this);
			m_radar = new Radar(this);
		}

		#endregion

		#region owner

		/// <summary>
		/// The chart the group belongs to; null for a group that is not part of a chart.
		/// </summary>
		internal C1Chart Chart
		{
			get { return m_owner != null ? m_owner.Chart : null; }
		}

		/// <summary>
		/// Repaints the chart after a change of the group.
		/// </summary>
		internal void NotifyChanges()
		{
			C1Chart chart = Chart;
			if (chart != null)
			{
				baseChartLegend legend = ((baseChart)chart).Legend;
				if (legend != null)
					legend.ResetLegend();
				chart.IsLayoutChanged = true;
				chart.Invalidate();
			}
		}

		#endregion

		#region properties

		// the series read from a chart's XML, which the chart takes over when it loads them
		private ChartDataSeries[] m_loadedSeries;

		/// <summary>
		/// Whether the chart saves or loads a template, which carries the group's settings but not
		/// its data (series, trend lines, functions, point styles).
		/// </summary>
		private bool Template
		{
			get { return Chart != null && Chart.template; }
		}

		/// <summary>
		/// The series of the group as the chart's XML holds them.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		internal ChartDataSeries[] SeriesData
		{
			get
			{
				if (Template)
					return null;
				ChartDataSeries[] series = new ChartDataSeries[m_data.SeriesList.Count];
				((System.Collections.ICollection)m_data.SeriesList).CopyTo(series, 0);
				return series;
			}
			set { m_loadedSeries = value; }
		}

		/// <summary>
		/// The trend lines, functions and point styles of the group as the chart's XML holds them;
		/// a loaded group fills them in place.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[SerializedType(typeof(TrendLine))]
		internal TrendLinesCollection TrendsList
		{
			get { return Template ? null : m_data.TrendsList; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[SerializedType(typeof(FunctionBase))]
		internal FunctionsCollection FunctionsList
		{
			get { return Template ? null : m_data.FunctionsList; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[SerializedType(typeof(PointStyle))]
		internal PointStylesCollection PointStylesList
		{
			get { return Template ? null : m_data.PointStylesList; }
		}

		/// <summary>
		/// Gets the data of the group.
		/// </summary>
		[LocalizedDescription("Gets the ChartData object of the group.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ChartData ChartData
		{
			get { return m_data; }
		}

		/// <summary>
		/// Gets or sets the type of chart the group draws.
		/// </summary>
		[LocalizedDescription("Gets or sets the chart type of the group.")]
		[DefaultValue(Chart2DTypeEnum.XYPlot)]
		[XmlAttribute]
		[RefreshProperties(RefreshProperties.All)]
		public Chart2DTypeEnum ChartType
		{
			get { return m_chartType; }
			set
			{
				if (m_chartType != value)
				{
					m_chartType = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the name of the group.
		/// </summary>
		[LocalizedDescription("Gets or sets the name of the group.")]
		[XmlAttribute]
		public string Name
		{
			get { return m_name; }
			set { m_name = value; }
		}

		/// <summary>
		/// Gets or sets whether the group is drawn.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the group is drawn.")]
		[DefaultValue(true)]
		[XmlAttribute]
		public bool Visible
		{
			get { return m_visible; }
			set
			{
				if (m_visible != value)
				{
					m_visible = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the series of the group are stacked on each other.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the series are stacked.")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool Stacked
		{
			get { return m_stacked; }
			set
			{
				if (m_stacked != value)
				{
					m_stacked = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether stacked series fill the range as percentages of their sum.
		/// </summary>
		[LocalizedDescription("Gets or sets whether stacked series are shown as percentages.")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool Is100Percent
		{
			get { return m_is100Percent; }
			set
			{
				if (m_is100Percent != value)
				{
					m_is100Percent = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the group is drawn with the depth of the 3D view.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the group uses the 3D view.")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool Use3D
		{
			get { return m_use3D; }
			set
			{
				if (m_use3D != value)
				{
					m_use3D = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether filled shapes are outlined.
		/// </summary>
		[LocalizedDescription("Gets or sets whether filled shapes are outlined.")]
		[DefaultValue(true)]
		[XmlAttribute]
		public bool ShowOutline
		{
			get { return m_showOutline; }
			set
			{
				if (m_showOutline != value)
				{
					m_showOutline = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the colour of the outlines; empty draws each outline in its series colour.
		/// </summary>
		[LocalizedDescription("Gets or sets the outline color.")]
		public Color OutlineColor
		{
			get { return m_outlineColor; }
			set
			{
				if (m_outlineColor != value)
				{
					m_outlineColor = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the legend lists the series of the group in reverse order.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the legend entries of the group are reversed.")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool LegendReversed
		{
			get { return m_legendReversed; }
			set
			{
				if (m_legendReversed != value)
				{
					m_legendReversed = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the value labels of pie slices are hidden.
		/// </summary>
		[LocalizedDescription("Gets or sets whether value labels are hidden.")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool HideValueLabels
		{
			get { return m_hideValueLabels; }
			set
			{
				if (m_hideValueLabels != value)
				{
					m_hideValueLabels = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the place of the group in the drawing order; the first group is drawn
		/// against the Y axis and the second against the Y2 axis whatever their place.
		/// </summary>
		[Browsable(false)]
		[XmlAttribute]
		public int DrawingOrder
		{
			get { return m_drawingOrder; }
			set
			{
				if (m_drawingOrder != value)
				{
					m_drawingOrder = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>Gets or sets (copies) the settings of pie charts.</summary>
		public Pie Pie { get { return m_pie; } set { if (value != null) m_pie.CopyFrom(value); } }

		/// <summary>Gets or sets (copies) the settings of bar charts.</summary>
		public Bar Bar { get { return m_bar; } set { if (value != null) m_bar.CopyFrom(value); } }

		/// <summary>Gets or sets (copies) the settings of bubble charts.</summary>
		public Bubble Bubble { get { return m_bubble; } set { if (value != null) m_bubble.CopyFrom(value); } }

		/// <summary>Gets or sets (copies) the settings of Gantt charts.</summary>
		public Gantt Gantt { get { return m_gantt; } set { if (value != null) m_gantt.CopyFrom(value); } }

		/// <summary>Gets or sets (copies) the settings of HiLo, HiLoOpenClose and candle charts.</summary>
		public HiLoData HiLoData { get { return m_hiLo; } set { if (value != null) m_hiLo.CopyFrom(value); } }

		/// <summary>Gets or sets (copies) the settings of histograms.</summary>
		public Histogram Histogram { get { return m_histogram; } set { if (value != null) m_histogram.CopyFrom(value); } }

		/// <summary>Gets or sets (copies) the settings of radar charts.</summary>
		public Radar Radar { get { return m_radar; } set { if (value != null) m_radar.CopyFrom(value); } }

		/// <summary>
		/// Whether the group is drawn with depth: it uses the 3D view and the view has depth.
		/// </summary>
		internal bool Is3DView
		{
			get
			{
				C1Chart chart = Chart;
				return m_use3D && chart != null && chart.ChartObject.PlotArea.view3D.Has3DDepth;
			}
		}

		internal bool IsHistogram
		{
			get { return m_chartType == Chart2DTypeEnum.Histogram; }
		}

		#endregion

		#region coordinates

		internal ChartAxis ValueAxis
		{
			get
			{
				ChartAreaCore area = Chart.ChartObject;
				return this != Chart.ChartGroups.Group1 ? area.AxisY : area.AxisY2;
			}
		}

		/// <summary>
		/// Converts a point of the control to data values on the axes of the group.
		/// </summary>
		public bool CoordToDataCoord(int x, int y, ref double dataX, ref double dataY)
		{
			C1Chart chart = Chart;
			if (chart == null)
				return false;
			ChartAreaCore area = chart.ChartObject;
			ChartAxis ax = area.AxisX;
			ChartAxis ay = ValueAxis;
			int px = x, py = y;
			if (area.IsInverted)
			{
				px = y;
				py = x;
			}
			if (ax.PixelsPerUnit == 0 || ay.PixelsPerUnit == 0)
				return false;
			double vx = (px - ax.PixelOffset) / ax.PixelsPerUnit;
			double vy = (py - ay.PixelOffset) / ay.PixelsPerUnit;
			dataX = ax.LogScale ? ax.FromLogScale(vx) : vx;
			dataY = ay.LogScale ? ay.FromLogScale(vy) : vy;
			return true;
		}

		/// <summary>
		/// Converts data values on the axes of the group to a point of the control.
		/// </summary>
		public bool DataCoordToCoord(double dataX, double dataY, ref int x, ref int y)
		{
			C1Chart chart = Chart;
			if (chart == null)
				return false;
			ChartAreaCore area = chart.ChartObject;
			ChartAxis ax = area.AxisX;
			ChartAxis ay = ValueAxis;
			if (ax.LogScale)
			{
				if (dataX <= 0) return false;
				dataX = ax.ToLogScale(dataX);
			}
			if (ay.LogScale)
			{
				if (dataY <= 0) return false;
				dataY = ay.ToLogScale(dataY);
			}
			int px = (int)Math.Round(dataX * ax.PixelsPerUnit + ax.PixelOffset);
			int py = (int)Math.Round(dataY * ay.PixelsPerUnit + ay.PixelOffset);
			if (area.IsInverted)
			{
				x = py;
				y = px;
			}
			else
			{
				x = px;
				y = py;
			}
			return true;
		}

		/// <summary>
		/// Finds the data point drawn nearest to a point of the control.
		/// </summary>
		public bool CoordToDataIndex(int x, int y, CoordinateFocusEnum focus, ref int seriesIndex, ref int pointIndex, ref int distance)
		{
			if (Mapper == null)
				return false;
			int point, dist;
			bool found = Mapper.TryFindFocus(x, y, focus, ref seriesIndex, out point, out dist);
			pointIndex = point;
			distance = dist;
			return found;
		}

		/// <summary>
		/// Finds the series drawn nearest to a point of the control.
		/// </summary>
		public bool CoordToSeriesIndex(int x, int y, PlotElementEnum element, ref int seriesIndex, ref int distance)
		{
			if (Mapper == null)
				return false;
			int dist;
			bool found = Mapper.TryFindNearest(x, y, ref seriesIndex, out dist);
			distance = dist;
			return found;
		}

		/// <summary>
		/// Gets the rectangle of the control that the symbol of a data point takes.
		/// </summary>
		public Rectangle DataIndexToRect(int seriesIndex, int pointIndex)
		{
			if (Mapper == null)
				return Rectangle.Empty;
			return Rectangle.Round(Mapper.GetSymbolBounds(seriesIndex, pointIndex));
		}

		#endregion

		/// <summary>
		/// Copies the settings and the data of a loaded group into this one.
		/// </summary>
		internal void CopyFrom(ChartGroup source)
		{
			if (source == null)
				return;
			m_chartType = source.m_chartType;
			m_name = source.m_name;
			m_visible = source.m_visible;
			m_stacked = source.m_stacked;
			m_is100Percent = source.m_is100Percent;
			m_use3D = source.m_use3D;
			m_showOutline = source.m_showOutline;
			m_outlineColor = source.m_outlineColor;
			m_legendReversed = source.m_legendReversed;
			m_hideValueLabels = source.m_hideValueLabels;
			m_pie.CopyFrom(source.m_pie);
			m_bar.CopyFrom(source.m_bar);
			m_bubble.CopyFrom(source.m_bubble);
			m_gantt.CopyFrom(source.m_gantt);
			m_hiLo.CopyFrom(source.m_hiLo);
			m_histogram.CopyFrom(source.m_histogram);
			m_radar.CopyFrom(source.m_radar);
			if (!Template)
			{
				m_data.CopyFrom(source.m_data);
				if (source.m_loadedSeries != null)
				{
					m_data.SeriesList.Clear();
					foreach (ChartDataSeries series in source.m_loadedSeries)
						m_data.SeriesList.Add(series);
				}
			}
			NotifyChanges();
		}
	}

	/// <summary>
	/// Represents the two chart groups of a chart.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class ChartGroups
	{
		private C1Chart m_chart;
		private ChartGroupsCollection m_groups;
		private bool m_reversedDraw;

		internal ChartGroups(C1Chart chart)
		{
			m_chart = chart;
			m_groups = new ChartGroupsCollection(this);
			m_groups.Add(new ChartGroup(this, 0));
			m_groups.Add(new ChartGroup(this, 1));
		}

		internal C1Chart Chart
		{
			get { return m_chart; }
		}

		/// <summary>
		/// Gets the group at the given index (0 or 1).
		/// </summary>
		public ChartGroup this[int index]
		{
			get { return m_groups[index]; }
		}

		/// <summary>
		/// Gets the number of groups.
		/// </summary>
		public int Count
		{
			get { return m_groups.Count; }
		}

		/// <summary>
		/// Gets the first group, drawn against the Y axis.
		/// </summary>
		public ChartGroup Group0
		{
			get { return m_groups[0]; }
		}

		/// <summary>
		/// Gets the second group, drawn against the Y2 axis.
		/// </summary>
		public ChartGroup Group1
		{
			get { return m_groups[1]; }
		}

		/// <summary>
		/// Gets the collection of the groups.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(ChartGroupsCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public ChartGroupsCollection ChartGroupsCollection
		{
			get { return m_groups; }
		}

		/// <summary>
		/// Gets or sets whether the first group is drawn first, under the second.
		/// </summary>
		[DefaultValue(false)]
		public bool ReversedDraw
		{
			get { return m_reversedDraw; }
			set
			{
				if (m_reversedDraw != value)
				{
					m_reversedDraw = value;
					m_chart.Invalidate();
				}
			}
		}

		/// <summary>
		/// Whether a group of the given chart type is drawn.
		/// </summary>
		public bool ContainsType(Chart2DTypeEnum type)
		{
			foreach (ChartGroup g in m_groups)
			{
				if (g.ChartType == type && g.ChartData.SeriesList.Count > 0)
					return true;
			}
			return false;
		}

		/// <summary>
		/// Whether both groups hold series.
		/// </summary>
		internal bool MultipleGroups
		{
			get
			{
				int count = 0;
				foreach (ChartGroup g in m_groups)
				{
					if (g.ChartData.SeriesList.Count > 0)
						count++;
				}
				return count > 1;
			}
		}

		/// <summary>
		/// Whether a group is drawn with the depth of the 3D view.
		/// </summary>
		internal bool Uses3D
		{
			get
			{
				foreach (ChartGroup g in m_groups)
				{
					if (g.Use3D && g.ChartData.SeriesList.Count > 0)
						return true;
				}
				return false;
			}
		}

		/// <summary>
		/// Fills the first group with sample data, as a new chart in the designer shows.
		/// </summary>
		internal void Init()
		{
			Group0.ChartData.CreateSampleData();
		}

		/// <summary>
		/// The label of a new series: "Series" and the next series number of the chart.
		/// </summary>
		internal string GetChartLabel()
		{
			return "Series" + m_chart.GroupNumber().ToString();
		}

		/// <summary>
		/// Brings the legend and the drawing up to date after series were added or removed.
		/// </summary>
		internal void SyncronizeChartGroups()
		{
			baseChartLegend legend = ((baseChart)m_chart).Legend;
			if (legend != null)
				legend.ResetLegend();
			m_chart.IsLayoutChanged = true;
			m_chart.Invalidate();
		}

		/// <summary>
		/// Gives every series its automatic colours and symbols again before a draw.
		/// </summary>
		internal void UpdateSeriesStyles()
		{
			foreach (ChartGroup g in m_groups)
			{
				if (m_chart.autoSizeRequired)
					g.ChartData.SeriesList.ApplyAutoStyles(false);
			}
			m_chart.autoSizeRequired = false;
		}

		/// <summary>
		/// Detaches the data fields of all series from the data source and returns them, so
		/// that <see cref="RestoreDataBindings"/> can bind them again.
		/// </summary>
		internal object SuspendDataBindings()
		{
			ArrayList fields = new ArrayList();
			foreach (ChartGroup g in m_groups)
			{
				foreach (ChartDataSeries s in g.ChartData.SeriesList)
				{
					fields.Add(new string[] { s.X.DataField, s.Y.DataField, s.Y1.DataField, s.Y2.DataField, s.Y3.DataField });
				}
			}
			return fields;
		}

		/// <summary>
		/// Binds the series again to the fields returned by <see cref="SuspendDataBindings"/>,
		/// series by series in the same order.
		/// </summary>
		internal void RestoreDataBindings(object bindings)
		{
			ArrayList fields = bindings as ArrayList;
			if (fields == null)
				return;
			int i = 0;
			foreach (ChartGroup g in m_groups)
			{
				foreach (ChartDataSeries s in g.ChartData.SeriesList)
				{
					if (i >= fields.Count)
						return;
					string[] f = (string[])fields[i++];
					s.X.DataField = f[0];
					s.Y.DataField = f[1];
					s.Y1.DataField = f[2];
					s.Y2.DataField = f[3];
					s.Y3.DataField = f[4];
				}
			}
		}
	}

	/// <summary>
	/// Represents the collection of the chart groups.
	/// </summary>
	public class ChartGroupsCollection : CollectionBase
	{
		internal ChartGroups m_owner;

		internal ChartGroupsCollection(ChartGroups owner)
		{
			m_owner = owner;
		}

		internal void Add(ChartGroup group)
		{
			InnerList.Add(group);
		}

		/// <summary>
		/// Gets the group at the given index.
		/// </summary>
		public ChartGroup this[int index]
		{
			get { return (ChartGroup)InnerList[index]; }
		}

		/// <summary>
		/// Gets the index of the group, or -1.
		/// </summary>
		public int IndexOf(ChartGroup group)
		{
			return InnerList.IndexOf(group);
		}

		/// <summary>
		/// The groups as the list a saved chart holds.
		/// </summary>
		internal ChartGroupList LoadChartGroups()
		{
			ChartGroupList list = new ChartGroupList();
			foreach (ChartGroup g in InnerList)
				list.Add(g);
			return list;
		}
	}
}
