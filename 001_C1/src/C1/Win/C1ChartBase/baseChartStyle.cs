using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Util.Styles;

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// The style of a chart element. It is a named node of the chart's style sheet: what it does
	/// not set itself it takes from its parent style, up to the base style of the sheet. It
	/// measures and draws its element through the sheet.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class baseChartStyle
	{
		#region fields

		internal Style2 m_style;
		private baseChartBorder m_border;
		private Image m_image;
		// attributes recorded by setAsDefaultStyle; the Reset methods go back to them
		private Hashtable m_defaults;
		// the ForeColor attribute before the last ForeColor assignment, for RestoreForeColor
		private object m_savedForeColor;

		#endregion

		#region ctor

		internal baseChartStyle(Style2 style)
		{
			m_style = style;
			m_border = new baseChartBorder(this, true);
			m_style.GetContext().Changed += new StyleChangedEventHandler(OnSheetChanged);
		}

		/// <summary>
		/// Detaches the style from its sheet; it raises no more change events.
		/// </summary>
		internal void Release()
		{
			if (m_style != null)
				m_style.GetContext().Changed -= new StyleChangedEventHandler(OnSheetChanged);
		}

		#endregion

		#region change notification

		/// <summary>
		/// Raised when an attribute of this style, or of a style it inherits from, changes.
		/// </summary>
		internal event ChartStyleChangedHandler StyleChanged;

		private void OnSheetChanged(object sender, MessageEventArgs e)
		{
			// A change of the style itself, of one of its ancestors or of the whole sheet (no
			// source) changes what this style resolves to.
			Style2 source = e.Source;
			bool affected = source == null;
			for (Style2 s = m_style; s != null && !affected; s = s.GetParent())
				affected = s == source;
			if (!affected && source == m_style.GetContext().GetBaseStyle())
				affected = true;
			if (affected && StyleChanged != null)
				StyleChanged(this, new StyleChangeEventArgs(this, e));
		}

		#endregion

		#region style sheet

		/// <summary>
		/// The style node in the sheet.
		/// </summary>
		internal Style2 GetChartStyle()
		{
			return m_style;
		}

		internal string GetName()
		{
			return m_style.GetName();
		}

		internal StyleRenderer Renderer
		{
			get { return m_style.GetContext(); }
		}

		/// <summary>
		/// The base style of the sheet.
		/// </summary>
		internal Style2 BaseStyle
		{
			get { return Renderer.GetBaseStyle(); }
		}

		/// <summary>
		/// A new style of the same sheet that inherits from this one. A null name gets a generated
		/// one.
		/// </summary>
		internal baseChartStyle GetDefaultStyle(string name)
		{
			if (name != null && Renderer.HasStyle(name))
				return new baseChartStyle(Renderer.GetStyle(name));
			return new baseChartStyle(Renderer.CreateStyle(name, m_style));
		}

		/// <summary>
		/// The style of the same sheet with the given name; an empty or unknown name gives a new
		/// style inheriting from this one.
		/// </summary>
		internal baseChartStyle GetStyleByName(string name)
		{
			if (name != null && name.Length > 0 && Renderer.HasStyle(name))
				return new baseChartStyle(Renderer.GetStyle(name));
			return GetDefaultStyle(null);
		}

		/// <summary>
		/// Makes the style inherit from another style of the sheet.
		/// </summary>
		internal void SetParent(Style2 parent)
		{
			if (parent != null && parent != m_style)
				m_style.SetParent(parent);
		}

		/// <summary>
		/// Replaces the attributes set on this style by those set on another style.
		/// </summary>
		internal void CopyFrom(Style2 source)
		{
			if (source == null || source == m_style)
				return;
			m_style.ClearAttributesQuietly();
			source.CopyAttributesTo(m_style);
			m_style.NotifyChanged("copy", null, null);
		}

		/// <summary>
		/// Whether the border object belongs to this style; an inherited border must be copied
		/// before it is changed.
		/// </summary>
		internal bool OwnsBorder()
		{
			return m_style.HasAttribute(StyleAttributesEnum.Border);
		}

		/// <summary>
		/// The attributes set on this style as text, as the named styles of a saved chart hold
		/// them.
		/// </summary>
		internal string XmlEncode()
		{
			return new C1.Win.C1Chart.NamedStyle(m_style.GetName(), m_style).StyleData;
		}

		/// <summary>
		/// Sets the attributes written by <see cref="XmlEncode"/>.
		/// </summary>
		internal void SetData(string data)
		{
			m_style.ClearAttributesQuietly();
			if (data != null && data.Length > 0)
				new C1.Win.C1Chart.NamedStyle(m_style.GetName(), null).populateStyle(data, m_style);
			m_style.NotifyChanged("data", null, null);
		}

		#endregion

		#region defaults

		/// <summary>
		/// Records the attributes set now as the defaults of the style.
		/// </summary>
		internal void setAsDefaultStyle()
		{
			m_defaults = (Hashtable)m_style.Attributes.Clone();
		}

		internal void setAsDefaultStyle(bool value)
		{
			if (value)
				setAsDefaultStyle();
			else
				m_defaults = null;
		}

		private Hashtable Defaults
		{
			get { return m_defaults != null ? m_defaults : new Hashtable(); }
		}

		/// <summary>
		/// Whether the style holds settings of its own beyond its defaults.
		/// </summary>
		internal bool _IsPropertyBag()
		{
			Hashtable defaults = Defaults;
			if (m_style.Attributes.Count != defaults.Count)
				return true;
			foreach (DictionaryEntry de in m_style.Attributes)
			{
				if (!defaults.ContainsKey(de.Key) || !AttributeEquals(defaults[de.Key], de.Value))
					return true;
			}
			return false;
		}

		internal void _ResetDefaultStyle()
		{
			m_style.ClearAttributesQuietly();
			foreach (DictionaryEntry de in Defaults)
				m_style.Attributes[de.Key] = de.Value;
			m_style.NotifyChanged("reset", null, null);
		}

		private static bool AttributeEquals(object a, object b)
		{
			if (a is SolidBrush && b is SolidBrush)
				return ((SolidBrush)a).Color == ((SolidBrush)b).Color;
			return object.Equals(a, b);
		}

		private bool ShouldSerialize(StyleAttributesEnum attribute)
		{
			string key = attribute.ToString();
			if (!m_style.HasAttribute(key))
				return false;
			Hashtable defaults = Defaults;
			return !defaults.ContainsKey(key) || !AttributeEquals(defaults[key], m_style.Attributes[key]);
		}

		private void Reset(StyleAttributesEnum attribute)
		{
			string key = attribute.ToString();
			Hashtable defaults = Defaults;
			if (defaults.ContainsKey(key))
				m_style.SetAttribute(key, defaults[key]);
			else if (m_style.HasAttribute(key))
				m_style.RemoveAttribute(key);
		}

		internal bool ShouldSerializeBackColor() { return ShouldSerialize(StyleAttributesEnum.BackColor); }
		internal void ResetBackColor() { Reset(StyleAttributesEnum.BackColor); }
		internal bool ShouldSerializeForeColor() { return ShouldSerialize(StyleAttributesEnum.ForeColor); }
		internal void ResetForeColor() { Reset(StyleAttributesEnum.ForeColor); }
		internal bool ShouldSerializeOpaque() { return ShouldSerialize(StyleAttributesEnum.Opaque); }
		internal void ResetOpaque() { Reset(StyleAttributesEnum.Opaque); }
		internal void ResetFont() { Reset(StyleAttributesEnum.Font); }
		internal void ResetImageAlignment() { Reset(StyleAttributesEnum.AlignImage); }

		#endregion

		#region attributes

		private object Get(StyleAttributesEnum attribute)
		{
			return m_style.GetAttribute(attribute);
		}

		private void Set(StyleAttributesEnum attribute, object value)
		{
			m_style.SetAttribute(attribute, value);
		}

		private static Color BrushColor(object brush)
		{
			SolidBrush sb = brush as SolidBrush;
			return sb != null ? sb.Color : Color.Empty;
		}

		internal Color ForeColor
		{
			get { return BrushColor(Get(StyleAttributesEnum.ForeColor)); }
			set
			{
				m_savedForeColor = m_style.Attributes[StyleAttributesEnum.ForeColor.ToString()];
				Set(StyleAttributesEnum.ForeColor, new SolidBrush(value));
			}
		}

		/// <summary>
		/// Puts back the fore colour that was set before the last ForeColor assignment.
		/// </summary>
		internal void RestoreForeColor()
		{
			string key = StyleAttributesEnum.ForeColor.ToString();
			if (m_savedForeColor != null)
				m_style.Attributes[key] = m_savedForeColor;
			else
				m_style.Attributes.Remove(key);
			m_savedForeColor = null;
		}

		internal Color BackColor
		{
			get { return BrushColor(Get(StyleAttributesEnum.BackColor)); }
			set { Set(StyleAttributesEnum.BackColor, new SolidBrush(value)); }
		}

		internal Color BackColor2
		{
			get { return (Color)Get(StyleAttributesEnum.BackColor2); }
			set { Set(StyleAttributesEnum.BackColor2, value); }
		}

		internal bool Opaque
		{
			get { return (bool)Get(StyleAttributesEnum.Opaque); }
			set { Set(StyleAttributesEnum.Opaque, value); }
		}

		internal Font Font
		{
			get { return (Font)Get(StyleAttributesEnum.Font); }
			set { if (value != null) Set(StyleAttributesEnum.Font, value); }
		}

		internal GradientStyleEnum GradientStyle
		{
			get { return (GradientStyleEnum)Get(StyleAttributesEnum.GradientStyle); }
			set { Set(StyleAttributesEnum.GradientStyle, value); }
		}

		internal HatchStyleEnum HatchStyle
		{
			get { return (HatchStyleEnum)Get(StyleAttributesEnum.HatchStyle); }
			set { Set(StyleAttributesEnum.HatchStyle, value); }
		}

		internal RotationEnum Rotation
		{
			get { return (RotationEnum)Get(StyleAttributesEnum.Rotation); }
			set { Set(StyleAttributesEnum.Rotation, value); }
		}

		internal AlignHorzEnum AlignHorz
		{
			get { return (AlignHorzEnum)Get(StyleAttributesEnum.AlignHorz); }
			set { Set(StyleAttributesEnum.AlignHorz, value); }
		}

		internal AlignVertEnum AlignVert
		{
			get { return (AlignVertEnum)Get(StyleAttributesEnum.AlignVert); }
			set { Set(StyleAttributesEnum.AlignVert, value); }
		}

		internal bool VerticalText
		{
			get { return (bool)Get(StyleAttributesEnum.VerticalText); }
			set { Set(StyleAttributesEnum.VerticalText, value); }
		}

		internal bool Wrap
		{
			get { return (bool)Get(StyleAttributesEnum.Wrap); }
			set { Set(StyleAttributesEnum.Wrap, value); }
		}

		/// <summary>
		/// The horizontal alignment for the given text; AutoCenter and General resolve to near
		/// for text and far for numbers.
		/// </summary>
		internal AlignHorzEnum GetHorizontalAlignment(string text)
		{
			return m_style.GetHorizontalAlignment(text);
		}

		/// <summary>
		/// The image drawn with the element's text. It belongs to the element, not to the sheet.
		/// </summary>
		internal Image Image
		{
			get { return m_image; }
			set
			{
				if (m_image != value)
				{
					m_image = value;
					m_style.NotifyChanged("Image", null, value);
				}
			}
		}

		internal baseChartBorder Border
		{
			get { return m_border; }
		}

		#endregion

		#region measuring and drawing

		/// <summary>
		/// The content area: the bounds less the margins, the border and the padding.
		/// </summary>
		internal Rectangle GetInnermostRect(Rectangle bounds)
		{
			return Renderer.GetContentRectangle(m_style, bounds);
		}

		/// <summary>
		/// The size of the text and image without margins, border and padding, within the given
		/// size.
		/// </summary>
		internal Size GetContentSize(Graphics g, Size size, string text, Image image)
		{
			SizeF sz = Renderer.MeasureContent(m_style, g, new SizeF(size.Width, size.Height), text, image);
			return new Size((int)Math.Ceiling(sz.Width), (int)Math.Ceiling(sz.Height));
		}

		/// <summary>
		/// The size of the text and image with margins, border and padding, within the given size.
		/// </summary>
		internal Size GetSize(Graphics g, Size size, string text, Image image)
		{
			SizeF sz = Renderer.MeasureSizeWithBorder(m_style, g, new SizeF(size.Width, size.Height), text, image);
			return new Size((int)Math.Ceiling(sz.Width), (int)Math.Ceiling(sz.Height));
		}

		internal int GetContentHeight(Graphics g, int width, string text, Image image)
		{
			return Renderer.MeasureHeight(m_style, g, width, text, image);
		}

		internal int GetContentWidth(Graphics g, int height, string text, Image image)
		{
			return Renderer.MeasureWidth(m_style, g, height, text, image);
		}

		/// <summary>
		/// Draws the background, the border and the content.
		/// </summary>
		internal void Draw(Graphics g, Rectangle bounds, string text, Image image)
		{
			Renderer.PaintCell(m_style, g, bounds, text, image);
		}

		/// <summary>
		/// Draws the background, the border and the content, turned by angle degrees about the
		/// centre of bounds.
		/// </summary>
		internal void Draw(Graphics g, Rectangle bounds, string text, Image image, double angle)
		{
			Draw(g, bounds, text, image, angle, new PointF(bounds.X + bounds.Width / 2f, bounds.Y + bounds.Height / 2f));
		}

		/// <summary>
		/// Draws the background, the border and the content, turned by angle degrees about
		/// center.
		/// </summary>
		internal void Draw(Graphics g, Rectangle bounds, string text, Image image, double angle, PointF center)
		{
			Renderer.PaintCell(m_style, g, bounds, text, image, angle, center);
		}

		/// <summary>
		/// Draws the text and image only.
		/// </summary>
		internal void DrawContent(Graphics g, Rectangle bounds, string text, Image image)
		{
			Renderer.DrawContent(m_style, g, bounds, text, image);
		}

		#endregion
	}
}
