/*
 * Holds the settings of a page watermark or overlay, which is either a picture or a text string,
 * and turns them into a render fragment sized to a page's margin box. Each property setter ignores
 * unchanged values, clears the cached style through InvalidateStyleCache when the value affects
 * drawing, and calls NotifyDefinitionChanged so the owning report hears of the edit.
 * GetRenderFragment needs InitializeStyleCache to have run first, because it reads styleBinder
 * without a null check. It builds a picture or text style applier only when none is cached, and
 * registers the picture as a dictionary image once per cache lifetime. Persistence runs through
 * one static WatermarkPropsTable of named write and read delegates, and ShouldSerialize,
 * AssignFrom and Reset work from the same defaults.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Interop;
namespace C1.Win.FlexReport
{
    public class Watermark : IC1Serializable
    {
        /// <summary>
        /// Defaults shared by the field initializers, Reset, ShouldSerialize and the DefaultValue
        /// attributes, so changing one here changes what counts as unchanged everywhere.
        /// </summary>
        private const WatermarkVisibility DefaultVisibility = WatermarkVisibility.AllPages;
        private const PictureScaleEnum DefaultPictureScale = PictureScaleEnum.Clip;
        private const PictureAlignEnum DefaultPictureAlign = PictureAlignEnum.CenterMiddle;
        private const FieldAlignEnum DefaultAlign = FieldAlignEnum.CenterMiddle;
        private static readonly Color DefaultForeColor = C1Colors.Black;
        private const string DefaultForeColorName = "Black";
        private const float DefaultTextAngle = 0f;
        private const bool DefaultWordWrap = true;
        private const double DefaultLineSpacing = 100;
        /// <summary>
        /// default(WritingMode) and default(TextFitMode) are each enum's zero value, whichever
        /// member that is.
        /// </summary>
        private const WritingMode DefaultWritingMode = default(WritingMode);
        private const TextFitMode DefaultTextFitMode = default(TextFitMode);
        private const double DefaultOpacity = 1;

        /// <summary>
        /// Maps each persisted key to a pair of delegates, a writer taking (writer, watermark) and
        /// a reader taking (reader, watermark), so Serialize and Deserialize need no per-field
        /// code.
        /// </summary>
        private class WatermarkPropsTable : C1PropsTable<Watermark>
        {
            public const string VisibilityKey = "Visibility";
            public const string PictureKey = "Picture";
            public const string PictureScaleKey = "PictureScale";
            public const string PictureAlignKey = "PictureAlign";
            public const string TextKey = "Text";
            public const string AlignKey = "Align";
            public const string ForeColorKey = "ForeColor";
            public const string TextAngleKey = "TextAngle";
            public const string FontKey = "Font";
            public const string LineSpacingKey = "LineSpacing";
            public const string WritingModeKey = "WritingMode";
            public const string TextFitModeKey = "TextFitMode";
            public const string WordWrapKey = "WordWrap";
            public const string OpacityKey = "Opacity";
            public WatermarkPropsTable()
            {
                // Enum, color, numeric and bool writers receive the same default the field starts
                // with, so a value at its default can be treated as unchanged by the writer.
                RegisterProp(WatermarkPropsTable.VisibilityKey, (w, o) => w.WriteEnum<WatermarkVisibility>(WatermarkPropsTable.VisibilityKey, o.visibilityMode, WatermarkVisibility.AllPages),
                (r, o) => o.visibilityMode = r.ReadEnum<WatermarkVisibility>());
                // The picture is written only when a holder exists; on read a fresh PictureHolder
                // replaces any existing one and is filled in place.
                RegisterProp(WatermarkPropsTable.PictureKey, (w, o) => { if (o.pictureHolder != null) w.WriteObject(WatermarkPropsTable.PictureKey, o.pictureHolder, false, false); },
                    (r, o) => { o.pictureHolder = new PictureHolder(); r.ReadObject(o.pictureHolder, null); });
                RegisterProp(WatermarkPropsTable.PictureAlignKey, (w, o) => w.WriteEnum<PictureAlignEnum>(WatermarkPropsTable.PictureAlignKey, o.pictureAlignValue, PictureAlignEnum.CenterMiddle),
                (r, o) => o.pictureAlignValue = r.ReadEnum<PictureAlignEnum>());
                RegisterProp(WatermarkPropsTable.PictureScaleKey, (w, o) => w.WriteEnum<PictureScaleEnum>(WatermarkPropsTable.PictureScaleKey, o.pictureScaleValue, PictureScaleEnum.Clip),
                    (r, o) => o.pictureScaleValue = r.ReadEnum<PictureScaleEnum>());
                // Null and empty text are not written, so after a round trip an empty string comes
                // back as the field's null default.
                RegisterProp(WatermarkPropsTable.TextKey, (w, o) => w.WriteIfNotNullOrEmpty(WatermarkPropsTable.TextKey, o.text), (r, o) => o.text = r.ReadString());
                RegisterProp(WatermarkPropsTable.AlignKey, (w, o) => w.WriteEnum<FieldAlignEnum>(WatermarkPropsTable.AlignKey, o.alignValue, FieldAlignEnum.CenterMiddle),
                    (r, o) => o.alignValue = r.ReadEnum<FieldAlignEnum>());
                RegisterProp(WatermarkPropsTable.ForeColorKey, (w, o) => w.WriteColor(WatermarkPropsTable.ForeColorKey, o.foreColorValue, DefaultForeColor), (r, o) => o.foreColorValue = r.ReadColor());
                RegisterProp(WatermarkPropsTable.TextAngleKey, (w, o) => w.WriteFloat(WatermarkPropsTable.TextAngleKey, o.textAngle, 0f), (r, o) => o.textAngle = r.ReadFloat());
                RegisterProp(WatermarkPropsTable.WordWrapKey, (w, o) => w.WriteBool(WatermarkPropsTable.WordWrapKey, o.wordWrap, true), (r, o) => o.wordWrap = r.ReadBool());
                // Font is read into the existing FontHolder rather than replacing it, which keeps
                // the PropertyChanged handler attached in the constructor.
                RegisterProp(WatermarkPropsTable.FontKey, (w, o) => FontSerializer.Write(w, WatermarkPropsTable.FontKey, o.font), (r, o) => FontSerializer.Read(r, o.font));
                RegisterProp(WatermarkPropsTable.LineSpacingKey, (w, o) => w.WriteDouble(WatermarkPropsTable.LineSpacingKey, o.lineSpacing, DefaultLineSpacing), (r, o) => o.lineSpacing = r.ReadDouble());
                RegisterProp(WatermarkPropsTable.WritingModeKey, (w, o) => w.WriteEnum<WritingMode>(WatermarkPropsTable.WritingModeKey, o.writingMode, DefaultWritingMode),
                    (r, o) => o.writingMode = r.ReadEnum<WritingMode>());
                RegisterProp(WatermarkPropsTable.TextFitModeKey, (w, o) => w.WriteEnum<TextFitMode>(WatermarkPropsTable.TextFitModeKey, o.textFitMode, DefaultTextFitMode),
                    (r, o) => o.textFitMode = r.ReadEnum<TextFitMode>());
                RegisterProp(WatermarkPropsTable.OpacityKey, (w, o) => w.WriteDouble(WatermarkPropsTable.OpacityKey, o.opacity, DefaultOpacity), (r, o) => o.opacity = r.ReadDouble());
            }
        }

        /// <summary>
        /// Static and built once, so every Watermark shares the same key-to-delegate registrations.
        /// </summary>
        private static readonly WatermarkPropsTable propsTable = new WatermarkPropsTable();
        private BraneLia report;
        /// <summary>
        /// Fields used by the props table delegates and the render code are internal; the rest are
        /// reached through properties.
        /// </summary>
        internal WatermarkVisibility visibilityMode = DefaultVisibility;
        internal PictureHolder pictureHolder;
        internal PictureAlignEnum pictureAlignValue = DefaultPictureAlign;
        internal PictureScaleEnum pictureScaleValue = DefaultPictureScale;
        private string text;
        internal FieldAlignEnum alignValue = DefaultAlign;
        internal Color foreColorValue;
        private float textAngle;
        private FontHolder font;
        private double lineSpacing = DefaultLineSpacing;
        private WritingMode writingMode;
        private TextFitMode textFitMode;
        /// <summary>
        /// Image registered with the report for the current picture; null means GetRenderFragment
        /// must register it again on next use.
        /// </summary>
        internal DictionaryImage dictionaryImage;
        private bool wordWrap = true;
        private double opacity = DefaultOpacity;
        /// <summary>
        /// Holds the style shared by every fragment of this watermark; it is null until
        /// InitializeStyleCache runs and again after ResetStyleCache.
        /// </summary>
        internal StyleBinder styleBinder;

        /// <summary>
        /// The report reference is kept for change notification, font application and image
        /// registration; it is not part of AssignFrom, Reset or serialization.
        /// </summary>
        internal Watermark(BraneLia report)
        {
            this.report = report;
            this.foreColorValue = DefaultForeColor;
            // The cast selects the FontHolder constructor overload that takes another holder,
            // passing null for it.
            this.font = new FontHolder((FontHolder)null);
            this.font.PropertyChanged += OnFontPropertyChanged;
        }

        /// <summary>
        /// Runs both for edits made inside the FontHolder and from the Font setter, dropping the
        /// cached text style so the next fragment picks up the new font.
        /// </summary>
        internal virtual void OnFontPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            InvalidateStyleCache();
            this.NotifyDefinitionChanged();
        }

        private void NotifyDefinitionChanged()
        {
            this.report.OnReportDefinitionChanged();
        }

        /// <summary>
        /// Scales only the alpha channel by Opacity. Example: alpha 255 with Opacity 0.5 gives
        /// 127.5, and Math.Round with its default to-even rule yields 128; RGB stays as is. At
        /// Opacity 1 the color is returned untouched.
        /// </summary>
        private Color ApplyOpacity(Color color)
        {
            if (this.Opacity == 1)
            {
                return color;
            }
            return C1Colors.FromArgb((byte)System.Math.Round(color.A * this.Opacity), color.R, color.G, color.B);
        }

        /// <summary>
        /// Starts a fresh binder over the internal document's style children and forgets the
        /// registered image, so the next GetRenderFragment rebuilds both the applier and the
        /// dictionary image.
        /// </summary>
        internal virtual void InitializeStyleCache()
        {
            this.styleBinder = new StyleBinder(this.report.InternalDocument.Style.Children);
            this.dictionaryImage = null;
        }

        /// <summary>
        /// Drops the binder entirely; GetRenderFragment dereferences styleBinder once a picture or
        /// text is set, so InitializeStyleCache must run again before rendering.
        /// </summary>
        internal virtual void ResetStyleCache()
        {
            this.styleBinder = null;
            this.dictionaryImage = null;
        }

        /// <summary>
        /// Asks the binder to drop its current style, so the Style null checks in GetRenderFragment
        /// build a new applier; a no-op when no cache is active.
        /// </summary>
        internal virtual void InvalidateStyleCache()
        {
            if (this.styleBinder != null)
            {
                this.styleBinder.NullRelevantStyle();
            }
        }

        /// <summary>
        /// Returns null when the page is excluded by Visibility or when there is nothing to draw.
        /// PageIndex is zero-based, so AllButFirstPage skips index 0 and FirstPage keeps only index
        /// 0. The imageName is used only the first time a picture is registered in a cache
        /// lifetime.
        /// </summary>
        internal RenderFragment GetRenderFragment(C1Page page, string imageName)
        {
            if (this.visibilityMode == WatermarkVisibility.Hide)
            {
                return null;
            }
            if (this.visibilityMode == WatermarkVisibility.AllButFirstPage && page.PageIndex == 0)
            {
                return null;
            }
            if (this.visibilityMode == WatermarkVisibility.FirstPage && page.PageIndex > 0)
            {
                return null;
            }
            RenderObject renderObject = null;
            RenderFragment fragment = null;

            // A picture with an image takes precedence over text; if such a picture exists but
            // PictureScale is Hide, the result is null and the text is not used instead.
            if (this.pictureHolder != null && this.pictureHolder.Image != null)
            {
                if (this.pictureScaleValue != PictureScaleEnum.Hide)
                {
                    // The image is added to the report's dictionary once and reused by name for
                    // every later page until the cache or the picture is reset.
                    if (this.dictionaryImage == null)
                    {
                        this.dictionaryImage = this.report.AddDictionaryImage(imageName);
                        this.dictionaryImage.Image = new C1Image(this.pictureHolder.Image);
                    }
                    RenderImage renderImage = new RenderImage();
                    fragment = new RenderImageFragment(renderImage);
                    renderImage.ImageName = this.dictionaryImage.Name;
                    // A single picture applier carries both alignment and scale, because they are
                    // combined into one ImageAlign value when applied.
                    if (this.styleBinder.Style == null)
                    {
                        PictureAlignScaleStyle pictureStyle = new PictureAlignScaleStyle();
                        pictureStyle.pictureAlignment = this.PictureAlign;
                        pictureStyle.pictureScale = this.PictureScale;
                        this.styleBinder.SetRelevantStyle(pictureStyle);
                    }
                    renderObject = renderImage;
                }
            }
            else if (!string.IsNullOrEmpty(this.text))
            {
                RenderValue renderValue = new RenderValue();
                fragment = new RenderValueFragment(renderValue);
                renderValue.Value = this.text;
                renderObject = renderValue;
                if (this.styleBinder.Style == null)
                {
                    TextStyleHolder textStyle = new TextStyleHolder();
                    // Splits the single field alignment into separate horizontal and vertical
                    // document alignments.
                    Utils.FieldAlignEnumToDocAlign(this.alignValue, null, out textStyle.textAlignHorz, out textStyle.textAlignVert);
                    // Opacity is folded into the text color's alpha here, so it has an effect only
                    // for text watermarks.
                    textStyle.foreColorValue = this.ApplyOpacity(this.ForeColor);
                    // Gives the report a chance to adjust the font holder for this text before its
                    // font data and font are copied into the applier.
                    this.report?.ApplyFontToHolder(this.Font, this.Text);
                    textStyle.fontData = this.Font.FontData?.Data;
                    textStyle.fontValue = this.Font.Font;
                    textStyle.angleValue = this.TextAngle;
                    textStyle.lineSpacingFactor = this.LineSpacing;
                    textStyle.wordWrapFlag = this.WordWrap;
                    textStyle.writingModeValue = this.WritingMode;
                    textStyle.textFitModeValue = this.textFitMode;
                    this.styleBinder.SetRelevantStyle(textStyle);
                }
            }

            // Both branches set the fragment and renderObject together, so this step runs only
            // when something will be drawn.
            if (fragment != null)
            {
                renderObject.Style.Parents = this.styleBinder.Style;
                // The fragment fills the page inside its margins. Example: FullWidth 8.5 with left
                // and right margins of 1 each gives a width of 6.5 starting at x = 1.
                fragment.Bounds = new Rect(page.Margins.Left, page.Margins.Top, page.FullWidth - page.Margins.Left - page.Margins.Right, page.FullHeight - page.Margins.Top - page.Margins.Bottom);
            }
            return fragment;
        }

        /// <summary>
        /// Picture and font are not plain values, so these ShouldSerialize and Reset methods decide
        /// persistence for them, the same naming pattern PropertyGrid looks for.
        /// </summary>
        private bool ShouldSerializePicture()
        {
            return this.pictureHolder != null && this.pictureHolder.ShouldSerialize();
        }

        private void ResetPicture()
        {
            this.pictureHolder = null;
        }

        private bool ShouldSerializeFont()
        {
            return this.font.ShouldSerialize();
        }

        private void ResetFont()
        {
            this.font.Reset();
        }

        /// <summary>
        /// Returns false only when nothing differs from the defaults, letting the owner skip
        /// writing the watermark at all. A picture holder that exists but reports nothing to
        /// serialize counts as no picture.
        /// </summary>
        internal bool ShouldSerialize()
        {
            if ((this.pictureHolder == null || !this.pictureHolder.ShouldSerialize()) && this.visibilityMode == DefaultVisibility && this.pictureScaleValue == DefaultPictureScale && this.pictureAlignValue == DefaultPictureAlign &&
                string.IsNullOrEmpty(this.text) && this.alignValue == FieldAlignEnum.CenterMiddle && (this.foreColorValue == DefaultForeColor) &&
                this.textAngle == 0f && !ShouldSerializeFont() && this.lineSpacing == DefaultLineSpacing && this.writingMode == DefaultWritingMode &&
                this.textFitMode == DefaultTextFitMode && this.opacity == DefaultOpacity)
            {
                return false;
            }
            return true;
        }

        void IC1Serializable.Serialize(C1WriterBase writer)
        {
            propsTable.Serialize(writer, this);
        }

        void IC1Serializable.Deserialize(C1ReaderBase reader)
        {
            propsTable.Deserialize(reader, this);
        }

        /// <summary>
        /// Reading goes entirely through propsTable in Deserialize, so this per-property hook does
        /// nothing.
        /// </summary>
        void IC1Serializable.ReadProp(C1ReaderBase reader) { }

        /// <summary>
        /// Shows the picture's own description when it has content, else the text, else a bracketed
        /// none label.
        /// </summary>
        public override string ToString()
        {
            if (this.pictureHolder != null && this.pictureHolder.ShouldSerialize())
            {
                return this.pictureHolder.ToString();
            }
            if (!string.IsNullOrEmpty(this.text))
            {
                return this.text;
            }
            return Strings.GetNoneInBrackets();
        }

        /// <summary>
        /// Copies every setting but leaves report, dictionaryImage and styleBinder alone, and calls
        /// neither InvalidateStyleCache nor NotifyDefinitionChanged. The font is copied into the
        /// existing holder, so its change handler stays attached.
        /// </summary>
        public void AssignFrom(Watermark source)
        {
            this.visibilityMode = source.visibilityMode;
            PictureHolder.Assign(ref this.pictureHolder, source.pictureHolder);
            this.pictureAlignValue = source.pictureAlignValue;
            this.pictureScaleValue = source.pictureScaleValue;
            this.text = source.text;
            this.alignValue = source.alignValue;
            this.foreColorValue = source.foreColorValue;
            this.textAngle = source.textAngle;
            this.font.Assign(source.font);
            this.lineSpacing = source.lineSpacing;
            this.writingMode = source.writingMode;
            this.textFitMode = source.textFitMode;
            this.wordWrap = source.wordWrap;
            this.opacity = source.opacity;
        }

        /// <summary>
        /// Restores every setting to the same defaults ShouldSerialize compares against; like
        /// AssignFrom it does not invalidate the style cache or notify the report.
        /// </summary>
        public void Reset()
        {
            this.visibilityMode = DefaultVisibility;
            this.pictureHolder = null;
            this.pictureAlignValue = DefaultPictureAlign;
            this.pictureScaleValue = DefaultPictureScale;
            this.text = null;
            this.alignValue = FieldAlignEnum.CenterMiddle;
            this.foreColorValue = DefaultForeColor;
            this.textAngle = 0f;
            this.font.Reset();
            this.lineSpacing = DefaultLineSpacing;
            this.writingMode = DefaultWritingMode;
            this.textFitMode = DefaultTextFitMode;
            this.wordWrap = true;
            this.opacity = DefaultOpacity;
        }

        /// <summary>
        /// Visibility is checked directly in GetRenderFragment and is not part of any style
        /// applier, so its setter notifies the report without invalidating the style cache.
        /// </summary>
        [DefaultValue(DefaultVisibility)]
        [C1Category("Behavior")]
        [C1Description("Watermark.Visibility", "Specifies on which pages this watermark or overlay is visible.")]
        public WatermarkVisibility Visibility
        {
            get
            {
                return this.visibilityMode;
            }
            set
            {
                if (this.visibilityMode == value)
                {
                    return;
                }
                this.visibilityMode = value;
                NotifyDefinitionChanged();
            }
        }

        /// <summary>
        /// Accepts any object and converts it through PictureHolder.FromObject, resolving it
        /// against the report's base path; the getter returns the holder, not the value that was
        /// assigned.
        /// </summary>
        [C1Category("Image")]
        [C1Description("Watermark.Picture", "The picture shown by this watermark or overlay. If not empty, Text is ignored.")]
        public object Picture
        {
            get
            {
                return this.pictureHolder;
            }
            set
            {
                // AreSame compares the existing holder with the incoming object, so assigning an
                // equivalent value causes no rebuild or notification.
                if (PictureHolder.AreSame(this.pictureHolder, value))
                {
                    return;
                }
                this.pictureHolder = PictureHolder.FromObject(value, BraneLia.GetActualBasePath(this.report));
                // Forgetting the dictionary image makes the next fragment register the new picture
                // instead of reusing the old one.
                this.dictionaryImage = null;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [DefaultValue(DefaultPictureAlign)]
        [C1Category("Image")]
        [C1Description("Watermark.PictureAlign", "The alignment of Picture within a page.")]
        public PictureAlignEnum PictureAlign
        {
            get
            {
                return this.pictureAlignValue;
            }
            set
            {
                if (this.pictureAlignValue == value)
                {
                    return;
                }
                this.pictureAlignValue = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [DefaultValue(DefaultPictureScale)]
        [C1Category("Image")]
        [C1Description("Watermark.PictureScale", "Specifies how Picture is scaled within a page.")]
        public PictureScaleEnum PictureScale
        {
            get
            {
                return this.pictureScaleValue;
            }
            set
            {
                if (this.pictureScaleValue == value)
                {
                    return;
                }
                this.pictureScaleValue = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [DefaultValue(null)]
        [C1Category("Text")]
        [C1Description("Watermark.Text", "The text shown by this watermark or overlay. Ignored if Picture is specified.")]
        public string Text
        {
            get
            {
                return this.text;
            }
            // Text is used only when no picture with an image is set; null and empty both mean no
            // text fragment.
            set
            {
                if (this.text == value)
                {
                    return;
                }
                this.text = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [DefaultValue(DefaultWritingMode)]
        [C1Category("Text")]
        [C1Description("Watermark.WritingMode", "Specifies the text writing mode.")]
        public WritingMode WritingMode
        {
            get
            {
                return this.writingMode;
            }
            set
            {
                if (this.writingMode == value)
                {
                    return;
                }
                this.writingMode = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [DefaultValue(FieldAlignEnum.CenterMiddle)]
        [C1Category("Text")]
        [C1Description("Watermark.Align", "The alignment of Text within a page.")]
        public FieldAlignEnum Align
        {
            get
            {
                return this.alignValue;
            }
            set
            {
                if (this.alignValue == value)
                {
                    return;
                }
                this.alignValue = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [DefaultValue(typeof(Color), "Black")]
        [C1Category("Text")]
        [C1Description("Watermark.ForeColor", "The text color.")]
        public Color ForeColor
        {
            get
            {
                return this.foreColorValue;
            }
            // The color is stored as given; Opacity is applied to its alpha only when the text
            // style is built.
            set
            {
                if (this.foreColorValue == value)
                {
                    return;
                }
                this.foreColorValue = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        /// <summary>
        /// Angle is in degrees counterclockwise and is passed unchanged to the style's TextAngle.
        /// </summary>
        [DefaultValue(0f)]
        [C1Category("Text")]
        [C1Description("Watermark.TextAngle", "The text rotation angle, in degrees counterclockwise.")]
        public float TextAngle
        {
            get
            {
                return this.textAngle;
            }
            set
            {
                if (this.textAngle == value)
                {
                    return;
                }
                this.textAngle = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [DefaultValue(true)]
        [C1Category("Text")]
        [C1Description("Watermark.WordWrap", "Indicates whether automatic word wrapping is on.")]
        public bool WordWrap
        {
            get
            {
                return this.wordWrap;
            }
            set
            {
                if (this.wordWrap == value)
                {
                    return;
                }
                this.wordWrap = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [C1Category("Text")]
        [C1Description("Watermark.Font", "The text font.")]
        public FontHolder Font
        {
            get
            {
                return this.font;
            }
            // Assign copies into the existing holder; a false result is taken as no change and the
            // setter returns without invalidating or notifying.
            set
            {
                if (!this.font.Assign(value))
                {
                    return;
                }
                // Calls the same handler the holder's own PropertyChanged event uses, so both
                // paths invalidate and notify in one place.
                OnFontPropertyChanged(this.font, new PropertyChangedEventArgs("Font"));
            }
        }

        /// <summary>
        /// A percentage where 100 means normal spacing; it is narrowed to float when written to the
        /// style.
        /// </summary>
        [DefaultValue(DefaultLineSpacing)]
        [C1Category("Text")]
        [C1Description("Watermark.LineSpacing", "The text line spacing, in percent. The default (100) corresponds to normal line spacing.")]
        public double LineSpacing
        {
            get
            {
                return this.lineSpacing;
            }
            set
            {
                if (this.lineSpacing == value)
                {
                    return;
                }
                this.lineSpacing = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [DefaultValue(DefaultTextFitMode)]
        [C1Category("Text")]
        [C1Description("Watermark.TextFitMode", "Specifies how text fits in page bounds. If this is not None, WordWrap is ignored.")]
        public TextFitMode TextFitMode
        {
            get
            {
                return this.textFitMode;
            }
            set
            {
                if (this.textFitMode == value)
                {
                    return;
                }
                this.textFitMode = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        [DefaultValue(DefaultOpacity)]
        [C1Category("Behavior")]
        [C1Description("Watermark.Opacity", "Specifies the opacity of this watermark or overlay, from 0 (transparent) to 1 (opaque). This property works only for text watermaks or overlays.")]
        public double Opacity
        {
            get
            {
                return this.opacity;
            }
            // The equality check comes before validation, so assigning the current value never
            // throws; any other value outside 0 to 1 raises ArgumentException and leaves the field
            // unchanged.
            set
            {
                if (this.opacity == value)
                {
                    return;
                }
                if (value < 0 || value > 1)
                {
                    throw new ArgumentException();
                }
                this.opacity = value;
                InvalidateStyleCache();
                NotifyDefinitionChanged();
            }
        }

        /// <summary>
        /// Applier for picture watermarks; Equals and GetHashCode compare only alignment and scale,
        /// so two appliers with the same pair are interchangeable.
        /// </summary>
        private class PictureAlignScaleStyle : StyleApplier
        {
            public PictureAlignEnum pictureAlignment;
            public PictureScaleEnum pictureScale;
            public override void SetAttributesInto(Style style)
            {
                // Scale and alignment are merged into one ImageAlign by the utility conversion and
                // set as the style's single ImageAlign attribute.
                ImageAlign imageAlign = Utils.PicturePropsToImageAlign(this.pictureScale, this.pictureAlignment);
                style.ImageAlign = imageAlign;
            }
            public override bool Equals(object obj)
            {
                PictureAlignScaleStyle other = obj as PictureAlignScaleStyle;
                if (other == null)
                {
                    return false;
                }
                return this.pictureAlignment == other.pictureAlignment && this.pictureScale == other.pictureScale;
            }
            public override int GetHashCode()
            {
                // XOR of the two enum values; equal appliers give equal hashes, while different
                // pairs may still collide.
                return (int)pictureAlignment ^ (int)pictureScale;
            }
        }

        /// <summary>
        /// Applier for text watermarks, holding a snapshot of every text setting taken when
        /// GetRenderFragment built it, with the color already scaled by Opacity.
        /// </summary>
        private class TextStyleHolder : StyleApplier
        {
            public Color foreColorValue;
            public byte[] fontData;
            public Font fontValue;
            public AlignHorzEnum textAlignHorz;
            public AlignVertEnum textAlignVert;
            public float angleValue;
            public double lineSpacingFactor;
            public bool wordWrapFlag;
            public WritingMode writingModeValue;
            public TextFitMode textFitModeValue;
            public override void SetAttributesInto(Style style)
            {
                style.TextAlignHorz = this.textAlignHorz;
                style.TextAlignVert = this.textAlignVert;
                style.WritingMode = this.writingModeValue;
                style.WordWrap = this.wordWrapFlag;
                // LineSpacing is kept as double on the watermark but the style takes a float, so
                // the value is narrowed here.
                style.LineSpacing = (float)this.lineSpacingFactor;
                style.TextAngle = this.angleValue;
                style.TextFitMode = this.textFitModeValue;
                style.ForeColor = this.foreColorValue;
                // Font and its raw font data are handed to the inherited SetMainAttributesInto
                // rather than set field by field.
                SetMainAttributesInto(this.fontValue, style, this.fontData);
            }
            public override bool Equals(object obj)
            {
                TextStyleHolder other = obj as TextStyleHolder;
                if (other == null)
                {
                    return false;
                }
                // Combines the base comparison with every snapshot field; colors go through
                // C1Colors.AreColorsEqual rather than the Color equality operator.
                return base.Equals(obj) && this.textAlignHorz == other.textAlignHorz && this.textAlignVert == other.textAlignVert && this.angleValue == other.angleValue && this.lineSpacingFactor == other.lineSpacingFactor && this.wordWrapFlag == other.wordWrapFlag &&
                    this.writingModeValue == other.writingModeValue && this.textFitModeValue == other.textFitModeValue && C1Colors.AreColorsEqual(this.foreColorValue, other.foreColorValue) && this.fontValue.Equals(other.fontValue);
            }
            public override int GetHashCode()
            {
                // Angle and line spacing are truncated to int for hashing, so 45.2 and 45.9 both
                // contribute 45; that keeps equal appliers hashing alike while close values may
                // collide.
                return base.GetHashCode() ^ (int)textAlignHorz ^ (int)textAlignVert ^ (int)angleValue ^ (int)lineSpacingFactor ^ (wordWrapFlag ? 1 : 0) ^ (int)writingModeValue ^ (int)textFitModeValue ^
                    foreColorValue.ToArgb() ^ fontValue.GetHashCode();
            }
        }
    }
}
