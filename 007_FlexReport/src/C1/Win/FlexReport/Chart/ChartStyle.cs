using System.ComponentModel;
using System.Drawing;
using C1.Win.Document.Serialization;
using C1.Win.Interop;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// The colors and font of a part of a chart field. A value that is not set takes the value of
	/// the base style (the chart field's default style for the titles, legend, area and labels).
	/// </summary>
	public class ChartStyle : ChartObject
	{
		private const string BackColorProp = "BackColor";
		private const string ForeColorProp = "ForeColor";
		private const string FontProp = "Font";

		private static readonly Color DefaultBackColor = C1Colors.Transparent;
		private static readonly Color DefaultForeColor = C1Colors.Black;

		private ChartStyle baseStyle;
		private Color? backColor;
		private Color? foreColor;
		private readonly FontHolder font = new FontHolder((FontHolder)null);

		/// <summary>
		/// Initializes a new instance of the <see cref="ChartStyle"/> class.
		/// </summary>
		public ChartStyle()
		{
			font.PropertyChanged += (s, e) => OnPropertyChanged(FontProp);
		}

		/// <summary>
		/// Sets the style the values that are not set here are taken from.
		/// </summary>
		internal void SetBaseStyle(ChartStyle style)
		{
			baseStyle = style;
			font.ParentFont = style == null ? null : style.font;
		}

		/// <summary>
		/// Gets or sets the background color.
		/// </summary>
		[C1Description("ChartStyle.BackColor", "The background color.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public Color BackColor
		{
			get { return backColor ?? (baseStyle != null ? baseStyle.BackColor : DefaultBackColor); }
			set
			{
				if (backColor.HasValue && C1Colors.AreColorsEqual(backColor.Value, value))
					return;
				backColor = value;
				OnPropertyChanged(BackColorProp);
			}
		}

		internal bool ShouldSerializeBackColor()
		{
			return backColor.HasValue;
		}

		internal void ResetBackColor()
		{
			backColor = null;
			OnPropertyChanged(BackColorProp);
		}

		/// <summary>
		/// Gets or sets the color of texts and lines.
		/// </summary>
		[C1Description("ChartStyle.ForeColor", "The color of texts and lines.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public Color ForeColor
		{
			get { return foreColor ?? (baseStyle != null ? baseStyle.ForeColor : DefaultForeColor); }
			set
			{
				if (foreColor.HasValue && C1Colors.AreColorsEqual(foreColor.Value, value))
					return;
				foreColor = value;
				OnPropertyChanged(ForeColorProp);
			}
		}

		internal bool ShouldSerializeForeColor()
		{
			return foreColor.HasValue;
		}

		internal void ResetForeColor()
		{
			foreColor = null;
			OnPropertyChanged(ForeColorProp);
		}

		/// <summary>
		/// Gets or sets the font of texts.
		/// </summary>
		[C1Description("ChartStyle.Font", "The font of texts.")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public FontHolder Font
		{
			get { return font; }
			set { font.Assign(value); }
		}

		private bool ShouldSerializeFont()
		{
			return font.ShouldSerialize();
		}

		/// <summary>
		/// Clears the values set here, so that all come from the base style.
		/// </summary>
		internal void Reset()
		{
			backColor = null;
			foreColor = null;
			font.Reset();
			OnPropertyChanged(null);
		}

		internal override bool IsDefault
		{
			get { return !backColor.HasValue && !foreColor.HasValue && !font.ShouldSerialize(); }
		}

		/// <summary>
		/// Copies the values set in another style; the base style stays.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			ChartStyle s = source as ChartStyle;
			if (s == null)
				return;
			backColor = s.backColor;
			foreColor = s.foreColor;
			font.InternalFont = s.font.InternalFont;
		}

		private static readonly ChartStylePropsTable propsTable = new ChartStylePropsTable();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		private class ChartStylePropsTable : C1PropsTable<ChartStyle>
		{
			public ChartStylePropsTable()
			{
				RegisterProp(BackColorProp, (w, o) => w.WriteNullableColor(BackColorProp, o.backColor), (r, o) => o.backColor = r.ReadNullableColor());
				RegisterProp(ForeColorProp, (w, o) => w.WriteNullableColor(ForeColorProp, o.foreColor), (r, o) => o.foreColor = r.ReadNullableColor());
				RegisterProp(FontProp, (w, o) => FontSerializer.Write(w, FontProp, o.font), (r, o) => FontSerializer.Read(r, o.font));
			}
		}
	}
}
