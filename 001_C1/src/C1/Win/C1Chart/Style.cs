using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents the style of a chart element: colours, font, alignment and border. A value that
	/// is not set is inherited from the parent element's style.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class Style
	{
		/// <summary>
		/// Every member reads or writes through this style, so the wrapper holds no state of its
		/// own.
		/// </summary>
		internal baseChartStyle m_chartStyle;
		private Border _border;

		internal Style(baseChartStyle style)
		{
			m_chartStyle = style;
		}

		internal static Style FromBaseStyle(baseChartStyle style)
		{
			if (style == null) return null;
			return new Style(style);
		}

		/// <summary>
		/// Gets the border of the element.
		/// </summary>
		[LocalizedDescription("Gets the border of the element.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Border Border
		{
			get
			{
				if (_border == null)
					_border = new Border(m_chartStyle.Border);
				return _border;
			}
		}

		/// <summary>
		/// Gets or sets the background colour.
		/// </summary>
		[LocalizedDescription("Gets or sets the background color.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color BackColor
		{
			get { return m_chartStyle.BackColor; }
			set { m_chartStyle.BackColor = value; }
		}

		/// <summary>
		/// Resets the BackColor property to its default value.
		/// </summary>
		public void ResetBackColor()
		{
			m_chartStyle.ResetBackColor();
		}

		/// <summary>
		/// Gets or sets the second background colour, used by gradient and hatch fillings.
		/// </summary>
		[LocalizedDescription("Gets or sets the second background color.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color BackColor2
		{
			get { return m_chartStyle.BackColor2; }
			set { m_chartStyle.BackColor2 = value; }
		}

		/// <summary>
		/// Gets or sets the foreground (text) colour.
		/// </summary>
		[LocalizedDescription("Gets or sets the foreground color.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color ForeColor
		{
			get { return m_chartStyle.ForeColor; }
			set { m_chartStyle.ForeColor = value; }
		}

		/// <summary>
		/// Resets the ForeColor property to its default value.
		/// </summary>
		public void ResetForeColor()
		{
			m_chartStyle.ResetForeColor();
		}

		/// <summary>
		/// Gets or sets the font of the text.
		/// </summary>
		[LocalizedDescription("Gets or sets the font.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Font Font
		{
			get { return m_chartStyle.Font; }
			set { m_chartStyle.Font = value; }
		}

		/// <summary>
		/// Resets the Font property to its default value.
		/// </summary>
		public void ResetFont()
		{
			m_chartStyle.ResetFont();
		}

		/// <summary>
		/// Gets or sets whether the background is filled.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the background is filled.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Opaque
		{
			get { return m_chartStyle.Opaque; }
			set { m_chartStyle.Opaque = value; }
		}

		/// <summary>
		/// Gets or sets the gradient filling of the background.
		/// </summary>
		[LocalizedDescription("Gets or sets the type of gradient background filling.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Editor(typeof(GradientStyleEditor), typeof(UITypeEditor))]
		public GradientStyleEnum GradientStyle
		{
			get { return (GradientStyleEnum)m_chartStyle.GradientStyle; }
			set { m_chartStyle.GradientStyle = (C1.Util.Styles.GradientStyleEnum)value; }
		}

		/// <summary>
		/// Gets or sets the hatch filling of the background.
		/// </summary>
		[LocalizedDescription("Gets or sets the type of hatch background filling.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Editor(typeof(HatchStyleEditor2), typeof(UITypeEditor))]
		public HatchStyleEnum HatchStyle
		{
			get { return (HatchStyleEnum)m_chartStyle.HatchStyle; }
			set { m_chartStyle.HatchStyle = (C1.Util.Styles.HatchStyleEnum)value; }
		}

		/// <summary>
		/// Gets or sets the horizontal alignment of the text.
		/// </summary>
		[LocalizedDescription("Gets or sets the horizontal alignment of the text.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public AlignHorzEnum HorizontalAlignment
		{
			get { return (AlignHorzEnum)m_chartStyle.AlignHorz; }
			set { m_chartStyle.AlignHorz = (C1.Util.Styles.AlignHorzEnum)value; }
		}

		/// <summary>
		/// Gets or sets the vertical alignment of the text.
		/// </summary>
		[LocalizedDescription("Gets or sets the vertical alignment of the text.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public AlignVertEnum VerticalAlignment
		{
			get { return (AlignVertEnum)m_chartStyle.AlignVert; }
			set { m_chartStyle.AlignVert = (C1.Util.Styles.AlignVertEnum)value; }
		}

		/// <summary>
		/// Resets the ImageAlignment property to its default value.
		/// </summary>
		public void ResetImageAlignment()
		{
			m_chartStyle.ResetImageAlignment();
		}

		/// <summary>
		/// Gets or sets the rotation of the text.
		/// </summary>
		[LocalizedDescription("Gets or sets the rotation of the text.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public RotationEnum Rotation
		{
			get { return (RotationEnum)m_chartStyle.Rotation; }
			set { m_chartStyle.Rotation = (C1.Util.Styles.RotationEnum)value; }
		}

		/// <summary>
		/// Gets or sets whether long text is wrapped.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the text is wrapped.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Autowrap
		{
			get { return m_chartStyle.Wrap; }
			set { m_chartStyle.Wrap = value; }
		}

		/// <summary>
		/// Gets or sets whether the text is written vertically.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the text is drawn vertically.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool VerticalText
		{
			get { return m_chartStyle.VerticalText; }
			set { m_chartStyle.VerticalText = value; }
		}
	}

	/// <summary>
	/// Represents the border of a chart element.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class Border
	{
		internal baseChartBorder m_border;
		private Rounding _rounding;

		internal Border(baseChartBorder border)
		{
			m_border = border;
		}

		/// <summary>
		/// Gets or sets the line style of the border.
		/// </summary>
		[LocalizedDescription("Gets or sets the border style")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public BorderStyleEnum BorderStyle
		{
			get { return (BorderStyleEnum)m_border.BorderStyle; }
			set { m_border.BorderStyle = (C1.Win.C1ChartBase.BorderStyleEnum)value; }
		}

		/// <summary>
		/// Gets or sets the colour of the border.
		/// </summary>
		[LocalizedDescription("Gets or sets the border color")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color Color
		{
			get { return m_border.Color; }
			set { m_border.Color = value; }
		}

		/// <summary>
		/// Gets or sets the width of the border.
		/// </summary>
		[LocalizedDescription("Gets or sets the border thickness")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public int Thickness
		{
			get { return m_border.Thickness; }
			set { m_border.Thickness = value; }
		}

		/// <summary>
		/// Gets the radii of the rounded corners.
		/// </summary>
		[LocalizedDescription("Gets the rounding of the border corners")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public Rounding Rounding
		{
			get
			{
				if (_rounding == null)
					_rounding = new Rounding(m_border);
				return _rounding;
			}
		}
	}

	/// <summary>
	/// Represents the radii of the rounded corners of a border.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class Rounding
	{
		internal baseChartBorder m_border;

		internal Rounding(baseChartBorder border)
		{
			m_border = border;
		}

		/// <summary>
		/// Gets or sets the radius of all four corners; it reads 0 when the corners differ.
		/// </summary>
		[LocalizedDescription("Gets or sets the radius of all corners")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public int All
		{
			get { return m_border.Radius; }
			set { m_border.Radius = value; }
		}
	}
}
