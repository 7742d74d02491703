using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The legend: the contour levels (or the zones between them) with their colors.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DLegend : baseChartLegend
	{
		private const int Swatch = 12;
		private const int Gap = 4;
		private LegendTypeEnum _type = LegendTypeEnum.Continuous;
		private LegendOrientationEnum _orientation = LegendOrientationEnum.Auto;
		private LegendSeparatorEnum _separator = LegendSeparatorEnum.Ellipsis;
		private string _format = "";
		internal C1Chart3D m_chart;

		internal Chart3DLegend(baseChartStyle style, C1Chart3D chart) : base(style, chart)
		{
			m_chart = chart;
			m_compass = CompassEnum.East;
		}

		/// <summary>
		/// Gets or sets whether the legend shows the levels or the zones between them.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(LegendTypeEnum.Continuous)]
		[LocalizedDescription("Gets or sets whether the legend shows levels or zones.")]
		public LegendTypeEnum Type
		{
			get { return _type; }
			set { _type = value; Sync(); }
		}

		/// <summary>
		/// Gets or sets the orientation of the entries.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(LegendOrientationEnum.Auto)]
		[LocalizedDescription("Gets or sets the orientation of the legend entries.")]
		public LegendOrientationEnum Orientation
		{
			get { return _orientation; }
			set { _orientation = value; Sync(); }
		}

		/// <summary>
		/// Gets or sets the separator of the two values of a zone entry.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(LegendSeparatorEnum.Ellipsis)]
		[LocalizedDescription("Gets or sets the separator of the values of a zone entry.")]
		public LegendSeparatorEnum Separator
		{
			get { return _separator; }
			set { _separator = value; Sync(); }
		}

		/// <summary>
		/// Gets or sets the .NET format string of the values; a leading '-' turns off padding.
		/// </summary>
		[XmlAttribute]
		[DefaultValue("")]
		[LocalizedDescription("Gets or sets the format string of the legend values.")]
		public string FormatString
		{
			get { return _format; }
			set { _format = value == null ? "" : value; Sync(); }
		}

		private string SeparatorText
		{
			get
			{
				switch (_separator)
				{
					case LegendSeparatorEnum.Dash: return " - ";
					case LegendSeparatorEnum.To: return " " + LocalizationManager.GetString("to") + " ";
				}
				return " ... ";
			}
		}

		private bool IsVertical
		{
			get
			{
				if (_orientation == LegendOrientationEnum.Auto)
					return m_compass == CompassEnum.East || m_compass == CompassEnum.West;
				return _orientation == LegendOrientationEnum.Vertical;
			}
		}

		/// <summary>
		/// Lays the legend out again after its entries changed.
		/// </summary>
		internal void Sync()
		{
			NotifyChanges();
		}

		private Chart3DContour Contour
		{
			get
			{
				if (m_chart == null || m_chart.ChartGroups.Group0 == null)
					return null;
				return m_chart.ChartGroups.Group0.Contour;
			}
		}

		// The entries: colors and texts of the levels or zones.
		private ArrayList GetEntries()
		{
			ArrayList entries = new ArrayList();
			Chart3DContour contour = Contour;
			if (contour == null)
				return entries;
			int count = _type == LegendTypeEnum.Stepped ? contour.NumLevels - 1 : contour.NumLevels;
			string format = _format.Length > 0 ? _format : null;
			for (int i = 0; i < count && i < contour.Levels.Count; i++)
			{
				Chart3DContourLevel level = contour.Levels[i];
				string text = contour.GetLegendText(i, _type, format, SeparatorText);
				Color color = level.Style != null ? level.Style.FillColor : Color.Empty;
				entries.Add(new object[] { color, text });
			}
			return entries;
		}

		/// <exclude/>
		protected override Size GetContentSize(Graphics g, Size sz)
		{
			Font font = m_ChartStyle != null ? m_ChartStyle.Font : System.Windows.Forms.Control.DefaultFont;
			ArrayList entries = GetEntries();
			int w = 0, h = 0;
			int lineHeight = Math.Max(Swatch, (int)Math.Ceiling(font.GetHeight(g)));
			if (Text.Length > 0)
			{
				SizeF t = g.MeasureString(Text, font);
				w = (int)Math.Ceiling(t.Width);
				h = lineHeight + Gap;
			}
			if (IsVertical)
			{
				foreach (object[] e in entries)
					w = Math.Max(w, Swatch + Gap + (int)Math.Ceiling(g.MeasureString((string)e[1], font).Width));
				h += entries.Count * (lineHeight + Gap);
			}
			else
			{
				int rw = 0;
				foreach (object[] e in entries)
					rw += Swatch + Gap + (int)Math.Ceiling(g.MeasureString((string)e[1], font).Width) + 2 * Gap;
				w = Math.Max(w, rw);
				h += lineHeight + Gap;
			}
			return new Size(w + 2 * Gap, h + 2 * Gap);
		}

		/// <summary>
		/// Draws the legend.
		/// </summary>
		public override void Draw(Graphics g, Rectangle r)
		{
			if (!Visible)
				return;
			Rectangle bounds = new Rectangle(m_location, m_size);
			if (m_ChartStyle.Opaque)
				using (SolidBrush b = new SolidBrush(m_ChartStyle.BackColor))
					g.FillRectangle(b, bounds);
			Font font = m_ChartStyle.Font;
			int lineHeight = Math.Max(Swatch, (int)Math.Ceiling(font.GetHeight(g)));
			int x = bounds.Left + Gap, y = bounds.Top + Gap;
			using (SolidBrush text = new SolidBrush(m_ChartStyle.ForeColor))
			using (Pen frame = new Pen(m_ChartStyle.ForeColor))
			{
				if (Text.Length > 0)
				{
					g.DrawString(Text, font, text, x, y);
					y += lineHeight + Gap;
				}
				foreach (object[] e in GetEntries())
				{
					Color color = (Color)e[0];
					string s = (string)e[1];
					int sy = y + (lineHeight - Swatch) / 2;
					using (SolidBrush swatch = new SolidBrush(color))
						g.FillRectangle(swatch, x, sy, Swatch, Swatch);
					g.DrawRectangle(frame, x, sy, Swatch, Swatch);
					g.DrawString(s, font, text, x + Swatch + Gap, y);
					if (IsVertical)
						y += lineHeight + Gap;
					else
						x += Swatch + Gap + (int)Math.Ceiling(g.MeasureString(s, font).Width) + 2 * Gap;
				}
			}
		}
	}

	/// <summary>
	/// A title of the chart (the header or the footer).
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DTitle
	{
		private baseChartTitle _title;

		internal Chart3DTitle(baseChartTitle title)
		{
			_title = title;
		}

		internal baseChartTitle Label
		{
			get { return _title; }
		}

		/// <summary>
		/// Gets or sets the text of the title.
		/// </summary>
		[LocalizedDescription("Gets or sets the text of the title.")]
		public string Text
		{
			get { return _title.Text; }
			set { _title.Text = value; }
		}

		/// <summary>
		/// Gets or sets whether the title is shown.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the title is shown.")]
		public bool Visible
		{
			get { return _title.Visible; }
			set { _title.Visible = value; }
		}

		/// <summary>
		/// Gets or sets the side of the chart the title is attached to.
		/// </summary>
		[LocalizedDescription("Gets or sets the side of the chart the title is attached to.")]
		public CompassEnum Compass
		{
			get { return _title.Compass; }
			set { _title.Compass = value; }
		}

		/// <summary>
		/// Gets or sets the location of the title; -1 places it automatically.
		/// </summary>
		[LocalizedDescription("Gets or sets the location of the title.")]
		public Point LocationDefault
		{
			get { return _title.LocationDefault; }
			set { _title.LocationDefault = value; }
		}

		/// <summary>
		/// Gets or sets the size of the title; -1 sizes it to its text.
		/// </summary>
		[LocalizedDescription("Gets or sets the size of the title.")]
		public Size SizeDefault
		{
			get { return _title.SizeDefault; }
			set { _title.SizeDefault = value; }
		}

		/// <summary>
		/// Returns the text of the title.
		/// </summary>
		public override string ToString()
		{
			return _title.Text;
		}
	}
}
