using System;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Drawing;


namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Represents a class that stores attributes used to draw contour surface.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DContourStyle : IDisposable, ICloneable
	{
		private System.Drawing.Color m_fillColor;
		private SolidBrush m_brush;
		private Pen m_pen;
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		protected internal event System.EventHandler Changed;
		private void OnChanged(System.EventArgs e) { if (Changed != null) Changed(this, e);}

		/// <summary>
		/// Line colour starts Black with Solid pattern, which is what IsDefaultLine checks for
		/// alongside zero thickness.
		/// </summary>
		private Chart3DLineStyle m_style = new Chart3DLineStyle();
		
		/// <summary>
		/// Initializes a new instance of the Chart3DContourStyle class.
		/// </summary>
		public Chart3DContourStyle()
		{
			m_style.Color = Color.Black;
			m_style.Pattern = LinePatternEnum.Solid;
		}
		
		/// <summary>
		/// Initializes a new instance of the Chart3DContourStyle class.
		/// </summary>
		/// <param name="fillColor">Fill color for style.</param>
		/// <param name="lineColor">Line color for style.</param>
		/// <param name="width">Line width for style.</param>
		/// <param name="pattern">Line pattern for style.</param>
		public Chart3DContourStyle(Color fillColor, Color lineColor, float width, LinePatternEnum pattern)
		{
			// This constructor sets the line thickness explicitly, whereas the parameterless one
			// leaves it as the Chart3DLineStyle default.
			m_fillColor = fillColor;
			m_style.Color = lineColor;
			m_style.Thickness = width;
			m_style.Pattern = pattern;
		}
		
		/// <summary>
		/// Gets/sets fill color for current level style.
		/// </summary>
		[LocalizedDescription("Gets or set zone fill color"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		public System.Drawing.Color FillColor
		{
			get {  return m_fillColor; }
			set
			{
				// Setting an equal colour does nothing and raises no Changed event.
				if (!m_fillColor.Equals(value))
				{
					m_fillColor = value;
					// Cached GDI objects are recoloured in place rather than recreated, so holders
					// of FillBrush or LinePen see the new colour.
					if (m_brush != null) m_brush.Color = m_fillColor;
					if (m_pen != null) m_pen.Color = m_fillColor;
					NotifyChanges();
				}
			}
		}


		/// <summary>
		/// Gets or sets the line style used to draw countour lines.
		/// </summary>
		[LocalizedDescription("Gets or set line style for drawing contours"), RefreshProperties(RefreshProperties.Repaint)]
		public Chart3DLineStyle LineStyle
		{
			get { return m_style; }
			set
			{
				// Replacing the style object raises Changed, but changes made inside the current
				// LineStyle do not pass through here.
				m_style = value;
				NotifyChanges();
			}
		}

		private void NotifyChanges()
		{
			OnChanged(EventArgs.Empty);
		}
		
		internal bool IsDefaultLine 
		{
			get 
			{
				if (LineStyle.Thickness == 0 && LineStyle.Color.Equals(Color.Black) && LineStyle.Pattern == LinePatternEnum.Solid)
				{
					return true;
				} 
				else 
				{
					return false;
				}
			}
		}

		/// <summary>
		/// Returns a <see cref="String"/> that represents the current <see cref="T:System.Object"/>.
		/// </summary>
		/// <returns>A <see cref="String"/> that represents the current <see cref="T:System.Object"/>.</returns>
		public override string ToString()
		{
			return "Chart3DContourStyle";
		}

		internal SolidBrush FillBrush
		{
			get
			{
				if (m_brush == null)
				{
					m_brush = new SolidBrush(m_fillColor);
				}
				return m_brush;
			}
		}

		internal Pen LinePen
		{
			get
			{
				if (m_pen == null)
				{
					// The pen takes the fill colour, not the line style colour, and width 0 draws
					// one pixel wide.
					m_pen = new Pen(m_fillColor, 0);
				}
				return m_pen;
			}
		}

		/// <summary>
		/// Disposes associated resources if any.
		/// </summary>
		public void Dispose()
		{
			// Fields are cleared after disposal so the brush and pen getters create new objects on
			// next use.
			if (m_brush != null)
			{
				m_brush.Dispose();
				m_brush = null;
			}
			if (m_pen != null)
			{
				m_pen.Dispose();
				m_pen = null;
			}
		}

		object ICloneable.Clone()
		{
			// The clone gets its own line style and no cached brush, pen or Changed subscribers.
			return new Chart3DContourStyle(FillColor, LineStyle.Color, LineStyle.Thickness, LineStyle.Pattern);
		}
	}
}
