namespace C1.Win.FlexReport {
	using System;
	using System.ComponentModel;
	using System.Collections.Generic;
	using System.ComponentModel.Design;
	using C1.Win.Interop;

	using C1.Win.Document.Util;
	using C1.Win.Document;
	using C1.Win.Document.Serialization;
	using DocUtils = C1.Win.Document.Utils;

	/// <summary>
	/// A check box field displays a specific or indeterminate state.
	/// </summary>
	public class CheckBoxField : TextFieldBase {
		/// <summary>
		/// Used both as the constructor default and as the DefaultValue attribute, so the two stay
		/// in step.
		/// </summary>
		private const bool c_defThreeState = false;
		private const PictureAlignEnum c_defCheckAlign = PictureAlignEnum.LeftMiddle;
		[ EditorBrowsable( EditorBrowsableState.Never )]
		public const double c_Spacing = 36;
		private const string c_CheckBoxChecked = "\uF0FE";
		private const string c_CrossBoxChecked = "\uF0FD";
		private const string c_BoxUnchecked = "\uF0A8";
		private const string c_RadioChecked = "\uF0A4";
		private const string c_RadioUnchecked = "\uF0A1";
		[EditorBrowsable(EditorBrowsableState.Never)]
		public const int CHECKSTATE_INDETERMINATE = -1;
		internal const int Unchecked = 0;
		internal const int Checked = 1;

		/// <summary>
		/// Represents a harcoded image resource.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public class ResImage {
			/// <summary>
			/// Gets the image size.
			/// </summary>
			public Size Size { get; set; }
			/// <summary>
			/// Gets the name of the image.
			/// </summary>
			public string ImageName { get; set; }
			/// <summary>
			/// Gets the resource image itself.
			/// </summary>
			public C1Image Image { get; set; }
		}

		#region PropsTable

		// Serialization table
		private class PropertyTable : TextFieldProps<CheckBoxField> {
			// properties
			const string PROP_VALUE = "Value";
			const string PROP_THREESTATE = "ThreeState";
			const string PROP_TEXT = "Text";
			const string PROP_CHECKMARK = "CheckMark";
			const string PROP_CHECKALIGN = "CheckAlign";
			//Constructor
			public PropertyTable()
			{
				// Value property
				RegisterProp(PROP_VALUE, delegate(C1WriterBase w, CheckBoxField o)
				{
					// Value and Text are written only when they differ from their defaults (null
					// and empty, as seen in ShouldSerializeValue and ShouldSerializeText).
					if (o.ShouldSerializeValue())
						w.WriteObject(PROP_VALUE, o._Value, false, false);
				}, delegate(C1ReaderBase r, CheckBoxField o)
				{
					r.ReadObject(o._Value, null);
				});
				// Text property
				RegisterProp(PROP_TEXT, delegate(C1WriterBase w, CheckBoxField o)
				{
					if (o.ShouldSerializeText())
						w.WriteObject(PROP_TEXT, o._Text, false, false);
				}, delegate(C1ReaderBase r, CheckBoxField o)
				{
					r.ReadObject(o._Text, null);
				});
				// ThreeState property
				RegisterProp(PROP_THREESTATE, delegate(C1WriterBase w, CheckBoxField o)
				{
					// This is always written, with false as the default passed to the writer. The
					// CheckAlign enum works the same way with its own default.
					w.WriteBool(PROP_THREESTATE, o._ThreeState, false);
				}, delegate(C1ReaderBase r, CheckBoxField o)
				{
					o._ThreeState = r.ReadBool();
				});
				// CheckMark property
				RegisterProp(PROP_CHECKMARK, delegate(C1WriterBase w, CheckBoxField o)
				{
					if (o._CheckMark.ShouldSerialize())
						w.WriteObject(PROP_CHECKMARK, o._CheckMark, false, false);
				}, delegate(C1ReaderBase r, CheckBoxField o)
				{
					r.ReadObject(o._CheckMark, null);
				});
				// CheckAlign property
				RegisterProp(PROP_CHECKALIGN, delegate(C1WriterBase w, CheckBoxField o)
				{
					w.WriteEnum<PictureAlignEnum>(PROP_CHECKALIGN, o._CheckAlign, c_defCheckAlign);
				}, delegate(C1ReaderBase r, CheckBoxField o)
				{
					o._CheckAlign = r.ReadEnum<PictureAlignEnum>();
				});
			}
		}
		#endregion

		#region Style overrides

		// Style of the text part
		private class TextStyleOverride : StyleApplier {
			public FieldAlignEnum Align;
			public float TextAngle;
			public double LineSpacing;
			public bool WordWrap;
			public WritingMode WritingMode;
			public TextFitMode TextFitMode;
			public System.Drawing.Color ForeColor;
			public byte[] FontData;
			public System.Drawing.Font TextFont;

			public override void SetAttributesInto(C1.Win.Document.Style style) {
				AlignHorzEnum horz;
				AlignVertEnum vert;
				Utils.FieldAlignEnumToDocAlign(Align, null, out horz, out vert);
				style.TextAlignHorz = horz;
				style.TextAlignVert = vert;
				style.TextAngle = TextAngle;
				style.LineSpacing = (float)LineSpacing;
				style.WordWrap = WordWrap;
				style.WritingMode = WritingMode;
				style.TextFitMode = TextFitMode;
				style.ForeColor = ForeColor;
				SetMainAttributesInto(TextFont, style, FontData);
			}

			public override bool Equals(object obj) {
				var other = obj as TextStyleOverride;
				if (other == null)
					return false;
				// Compares every applied member except FontData, with TextFont compared by value.
				// TextFont must not be null here or in GetHashCode.
				return base.Equals(obj) && Align == other.Align && TextAngle == other.TextAngle && LineSpacing == other.LineSpacing
					&& WordWrap == other.WordWrap && WritingMode == other.WritingMode && TextFitMode == other.TextFitMode
					&& C1Colors.AreColorsEqual(ForeColor, other.ForeColor) && TextFont.Equals(other.TextFont);
			}

			public override int GetHashCode() {
				return (int)Align ^ (int)TextAngle ^ (int)LineSpacing ^ (WordWrap ? 1 : 0) ^ (int)WritingMode ^ (int)TextFitMode
					^ ForeColor.ToArgb() ^ TextFont.GetHashCode();
			}
		}

		// Style of the check mark drawn as a symbol
		private class SymbolStyleOverride : StyleApplier {
			public PictureAlignEnum CheckAlign;
			public System.Drawing.Color ForeColor;
			public byte[] FontData;
			public System.Drawing.Font TextFont;

			public override void SetAttributesInto(C1.Win.Document.Style style) {
				// Any alignment not listed below falls back to left and top.
				AlignHorzEnum horz = AlignHorzEnum.Left;
				AlignVertEnum vert = AlignVertEnum.Top;
				switch (CheckAlign) {
					case PictureAlignEnum.CenterBottom:
						horz = AlignHorzEnum.Center;
						vert = AlignVertEnum.Bottom;
						break;
					case PictureAlignEnum.CenterMiddle:
						horz = AlignHorzEnum.Center;
						vert = AlignVertEnum.Center;
						break;
					case PictureAlignEnum.CenterTop:
						horz = AlignHorzEnum.Center;
						vert = AlignVertEnum.Top;
						break;
					case PictureAlignEnum.LeftBottom:
						horz = AlignHorzEnum.Left;
						vert = AlignVertEnum.Bottom;
						break;
					case PictureAlignEnum.LeftMiddle:
						horz = AlignHorzEnum.Left;
						vert = AlignVertEnum.Center;
						break;
					case PictureAlignEnum.LeftTop:
						horz = AlignHorzEnum.Left;
						vert = AlignVertEnum.Top;
						break;
					case PictureAlignEnum.RightBottom:
						horz = AlignHorzEnum.Right;
						vert = AlignVertEnum.Bottom;
						break;
					case PictureAlignEnum.RightMiddle:
						horz = AlignHorzEnum.Right;
						vert = AlignVertEnum.Center;
						break;
					case PictureAlignEnum.RightTop:
						horz = AlignHorzEnum.Right;
						vert = AlignVertEnum.Top;
						break;
				}
				style.TextAlignHorz = horz;
				style.TextAlignVert = vert;
				style.ForeColor = ForeColor;
				SetMainAttributesInto(TextFont, style, FontData);
			}

			public override bool Equals(object obj) {
				var other = obj as SymbolStyleOverride;
				if (other == null)
					return false;
				// FontData is not compared, so overrides differing only in font bytes count as
				// equal.
				return base.Equals(obj) && CheckAlign == other.CheckAlign
					&& C1Colors.AreColorsEqual(ForeColor, other.ForeColor) && TextFont.Equals(other.TextFont);
			}

			public override int GetHashCode() {
				return (int)CheckAlign ^ ForeColor.ToArgb() ^ TextFont.GetHashCode();
			}
		}

		// Style of the check mark drawn as an image
		private class ImageStyleOverride : StyleApplier {
			public PictureAlignEnum CheckAlign;

			public override void SetAttributesInto(C1.Win.Document.Style style) {
				// The image is clipped, never scaled, so the measured size must match the drawn
				// size.
				ImageAlign align = Utils.PicturePropsToImageAlign(PictureScaleEnum.Clip, CheckAlign);
				style.ImageAlign = align;
			}

			public override bool Equals(object obj) {
				var other = obj as ImageStyleOverride;
				if (other == null)
					return false;
				return base.Equals(obj) && CheckAlign == other.CheckAlign;
			}

			public override int GetHashCode() {
				return (int)CheckAlign;
			}
		}

		#endregion

		#region Fields (6)

		private static readonly PropertyTable _Props = new PropertyTable(); // props
		/// <summary>
		/// The built-in images are loaded once per process and shared by all instances.
		/// </summary>
		private static ResImage _ChImage = CreateChImage("CheckBoxChecked.png");
		private static ResImage _UnchImage = CreateChImage("CheckBoxUnchecked.png");
		private static ResImage _IndetImage = CreateChImage("CheckBoxIndeterminate.png");
		private ScriptObjectValue _Value; // the checkbox value
		private bool _ThreeState;
		private ScriptStringValue _Text; // the text of the checkbox
		private CheckMark _CheckMark; // the check mark
		private PictureAlignEnum _CheckAlign; // the check mark alignment
		private StyleBinder _CheckMarkStyle; // the check mark renderring style props
		private StyleBinder _Style; // the text renderring style props
		private ResImage _CheckedImage; // image cache
		private ResImage _UncheckedImage;
		private ResImage _IndeterminateImage;

		#endregion Fields

		#region Constructors (2)

		/// <summary>
		/// Initializes a new instance of the <see cref="CheckBoxField"/>.
		/// </summary>
		public CheckBoxField() {
			_Value = new ScriptObjectValue() { Host = this };
			_ThreeState = c_defThreeState;
			_Text = new ScriptStringValue() { Host = this };
			_CheckMark = new CheckMark(this);
			_CheckAlign = c_defCheckAlign;
		}

		#endregion Constructors

		#region Properties (8)

		/// <summary>
		/// Text or expression yielding the checked value of the checkbox.
		/// </summary>
		[C1Category("Data")]
		[C1Description("CheckBoxField.Value", "Text or expression yielding the checked value of the checkbox.")]
		public ScriptObjectValue Value {
			get { return _Value; }
			set {
				if (_Value.TryAssign(value))
					OnPropertyChanged();
			}
		}

		/// <summary>
		/// Text or expression yielding the text shown in the field.
		/// </summary>
		[DefaultValue(null)]
		[C1Category("Data")]
		[C1Description("CheckBoxField.Text", "Text or expression yielding the text shown in the field.")]
		public ScriptStringValue Text {
			get { return _Text; }
			set {
				if (_Text.TryAssign(value))
					OnPropertyChanged();
			}
		}

		/// <summary>
		/// Indicates whether the checkbox will allow three check states rather than two.
		/// </summary>
		[DefaultValue(c_defThreeState)]
		[C1Category("Behavior")]
		[C1Description("CheckBoxField.ThreeState", "Indicates whether the checkbox will allow three check states rather than two.")]
		public bool ThreeState {
			get { return _ThreeState; }
			set {
				if (_ThreeState == value)
					return;
				_ThreeState = value;
				OnPropertyChanged();
			}
		}

		/// <summary>
		/// Determines the look of the check mark.
		/// </summary>
		[C1Category("Appearance")]
		[C1Description("CheckBoxField.CheckMark", "Determines the look of the check mark.")]
		public CheckMark CheckMark {
			get { return _CheckMark; }
		}

		/// <summary>
		/// The horizntal and vertical alignment of the check mark within the field area.
		/// </summary>
		[DefaultValue(c_defCheckAlign)]
		[C1Category("Appearance")]
		[C1Description("CheckBoxField.CheckAlign", "The horizntal and vertical alignment of the check mark within the field area.")]
		public PictureAlignEnum CheckAlign {
			get { return _CheckAlign; }
			set {
				if (_CheckAlign == value)
					return;
				_CheckAlign = value;
				// Alignment is baked into the registered styles and sizes, so the layout has to be
				// invalidated as well as notified.
				InvalidateLayout();
				OnPropertyChanged();
			}
		}

		private bool ShouldSerializeValue() {
			return _Value.ShouldSerialize(null);
		}
		private void ResetValue()
		{
			_Value.Reset();
		}
		private bool ShouldSerializeText() {
			return _Text.ShouldSerialize(string.Empty);
		}
		public void ResetText() {
			_Text.Reset();
		}
		private bool ShouldSerializeCheckMark() {
			return _CheckMark.ShouldSerialize();
		}
		public void ResetCheckMark() {
			_CheckMark.Reset();
		}

		/// <summary>
		/// Any value that converts to a number gives Checked when non-zero and Unchecked when zero.
		/// A value that does not convert, including null or empty, gives Indeterminate only when
		/// ThreeState is on, otherwise Unchecked.
		/// </summary>
		internal int CheckState {
			get {
				int res = Unchecked;
				double d;
				if (ParentReport.ScopeStack.TryToDbl(Value.Value, false, out d))
					res = (d != 0) ? Checked : Unchecked;
				else
					res = _ThreeState ? CHECKSTATE_INDETERMINATE : Unchecked;
				return res;
			}
		}

		#endregion Properties

		#region Methods (24)

		// Public Methods (5)

		/// <summary>
		/// Gets the name of the symbol used to draw a check mark with regard to its style and check state.
		/// </summary>
		/// <param name="checkState">Specifies the check state symbol is being retrieved for.</param>
		/// <returns>Returns the name of the symbol.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string GetCheckMarkSymbol(int checkState) {
			string res = string.Empty;
			switch (_CheckMark.Style) {
				case CheckMarkStyle.CheckBox:
					// The built-in symbol styles have no indeterminate glyph, so Indeterminate
					// falls through to the unchecked glyph.
					res = (checkState == Checked) ? c_CheckBoxChecked : c_BoxUnchecked;
					break;
				case CheckMarkStyle.CrossBox:
					res = (checkState == Checked) ? c_CrossBoxChecked : c_BoxUnchecked;
					break;
				case CheckMarkStyle.RadioButton:
					res = (checkState == Checked) ? c_RadioChecked : c_RadioUnchecked;
					break;
				case CheckMarkStyle.CustomSymbol:
					// For a custom symbol, a '\0' character means the symbol is not set, and the
					// result stays empty.
					char symb = '\0';
					if (checkState == CHECKSTATE_INDETERMINATE)
						symb = _CheckMark.IndeterminateSymbol;
					else if (checkState == Unchecked)
						symb = _CheckMark.UncheckedSymbol;
					else if (checkState == Checked)
						symb = _CheckMark.CheckedSymbol;
					if (symb != '\0')
						res = symb.ToString();
					break;
			}
			return res;
		}
		/// <summary>
		/// Gets the check mark size.
		/// </summary>
		/// <param name="measurementContext">Measurement context.</param>
		/// <param name="checkState">The check state of the check mark.</param>
		/// <param name="width">The width of the check mark or null if not fixed/known.</param>
		/// <param name="height">The height of the check mark or null if not fixed/known.</param>
		/// <param name="dictionary">The dictionary instance the report image is being looked up in.</param>
		/// <param name="size">A <see cref="C1.Win.Interop.Size"/> representing the size of the check mark.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void GetCheckMarkSize(
				IC1TextMeasurementContext measurementContext,
				int checkState,
				double? width,
				double? height,
				Document.Dictionary dictionary,
				ref Size size) {
			// Styles not listed below leave the size at zero.
			size = DocUtils.ZeroSize;
			switch (_CheckMark.Style) {
				case CheckMarkStyle.CheckBox:
				case CheckMarkStyle.CrossBox:
				case CheckMarkStyle.RadioButton:
				case CheckMarkStyle.CustomSymbol:
					GetCheckMarkSymbolSize(measurementContext, checkState, width, height, ref size);
					break;
				case CheckMarkStyle.Standard:
				case CheckMarkStyle.CustomImage:
					GetCheckMarkImageSize(checkState, width, height, dictionary, ref size);
					break;
			}
		}

		/// <summary>
		/// Gets an image inside the specified <see cref="Document.Dictionary"/> by check state.
		/// </summary>
		/// <param name="checkState">Specifies the check state image is being retrieved for.</param>
		/// <param name="dictionary">The dictionary instance the report image is being looked up in.</param>
		/// <returns>Returns a <see cref="ResImage"/> object representing the image.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public ResImage GetCheckMarkImage(int checkState, Document.Dictionary dictionary) {
			switch (checkState) {
				case Checked:
					return GetCheckMarkImage(_ChImage, _CheckMark.CheckedImage as PictureHolder, dictionary, ref _CheckedImage);
				case Unchecked:
					return GetCheckMarkImage(_UnchImage, _CheckMark.UncheckedImage as PictureHolder, dictionary, ref _UncheckedImage);
				case CHECKSTATE_INDETERMINATE:
					return GetCheckMarkImage(_IndetImage, _CheckMark.IndeterminateImage as PictureHolder, dictionary, ref _IndeterminateImage);
			}
			// Any state other than the three known constants has no image.
			return null;
		}

		// Internal Methods (22)

		/// <summary>
		/// Creates an empty check box field (used when copying).
		/// </summary>
		protected internal override ReportObject CreateSame() {
			return new CheckBoxField();
		}

		internal override IC1PropsTable GetPropsTable() {
			return _Props;
		}

		/// <summary>
		/// Measures the whole field for auto-sizing. Side alignments add the widths plus c_Spacing
		/// and take the larger height. For example, a 200 twip mark beside 1000 twip text gives a
		/// width of 1236. Top and bottom alignments add the heights instead, and CenterMiddle
		/// overlaps the two. A fixed width or height passed in always wins over the measured value.
		/// </summary>
		private void MeasureAuto(double? width, double? height, out double w, out double h) {
			Size textSize = DocUtils.ZeroSize;
			Size chmarkSize = DocUtils.ZeroSize;
			IC1TextMeasurementContext ctx = ParentReport.TextMeasurement;
			// The size is measured for the current check state, so a custom image or symbol that
			// differs by state can change the field size.
			GetCheckMarkSize(ctx, CheckState, width, height, ParentReport.InternalDocument.Dictionary, ref chmarkSize);
			MeasureText(ctx, width, height,
				ref textSize, this.TextAngle, LineSpacing);
			Size fsize = DocUtils.ZeroSize;
			switch (_CheckAlign) {
				case PictureAlignEnum.LeftTop:
				case PictureAlignEnum.RightTop:
				case PictureAlignEnum.LeftBottom:
				case PictureAlignEnum.RightBottom:
				case PictureAlignEnum.LeftMiddle:
				case PictureAlignEnum.RightMiddle:
					fsize.Width = chmarkSize.Width + textSize.Width + c_Spacing;
					fsize.Height = Math.Max(chmarkSize.Height, textSize.Height);
					break;
				case PictureAlignEnum.CenterTop:
				case PictureAlignEnum.CenterBottom:
					fsize.Width = Math.Max(chmarkSize.Width, textSize.Width);
					fsize.Height = chmarkSize.Height + textSize.Height + c_Spacing;
					break;
				case PictureAlignEnum.CenterMiddle:
					fsize.Width = Math.Max(chmarkSize.Width, textSize.Width);
					fsize.Height = Math.Max(chmarkSize.Height, textSize.Height);
					break;
			}
			w = width.HasValue ? width.Value : fsize.Width;
			h = height.HasValue ? height.Value : fsize.Height;
		}

		/// <summary>
		/// Measures text in twips through the pixel-based layout. A fixed width or height is copied
		/// straight to the result and only limits wrapping. lineSpacing is a percentage, so 100
		/// means single spacing.
		/// </summary>
		private void MeasureText(IC1TextMeasurementContext measurementContext, string text, FontHolder font, double? width, double? height,
				ref Size textSize, float textAngle, double lineSpacing) {
			var layout = measurementContext.TextLayout;
			layout.Clear();
			layout.MaxWidth = width.HasValue ? measurementContext.ToPixelsX(width.Value, UnitTypeEnum.Twip) : null;
			layout.MaxHeight = height.HasValue ? measurementContext.ToPixelsY(height.Value, UnitTypeEnum.Twip) : null;
			layout.GdiCompatible = false;
			layout.WordWrap = WordWrap;
			layout.RightToLeft = ActualRightToLeft;
			layout.NewParagraph = true;

			layout.JustifyLastLine = false;
			layout.LinesAlign = AlignVertEnum.Top;
			layout.LineSpacing = lineSpacing / 100.0;
			layout.TextAlign = AlignHorzEnum.Left;
			layout.TextAngle = textAngle;
			layout.TextIndent = 0;
			layout.WritingMode = WritingMode;
			layout.AddText(text, GetTextFormat(font));
			layout.MeasureAutoSize();
			textSize.Width = width.HasValue ? width.Value : measurementContext.FromPixelsX(layout.Width, UnitTypeEnum.Twip);
			textSize.Height = height.HasValue ? height.Value : measurementContext.FromPixelsY(layout.Height, UnitTypeEnum.Twip);
		}

		private void MeasureText(IC1TextMeasurementContext measurementContext, double? width, double? height, ref Size size, float textAngle, double lineSpacing) {
			MeasureText(measurementContext, Text.Value, this.Font, width, height, ref size, textAngle, lineSpacing);
		}

		private void GetCheckMarkSymbolSize(
				IC1TextMeasurementContext measurementContext,
				int checkState,
				double? width,
				double? height,
				ref Size size) {
			// An empty symbol (Indeterminate in the built-in styles, or an unset custom symbol)
			// still goes through measuring.
			string symbol = GetCheckMarkSymbol(checkState);
			// Symbols are measured unrotated at 100 percent line spacing, whatever the text
			// settings are.
			MeasureText(measurementContext, symbol, _CheckMark.Font, width, height, ref size, 0, 100);
		}

		private void GetCheckMarkImageSize(int checkState, double? width, double? height, Document.Dictionary dictionary, ref Size size) {
			ResImage image = GetCheckMarkImage(checkState, dictionary);
			var imageSize = DocUtils.ZeroSize;
			if (image != null)
				imageSize = image.Size;
			size.Width = width.HasValue ? width.Value : imageSize.Width;
			size.Height = height.HasValue ? height.Value : imageSize.Height;
		}

		private FormattedValueRenderObject RenderSymbol(AreaLayoutItem rd) {
			var rvf = new FormattedValueRenderObject(this);
			RenderValue renderValue = new RenderValue();
			rvf.RenderTextOrigin = renderValue;
			rvf.FragmentDefaultMode = new RenderValueFragment(renderValue);
			rd.Area.ChildObjects.Add(renderValue);
			rd.AreaFragment.ChildFragments.Add(rvf.FragmentDefaultMode);
			// The style is built and registered only once per binder. Later renders reuse its
			// Parents until ResetSymbolStyle or InvalidateLayout releases it. The symbol and image
			// paths share _CheckMarkStyle, so the binder has to be released when the mark style
			// changes.
			if (_CheckMarkStyle.Style == null)
			{
				var s = new SymbolStyleOverride();
				s.CheckAlign = CheckAlign;
				s.ForeColor = ForeColor;
				s.TextFont = this.CheckMark.Font.Font;
				// The font family clone is made before FontData is read, since the clone may
				// supply that data.
				ParentReport?.ApplyFontToHolder(this.CheckMark.Font, GetText());
				s.FontData = this.CheckMark.Font.FontData?.Data;
				_CheckMarkStyle.SetRelevantStyle(s);
			}
			renderValue.Style.Parents = _CheckMarkStyle.Style;
			rvf.VerticalSplit = SplitBehavior.Never;
			rvf.HorizontalSplit = SplitBehavior.Never;
			string text = GetCheckMarkSymbol(CheckState);
			renderValue.SetValue(null, text, String.Empty);
			return rvf;
		}

		private FormattedValueRenderObject RenderText(AreaLayoutItem rd) {
			var rvf = new FormattedValueRenderObject(this);
			RenderValue renderValue = new RenderValue();
			rvf.RenderTextOrigin = renderValue;
			rvf.FragmentDefaultMode = new RenderValueFragment(renderValue);
			rd.Area.ChildObjects.Add(renderValue);
			rd.AreaFragment.ChildFragments.Add(rvf.FragmentDefaultMode);
			if (_Style.Style == null)
			{
				var s = new TextStyleOverride();
				s.Align = Align;
				s.ForeColor = ForeColor;
				s.TextFont = Font.Font;
				ParentReport?.ApplyFontToHolder(Font, GetText());
				s.FontData = Font.FontData?.Data;
				s.TextAngle = TextAngle;
				s.LineSpacing = LineSpacing;
				s.WordWrap = WordWrap;
				s.WritingMode = WritingMode;
				s.TextFitMode = TextFitMode;
				_Style.SetRelevantStyle(s);
			}
			renderValue.Style.Parents = _Style.Style;
			rvf.VerticalSplit = SplitBehavior.Never;
			rvf.HorizontalSplit = SplitBehavior.Never;
			renderValue.SetValue(null, Text.Value, String.Empty);
			return rvf;
		}

		private ImageLayoutItem RenderImage(AreaLayoutItem rd) {
			ImageLayoutItem raf = new ImageLayoutItem(this);
			raf.Image = new RenderImage();
			raf.ImageFragment = new RenderImageFragment(raf.Image);
			rd.Area.ChildObjects.Add(raf.Image);
			rd.AreaFragment.ChildFragments.Add(raf.ImageFragment);
			raf.VerticalSplit = SplitBehavior.Never;
			raf.HorizontalSplit = SplitBehavior.Never;
			if (_CheckMarkStyle.Style == null)
			{
				var s = new ImageStyleOverride();
				s.CheckAlign = CheckAlign;
				_CheckMarkStyle.SetRelevantStyle(s);
			}
			raf.Image.Style.Parents = _CheckMarkStyle.Style;
			
			var res = GetCheckMarkImage(CheckState, ParentReport.InternalDocument.Dictionary);
			if (res != null) {
				// The image may be missing from this dictionary even when it is cached, for
				// example after a new render document. For that reason it is added here by name,
				// and only if absent.
				if (ParentReport.InternalDocument.Dictionary[res.ImageName] == null)
					ParentReport.InternalDocument.Dictionary.Add(new DictionaryImage(res.ImageName, res.Image));
				raf.Image.ImageName = res.ImageName;
			}
			// This is replaced by the caller with the mark rectangle inside the area.
			raf.Bounds = RenderBounds;
			return raf;
		}

		private LayoutItem RenderCheckMark(AreaLayoutItem rd) {
			switch (_CheckMark.Style) {
				case CheckMarkStyle.Standard:
				case CheckMarkStyle.CustomImage:
					return RenderImage(rd);
				case CheckMarkStyle.CheckBox:
				case CheckMarkStyle.CrossBox:
				case CheckMarkStyle.RadioButton:
				case CheckMarkStyle.CustomSymbol:
					return RenderSymbol(rd);
				default:
					return null;
			}
		}

		/// <summary>
		/// Gets an image inside the specified <see cref="Document.Dictionary"/> by check state.
		/// </summary>
		/// <param name="standardImage">Default image which should be used by default.</param>
		/// <param name="customImagePictureHolder">Custom Image which can be defined for one of the states.</param>
		/// <param name="dictionary">The dictionary instance the report image is being looked up in.</param>
		/// <param name="image">Determines the resulting information used to build final CheckMark. It's the passthrough parameter.</param>
		/// <returns>Returns a <see cref="ResImage"/> object representing the image.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public ResImage GetCheckMarkImage(ResImage standardImage, PictureHolder customImagePictureHolder, Document.Dictionary dictionary,
			ref ResImage image) {
			// The result is cached in the field passed by reference. Later calls return it until
			// one of the Reset*Image methods or OnEndRun clears it. If the style is neither
			// Standard nor a CustomImage with a holder, null is returned and nothing is cached.
			if (image == null) {
				if (_CheckMark.Style == CheckMarkStyle.Standard) {
					image = standardImage;
					// The standard image is added to the dictionary only once per name, so
					// repeated fields share a single entry.
					if (dictionary != null && dictionary[standardImage.ImageName] == null)
						dictionary.Add(new DictionaryImage(standardImage.ImageName, standardImage.Image));
				}
				else if (_CheckMark.Style == CheckMarkStyle.CustomImage && customImagePictureHolder != null)
				{
					// The custom image has to be loaded before its Image and Name are read.
					customImagePictureHolder.Resolve(ParentReport, dictionary);
					image = new ResImage {
						ImageName = customImagePictureHolder.Name,
						Image = new C1Image(customImagePictureHolder.Image),
						Size = Utils.GetImageSize(customImagePictureHolder.Image) };
				}
			}
			return image;
		}

		/// <summary>
		/// The System.Drawing image is disposed after the size is read and the C1Image is built
		/// from it, so the ResImage owns only the C1Image.
		/// </summary>
		private static ResImage CreateChImage(string resourceName) {
			System.Drawing.Image res = Utils.GetImageEmbeddedResource(resourceName);
			ResImage rimg = new ResImage();
			rimg.Size = Utils.GetImageSize(res);
			rimg.ImageName = resourceName;
			rimg.Image = new C1Image(res);
			res.Dispose();
			return rimg;
		}

		internal override void OnBeginRun()
		{
			base.OnBeginRun();
			_CheckMarkStyle = new StyleBinder(this.ParentReport.InternalDocument.Style.Children);
			_Style = new StyleBinder(this.ParentReport.InternalDocument.Style.Children);
		}

		/// <summary>
		/// The style binders are dropped together with the image caches, so the next render
		/// rebuilds them against the new document through OnBeginRun.
		/// </summary>
		internal override void OnEndRun() {
			base.OnEndRun();
			_CheckMarkStyle = null;
			_Style = null;
			_CheckMark.LoadImages();
			_CheckedImage = null;
			_UncheckedImage = null;
			_IndeterminateImage = null;
			_Text.Invalidate();
			_Value.Invalidate();
		}

		/// <summary>
		/// Style overrides hold alignment and font values, so a layout change has to release them
		/// and let the next render register fresh ones.
		/// </summary>
		internal override void InvalidateLayout() {
			base.InvalidateLayout();
			ResetSymbolStyle();
			if (_Style != null)
				_Style.NullRelevantStyle();
		}

		internal void ResetCheckedImage() {
			_CheckedImage = null;
		}

		internal void ResetUncheckedImage() {
			_UncheckedImage = null;
		}

		internal void ResetIndeterminateImage() {
			_IndeterminateImage = null;
		}

		internal void ResetSymbolStyle() {
			if (_CheckMarkStyle != null)
				_CheckMarkStyle.NullRelevantStyle();
		}

		/// <summary>
		/// The field and its parts are never split across pages.
		/// </summary>
		internal override SplitBehavior GetSplitBefore() {
			return SplitBehavior.Never;
		}

		internal override SplitBehavior GetSplitAfter() {
			return SplitBehavior.Never;
		}

		private void SetStyleProps() {
			RenderStateBase ssp = new RenderStateBase();
			ssp.Background = Background;
			ssp.Border = Border;
			ssp.MarginLeft = MarginLeft;
			ssp.MarginTop = MarginTop;
			ssp.MarginRight = MarginRight;
			ssp.MarginBottom = MarginBottom;
			ssp.ActualRightToLeft = ActualRightToLeft;
			StyleCache.SetRelevantStyle(ssp);
		}

		/// <summary>
		/// Builds an area covering the field, with the text and mark as children placed relative to
		/// the area's inner box. The border halves and margins are removed first, so child
		/// rectangles start at 0,0. Text is added before the mark, so the mark draws on top when
		/// they overlap.
		/// </summary>
		internal override FieldLayoutItem CreateRenderObject(SubSectionLayout rd) {
			AreaLayoutItem ard = new AreaLayoutItem(this);
			ard.Area = new RenderArea();
			ard.AreaFragment = new RenderAreaFragment(ard.Area);
			rd.Area.ChildObjects.Add(ard.Area);
			rd.AreaFragment.ChildFragments.Add(ard.AreaFragment);
			ard.VerticalSplit = SplitBehavior.Never;
			ard.HorizontalSplit = SplitBehavior.Never;
			// set style
			if (StyleCache.Style == null)
				SetStyleProps();
			ard.Area.Style.Parents = StyleCache.Style;
			ard.Bounds = RenderBounds;

			Size chmarkSize = DocUtils.ZeroSize;
			// The mark is measured at natural size here, and GetBounds clips it to the inner area.
			GetCheckMarkSize(ParentReport.TextMeasurement, CheckState, null, null, ParentReport.InternalDocument.Dictionary, ref chmarkSize);
			Rect chmarkBounds = new Rect();
			Rect textBounds = new Rect();
			Rect bounds = RenderBounds;
			bounds.Inflate(-Border.Left.ActualWidth / 2 - MarginLeft, -Border.Top.ActualWidth / 2 - MarginTop,
				-Border.Right.ActualWidth / 2 - MarginRight, -Border.Bottom.ActualWidth / 2 - MarginBottom);
			GetBounds(chmarkSize, new Rect(0, 0, bounds.Width, bounds.Height), c_Spacing, ref chmarkBounds, ref textBounds);
			var raf = RenderText(ard);
			raf.Bounds = textBounds;
			ard.Children.Add(raf);
			LayoutItem chmarkRaf = RenderCheckMark(ard);
			// RenderCheckMark returns null for an unknown style, and setting Bounds then throws.
			chmarkRaf.Bounds = chmarkBounds;
			ard.Children.Add(chmarkRaf);
			return ard;
		}

		internal override void ApplyRenderStyle(FieldLayoutItem rd) {
			// set style properties
			if (StyleCache.Style == null) {
				SetStyleProps();
				rd.Render.Style.Parents = StyleCache.Style;
			}
		}

		/// <summary>
		/// Custom images are unloaded after each render and reloaded by Resolve or LoadImages
		/// when needed.
		/// </summary>
		internal override void ResetScriptValues() {
			base.ResetScriptValues();
			_Text.MarkStale();
			_Value.MarkStale();
			_CheckMark.UnloadImages();
		}

		internal override double GetHeightForWidth(double width) {
			double w, h;
			MeasureAuto(width, null, out w, out h);
			return h;
		}

		internal override double GetWidthForHeight(double height) {
			double w, h;
			MeasureAuto(null, height, out w, out h);
			return w;
		}

		internal override void GetAutoSize(out double width, out double height) {
			MeasureAuto(null, null, out width, out height);
		}
		/// <summary>
		/// Gets the bounds where check mark and text will be drawn on.
		/// </summary>
		/// <param name="checkMarkSize">Size of the check mark.</param>
		/// <param name="bounds">The bounds of the checked field.</param>
		/// <param name="spacing">The spacing between the check mark and the text.</param>
		/// <param name="checkMarkBounds">A rectangle that represents a bounds where check mark will be drawn on.</param>
		/// <param name="textBounds">A rectangle that represents a bounds where text will be drawn on.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void GetBounds(Size checkMarkSize, Rect bounds, double spacing, ref Rect checkMarkBounds, ref Rect textBounds) {
			// The check mark is clipped to the available area first, so an oversized mark cannot
			// push the text rectangle past the field.
			checkMarkSize = new Size(Math.Min(checkMarkSize.Width, bounds.Width), Math.Min(checkMarkSize.Height, bounds.Height));
			checkMarkBounds = DocUtils.ZeroRect;
			textBounds = DocUtils.ZeroRect;
			var align = _CheckAlign;
			// In right-to-left layout a left alignment is mirrored to the right and the reverse.
			// Center alignments stay as they are.
			if (ActualRightToLeft) {
				switch (align) {
					case PictureAlignEnum.LeftTop: align = PictureAlignEnum.RightTop; break;
					case PictureAlignEnum.LeftBottom: align = PictureAlignEnum.RightBottom; break;
					case PictureAlignEnum.LeftMiddle: align = PictureAlignEnum.RightMiddle; break;
					case PictureAlignEnum.RightTop: align = PictureAlignEnum.LeftTop; break;
					case PictureAlignEnum.RightBottom: align = PictureAlignEnum.LeftBottom; break;
					case PictureAlignEnum.RightMiddle: align = PictureAlignEnum.LeftMiddle; break;
				}
			}
			double textWidth = 0, textHeight = 0;
			switch (align) {
				case PictureAlignEnum.LeftTop:
				case PictureAlignEnum.LeftBottom:
				case PictureAlignEnum.LeftMiddle:
					checkMarkBounds.X = bounds.X;
					checkMarkBounds.Y = bounds.Y;
					checkMarkBounds.Width = checkMarkSize.Width;
					// The mark takes its own width but the full height, so its vertical placement
					// is left to the style alignment (Top, Middle or Bottom).
					checkMarkBounds.Height = bounds.Height;
					textBounds.X = bounds.X + checkMarkSize.Width + spacing;
					textBounds.Y = bounds.Y;
					textWidth = bounds.Width - checkMarkSize.Width - spacing;
					textHeight = bounds.Height;
					break;

				case PictureAlignEnum.CenterTop:
					checkMarkBounds.X = bounds.X;
					checkMarkBounds.Y = bounds.Y;
					checkMarkBounds.Width = bounds.Width;
					checkMarkBounds.Height = checkMarkSize.Height;
					textBounds.X = bounds.X;
					textBounds.Y = bounds.Y + checkMarkSize.Height + spacing;
					textWidth = bounds.Width;
					textHeight = bounds.Height - checkMarkSize.Height - spacing;
					break;

				case PictureAlignEnum.CenterMiddle:
					// Mark and text share the whole area and are drawn on top of each other, with
					// no spacing.
					checkMarkBounds = textBounds = bounds;
					textWidth = bounds.Width;
					textHeight = bounds.Height;
					break;

				case PictureAlignEnum.CenterBottom:
					checkMarkBounds.X = bounds.X;
					// The mark sits at the bottom and the text starts at the top. The text height
					// subtracts the spacing, so the two do not overlap.
					checkMarkBounds.Y = bounds.Bottom - checkMarkSize.Height;
					checkMarkBounds.Width = bounds.Width;
					checkMarkBounds.Height = checkMarkSize.Height;
					textBounds.X = bounds.X;
					textBounds.Y = bounds.Y;
					textWidth = bounds.Width;
					textHeight = bounds.Height - checkMarkSize.Height - spacing;
					break;

				case PictureAlignEnum.RightTop:
				case PictureAlignEnum.RightBottom:
				case PictureAlignEnum.RightMiddle:
					// The mark is pushed to the right edge and the text keeps the left part of the
					// area.
					checkMarkBounds.X = bounds.Right - checkMarkSize.Width;
					checkMarkBounds.Y = bounds.Y;
					checkMarkBounds.Width = checkMarkSize.Width;
					checkMarkBounds.Height = bounds.Height;
					textBounds.X = bounds.X;
					textBounds.Y = bounds.Y;
					textWidth = bounds.Width - checkMarkSize.Width - spacing;
					textHeight = bounds.Height;
					break;
			}
			// Text size is clamped at zero. For example, a 300 twip wide area with a 240 twip mark
			// and 36 twip spacing leaves 24 for the text, while a 250 twip mark would give -36,
			// which becomes 0.
			textBounds.Width = (textWidth < 0) ? 0 : textWidth;
			textBounds.Height = (textHeight < 0) ? 0 : textHeight;
		}


		/// <summary>
		/// Gets the text of the property.
		/// </summary>
		/// <returns></returns>
		public override string GetText() {
			// Null-conditional, since this may be reached before the constructor has set _Text.
			return _Text?.ValueAsString;
		}

		/// <summary>
		/// Copies the contents of the specified source <see cref="ReportObject"/> instance onto this instance.
		/// </summary>
		/// <param name="source">The source <see cref="ReportObject"/> to copy from.</param>
		/// <param name="assignName"><b>True</b> to copy the Name property value from the source object.</param>
		public override void AssignFrom(ReportObject source, bool assignName) {
			// Copying stops after the base members when the source is not a check box field. No
			// property change is raised for the copied check box values.
			base.AssignFrom(source, assignName);
			var cb = source as CheckBoxField;
			if (cb == null)
				return;
			// Value property
			_Value.AssignFrom(cb._Value);
			// ThreeState property
			_ThreeState = cb._ThreeState;
			// Text property
			_Text.AssignFrom(cb._Text);
			// CheckMark property
			_CheckMark.AssignFrom(cb._CheckMark);
			// CheckAlign
			_CheckAlign = cb._CheckAlign;
		}

		#endregion Methods
	}
}
