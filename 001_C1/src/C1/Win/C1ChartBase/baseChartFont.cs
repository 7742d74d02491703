using System.Drawing;
using System.Runtime;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// baseChartFont is a wrapper for the System.Drawing.Font class,
	/// its purpose is to be useful when changing font properties requires recreating
	/// new font object. 
	/// </summary>
	/// <remarks>
	/// C1Chart series, axes, etc. have the Font properties,
	/// they can use baseChartFont to enable quick font properies change in design time
	/// via Collection editors. 
	/// </remarks>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class baseChartFont
	{
		private Font _font;
		private FontFamily _fontFamily;
		private bool _bold;
		private bool _italic;
		private bool _underline;
		private bool _strikeout;
		private float _size;
		private GraphicsUnit _unit;

		/// <summary>
		/// Keeps newFont itself as the cached font, so reading Font returns that same instance
		/// until a property setter clears the cache.
		/// </summary>
		private void fromFont(Font newFont)
		{
			_bold = newFont.Bold;
			_italic = newFont.Italic;
			_underline = newFont.Underline;
			_strikeout = newFont.Strikeout;
			_size = newFont.Size;
			_unit = newFont.Unit;
			_fontFamily = newFont.FontFamily;
			_font = newFont;
		}

		private void setDefaults()
		{
			fromFont(Control.DefaultFont);
		}

		/// <summary>
		/// Default constructor.
		/// </summary>
		public baseChartFont()
		{
			setDefaults();
		}
		public baseChartFont(Font font)
		{
			fromFont(font);
		}

		/// <summary>
		/// Combines the stored flags into a single FontStyle. For example, Bold plus Underline
		/// gives Bold | Underline, and with no flags set the result is Regular.
		/// </summary>
		private void createFont()
		{
			FontStyle fontStyle = FontStyle.Regular;

			if(_bold)
				fontStyle |= FontStyle.Bold;
			if(_italic)
				fontStyle |= FontStyle.Italic;
			if(_underline)
				fontStyle |= FontStyle.Underline;
			if(_strikeout)
				fontStyle |= FontStyle.Strikeout;
			_font = new Font(_fontFamily, _size, fontStyle, _unit);
		}



		/// <summary>
		/// Gets underlying System.Drawing.Font object.
		/// </summary>
		public Font Font
		{
			get
			{
				// Property setters only null out the cache, and the font is rebuilt here on first
				// read. This way several changes in a row create just one new Font.
				if(_font == null)
					createFont();

				return _font;
			}
			set
			{
				fromFont(value);
			}
		}

		public string Name
		{
			get
			{
				return _fontFamily.Name;
			}
			set
			{
				// A new FontFamily is created only when the name actually changes, but the cached
				// font is always cleared.
				if(_fontFamily.Name != value)
					_fontFamily = new FontFamily(value);
				_font = null;
			}
		}
		public bool Bold
		{
			get
			{
				return _bold;
			}
			set
			{
				_bold = value;
				_font = null;
			}
		}
		public bool Italic
		{
			get
			{
				return _italic;
			}
			set
			{
				_italic = value;
				_font = null;
			}
		}
		public bool Underline
		{
			get
			{
				return _underline;
			}
			set
			{
				_underline = value;
				_font = null;
			}
		}
		public bool Strikeout
		{
			get
			{
				return _strikeout;
			}
			set
			{
				_strikeout = value;
				_font = null;
			}
		}
		public float Size
		{
			get
			{
				return _size;
			}
			set
			{
				_size = value;
				_font = null;
			}
		}
	}
}
