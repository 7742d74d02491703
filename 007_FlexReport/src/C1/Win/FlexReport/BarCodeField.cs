/*
 * Defines a report field that draws a barcode. It holds the barcode type, options, text (a literal
 * or a script expression), font, colour and alignment, and raises property change notifications
 * when any of them changes. At layout time CreateRenderObject builds a RenderBarCode and its
 * fragment inside the container. Each render object takes a cached style as its parent, built once
 * by CreateRenderStyle. UpdateRenderObject later pushes the current text, type and options into
 * that render object. A nested PropertyTable maps each property to a named write/read pair for
 * serialization, and ReadLegacyXml imports an older XML field as a QR code.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using C1.Win.Document.Serialization;
using C1.BarCode;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents a report field containing a barcode.
    /// </summary>
    public class BarCodeField : FieldBase, INotify
    {
        #region constants
        /// <summary>
        /// Passed as the default value when the barcode type is written by the property table.
        /// </summary>
        private const Document.BarCodeEnum DEFAULT_BARCODE = Document.BarCodeEnum.Code_2_of_5;
        private static readonly Color DEFAULT_FORECOLOR = C1.Win.Interop.C1Colors.Black;
        private const PictureAlignEnum DEFAULT_ALIGN = PictureAlignEnum.LeftTop;
        #endregion

        #region fields

        /// <summary>
        /// A single table shared by every instance and returned from GetPropsTable; it holds no
        /// per-field state.
        /// </summary>
        private static readonly BarCodeField.PropertyTable _propsBarCodeField = new BarCodeField.PropertyTable();
        private Document.BarCodeEnum barcode = DEFAULT_BARCODE;
        /// <summary>
        /// Reports its own edits back through INotify.ChangeValue, so changing an option raises
        /// this field's property change.
        /// </summary>
        private Document.BarcodeOptions barcodeOptions;
        private ScriptStringValue text;
        private Color foreColor = DEFAULT_FORECOLOR;
        private PictureAlignEnum align;
        /// <summary>
        /// Created with no parent font; the ParentReport setter later links it to the report's
        /// font.
        /// </summary>
        private FontHolder font;
        #endregion

        #region object model
        /// <summary>
        /// Initializes a new instance of the <see cref="BarCodeField"/> class.
        /// </summary>
        public BarCodeField()
        {
            barcodeOptions = new Document.BarcodeOptions();
            // Without this link, edits made directly on the options object would not notify the
            // field.
            barcodeOptions.Notify = this;

            // Host ties the script value to this field.
            text = new ScriptStringValue { Host = this };

            foreColor = DEFAULT_FORECOLOR;
            font = new FontHolder((FontHolder)null);
            // Subscribing here makes edits to the font's own properties both notify and drop
            // cached render objects, the same as replacing the font through the Font setter.
            font.PropertyChanged += new PropertyChangedEventHandler(Font_PropertyChanged);
        }

        /// <summary>
        /// Designer naming-convention hook for the Font property; the FONT writer in the property
        /// table also calls it to skip default fonts.
        /// </summary>
        private bool ShouldSerializeFont()
        {
            return font.ShouldSerialize();
        }

        private void ResetFont()
        {
            font.Reset();
        }

        /// <summary>
        /// Designer naming-convention hook; the BARCODE_OPTIONS writer repeats the same check on
        /// the options object.
        /// </summary>
        private bool ShouldSerializeBarcodeOptions()
        {
            return barcodeOptions.ShouldSerialize();
        }

        private void ResetBarcodeOptions()
        {
            barcodeOptions.Reset();
        }

        internal override IC1PropsTable GetPropsTable()
        {
            return _propsBarCodeField;
        }

        /// <summary>
        /// Creates an empty barcode field (used when copying).
        /// </summary>
        protected internal override ReportObject CreateSame()
        {
            return new BarCodeField();
        }
        private void Font_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged();
            InvalidateCachedRenderObjects();
        }
        #endregion

        #region IReportObject (inherited from FieldBase).

        /// <summary>
        /// Builds the shared render style from alignment, font and colour. ApplyFontToHolder is
        /// given the current text before FontData and Font are read, so those reads see whatever
        /// the report applied. With no parent report the holder is used as it stands.
        /// </summary>
        private void CreateRenderStyle()
        {
            BarCodeRenderState state = new BarCodeRenderState();
            this.ApplyStyle(state);
            state.Alignment = Align;
            ParentReport?.ApplyFontToHolder(Font, this.text?.ToString());
            state.ImageData = Font.FontData?.Data;
            state.RenderFont = Font.Font;
            state.TextColor = ForeColor;
            this.StyleCache.SetRelevantStyle(state);
        }

        /// <summary>
        /// Adds the barcode render object and its fragment to the container's area. The style is
        /// built lazily on the first call and then reused as the parent style for later items. Only
        /// the text is set here; type and options are applied in UpdateRenderObject.
        /// </summary>
        internal override FieldLayoutItem CreateRenderObject(SubSectionLayout container)
        {
            BarCodeLayoutItem item = new BarCodeLayoutItem(this);
            item.BarCode = new Document.RenderBarCode();
            item.BarCodeFragment = new Document.RenderBarCodeFragment(item.BarCode);
            container.Area.ChildObjects.Add(item.BarCode);
            container.AreaFragment.ChildFragments.Add(item.BarCodeFragment);
            // The barcode is never split vertically or horizontally.
            item.VerticalSplit = SplitBehavior.Never;
            item.HorizontalSplit = SplitBehavior.Never;
            item.BarCode.Text = this.text.Value;
            if (this.StyleCache.Style == null)
                this.CreateRenderStyle();
            item.BarCode.Style.Parents = this.StyleCache.Style;
            item.Bounds = this.RenderBounds;
            return item;
        }

        internal override void UpdateRenderObject(FieldLayoutItem item)
        {
            // If the cached style has been cleared since the item was created, it is rebuilt and
            // the item is re-parented to the new style.
            if (this.StyleCache.Style == null)
            {
                this.CreateRenderStyle();
                item.Render.Style.Parents = this.StyleCache.Style;
            }
            // The cast relies on the item's render object being the RenderBarCode created in
            // CreateRenderObject.
            Document.RenderBarCode barcode = (Document.RenderBarCode)item.Render;
            barcode.Text = this.text.Value;
            barcode.BarCodeType = this.BarCode;
            barcode.Options.AssignFrom(BarcodeOptions);
        }

        internal override void OnInitialize()
        {
            base.OnInitialize();
        }

        internal override void OnBeginRun()
        {
            base.OnBeginRun();
            // A run parses the text expression afresh, and so does the next one.
            this.text.Invalidate();
        }

        internal override void ResetScriptValues()
        {
            // Only expression texts are marked stale; a literal text keeps its value.
            base.ResetScriptValues();
            // The text is evaluated again for each record.
            if (this.text.IsExpression)
                this.text.MarkStale();
        }

        internal override void OnEndRun()
        {
            base.OnEndRun();
            // Invalidating here as well as in OnBeginRun leaves no parsed expression state behind
            // between runs.
            this.text.Invalidate();
        }

        /// <summary>
        /// Calculates the height of the field in Twips for the given width.
        /// </summary>
        /// <param name="width">The width in Twips.</param>
        internal override double GetHeightForWidth(double width)
        {
            double w;
            double h;
            // A width with a null height measures the height that width needs.
            this.Calc(width, null, out w, out h);
            return h;
        }

        /// <summary>
        /// Calculates the width of the field in Twips for the given height.
        /// </summary>
        /// <param name="height">The height in Twips.</param>
        internal override double GetWidthForHeight(double height)
        {
            double w;
            double h;
            // The mirror of GetHeightForWidth: a fixed height with a null width.
            this.Calc(null, height, out w, out h);
            return w;
        }

        internal override void GetAutoSize(out double width, out double height)
        {
            Calc(null, null, out width, out height);
        }

        /// <summary>
        /// A null width or height means that dimension is unconstrained; GetAutoSize passes both
        /// as null to get the barcode's natural size in twips.
        /// </summary>
        private void Calc(double? width, double? height, out double outWidth, out double outHeight)
        {
            // Measures from the current text value, barcode type, a text format derived from the
            // font, and the options.
            MeasureBarCodeSize(Text.Value, BarCode, GetTextFormat(Font), BarcodeOptions, width, height, out outWidth, out outHeight);
        }
        #endregion

        #region object model
        /// <summary>
        /// Gets or sets the object's parent <see cref="BraneLia"/> object.
        /// </summary>
        public override BraneLia ParentReport
        {
            get
            {
                return base.ParentReport;
            }
            [EditorBrowsable(EditorBrowsableState.Never)]
            set
            {
                base.ParentReport = value;

                // When the field is detached (value null) the font loses its parent font.
                this.font.ParentFont = (value != null) ? value.Font : null;
            }
        }

        /// <summary>
        /// Gets or sets the type of the barcode.
        /// </summary>
        [DefaultValue(Document.BarCodeEnum.None)]
        [C1Category("Data")]
        [C1Description("BarCodeField.BarCode", "The type of barcode.")]
        public Document.BarCodeEnum BarCode
        {
            get
            {
                return this.barcode;
            }
            set
            {
                // Setting the same type returns early with no notification. The render object's
                // type is refreshed in UpdateRenderObject, so no cache invalidation is done here.
                if (this.barcode == value)
                    return;
                this.barcode = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets the barcode options.
        /// </summary>
        /// <value>
        /// The barcode options.
        /// </value>
        [C1Category("Behavior")]
        [C1Description("BarCodeField.BarcodeOptions", "Additional barcode options.")]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public Document.BarcodeOptions BarcodeOptions
        {
            get
            {
                return this.barcodeOptions;
            }
        }

        /// <summary>
        /// Gets or sets the barcode text to encode.
        /// </summary>
        [C1Category("Data")]
        [C1Description("BarCodeField.Text", "Text or expression yielding the text encoded by the barcode.")]
        public ScriptStringValue Text
        {
            get
            {
                return this.text;
            }
            set
            {
                // A reference-equal value is ignored; otherwise TryAssign decides whether anything
                // changed, and only then is a notification raised.
                if (this.text == value)
                    return;
                if (this.text.TryAssign(value))
                {
                    this.OnPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets the barcode image align.
        /// </summary>
        [DefaultValue(DEFAULT_ALIGN)]
        [C1Category("Appearance")]
        [C1Description("BarCodeField.Align", "Determines how the barcode image is aligned within the field area.")]
        public PictureAlignEnum Align
        {
            get
            {
                return this.align;
            }
            set
            {
                if (this.align == value)
                    return;
                this.align = value;
                // Alignment is part of the cached render style, so cached render objects are
                // invalidated before notifying.
                this.InvalidateCachedRenderObjects();
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the font to draw text strings.
        /// </summary>
        [C1Category("Appearance")]
        [C1Description("BarCodeField.Font", "The text font.")]
        public FontHolder Font
        {
            get
            {
                return this.font;
            }
            set
            {
                // Assign returns false when nothing changed; in that case neither invalidation nor
                // notification happens.
                if (!this.font.Assign(value))
                    return;

                this.InvalidateCachedRenderObjects();
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the ForeColor.
        /// </summary>
        [DefaultValue(typeof(Color), "Black")]
        [C1Category("Appearance")]
        [C1Description("BarCodeField.ForeColor", "The foreground color.")]
        public Color ForeColor
        {
            get
            {
                return this.foreColor;
            }
            set
            {
                if (this.foreColor == value)
                    return;
                this.foreColor = value;
                this.InvalidateCachedRenderObjects();
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Assigns another source object into this instance.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <param name="assignName">if set to true the name will be assigned as well.</param>
        public override void AssignFrom(ReportObject source, bool assignName)
        {
            // The base copies common settings. If the source is not a BarCodeField, only those are
            // copied.
            base.AssignFrom(source, assignName);

            var other = source as BarCodeField;
            if (other == null)
                return;

            // Fields are written directly, bypassing the setters and their notifications and
            // invalidation. The font, options and text are copied into the existing objects,
            // keeping their hooks to this field.
            this.barcode = other.barcode;
            this.foreColor = other.foreColor;
            this.align = other.align;
            this.font.Assign(other.font);
            this.barcodeOptions.AssignFrom(other.barcodeOptions);
            this.text.AssignFrom(other.text);
        }
        
        #endregion

        #region INotify

        /// <summary>
        /// The passed value is ignored; any change reported by the options object becomes a plain
        /// property change on the field.
        /// </summary>
        void INotify.ChangeValue(object val)
        {
            OnPropertyChanged();
        }

        #endregion

        #region Legacy API

        /// <summary>
        /// Imports an older XML layout. With no CustomField child, only the base settings are read
        /// and the barcode type is left as it was. Otherwise the type is forced to QR code. Text,
        /// Calculated and PictureAlign are read from the field node itself, while symbol settings
        /// come from the CustomField child.
        /// </summary>
        internal override void ReadLegacyXml(Document.Serialization.XmlNodeWrapperBase xmlNode)
        {
            base.ReadLegacyXml(xmlNode);

            Document.Serialization.XmlNodeWrapperBase node = xmlNode.SelectSingleNode("CustomField");
            if (node == null)
                return;

            this.barcode = Document.BarCodeEnum.QRCode;
            // When Calculated is true the text becomes a script expression; otherwise it is a
            // literal value.
            if (Legacy.Utils.ReadBool(xmlNode, "Calculated", false))
                this.text.Expression = Legacy.Utils.ReadString(xmlNode, "Text", null);
            else
                this.text.Value = Legacy.Utils.ReadString(xmlNode, "Text", null);
            // Legacy fields default to centred alignment when PictureAlign is absent.
            this.align = Legacy.Utils.ReadEnum<PictureAlignEnum>(xmlNode, "PictureAlign", PictureAlignEnum.CenterMiddle);

            // The legacy symbol size is in pixels, default 3; it is converted to twips to become
            // the module size.
            int symbolSize = Legacy.Utils.ReadInt(node, "SymbolSize", 3);
            this.barcodeOptions.SizeOptions.ModuleSize = C1.Win.Document.Unit.Convert(symbolSize, C1.Win.Document.UnitTypeEnum.Pixel, C1.Win.Document.UnitTypeEnum.Twips);

            int codeVersion = Legacy.Utils.ReadInt(node, "CodeVersion", 0);
            // A legacy version of 0 maps to -1; any other number, for example 5, is kept as 5.
            this.barcodeOptions.QRCode.Version = (codeVersion == 0) ? -1 : codeVersion;
            // The stored integer is cast straight to the error level enum without range checking.
            this.barcodeOptions.QRCode.ErrorLevel = (QRCodeErrorLevel)Legacy.Utils.ReadInt(node, "ErrorCorrectionLevel", 0);
        }
        #endregion

        #region PropertyTable
        /// <summary>
        /// Provides serialization of the BarCodeField.
        /// </summary>
        private class PropertyTable : FieldBase.PropertyTableBase<BarCodeField>
        {
            /// <summary>
            /// These strings are the property names written to and read from the serialized layout.
            /// </summary>
            private const string TEXT = "Text";
            private const string BARCODETYPE = "BarCodeType";
            private const string BARCODE_OPTIONS = "BarcodeOptions";
            private const string ALIGN = "Align";
            private const string FONT = "Font";
            private const string FORE_COLOR = "ForeColor";

            /// <summary>
            /// Initializes a new instance of the <see cref="PropertyTable"/> class.
            /// </summary>
            public PropertyTable()
            {
                this.RegisterProp(TEXT,
                    delegate (C1WriterBase w, BarCodeField o)
                    {
                        // The text is written only when ShouldSerialize reports a non-default
                        // value.
                        if(o.text.ShouldSerialize(null))
                            w.WriteObject(TEXT, o.text, bIndirect: false, bSetCollectionOwner: false);
                    },
                    delegate (C1ReaderBase r, BarCodeField o)
                    {
                        r.ReadObject(o.text);
                    });
                this.RegisterProp(BARCODETYPE,
                    delegate (C1WriterBase w, BarCodeField o)
                    {
                        // The type is written with DEFAULT_BARCODE as its default value; the
                        // reader takes whatever enum value is stored.
                        w.WriteEnum<Document.BarCodeEnum>(BARCODETYPE, o.barcode, DEFAULT_BARCODE);
                    },
                    delegate (C1ReaderBase r, BarCodeField o)
                    {
                        o.barcode = r.ReadEnum<Document.BarCodeEnum>();
                    });
                this.RegisterProp(BARCODE_OPTIONS,
                    delegate (C1WriterBase w, BarCodeField o)
                    {
                        if (o.barcodeOptions.ShouldSerialize())
                            w.WriteObject(BARCODE_OPTIONS, o.barcodeOptions, bIndirect: false, bSetCollectionOwner: false);
                    },
                    delegate (C1ReaderBase r, BarCodeField o)
                    {
                        r.ReadObject(o.barcodeOptions);
                    });
                this.RegisterProp(ALIGN,
                    delegate (C1WriterBase w, BarCodeField o)
                    {
                        w.WriteEnum<PictureAlignEnum>(ALIGN, o.align, DEFAULT_ALIGN);
                    },
                    delegate (C1ReaderBase r, BarCodeField o)
                    {
                        o.align = r.ReadEnum<PictureAlignEnum>();
                    });
                this.RegisterProp(FONT,
                   delegate (C1WriterBase w, BarCodeField o)
                   {
                       // Defers to the same check the designer uses, so a default font is not
                       // written.
                       if(o.ShouldSerializeFont())
                            FontSerializer.Write(w, FONT, o.font);
                   },
                   delegate (C1ReaderBase r, BarCodeField o)
                   {
                       FontSerializer.Read(r, o.font);
                   });
                this.RegisterProp(FORE_COLOR,
                    delegate (C1WriterBase w, BarCodeField o)
                    {
                        // Written with black as the default colour.
                        w.WriteColor(FORE_COLOR, o.foreColor, DEFAULT_FORECOLOR);
                    },
                    delegate (C1ReaderBase r, BarCodeField o)
                    {
                        o.foreColor = r.ReadColor();
                    });
            }
        }
        #endregion

        #region BarCodeRenderState
        /// <summary>
        /// Captures the attributes that make up the field's render style. Equals and GetHashCode
        /// let two states built from the same settings compare as equal.
        /// </summary>
        internal class BarCodeRenderState : FieldBase.RenderStateBase
        {
            public PictureAlignEnum Alignment;
            public byte[] ImageData;
            public Font RenderFont;
            public Color TextColor;

            public override void SetAttributesInto(Document.Style style)
            {
                base.SetAttributesInto(style);
                C1.Win.Document.ImageAlignHorzEnum imageAlignHorz;
                Document.ImageAlignVertEnum imageAlignVert;
                // Splits the single picture alignment into separate horizontal and vertical
                // document alignments.
                Utils.PictureAlignToDocAlign(this.Alignment,
                    out imageAlignHorz, out imageAlignVert);

                style.ImageAlign = new C1.Win.Document.ImageAlign(imageAlignHorz, imageAlignVert);

                style.ForeColor = this.TextColor;
                // The shared base helper applies the font and image data.
                SetMainAttributesInto(this.RenderFont, style, this.ImageData);
            }

            public override bool Equals(object obj)
            {
                BarCodeRenderState other = obj as BarCodeRenderState;
                if (other == null)
                {
                    return false;
                }

                // Compares the base state, alignment, font and colour; colours go through
                // AreColorsEqual rather than ==.
                return (base.Equals(obj) && this.Alignment == other.Alignment
                    && this.RenderFont.Equals(other.RenderFont) && C1.Win.Interop.C1Colors.AreColorsEqual(this.TextColor, other.TextColor));
            }

            public override int GetHashCode()
            {
                // XORs the base hash with the font hash, the alignment's integer value and the
                // colour's ARGB value.
                return (base.GetHashCode()) ^ (this.RenderFont.GetHashCode()) ^ ((int)this.Alignment) ^ (this.TextColor.ToArgb());
            }
        }

        #endregion

    }
}
