using System.ComponentModel;
using System.Drawing;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents the header or the footer of the chart.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class Title
	{
		/// <summary>
		/// Every member reads or writes through this rectangle, so the wrapper holds no state of
		/// its own.
		/// </summary>
		internal baseChartTitle m_title;
		private Style m_style;

		/// <summary>
		/// Creates a title that is not part of a chart; a loaded chart copies it into its own.
		/// </summary>
		internal Title()
		{
			StyleSheet sheet = new StyleSheet();
			m_title = new baseChartTitle(new baseChartStyle(sheet.CreateStyle("Title", null)), null, CompassEnum.North);
		}

		internal Title(baseChartTitle title)
		{
			m_title = title;
		}

		internal static Title CreateInstance(baseChartTitle title)
		{
			if (title == null) return null;
			return new Title(title);
		}

		/// <summary>
		/// The rectangle of the title.
		/// </summary>
		internal baseChartTitle ThisTitleStyle
		{
			get { return m_title; }
		}

		/// <summary>
		/// Gets or sets the text of the title.
		/// </summary>
		[LocalizedDescription("Gets or sets the text of the title.")]
		[DefaultValue(""), XmlAttribute]
		public string Text
		{
			get { return m_title.Text; }
			set { m_title.Text = value; }
		}

		/// <summary>
		/// Gets or sets whether the title is shown.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the title is visible.")]
		[XmlAttribute]
		public bool Visible
		{
			get { return m_title.m_visible; }
			set { m_title.Visible = value; }
		}

		/// <summary>
		/// Gets or sets the side of the chart the title is on.
		/// </summary>
		[LocalizedDescription("Gets or sets the side of the chart the title is on.")]
		[XmlAttribute]
		public CompassEnum Compass
		{
			get { return m_title.Compass; }
			set { m_title.Compass = value; }
		}

		/// <summary>
		/// Gets or sets the location of the title in chart control client coordinates.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Point Location
		{
			get { return m_title.Location; }
			set { m_title.Location = value; }
		}

		/// <summary>
		/// Gets or sets the size of the title.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Size Size
		{
			get { return m_title.Size; }
			set { m_title.Size = value; }
		}

		/// <summary>
		/// Gets or sets the default location; negative values place the title automatically.
		/// </summary>
		[DefaultValue(typeof(Point), "-1,-1")]
		public Point LocationDefault
		{
			get { return m_title.LocationDefault; }
			set { m_title.LocationDefault = value; }
		}

		/// <summary>
		/// Gets or sets the default size; negative values size the title automatically.
		/// </summary>
		[DefaultValue(typeof(Size), "-1,-1")]
		public Size SizeDefault
		{
			get { return m_title.SizeDefault; }
			set { m_title.SizeDefault = value; }
		}

		/// <summary>
		/// Gets the style of the title.
		/// </summary>
		[LocalizedDescription("Gets the style of the title.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Style Style
		{
			get
			{
				if (m_style == null)
					m_style = Style.FromBaseStyle(m_title.ChartStyle);
				return m_style;
			}
		}

		/// <summary>
		/// Gets or sets the image shown with the text.
		/// </summary>
		[Browsable(false), DefaultValue(null), XmlIgnore]
		public Image Image
		{
			get { return m_title.ChartStyle.Image; }
			set { m_title.ChartStyle.Image = value; }
		}

		/// <summary>
		/// Gets or sets the tooltip of the title.
		/// </summary>
		[DefaultValue("")]
		public string TooltipText
		{
			get { return m_title.TooltipText; }
			set { m_title.TooltipText = value; }
		}
	}

	/// <summary>
	/// Represents the legend of the chart.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class Legend
	{
		/// <summary>
		/// Every member reads or writes through this rectangle, so the wrapper holds no state of
		/// its own.
		/// </summary>
		internal SeriesLegend m_legend;
		private Style m_style;

		/// <summary>
		/// Creates a legend that is not part of a chart; a loaded chart copies it into its own.
		/// </summary>
		internal Legend()
		{
			StyleSheet sheet = new StyleSheet();
			m_legend = new SeriesLegend(new baseChartStyle(sheet.CreateStyle("Legend", null)), null);
		}

		internal Legend(SeriesLegend legend)
		{
			m_legend = legend;
		}

		internal static Legend CreateInstance(SeriesLegend legend)
		{
			if (legend == null) return null;
			return new Legend(legend);
		}

		/// <summary>
		/// The rectangle of the legend.
		/// </summary>
		internal SeriesLegend ThisPlaneStyle
		{
			get { return m_legend; }
		}

		/// <summary>
		/// Gets or sets the title of the legend.
		/// </summary>
		[DefaultValue(""), XmlAttribute]
		public string Text
		{
			get { return m_legend.Text; }
			set { m_legend.Text = value; }
		}

		/// <summary>
		/// Gets or sets whether the legend is shown.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the legend is visible.")]
		[XmlAttribute]
		public bool Visible
		{
			get { return m_legend.m_visible; }
			set { m_legend.Visible = value; }
		}

		/// <summary>
		/// Gets or sets the side of the chart the legend is on.
		/// </summary>
		[XmlAttribute]
		public CompassEnum Compass
		{
			get { return m_legend.Compass; }
			set { m_legend.Compass = value; }
		}

		/// <summary>
		/// Gets or sets whether the legend lists the series in reverse order.
		/// </summary>
		[DefaultValue(false), XmlAttribute]
		public bool Reversed
		{
			get { return m_legend.Reversed; }
			set { m_legend.Reversed = value; }
		}

		/// <summary>
		/// Gets or sets the location of the legend in chart control client coordinates, as
		/// the last layout placed it.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Point Location
		{
			get { return m_legend.Location; }
			set { m_legend.Location = value; }
		}

		/// <summary>
		/// Gets or sets the size of the legend, as the last layout gave it.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Size Size
		{
			get { return m_legend.Size; }
			set { m_legend.Size = value; }
		}

		/// <summary>
		/// Gets or sets the default location; negative values place the legend automatically.
		/// </summary>
		[DefaultValue(typeof(Point), "-1,-1")]
		public Point LocationDefault
		{
			get { return m_legend.LocationDefault; }
			set { m_legend.LocationDefault = value; }
		}

		/// <summary>
		/// Gets or sets the default size; negative values size the legend automatically.
		/// </summary>
		[DefaultValue(typeof(Size), "-1,-1")]
		public Size SizeDefault
		{
			get { return m_legend.SizeDefault; }
			set { m_legend.SizeDefault = value; }
		}

		/// <summary>
		/// Gets the style of the legend.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Style Style
		{
			get
			{
				if (m_style == null)
					m_style = Style.FromBaseStyle(m_legend.ChartStyle);
				return m_style;
			}
		}

		/// <summary>
		/// Gets or sets the tooltip of the legend.
		/// </summary>
		[DefaultValue("")]
		public string TooltipText
		{
			get { return m_legend.TooltipText; }
			set { m_legend.TooltipText = value; }
		}

		/// <summary>
		/// Gets the rectangle of the legend entry of a series.
		/// </summary>
		public Rectangle RectFromSeries(int group, int series)
		{
			return m_legend.GetSeriesRect(group, series);
		}
	}
}
