using System.ComponentModel;
using System.Drawing;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents the normal distribution curve drawn with the histograms of a chart group, behind
	/// or in front of the data.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class NormalCurve : iNotifyChanges
	{
		private Histogram m_owner;
		private bool m_visible;
		private bool m_foregroundDisplay;
		private bool m_useAntiAlias;
		private ChartLineStyle m_lineStyle;
		private FillStyle m_fillStyle;

		internal NormalCurve(Histogram owner)
		{
			m_owner = owner;
			m_lineStyle = new ChartLineStyle(this);
			m_fillStyle = new FillStyle(this);
			m_fillStyle.Color1 = Color.Empty;
		}

		/// <summary>
		/// Repaints the chart of the histogram.
		/// </summary>
		public void NotifyChanges()
		{
			if (m_owner != null)
				m_owner.NotifyChanges();
		}

		/// <summary>
		/// Gets or sets whether the curve is drawn.
		/// </summary>
		[DefaultValue(false), XmlAttribute]
		public bool Visible
		{
			get { return m_visible; }
			set { m_visible = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether the curve is drawn in front of the data rather than behind it.
		/// </summary>
		[DefaultValue(false), XmlAttribute]
		public bool ForegroundDisplay
		{
			get { return m_foregroundDisplay; }
			set { m_foregroundDisplay = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether the curve is drawn with anti-aliasing.
		/// </summary>
		[DefaultValue(false), XmlAttribute]
		public bool UseAntiAlias
		{
			get { return m_useAntiAlias; }
			set { m_useAntiAlias = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets the style of the curve's line.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ChartLineStyle LineStyle
		{
			get { return m_lineStyle; }
		}

		/// <summary>
		/// Gets the filling under the curve; an empty first colour leaves it unfilled.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public FillStyle FillStyle
		{
			get { return m_fillStyle; }
		}

		internal void CopyFrom(NormalCurve source)
		{
			m_visible = source.m_visible;
			m_foregroundDisplay = source.m_foregroundDisplay;
			m_useAntiAlias = source.m_useAntiAlias;
			m_lineStyle.Color = source.m_lineStyle.Color;
			m_lineStyle.Pattern = source.m_lineStyle.Pattern;
			m_lineStyle.Thickness = source.m_lineStyle.Thickness;
			m_fillStyle.CopyFrom(source.m_fillStyle);
		}
	}
}
