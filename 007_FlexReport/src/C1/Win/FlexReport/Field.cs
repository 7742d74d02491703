using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Xml;
using C1.Win.FlexReport.Legacy;
using C1.Win.FlexReport.Rendering;
using C1.Win.FlexReport.ScriptEngine;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.Document.Util;
using C1.BarCode;

namespace C1.Win.FlexReport
{
    using RenderObject = C1.Win.Document.RenderObject;
    using RenderValue = C1.Win.Document.RenderValue;
    using RenderValueFragment = C1.Win.Document.RenderValueFragment;
    using DocUtils = C1.Win.Document.Utils;
    using LegacyUtils = C1.Win.FlexReport.Legacy.Utils;


    /// <summary>
    /// Represents a field (textbox) object in a report.
    /// </summary>
    public class Field : FieldBase, IFieldRenderHost, C1.BarCode.INotify
    {
        /// <summary>
        /// Distinct single-bit masks kept in the inherited flags word through GetFlag/SetFlag; the
        /// reader lambdas and ReadLegacyXml also write these bits directly into flags.
        /// </summary>
        private const int CalculatedFlag = 2;
        private const int ValueEvaluatedFlag = 4;
        private const int RtfFlag = 8;
        private const int HideDuplicatesFlag = 16;
        private const int WordWrapFlag = 32;
        /// <summary>
        /// Base for LineSpacing, which is a percentage: MeasureText divides by this value, so 150
        /// becomes a line spacing factor of 1.5.
        /// </summary>
        internal const double DefaultLineSpacing = 100d;
        /// <summary>
        /// Glyph strings that FormatValue returns in place of the value when the field is a check
        /// box, cross box or radio button, one string each for the checked and unchecked states.
        /// </summary>
        private const string CheckedBoxGlyph = "\uF0FE";
        private const string CrossedBoxGlyph = "\uF0FD";
        private const string UncheckedBoxGlyph = "\uF0A8";
        private const string CheckedRadioGlyph = "\uF0A4";
        private const string UncheckedRadioGlyph = "\uF0A1";

        private static readonly System.Drawing.Color DefaultForeColor = C1.Win.Interop.C1Colors.Black;
        /// <summary>
        /// One property table is shared by every Field instance and returned from GetPropsTable; it
        /// holds only the serializer delegates, not per-field state.
        /// </summary>
        private static readonly FieldPropsTable PropsTable = new FieldPropsTable();

        private string format;
        private System.Drawing.Color foreColor;
        private PictureAlignEnum pictureAlign;
        private PictureScaleEnum pictureScale;
        private FontHolder font;
        private float textAngle;
        private string text;
        private CheckBoxEnum checkBox;
        private C1.Win.Document.BarCodeEnum barCode;
        private PictureHolder picture;
        private RunningSumEnum runningSum;
        private ShapeBase shape;
        /// <summary>
        /// Report object rendered inside this field; when it is set, subreport mode takes
        /// precedence over every other render mode.
        /// </summary>
        private BraneLia subreport;
        private C1.Win.Document.BarcodeOptions barcodeOptions;
        private C1.Win.Document.WritingMode writingMode;
        private RenderMode renderMode;
        /// <summary>
        /// Holds the subreport's rendered output from the latest RenderSubreport call; it is
        /// cleared at the end of a run and when the layout cache is cleared, and the
        /// IFieldRenderHost members append child items into it.
        /// </summary>
        private AreaContainer subreportContainer;
        /// <summary>
        /// Expression whose value depends on identifiers only known in a second pass; EvaluateValue
        /// stores it, and CreateRenderObject turns it into a deferred update of the rendered text.
        /// </summary>
        private Expression secondPassExpression;
        /// <summary>
        /// Cached result of EvaluateValue, read lazily through Value while the ValueEvaluated flag
        /// is set.
        /// </summary>
        private object value;
        /// <summary>
        /// Previous value, used both as the running-sum accumulator and as the comparison value for
        /// duplicate detection; it is reset at the start of a run and, for group sums, by
        /// ResetRunningSum.
        /// </summary>
        private object previousValue;
        /// <summary>
        /// Alignment used to build the cached text style; when a new value resolves to a different
        /// alignment, UpdateTextStyle drops the cached style so a new one is built.
        /// </summary>
        private C1.Win.Document.AlignHorzEnum lastHorzAlign;
        private C1.Win.Document.AlignVertEnum lastVertAlign;
        private bool isDuplicate;
        private FieldAlignEnum align = FieldAlignEnum.General;
        private double lineSpacing = DefaultLineSpacing;

        /// <summary>
        /// The defaults set here match the DefaultValue attributes and the defaults that the
        /// serializers compare against: word wrap on, and duplicate hiding, calculation and RTF
        /// off.
        /// </summary>
        public Field()
        {
            SetFlag(HideDuplicatesFlag, false);
            SetFlag(WordWrapFlag, true);
            SetFlag(CalculatedFlag, false);
            SetFlag(RtfFlag, false);
            foreColor = DefaultForeColor;
            // The font starts with no parent font; the ParentReport setter later links it to the
            // report's font, and font changes both raise a property change and invalidate the
            // layout.
            font = new FontHolder((FontHolder)null);
            font.PropertyChanged += OnFontPropertyChanged;
        }

        private bool ShouldSerializeFont()
        {
            return font.ShouldSerialize();
        }

        public void ResetFont()
        {
            font.Reset();
        }

        private bool ShouldSerializeShape()
        {
            return shape != null;
        }

        private void ResetShape()
        {
            Shape = null;
        }

        /// <summary>
        /// Options are written only for a field that actually is a barcode, so a field whose
        /// barcode type was switched back to None does not persist its stale options.
        /// </summary>
        private bool ShouldSerializeBarcodeOptions()
        {
            return barCode != C1.Win.Document.BarCodeEnum.None && barcodeOptions != null && barcodeOptions.ShouldSerialize();
        }

        private void ResetBarcodeOptions()
        {
            if (barcodeOptions != null)
                barcodeOptions.Reset();
        }

        internal override IC1PropsTable GetPropsTable()
        {
            return PropsTable;
        }

        /// <summary>
        /// Creates an empty field of the same kind (used when copying).
        /// </summary>
        protected internal override ReportObject CreateSame()
        {
            // Creates an instance of the runtime type so that copying a subclass yields the
            // subclass, which the copy is then filled from by AssignFrom.
            return (ReportObject)System.Activator.CreateInstance(GetType());
        }

        /// <summary>
        /// Writes extra properties only for subclasses and only to an XML writer: a
        /// CustomProperties element holding what BraneLia.WritePropertiesToXml emits, followed by
        /// whatever the subclass's Save override writes.
        /// </summary>
        private void WriteCustomProperties(C1WriterBase writer)
        {
            if (GetType() == typeof(Field))
                return;
            C1XmlWriter xmlWriter = writer as C1XmlWriter;
            if (xmlWriter == null)
                return;
            xmlWriter.XmlWriter.WriteStartElement("CustomProperties");
            BraneLia.WritePropertiesToXml(this, xmlWriter.XmlWriter);
            Save(xmlWriter.XmlWriter);
            xmlWriter.XmlWriter.WriteEndElement();
        }

        /// <summary>
        /// Mirrors WriteCustomProperties: for subclasses reading from an XML node reader, it
        /// restores properties from the current element and then passes the element's child nodes
        /// to the subclass's Load override.
        /// </summary>
        private void ReadCustomProperties(C1ReaderBase reader)
        {
            if (GetType() == typeof(Field))
                return;
            C1XmlNodeReader xmlReader = reader as C1XmlNodeReader;
            if (xmlReader == null)
                return;
            XmlNodeWrapperBase element = xmlReader.CurrentXmlElement;
            if (element == null)
                return;
            BraneLia.ReadPropertiesFromXml(this, element);
            XmlNodeWrapper wrapper = element as XmlNodeWrapper;
            if (wrapper == null)
                return;
            Load(wrapper.Node.ChildNodes);
        }

        /// <summary>
        /// Moves the change subscription from the old shape to the new one, so that edits made
        /// inside the current shape raise this field's PropertyChanged and a detached shape no
        /// longer does.
        /// </summary>
        private void SetShape(ShapeBase newShape)
        {
            if (shape != null)
                shape.PropertyChanged -= OnShapePropertyChanged;
            shape = newShape;
            if (shape != null)
                shape.PropertyChanged += OnShapePropertyChanged;
        }

        /// <summary>
        /// Only a calculated value is discarded; a literal value is kept because the Text setter
        /// assigns it directly. The cleared flag makes the next Value read evaluate again.
        /// </summary>
        private void ResetCalculatedValue()
        {
            if (Calculated)
            {
                value = null;
                ValueEvaluated = false;
                secondPassExpression = null;
            }
        }

        private void OnShapePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged();
        }

        private void OnFontPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged();
            InvalidateLayout();
        }

        /// <summary>
        /// Barcode style combines the common field style with picture alignment, font and text
        /// color, and is stored as the cached style that every barcode item of this field uses as
        /// its parent.
        /// </summary>
        private void CreateBarCodeStyle()
        {
            BarCodeField.BarCodeRenderState style = new BarCodeField.BarCodeRenderState();
            ApplyStyle(style);
            style.Alignment = PictureAlign;
            style.RenderFont = Font.Font;
            style.TextColor = ForeColor;
            StyleCache.SetRelevantStyle(style);
        }

        /// <summary>
        /// Adds the new barcode render object and its fragment to the section area in step, giving
        /// it the cached style as its parent; barcodes are never split horizontally.
        /// </summary>
        private BarCodeLayoutItem CreateBarCodeItem(SubSectionLayout section)
        {
            BarCodeLayoutItem item = new BarCodeLayoutItem(this);
            item.BarCode = new RenderBarCode();
            item.BarCodeFragment = new RenderBarCodeFragment(item.BarCode);
            section.Area.ChildObjects.Add(item.BarCode);
            section.AreaFragment.ChildFragments.Add(item.BarCodeFragment);
            if (StyleCache.Style == null)
                CreateBarCodeStyle();
            item.BarCode.Style.Parents = StyleCache.Style;
            item.VerticalSplit = SplitHorzBehavior;
            item.HorizontalSplit = SplitBehavior.Never;
            return item;
        }

        /// <summary>
        /// The style is rebuilt only when the cache was cleared. The text, type and options are
        /// refreshed on every update, so each record gets its own barcode content.
        /// </summary>
        private void UpdateBarCodeItem(BarCodeLayoutItem item)
        {
            if (StyleCache.Style == null)
            {
                CreateBarCodeStyle();
                item.BarCode.Style.Parents = StyleCache.Style;
            }
            item.BarCode.Text = FormatValue(Value);
            item.BarCode.BarCodeType = BarCode;
            item.BarCode.Options.AssignFrom(BarcodeOptions);
        }

        /// <summary>
        /// Value items appear only in Duplicate mode, so this style carries just the common field
        /// appearance and no text.
        /// </summary>
        private void CreateValueStyle(ValueLayoutItem item)
        {
            FieldBase.RenderStateBase style = new FieldBase.RenderStateBase();
            ApplyStyle(style);
            StyleCache.SetRelevantStyle(style);
        }

        /// <summary>
        /// Duplicate mode places an empty RenderValue at the field's position, so the border and
        /// background still render while the repeated value is hidden.
        /// </summary>
        private ValueLayoutItem CreateValueItem(SubSectionLayout section)
        {
            ValueLayoutItem item = new ValueLayoutItem(this);
            item.Value = new RenderValue();
            item.ValueFragment = new RenderValueFragment(item.Value);
            section.Area.ChildObjects.Add(item.Value);
            section.AreaFragment.ChildFragments.Add(item.ValueFragment);
            item.VerticalSplit = SplitHorzBehavior;
            item.HorizontalSplit = SplitVertBehavior;
            CreateValueStyle(item);
            item.Value.Style.Parents = StyleCache.Style;
            return item;
        }

        private void UpdateValueItem(ValueLayoutItem item)
        {
            if (StyleCache.Style == null)
            {
                CreateValueStyle(item);
                item.Value.Style.Parents = StyleCache.Style;
            }
        }

        /// <summary>
        /// Alignment is derived from both Align and the current value, so the same field can
        /// resolve to different alignments for different records. A change in alignment drops the
        /// cached style and forces a new one; a freshly built style is always attached as the
        /// parent, while an existing cached style is attached only when assignParents is set, that
        /// is for newly created items.
        /// </summary>
        private void UpdateTextStyle(FormattedValueRenderObject item, object fieldValue, bool assignParents, bool isCheckBox)
        {
            C1.Win.Document.AlignHorzEnum horzAlign;
            C1.Win.Document.AlignVertEnum vertAlign;
            Utils.FieldAlignEnumToDocAlign(Align, fieldValue, out horzAlign, out vertAlign);
            if (horzAlign != lastHorzAlign || vertAlign != lastVertAlign)
            {
                lastHorzAlign = horzAlign;
                lastVertAlign = vertAlign;
                StyleCache.NullRelevantStyle();
            }
            if (StyleCache.Style == null)
            {
                System.Drawing.Font sysFont = Font.Font;
                TextStyleBase style;
                if (isCheckBox)
                {
                    style = new TextStyleBase();
                }
                else
                {
                    ExtendedTextStyle extendedStyle = new ExtendedTextStyle();
                    extendedStyle.fontName = sysFont.Name;
                    extendedStyle.lineSpacing = LineSpacing;
                    extendedStyle.wordWrap = WordWrap;
                    style = extendedStyle;
                }
                ApplyStyle(style);
                style.horzAlign = horzAlign;
                style.vertAlign = vertAlign;
                style.foreColor = ForeColor;
                style.fontStyle = sysFont.Style;
                style.fontSize = sysFont.Size;
                style.gdiCharSet = sysFont.GdiCharSet;
                style.textAngle = TextAngle;
                style.writingMode = WritingMode;
                StyleCache.SetRelevantStyle(style);
                item.RenderTextOrigin.Style.Parents = StyleCache.Style;
                return;
            }
            if (assignParents)
                item.RenderTextOrigin.Style.Parents = StyleCache.Style;
        }

        /// <summary>
        /// Builds a RenderValue that holds both the raw value and its display text together with
        /// the format string, adds it and its fragment to the section, and sets which edges the
        /// item owns from alignment, auto size and writing mode before applying the style.
        /// </summary>
        private FormattedValueRenderObject CreateTextItem(SubSectionLayout section, object fieldValue, string displayText, bool isCheckBox)
        {
            FormattedValueRenderObject item = new FormattedValueRenderObject(this);
            RenderValue renderValue = new RenderValue();
            item.RenderTextOrigin = renderValue;
            item.FragmentDefaultMode = new RenderValueFragment(renderValue);
            section.Area.ChildObjects.Add(renderValue);
            section.AreaFragment.ChildFragments.Add(item.FragmentDefaultMode);
            item.VerticalSplit = SplitHorzBehavior;
            item.HorizontalSplit = SplitVertBehavior;
            item.SetOwnHorizontalLines(Align, ActualAutoWidth, WritingMode);
            item.SetOwnVerticalLines(Align, ActualAutoHeight, WritingMode);
            renderValue.SetValue(fieldValue, displayText, Format);
            UpdateTextStyle(item, fieldValue, true, isCheckBox);
            return item;
        }

        /// <summary>
        /// Reads Value again, which can trigger evaluation, and reformats it, so a reused item
        /// shows the current record; the style's parent is left unchanged unless the style has to
        /// be rebuilt.
        /// </summary>
        private void UpdateTextItem(FormattedValueRenderObject item)
        {
            object fieldValue = Value;
            string displayText = FormatValue(fieldValue);
            ((RenderValue)item.RenderTextOrigin).SetValue(fieldValue, displayText, Format);
            UpdateTextStyle(item, fieldValue, false, checkBox != CheckBoxEnum.NoCheckBox);
        }

        private void CreateRtfStyle()
        {
            FieldBase.RenderStateBase style = new FieldBase.RenderStateBase();
            ApplyStyle(style);
            StyleCache.SetRelevantStyle(style);
        }

        /// <summary>
        /// The RTF render object receives markup from RtfField.GetRichTextString, which combines
        /// the display text with the field's font, color and alignment.
        /// </summary>
        private RtfLayoutItem CreateRtfItem(SubSectionLayout section, string rtfText)
        {
            RtfLayoutItem item = new RtfLayoutItem(this);
            item.Rtf = new RenderRtf();
            item.RtfFragment = new RenderRtfFragment(item.Rtf);
            section.Area.ChildObjects.Add(item.Rtf);
            section.AreaFragment.ChildFragments.Add(item.RtfFragment);
            if (StyleCache.Style == null)
                CreateRtfStyle();
            item.Rtf.Style.Parents = StyleCache.Style;
            item.VerticalSplit = SplitHorzBehavior;
            item.HorizontalSplit = SplitVertBehavior;
            item.Rtf.Rtf = RtfField.GetRichTextString(rtfText, Font.Font, ForeColor, Align);
            return item;
        }

        private void UpdateRtfItem(RtfLayoutItem item)
        {
            if (StyleCache.Style == null)
            {
                CreateRtfStyle();
                item.Rtf.Style.Parents = StyleCache.Style;
            }
        }

        /// <summary>
        /// Image style records the picture alignment and scaling along with the common field
        /// appearance.
        /// </summary>
        private void CreateImageStyle()
        {
            ImageField.ImageStyle style = new ImageField.ImageStyle();
            style.pictureAlign = PictureAlign;
            style.pictureScale = PictureScale;
            ApplyStyle(style);
            StyleCache.SetRelevantStyle(style);
        }

        /// <summary>
        /// A loaded image is wrapped in a C1Image; otherwise the image is referenced by its name.
        /// When disposeImage is set, the source image is disposed after it has been handed to the
        /// C1Image.
        /// </summary>
        private ImageLayoutItem CreateImageItem(SubSectionLayout section, System.Drawing.Image image, string imageName, bool disposeImage)
        {
            ImageLayoutItem item = new ImageLayoutItem(this);
            item.Image = new RenderImage();
            item.ImageFragment = new RenderImageFragment(item.Image);
            section.Area.ChildObjects.Add(item.Image);
            section.AreaFragment.ChildFragments.Add(item.ImageFragment);
            if (StyleCache.Style == null)
                CreateImageStyle();
            item.Image.Style.Parents = StyleCache.Style;
            item.VerticalSplit = SplitHorzBehavior;
            item.HorizontalSplit = SplitVertBehavior;
            if (image != null)
                item.Image.Image = new C1Image(image);
            else
                item.Image.ImageName = imageName;
            if (disposeImage)
                image.Dispose();
            return item;
        }

        private void UpdateImageItem(ImageLayoutItem item)
        {
            if (StyleCache.Style == null)
            {
                CreateImageStyle();
                item.Image.Style.Parents = StyleCache.Style;
            }
        }

        private void CreateSubreportStyle()
        {
            FieldBase.RenderStateBase style = new FieldBase.RenderStateBase();
            ApplyStyle(style);
            StyleCache.SetRelevantStyle(style);
        }

        /// <summary>
        /// Rather than building a new object, this reuses the subreport container produced by
        /// RenderSubreport as the layout item, attaches its render object and fragment to the
        /// section, and fits the body to the width of the field's render bounds.
        /// </summary>
        private AreaContainer CreateSubreportItem(SubSectionLayout section)
        {
            section.Area.ChildObjects.Add(subreportContainer.Render);
            section.AreaFragment.ChildFragments.Add(subreportContainer.Fragment);
            subreportContainer.VerticalSplit = SplitHorzBehavior;
            subreportContainer.HorizontalSplit = SplitVertBehavior;
            if (StyleCache.Style == null)
                CreateSubreportStyle();
            subreportContainer.Render.Style.Parents = StyleCache.Style;
            subreportContainer.AdjustBodyWidth(RenderBounds.Width);
            return subreportContainer;
        }

        private void UpdateSubreportItem(AreaContainer item)
        {
            if (StyleCache.Style == null)
            {
                CreateSubreportStyle();
                item.Render.Style.Parents = StyleCache.Style;
            }
        }

        /// <summary>
        /// A shape is stroked with a single line, taken from the first side in the order left, top
        /// and right whose actual width is non-zero; if none of these has a width, the bottom side
        /// is used as it is.
        /// </summary>
        private void CreateShapeStyle()
        {
            BorderBackgroundStyle style = new BorderBackgroundStyle();
            if (!DoubleExtensions.IsEqual(Border.Left.ActualWidth, 0d))
                style.border = Border.Left;
            else if (!DoubleExtensions.IsEqual(Border.Top.ActualWidth, 0d))
                style.border = Border.Top;
            else if (!DoubleExtensions.IsEqual(Border.Right.ActualWidth, 0d))
                style.border = Border.Right;
            else
                style.border = Border.Bottom;
            style.background = Background;
            StyleCache.SetRelevantStyle(style);
        }

        /// <summary>
        /// The render shape gets a clone of the field's shape, so later edits to the field do not
        /// change items that were already laid out; UpdateShapeItem instead copies the current
        /// geometry into the existing clone.
        /// </summary>
        private ShapeLayoutItem CreateShapeItem(SubSectionLayout section)
        {
            ShapeLayoutItem item = new ShapeLayoutItem(this);
            item.Shape = new RenderShape();
            item.ShapeFragment = new RenderShapeFragment(item.Shape);
            section.Area.ChildObjects.Add(item.Shape);
            section.AreaFragment.ChildFragments.Add(item.ShapeFragment);
            if (StyleCache.Style == null)
                CreateShapeStyle();
            item.Shape.Style.Parents = StyleCache.Style;
            item.VerticalSplit = SplitHorzBehavior;
            item.HorizontalSplit = SplitVertBehavior;
            item.Shape.Shape = Shape.Clone();
            return item;
        }

        private void UpdateShapeItem(ShapeLayoutItem item)
        {
            if (StyleCache.Style == null)
            {
                CreateShapeStyle();
                item.Shape.Style.Parents = StyleCache.Style;
            }
            item.Shape.Shape.AssignFrom(Shape);
        }

        /// <summary>
        /// Without a check box, a calculated value is formatted with Format and the report culture,
        /// a literal non-null value is converted by the scope stack without applying Format, and a
        /// null value becomes an empty string. With a check box, a value that converts to a number
        /// selects a glyph: 0 gives the unchecked glyph and 2.5 the checked one. A value that does
        /// not convert gives null.
        /// </summary>
        private string FormatValue(object fieldValue)
        {
            if (checkBox == CheckBoxEnum.NoCheckBox)
            {
                if (Calculated)
                    return DocUtils.FormatValueC1Report(format, ParentReport.ActualCulture, fieldValue);
                if (!DocUtils.IsNull(fieldValue))
                    return ParentReport.ScopeStack.ValueToString(fieldValue);
                return string.Empty;
            }
            double number;
            if (ParentReport.ScopeStack.TryToDbl(fieldValue, false, out number))
            {
                bool isChecked = number != 0d;
                switch (checkBox)
                {
                    case CheckBoxEnum.CheckBox:
                        return isChecked ? CheckedBoxGlyph : UncheckedBoxGlyph;
                    case CheckBoxEnum.CrossBox:
                        return isChecked ? CrossedBoxGlyph : UncheckedBoxGlyph;
                    case CheckBoxEnum.RadioButton:
                        return isChecked ? CheckedRadioGlyph : UncheckedRadioGlyph;
                }
            }
            return null;
        }

        /// <summary>
        /// Chooses the render mode in a fixed order of precedence: subreport, shape, duplicate,
        /// barcode, image, check box, RTF, then plain text. The value is formatted only when the
        /// picture supplies no image. GetRenderContent can then replace the text or supply an
        /// image, and duplicates are suppressed only when no image results; for example,
        /// HideDuplicates with an unchanged value gives Duplicate even if BarCode is set.
        /// </summary>
        private void ResolveRenderMode(out RenderMode mode, out object content, out string displayText, out bool disposeImage, out string imageName)
        {
            content = null;
            displayText = string.Empty;
            imageName = null;
            disposeImage = false;
            if (subreport != null)
            {
                content = subreportContainer;
                mode = RenderMode.Subreport;
                return;
            }
            if (shape != null)
            {
                content = shape;
                mode = RenderMode.Shape;
                return;
            }
            System.Drawing.Image image = null;
            // A picture name takes precedence over a loaded picture image; a name suppresses value
            // formatting as well.
            if (picture != null)
            {
                if (!string.IsNullOrEmpty(picture.ImageName))
                    imageName = picture.ImageName;
                else if (picture.Image != null)
                    image = picture.Image;
            }
            if (image == null && string.IsNullOrEmpty(imageName))
            {
                content = Value;
                displayText = FormatValue(content);
            }
            GetRenderContent(ref displayText, ref image, ref disposeImage, false);
            if (image == null && string.IsNullOrEmpty(imageName))
            {
                if (HideDuplicates && isDuplicate)
                {
                    mode = RenderMode.Duplicate;
                    return;
                }
            }
            else if (image != null)
            {
                // A concrete image wins over a name, so Image mode carries exactly one of the two.
                imageName = null;
            }
            if (barCode != C1.Win.Document.BarCodeEnum.None)
            {
                mode = RenderMode.BarCode;
                return;
            }
            if (image != null || !string.IsNullOrEmpty(imageName))
            {
                content = image;
                mode = RenderMode.Image;
                return;
            }
            if (checkBox != CheckBoxEnum.NoCheckBox)
            {
                mode = RenderMode.CheckBox;
                return;
            }
            if (RTF)
            {
                mode = RenderMode.Rtf;
                return;
            }
            mode = RenderMode.Text;
        }

        /// <summary>
        /// Width and height are in twips; a given dimension limits the layout and is returned
        /// unchanged, while a missing dimension is measured. Empty text measures as the given
        /// dimensions, or 0 for missing ones.
        /// </summary>
        private void MeasureText(string displayText, object fieldValue, double? width, double? height, out double resultWidth, out double resultHeight)
        {
            if (string.IsNullOrEmpty(displayText))
            {
                resultWidth = width.HasValue ? width.Value : 0d;
                resultHeight = height.HasValue ? height.Value : 0d;
                return;
            }
            IC1TextMeasurementContext context = ParentReport.TextMeasurement;
            C1TextLayout layout = context.TextLayout;
            layout.Clear();
            // Twip limits are converted to pixels for the layout engine, and the measured pixel
            // size is converted back to twips below, so callers work in twips throughout.
            layout.MaxWidth = width.HasValue ? C1TextMeasurementContextExt.ToPixelsX(context, width.Value, UnitTypeEnum.Twip) : null;
            layout.MaxHeight = height.HasValue ? C1TextMeasurementContextExt.ToPixelsY(context, height.Value, UnitTypeEnum.Twip) : null;
            layout.GdiCompatible = false;
            layout.WordWrap = WordWrap;
            layout.RightToLeft = ActualRightToLeft;
            layout.NewParagraph = true;
            layout.JustifyLastLine = false;
            // Top and left alignment and no indent are used because only the size of the text
            // block is needed here; the field's actual alignment affects placement, not size.
            layout.LinesAlign = C1.Win.Document.AlignVertEnum.Top;
            layout.LineSpacing = LineSpacing / DefaultLineSpacing;
            layout.TextAlign = C1.Win.Document.AlignHorzEnum.Left;
            layout.TextAngle = TextAngle;
            layout.TextIndent = 0d;
            layout.WritingMode = WritingMode;
            layout.AddText(displayText, GetTextFormat(Font));
            layout.MeasureAutoSize();
            resultWidth = width.HasValue ? width.Value : C1TextMeasurementContextExt.FromPixelsX(context, layout.Width, UnitTypeEnum.Twip);
            resultHeight = height.HasValue ? height.Value : C1TextMeasurementContextExt.FromPixelsY(context, layout.Height, UnitTypeEnum.Twip);
        }

        private void MeasureBarCode(string displayText, double? width, double? height, out double resultWidth, out double resultHeight)
        {
            // Barcodes are measured from the formatted display text, so a calculated barcode is
            // sized by its evaluated value.
            MeasureBarCodeSize(displayText, BarCode, GetTextFormat(Font), BarcodeOptions, width, height, out resultWidth, out resultHeight);
        }

        /// <summary>
        /// Returns the RTF height at the given width, measured with the report's Graphics using the
        /// same font, color and alignment that CreateRtfItem applies.
        /// </summary>
        private double MeasureRtf(string rtfText, double width)
        {
            return RtfField.MeasureRtfHeight(rtfText, width, ParentReport.Graphics, true, Font.Font, ForeColor, Align);
        }

        /// <summary>
        /// Shared sizing routine behind GetHeightForWidth, GetWidthForHeight and GetAutoSize; each
        /// passes the known dimension and leaves the unknown one null. It resolves the mode exactly
        /// as rendering does, so the measured size matches what will be drawn.
        /// </summary>
        private void ComputeSize(double? width, double? height, out double resultWidth, out double resultHeight)
        {
            object content;
            string displayText;
            bool disposeImage;
            RenderMode mode;
            string imageName;
            ResolveRenderMode(out mode, out content, out displayText, out disposeImage, out imageName);
            C1.Win.Interop.Thickness insets;
            switch (mode)
            {
                case RenderMode.BarCode:
                    MeasureBarCode(displayText, width, height, out resultWidth, out resultHeight);
                    return;
                // RTF always measures height against a width, falling back to the content width
                // when none is given, because RTF height depends on wrapping.
                case RenderMode.Rtf:
                    resultWidth = width.HasValue ? width.Value : base.GetContentWidth();
                    if (height.HasValue)
                    {
                        resultHeight = height.Value;
                        return;
                    }
                    resultHeight = MeasureRtf(displayText, resultWidth);
                    return;
                // A subreport is as tall as its rendered container; without a width, the field's
                // layout width minus the insets is used.
                case RenderMode.Subreport:
                    insets = GetInsets();
                    resultWidth = width.HasValue ? width.Value : LayoutWidth - insets.Left - insets.Right;
                    if (height.HasValue)
                    {
                        resultHeight = height.Value;
                        return;
                    }
                    resultHeight = subreportContainer.Height;
                    return;
                case RenderMode.CheckBox:
                case RenderMode.Text:
                    MeasureText(displayText, content, width, height, out resultWidth, out resultHeight);
                    return;
                // Shapes ignore the requested sizes and always fill the layout box minus the
                // insets, so they neither grow nor shrink with content.
                case RenderMode.Shape:
                    insets = GetInsets();
                    resultWidth = LayoutWidth - insets.Left - insets.Right;
                    resultHeight = LayoutHeight - insets.Top - insets.Bottom;
                    return;
                // A missing dimension comes from the image's natural size and is not scaled to
                // keep the aspect ratio; for example, a given width of 1440 with no height returns
                // the image's own height.
                case RenderMode.Image:
                    System.Drawing.Image image = content as System.Drawing.Image;
                    C1.Win.Interop.Size size = DocUtils.ZeroSize;
                    if (image != null)
                    {
                        if (!width.HasValue || !height.HasValue)
                            size = Utils.GetImageSize(image);
                    }
                    else if (!width.HasValue || !height.HasValue)
                    {
                        if (picture.Image != null)
                            size = Utils.GetImageSize(picture.Image);
                    }
                    resultWidth = width.HasValue ? width.Value : size.Width;
                    resultHeight = height.HasValue ? height.Value : size.Height;
                    if (disposeImage)
                    {
                        image.Dispose();
                        return;
                    }
                    break;
                case RenderMode.Duplicate:
                    resultWidth = width.HasValue ? width.Value : base.GetContentWidth();
                    resultHeight = height.HasValue ? height.Value : GetContentHeight();
                    return;
                default:
                    throw new InvalidOperationException();
            }
        }

        /// <summary>
        /// A new container is created on each call, so every evaluation starts with an empty
        /// subreport body. An invisible field keeps the empty container and does not run the
        /// subreport.
        /// </summary>
        private void RenderSubreport()
        {
            subreportContainer = AreaContainer.Create(this);
            if (!Visible)
                return;
            try
            {
                // While the subreport runs, this field serves as its output writer, so the
                // subreport's items arrive through the IFieldRenderHost members below; the finally
                // block detaches the writer even if the run fails.
                subreport.OutlineWriter = this;
                // The field's value is passed as a string argument when it is one, and as null
                // otherwise.
                subreport.RunReport(null, value as string, null);
                ApplyAutoSize();
                (subreportContainer.Fragment as RenderAreaFragment).ClipRectangle = RenderBounds;
            }
            finally
            {
                subreport.OutlineWriter = null;
            }
        }

        internal override object GetRenderValue()
        {
            return previousValue;
        }

        internal override void SetRenderValue(object renderValue)
        {
            previousValue = renderValue;
        }

        /// <summary>
        /// At the start of a run, the accumulator, the duplicate state and the last render mode are
        /// all reset, so the first record never counts as a duplicate and the first render always
        /// creates a new style.
        /// </summary>
        internal override void OnBeginRun()
        {
            base.OnBeginRun();
            previousValue = null;
            renderMode = RenderMode.None;
            isDuplicate = false;
        }

        internal override void OnEndRun()
        {
            base.OnEndRun();
            if (picture != null)
                picture.ClearCache();
            subreportContainer = null;
            secondPassExpression = null;
        }

        /// <summary>
        /// Evaluates again without accumulating, so a running sum is not added to a second time.
        /// </summary>
        internal override void ResetValue()
        {
            EvaluateValue(false);
        }

        /// <summary>
        /// Only group running sums restart at a group boundary; other running sums keep
        /// accumulating across groups.
        /// </summary>
        internal override void ResetRunningSum()
        {
            if (RunningSum == RunningSumEnum.SumOverGroup)
                previousValue = null;
        }

        internal override void InvalidateLayout()
        {
            base.InvalidateLayout();
        }

        /// <summary>
        /// Clearing the layout also discards the subreport output, any calculated value and the
        /// cached picture data, so the next layout starts again from the report data.
        /// </summary>
        internal override void ClearLayoutCache()
        {
            base.ClearLayoutCache();
            subreportContainer = null;
            ResetCalculatedValue();
            if (picture != null)
                picture.ClearCache();
        }

        /// <summary>
        /// Sets ValueEvaluated before evaluating, which stops Value's getter from calling back into
        /// this method. A calculated non-empty Text is parsed as an expression; when parsing gives
        /// no expression, the text itself is used. Otherwise the literal text is the value.
        /// </summary>
        internal void EvaluateValue(bool accumulate)
        {
            ValueEvaluated = true;
            value = null;
            if (Calculated && !string.IsNullOrEmpty(text))
            {
                ExpressionInfo info = ParentReport.ScopeStack.Parse(text);
                if (info == null)
                {
                    value = text;
                }
                else
                {
                    ParentReport.ScopeStack.Evaluate(info.Expression, text, out value);
                    // An expression that needs second-pass identifiers is remembered so that
                    // CreateRenderObject can schedule a deferred update once those values are
                    // known.
                    if (info.DependOnTwoPassIdentifiers)
                        secondPassExpression = info.Expression;
                }
            }
            else
            {
                value = text;
            }
            double current;
            // With a running sum and accumulation on, a numeric value is added to the previous
            // total; a null previous value counts as 0. For example, a previous value of 10 and a
            // current value of 5 give 15. A previous value that is not numeric leaves the current
            // value unsummed.
            if (runningSum != RunningSumEnum.NoRunningSum && accumulate && DocUtils.TryObjectAsDouble(value, CultureInfo.CurrentCulture, out current))
            {
                double previous = 0d;
                if (DocUtils.IsNull(previousValue) || DocUtils.TryObjectAsDouble(previousValue, CultureInfo.CurrentCulture, out previous))
                    value = current + previous;
            }
            // The comparison runs before previousValue is overwritten, so the new value is
            // compared with the previous record's value.
            isDuplicate = DocUtils.AreObjectsEqual(previousValue, value);
            // The previous value is stored only when it is needed later: for accumulation or for
            // hiding duplicates.
            if (runningSum != RunningSumEnum.NoRunningSum && accumulate || HideDuplicates)
                previousValue = value;
            if (picture != null)
                picture.Resolve(ParentReport, ParentReport.InternalDocument.Dictionary);
            if (subreport != null)
                RenderSubreport();
        }

        /// <summary>
        /// A mode change drops the cached style, because each mode caches a different style type.
        /// The item's bounds are always set to the field's render bounds.
        /// </summary>
        internal override FieldLayoutItem CreateRenderObject(SubSectionLayout section)
        {
            object content;
            string displayText;
            bool disposeImage;
            RenderMode mode;
            string imageName;
            ResolveRenderMode(out mode, out content, out displayText, out disposeImage, out imageName);
            if (mode != renderMode)
            {
                StyleCache.NullRelevantStyle();
                renderMode = mode;
            }
            FieldLayoutItem item;
            switch (mode)
            {
                case RenderMode.Subreport:
                    // A subreport that has not been rendered in this pass is evaluated now, which
                    // creates the container that CreateSubreportItem reuses.
                    if (subreportContainer == null)
                        EvaluateValue(false);
                    item = CreateSubreportItem(section);
                    break;
                case RenderMode.CheckBox:
                case RenderMode.Text:
                    item = CreateTextItem(section, content, displayText, mode == RenderMode.CheckBox);
                    string formatString;
                    // When the scope stack can prepare the expression for the second pass, a
                    // FormattedValueUpdater is queued on the root report to overwrite this
                    // fragment's value later; the returned format string travels with it.
                    if (secondPassExpression != null && ParentReport.ScopeStack.PrepareForSecondPass(secondPassExpression, new CalculationContext(item.Fragment, ParentReport.ActiveSectionContext), ParentReport.RootReport.ActiveScriptEngine, out formatString))
                    {
                        ParentReport.RootReport.AddDeferredRender(new FormattedValueUpdater
                        {
                            expression = secondPassExpression,
                            renderFragment = (RenderValueFragment)item.Fragment,
                            formatString = formatString
                        });
                    }
                    break;
                case RenderMode.Image:
                    item = CreateImageItem(section, (System.Drawing.Image)content, imageName, disposeImage);
                    break;
                case RenderMode.BarCode:
                    item = CreateBarCodeItem(section);
                    break;
                case RenderMode.Shape:
                    item = CreateShapeItem(section);
                    break;
                case RenderMode.Rtf:
                    item = CreateRtfItem(section, displayText);
                    break;
                case RenderMode.Duplicate:
                    item = CreateValueItem(section);
                    break;
                default:
                    throw new InvalidOperationException();
            }
            item.Bounds = RenderBounds;
            return item;
        }

        /// <summary>
        /// Dispatches on the runtime type of the item that CreateRenderObject produced; an item of
        /// any other type throws.
        /// </summary>
        internal override void UpdateRenderObject(FieldLayoutItem item)
        {
            if (item is FormattedValueRenderObject textItem)
            {
                UpdateTextItem(textItem);
                return;
            }
            if (item is ImageLayoutItem imageItem)
            {
                UpdateImageItem(imageItem);
                return;
            }
            if (item is BarCodeLayoutItem barCodeItem)
            {
                UpdateBarCodeItem(barCodeItem);
                return;
            }
            if (item is AreaContainer subreportItem)
            {
                UpdateSubreportItem(subreportItem);
                return;
            }
            if (item is ShapeLayoutItem shapeItem)
            {
                UpdateShapeItem(shapeItem);
                return;
            }
            if (item is RtfLayoutItem rtfItem)
            {
                UpdateRtfItem(rtfItem);
                return;
            }
            if (item is ValueLayoutItem valueItem)
            {
                UpdateValueItem(valueItem);
                return;
            }
            throw new InvalidOperationException();
        }

        internal override double GetHeightForWidth(double width)
        {
            double resultWidth, resultHeight;
            ComputeSize(width, null, out resultWidth, out resultHeight);
            return resultHeight;
        }

        internal override double GetWidthForHeight(double height)
        {
            double resultWidth, resultHeight;
            ComputeSize(null, height, out resultWidth, out resultHeight);
            return resultWidth;
        }

        internal override void GetAutoSize(out double width, out double height)
        {
            ComputeSize(null, null, out width, out height);
        }

        /// <summary>
        /// Once true, Value returns the cached value; the Text and Calculated setters, AssignFrom
        /// and layout cache clearing set it back to false.
        /// </summary>
        internal bool ValueEvaluated
        {
            get { return GetFlag(ValueEvaluatedFlag); }
            set { SetFlag(ValueEvaluatedFlag, value); }
        }

        /// <summary>
        /// Extension hook for subclasses: it receives the child nodes of the CustomProperties
        /// element when reading; Save is the matching writer.
        /// </summary>
        protected internal virtual void Load(XmlNodeList properties)
        {
        }

        protected internal virtual void Save(XmlWriter writer)
        {
        }

        /// <summary>
        /// Extension hook that lets subclasses replace the display text or supply an image;
        /// designTime tells whether it is called for the designer or for a render.
        /// </summary>
        protected virtual void GetRenderContent(ref string value, ref System.Drawing.Image img, ref bool disposeImage, bool designTime)
        {
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual void GetDesignerRenderContent(ref string text, ref System.Drawing.Image image, ref bool disposeImage)
        {
            GetRenderContent(ref text, ref image, ref disposeImage, true);
        }

        /// <summary>
        /// Copies the field settings; the shape is cloned so the two fields do not share shape
        /// state, while the subreport reference is assigned directly. The cached value is discarded
        /// so the copy evaluates again.
        /// </summary>
        public override void AssignFrom(ReportObject source, bool assignName)
        {
            base.AssignFrom(source, assignName);
            Field field = source as Field;
            if (field != null)
            {
                text = field.text;
                format = field.format;
                checkBox = field.checkBox;
                barCode = field.barCode;
                align = field.align;
                foreColor = field.foreColor;
                PictureHolder.Assign(ref picture, field.picture);
                pictureAlign = field.pictureAlign;
                pictureScale = field.pictureScale;
                runningSum = field.runningSum;
                lineSpacing = field.lineSpacing;
                textAngle = field.textAngle;
                subreport = field.subreport;
                font.Assign(field.font);
                writingMode = field.writingMode;
                if (field.shape == null)
                    shape = null;
                else
                    shape = field.shape.Clone();
                ValueEvaluated = false;
                value = null;
            }
        }

        public override BraneLia ParentReport
        {
            get
            {
                return base.ParentReport;
            }
            [EditorBrowsable(EditorBrowsableState.Never)]
            set
            {
                // Linking the font to the report's font lets the field's font take what it does
                // not set itself from the report.
                base.ParentReport = value;
                font.ParentFont = value?.Font;
            }
        }

        [DefaultValue(default(C1.Win.Document.WritingMode))]
        [C1Category("Layout")]
        [C1Description("Field.WritingMode", "The text writing mode.")]
        public C1.Win.Document.WritingMode WritingMode
        {
            get
            {
                return writingMode;
            }
            set
            {
                if (writingMode == value)
                    return;
                writingMode = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Evaluates lazily on first read with accumulation on, so the first read after a reset
        /// adds to a running sum. Setting it stores the value's string form in Text.
        /// </summary>
        [Browsable(false)]
        public object Value
        {
            get
            {
                if (!ValueEvaluated)
                    EvaluateValue(true);
                return value;
            }
            set
            {
                Text = value != null ? value.ToString() : "";
                OnPropertyChanged();
            }
        }

        [DefaultValue(null)]
        [C1Category("Data")]
        [C1Description("Field.Text", "Specifies the field's text.")]
        public string Text
        {
            get
            {
                return text;
            }
            // A literal value follows the text at once; a calculated value is cleared so it is
            // evaluated again from the new expression.
            set
            {
                if (text == value)
                    return;
                text = value;
                if (Calculated)
                    ResetCalculatedValue();
                else
                    this.value = text;
                OnPropertyChanged();
            }
        }

        [DefaultValue(null)]
        [C1Category("Special")]
        [C1Description("SubreportField.Subreport", "Specifies another BraneLia object to be rendered within this field.")]
        public BraneLia Subreport
        {
            get
            {
                return subreport;
            }
            set
            {
                if (subreport == value)
                    return;
                subreport = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Reading Value here can trigger evaluation; a value that is not a string is passed as
        /// null.
        /// </summary>
        [Browsable(false)]
        public bool SubreportHasData
        {
            get
            {
                if (subreport == null)
                    return false;
                return subreport.HasData(Value as string, null);
            }
        }

        [DefaultValue(false)]
        [C1Category("Data")]
        [C1Description("Field.Calculated", "Indicates whether the Text property should be interpreted as a literal value or as a calculated expression.")]
        public bool Calculated
        {
            get
            {
                return GetFlag(CalculatedFlag);
            }
            // Switching between literal and calculated discards a previously calculated value.
            set
            {
                if (Calculated == value)
                    return;
                SetFlag(CalculatedFlag, value);
                ResetCalculatedValue();
                OnPropertyChanged();
            }
        }

        [DefaultValue(false)]
        [C1Category("Data")]
        [C1Description("Field.HideDuplicates", "Specifies whether duplicate values in consecutive records should be suppressed.")]
        public bool HideDuplicates
        {
            get
            {
                return GetFlag(HideDuplicatesFlag);
            }
            set
            {
                if (HideDuplicates == value)
                    return;
                SetFlag(HideDuplicatesFlag, value);
                OnPropertyChanged();
            }
        }

        [DefaultValue(RunningSumEnum.NoRunningSum)]
        [C1Category("Data")]
        [C1Description("Field.RunningSum", "Specifies whether to show a running sum for the field.")]
        public RunningSumEnum RunningSum
        {
            get
            {
                return runningSum;
            }
            set
            {
                if (runningSum == value)
                    return;
                runningSum = value;
                OnPropertyChanged();
            }
        }

        [DefaultValue(true)]
        [C1Category("Appearance")]
        [C1Description("Field.WordWrap", "Indicates whether automatic word wrapping is on.")]
        public bool WordWrap
        {
            get
            {
                return GetFlag(WordWrapFlag);
            }
            set
            {
                if (WordWrap == value)
                    return;
                SetFlag(WordWrapFlag, value);
                InvalidateLayout();
                OnPropertyChanged();
            }
        }

        [DefaultValue(DefaultLineSpacing)]
        [C1Category("Appearance")]
        [C1Description("Field.LineSpacing", "The line spacing, in percent. The default (100) corresponds to normal line spacing.")]
        public double LineSpacing
        {
            get
            {
                return lineSpacing;
            }
            set
            {
                if (lineSpacing == value)
                    return;
                lineSpacing = value;
                InvalidateLayout();
                OnPropertyChanged();
            }
        }

        [C1Category("Appearance")]
        [C1Description("Field.Font", "The field's font.")]
        public FontHolder Font
        {
            get
            {
                return font;
            }
            set
            {
                if (!font.Assign(value))
                    return;
                InvalidateLayout();
                OnPropertyChanged();
            }
        }

        [DefaultValue(0f)]
        [C1Category("Appearance")]
        [C1Description("Field.TextAngle", "The text rotation angle.")]
        public float TextAngle
        {
            get
            {
                return textAngle;
            }
            set
            {
                if (textAngle == value)
                    return;
                textAngle = value;
                InvalidateLayout();
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Maps to the CanGrow bit of AutoHeight, so setting it leaves the other bits unchanged.
        /// </summary>
        [DefaultValue(false)]
        [Obsolete("Use AutoHeight instead.")]
        [C1Category("Layout")]
        public bool CanGrow
        {
            get
            {
                return (AutoHeight & AutoSizeBehavior.CanGrow) != 0;
            }
            set
            {
                if (value)
                {
                    AutoHeight |= AutoSizeBehavior.CanGrow;
                    return;
                }
                AutoHeight &= ~AutoSizeBehavior.CanGrow;
            }
        }

        /// <summary>
        /// Maps to the CanShrink bit of AutoHeight in the same way as CanGrow.
        /// </summary>
        [DefaultValue(false)]
        [Obsolete("Use AutoHeight instead.")]
        [C1Category("Layout")]
        public bool CanShrink
        {
            get
            {
                return (AutoHeight & AutoSizeBehavior.CanShrink) != 0;
            }
            set
            {
                if (value)
                {
                    AutoHeight |= AutoSizeBehavior.CanShrink;
                    return;
                }
                AutoHeight &= ~AutoSizeBehavior.CanShrink;
            }
        }

        /// <summary>
        /// Converts between the double Width and Height and a float size, so values set through it
        /// lose precision beyond float.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public System.Drawing.SizeF Size
        {
            get
            {
                return new System.Drawing.SizeF((float)Width, (float)Height);
            }
            set
            {
                Width = value.Width;
                Height = value.Height;
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public System.Drawing.PointF Location
        {
            get
            {
                return new System.Drawing.PointF((float)Left, (float)Top);
            }
            set
            {
                Left = value.X;
                Top = value.Y;
            }
        }

        [DefaultValue(typeof(System.Drawing.Color), "Black")]
        [C1Category("Appearance")]
        [C1Description("Field.ForeColor", "The field's foreground color.")]
        public System.Drawing.Color ForeColor
        {
            get
            {
                return foreColor;
            }
            set
            {
                if (foreColor == value)
                    return;
                foreColor = value;
                InvalidateLayout();
                OnPropertyChanged();
            }
        }

        [DefaultValue(null)]
        [C1Category("Appearance")]
        [C1Description("Field.Format", "Specifies a string used to format the field value.")]
        public string Format
        {
            get
            {
                return format;
            }
            set
            {
                if (format == value)
                    return;
                format = value;
                InvalidateLayout();
                OnPropertyChanged();
            }
        }

        [DefaultValue(FieldAlignEnum.General)]
        [C1Category("Appearance")]
        [C1Description("Field.Align", "The text alignment within the field.")]
        public FieldAlignEnum Align
        {
            get
            {
                return align;
            }
            set
            {
                if (align == value)
                    return;
                align = value;
                InvalidateLayout();
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Maps to the common border style; with no style set, it reads as None.
        /// </summary>
        [DefaultValue(BorderStyleEnum.None)]
        [Obsolete("Use Border instead.")]
        public BorderStyleEnum BorderStyle
        {
            get
            {
                C1.Win.Document.DashStyle? style = Border.Style;
                if (!style.HasValue)
                    return BorderStyleEnum.None;
                return (BorderStyleEnum)style.Value;
            }
            set
            {
                Border.Style = (C1.Win.Document.DashStyle)value;
            }
        }

        [DefaultValue(0d)]
        [Obsolete("Use Border instead.")]
        [TypeConverter(typeof(C1.Win.FlexReport.Design.PageUnitConverter))]
        public double LineWidth
        {
            get
            {
                if (!Border.Width.HasValue)
                    return 0d;
                return Border.Width.Value;
            }
            set
            {
                Border.Width = value;
            }
        }

        [DefaultValue(typeof(System.Drawing.Color), "Black")]
        [Obsolete("Use Border instead.")]
        public System.Drawing.Color BorderColor
        {
            get
            {
                return Border.Color ?? System.Drawing.Color.Black;
            }
            set
            {
                Border.Color = value;
            }
        }

        [DefaultValue(null)]
        [C1Category("Image")]
        [C1Description("Field.Picture", "The static or databound picture to display in the field.")]
        public object Picture
        {
            get
            {
                return picture;
            }
            // Wraps the assigned object in a PictureHolder resolved against the report's base
            // path; a value that PictureHolder treats as the same picture raises no change.
            set
            {
                if (PictureHolder.AreSame(picture, value))
                    return;
                picture = PictureHolder.FromObject(value, BraneLia.GetActualBasePath(ParentReport));
                OnPropertyChanged();
            }
        }

        [DefaultValue(PictureAlignEnum.LeftTop)]
        [C1Category("Image")]
        [C1Description("Field.PictureAlign", "Determines how image is aligned within the field.")]
        public PictureAlignEnum PictureAlign
        {
            get
            {
                return pictureAlign;
            }
            set
            {
                if (pictureAlign == value)
                    return;
                pictureAlign = value;
                InvalidateLayout();
                OnPropertyChanged();
            }
        }

        [DefaultValue(PictureScaleEnum.Clip)]
        [C1Category("Image")]
        [C1Description("Field.PictureScale", "Determines how image is scaled within the field.")]
        public PictureScaleEnum PictureScale
        {
            get
            {
                return pictureScale;
            }
            set
            {
                if (pictureScale == value)
                    return;
                pictureScale = value;
                InvalidateLayout();
                OnPropertyChanged();
            }
        }

        [DefaultValue(CheckBoxEnum.NoCheckBox)]
        [C1Category("Special")]
        [C1Description("Field.CheckBox", "Indicates whether the field should be displayed as a checkbox of a particular type.")]
        public CheckBoxEnum CheckBox
        {
            get
            {
                return checkBox;
            }
            set
            {
                if (checkBox == value)
                    return;
                checkBox = value;
                OnPropertyChanged();
            }
        }

        [DefaultValue(false)]
        [C1Category("Special")]
        [C1Description("Field.RTF", "Indicates whether strings enclosed in curly brackets should render as RTF.")]
        public bool RTF
        {
            get
            {
                return GetFlag(RtfFlag);
            }
            set
            {
                if (RTF == value)
                    return;
                SetFlag(RtfFlag, value);
                OnPropertyChanged();
            }
        }

        [DefaultValue(C1.Win.Document.BarCodeEnum.None)]
        [C1Category("Special")]
        [C1Description("Field.BarCode", "Indicates whether the field should render as barcode.")]
        public C1.Win.Document.BarCodeEnum BarCode
        {
            get
            {
                return barCode;
            }
            set
            {
                if (barCode == value)
                    return;
                barCode = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Created on first read only for a barcode field, and wired to this field so that option
        /// changes raise PropertyChanged through INotify.ChangeValue; for a non-barcode field it
        /// returns null.
        /// </summary>
        [C1Category("Special")]
        [C1Description("Field.BarcodeOptions", "Additional barcode-related options (for barcodes only).")]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public C1.Win.Document.BarcodeOptions BarcodeOptions
        {
            get
            {
                if (barcodeOptions == null && BarCode != C1.Win.Document.BarCodeEnum.None)
                {
                    barcodeOptions = new C1.Win.Document.BarcodeOptions();
                    barcodeOptions.Notify = this;
                }
                return barcodeOptions;
            }
        }

        [Browsable(false)]
        public C1.Win.Document.ShapeType ShapeType
        {
            get
            {
                if (shape != null)
                    return shape.ShapeType;
                return default(C1.Win.Document.ShapeType);
            }
            // Replaces the whole shape with a new instance of the requested type, so settings of
            // the previous shape are not carried over.
            set
            {
                if (ShapeType == value)
                    return;
                Shape = ShapeBase.CreateShape(value);
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the shape of the field.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        [C1Category("Special")]
        [C1Description("Field.Shape", "Specifies the geometric properties of the shape drawn by this field.")]
        public ShapeBase Shape
        {
            get
            {
                return shape;
            }
            set
            {
                if (shape == value)
                    return;
                SetShape(value);
                OnPropertyChanged();
            }
        }

        BraneLia IFieldRenderHost.ParentReport => ParentReport;

        bool IFieldRenderHost.IsRightToLeft => ActualRightToLeft;

        /// <summary>
        /// Appends a subreport item below the existing content: it is placed at the current body
        /// height, and the body and container heights both grow by its height. For example, a body
        /// 500 high and an item 200 high place the item at 500 and leave the body 700 high. It
        /// relies on RenderSubreport having created the container.
        /// </summary>
        void IFieldRenderHost.AddChildFragment(LayoutItem a)
        {
            AreaContainer container = subreportContainer;
            AreaBody body = container.Body;
            body.ChildItems.Add(a);
            a.Parent = body;
            container.Metrics.ProcessControlList(a);
            a.Bounds = new C1.Win.Interop.Rect(0d, body.Height, 0d, a.Height);
            body.Height += a.Height;
            container.Height += a.Height;
            body.Area.ChildObjects.Add(a.Render);
            body.AreaFragment.ChildFragments.Add(a.Fragment);
        }

        /// <summary>
        /// Nested elements are pushed on the container's metrics, and ClearChildFragments pops the
        /// most recent one, so the two calls have to be paired.
        /// </summary>
        void IFieldRenderHost.AddNestedElement(NestedElement a)
        {
            subreportContainer.Metrics.PushElement(a, null);
        }

        void IFieldRenderHost.ClearChildFragments()
        {
            subreportContainer.Metrics.PopElement();
        }

        void C1.BarCode.INotify.ChangeValue(object value)
        {
            OnPropertyChanged();
        }

        /// <summary>
        /// Notify is detached while the options are read, so the option setters have no field to
        /// notify, and it is restored at the end. Each value falls back to its current value when
        /// the node lacks it, except SupplementNumber, which falls back to null.
        /// </summary>
        private void ReadBarcodeOptions(XmlNodeWrapperBase xmlNode, C1.Win.Document.BarcodeOptions opts)
        {
            opts.Notify = null;

            opts.BarCodeDirection = LegacyUtils.ReadEnum(xmlNode, "BarDirection", opts.BarCodeDirection);
            opts.CaptionGrouping = LegacyUtils.ReadBool(xmlNode, "CaptionGrouping", opts.CaptionGrouping);
            opts.CaptionPosition = LegacyUtils.ReadEnum(xmlNode, "CaptionPosition", opts.CaptionPosition);
            opts.CheckSumEnabled = LegacyUtils.ReadBool(xmlNode, "CheckSumEnabled", opts.CheckSumEnabled);
            opts.TextAlign = LegacyUtils.ReadEnum(xmlNode, "TextAlign", opts.TextAlign);
            opts.SupplementNumber = LegacyUtils.ReadString(xmlNode, "SupplementNumber", null);

            var sizeOpts = xmlNode.SelectSingleNode("SizeOptions");
            if (sizeOpts != null)
                ReadSizeOptions(sizeOpts, opts.SizeOptions);

            var code49 = xmlNode.SelectSingleNode("Code49");
            if (code49 != null)
                ReadCode49(code49, opts.Code49);
            var pdf417 = xmlNode.SelectSingleNode("PDF417");
            if (pdf417 != null)
                ReadPdf417(pdf417, opts.PDF417);
            var qrCode = xmlNode.SelectSingleNode("QRCode");
            if (qrCode != null)
                ReadQrCode(qrCode, opts.QRCode);
            var rss = xmlNode.SelectSingleNode("RssExpandedStacked");
            if (rss != null)
                ReadRssExpandedStacked(rss, opts.RssExpandedStacked);
            var dataMatrix = xmlNode.SelectSingleNode("DataMatrix");
            if (dataMatrix != null)
                ReadDataMatrix(dataMatrix, opts.DataMatrix);
            var microPDF = xmlNode.SelectSingleNode("MicroPDF417");
            if (microPDF != null)
                ReadMicroPdf417(microPDF, opts.MicroPDF417);
            var gs1Composite = xmlNode.SelectSingleNode("GS1Composite");
            if (gs1Composite != null)
                ReadGs1Composite(gs1Composite, opts.GS1Composite);

            opts.Notify = this;
        }

        /// <summary>
        /// Each symbology's sub-options are read only when its child node exists, and missing
        /// values keep what the options already hold.
        /// </summary>
        private void ReadSizeOptions(XmlNodeWrapperBase xmlNode, C1.Win.Document.BarcodeSizeOptions opts)
        {
            opts.ModuleSize = LegacyUtils.ReadDouble(xmlNode, "ModuleSize", opts.ModuleSize);
            opts.NarrowWideRatio = LegacyUtils.ReadDouble(xmlNode, "NarrowWideRatio", opts.NarrowWideRatio);
            opts.SizeMode = LegacyUtils.ReadEnum(xmlNode, "SizeMode", opts.SizeMode);
            opts.BarHeight = LegacyUtils.ReadDouble(xmlNode, "BarHeight", opts.BarHeight);
            opts.SupplementSpacing = LegacyUtils.ReadDouble(xmlNode, "SupplementSpacing", opts.SupplementSpacing);
        }

        private void ReadCode49(XmlNodeWrapperBase xmlNode, Code49Options opts)
        {
            opts.Grouping = LegacyUtils.ReadBool(xmlNode, "Grouping", opts.Grouping);
            opts.Group = LegacyUtils.ReadInt(xmlNode, "Group", opts.Group);
        }

        private void ReadPdf417(XmlNodeWrapperBase xmlNode, C1.BarCode.PDF417Options opts)
        {
            opts.Column = LegacyUtils.ReadInt(xmlNode, "Column", opts.Column);
            opts.Row = LegacyUtils.ReadInt(xmlNode, "Row", opts.Row);
            opts.ErrorLevel = LegacyUtils.ReadInt(xmlNode, "ErrorLevel", opts.ErrorLevel);
            opts.Type = LegacyUtils.ReadEnum(xmlNode, "Type", opts.Type);
        }

        private void ReadQrCode(XmlNodeWrapperBase xmlNode, QRCodeOptions opts)
        {
            opts.Model = LegacyUtils.ReadEnum(xmlNode, "Model", opts.Model);
            opts.ErrorLevel = LegacyUtils.ReadEnum(xmlNode, "ErrorLevel", opts.ErrorLevel);
            opts.Version = LegacyUtils.ReadInt(xmlNode, "Version", opts.Version);
            opts.Mask = LegacyUtils.ReadEnum(xmlNode, "Mask", opts.Mask);
            opts.Connection = LegacyUtils.ReadBool(xmlNode, "Connection", opts.Connection);
            opts.ConnectionNumber = LegacyUtils.ReadInt(xmlNode, "ConnectionNumber", opts.ConnectionNumber);
            // The encoding is stored as a code page number; when it is missing, the current
            // encoding's code page is read back, and Encoding.GetEncoding throws for a code page
            // it does not know.
            int cp = LegacyUtils.ReadInt(xmlNode, "Encoding", opts.Encoding.CodePage);
            opts.Encoding = System.Text.Encoding.GetEncoding(cp);
        }

        private void ReadRssExpandedStacked(XmlNodeWrapperBase xmlNode, RssExpandedStackedOptions opts)
        {
            opts.RowCount = LegacyUtils.ReadInt(xmlNode, "RowCount", opts.RowCount);
        }

        private void ReadDataMatrix(XmlNodeWrapperBase xmlNode, DataMatrixOptions opts)
        {
            opts.EccMode = LegacyUtils.ReadEnum(xmlNode, "EccMode", opts.EccMode);
            opts.Ecc200SymbolSize = LegacyUtils.ReadEnum(xmlNode, "Ecc200SymbolSize", opts.Ecc200SymbolSize);
            opts.Ecc200EncodingMode = LegacyUtils.ReadEnum(xmlNode, "Ecc200EncodingMode", opts.Ecc200EncodingMode);
            opts.Ecc000_140SymbolSize = LegacyUtils.ReadEnum(xmlNode, "Ecc000_140SymbolSize", opts.Ecc000_140SymbolSize);
            opts.StructuredAppend = LegacyUtils.ReadBool(xmlNode, "StructuredAppend", opts.StructuredAppend);
            opts.StructureNumber = LegacyUtils.ReadInt(xmlNode, "StructureNumber", opts.StructureNumber);
            opts.FileIdentifier = LegacyUtils.ReadByte(xmlNode, "FileIdentifier", opts.FileIdentifier);
        }

        private void ReadMicroPdf417(XmlNodeWrapperBase xmlNode, MicroPDF417Options opts)
        {
            opts.CompactionMode = LegacyUtils.ReadEnum(xmlNode, "CompactionMode", opts.CompactionMode);
            opts.FileID = LegacyUtils.ReadInt(xmlNode, "FileID", opts.FileID);
            opts.SegmentCount = LegacyUtils.ReadInt(xmlNode, "SegmentCount", opts.SegmentCount);
            opts.SegmentIndex = LegacyUtils.ReadInt(xmlNode, "SegmentIndex", opts.SegmentIndex);
            opts.Version = LegacyUtils.ReadEnum(xmlNode, "Version", opts.Version);
        }

        private void ReadGs1Composite(XmlNodeWrapperBase xmlNode, GS1CompositeOptions opts)
        {
            opts.Type = LegacyUtils.ReadEnum(xmlNode, "Type", opts.Type);
            opts.Value = LegacyUtils.ReadString(xmlNode, "Value", opts.Value);
        }

        /// <summary>
        /// Only arc, line and pie shapes have legacy properties; other shape types keep their
        /// defaults.
        /// </summary>
        private static void ReadShapeProperties(XmlNodeWrapperBase xmlNode, ShapeBase shape)
        {
            switch (shape.ShapeType)
            {
                case C1.Win.Document.ShapeType.Arc:
                    var arc = (ArcShape)shape;
                    arc.Closed = LegacyUtils.ReadBool(xmlNode, "Closed", arc.Closed);
                    arc.StartAngle = LegacyUtils.ReadFloat(xmlNode, "StartAngle", arc.StartAngle);
                    arc.SweepAngle = LegacyUtils.ReadFloat(xmlNode, "SweepAngle", arc.SweepAngle);
                    break;
                case C1.Win.Document.ShapeType.Line:
                    var line = (LineShape)shape;
                    line.LineSlant = LegacyUtils.ReadEnum(xmlNode, "LineSlant", line.LineSlant);
                    break;
                case C1.Win.Document.ShapeType.Pie:
                    var pie = (PieShape)shape;
                    pie.StartAngle = LegacyUtils.ReadFloat(xmlNode, "StartAngle", pie.StartAngle);
                    pie.SweepAngle = LegacyUtils.ReadFloat(xmlNode, "SweepAngle", pie.SweepAngle);
                    break;
            }
        }

        /// <summary>
        /// Reads the older XML layout by assigning fields directly, so no change events or layout
        /// invalidation are raised while loading. Missing values fall back to the same defaults
        /// that the constructor and the property table use.
        /// </summary>
        internal override void ReadLegacyXml(XmlNodeWrapperBase xmlNode)
        {
            base.ReadLegacyXml(xmlNode);

            text = LegacyUtils.ReadString(xmlNode, nameof(Text), null);
            LegacyUtils.ReadFlag(ref flags, CalculatedFlag, xmlNode, nameof(Calculated), false);
            format = LegacyUtils.ReadString(xmlNode, nameof(Format), null);
            barCode = LegacyUtils.ReadEnum(xmlNode, nameof(BarCode), C1.Win.Document.BarCodeEnum.None);
            checkBox = LegacyUtils.ReadEnum(xmlNode, nameof(CheckBox), CheckBoxEnum.NoCheckBox);
            LegacyUtils.ReadFlag(ref flags, RtfFlag, xmlNode, nameof(RTF), false);
            align = LegacyUtils.ReadEnum(xmlNode, nameof(Align), FieldAlignEnum.General);
            foreColor = LegacyUtils.ReadColor(xmlNode, nameof(ForeColor), DefaultForeColor);
            // A legacy line slant turns the field into a line shape, reusing an existing line
            // shape when there is one.
            var slant = LegacyUtils.ReadEnum(xmlNode, "LineSlant", LineSlantEnum.None);
            if (slant != LineSlantEnum.None)
            {
                var lineShape = shape as LineShape;
                if (lineShape == null || lineShape.LineSlant != slant)
                {
                    if (lineShape == null)
                    {
                        lineShape = new LineShape();
                        shape = lineShape;
                    }
                    lineShape.LineSlant = slant;
                }
            }
            // Legacy code, that reads Font as a child of the current node
            LegacyUtils.ReadFont(font, xmlNode, nameof(Font));
            // Legacy code, that reads Picture as a child of the current node
            picture = LegacyUtils.ReadPictureHolder(xmlNode, nameof(Picture), ParentReport, null);
            pictureAlign = LegacyUtils.ReadEnum(xmlNode, nameof(PictureAlign), PictureAlignEnum.LeftTop);
            pictureScale = LegacyUtils.ReadEnum(xmlNode, nameof(PictureScale), PictureScaleEnum.Clip);
            LegacyUtils.ReadFlag(ref flags, HideDuplicatesFlag, xmlNode, nameof(HideDuplicates), false);
            runningSum = LegacyUtils.ReadEnum(xmlNode, nameof(RunningSum), RunningSumEnum.NoRunningSum);
            LegacyUtils.ReadFlag(ref flags, WordWrapFlag, xmlNode, nameof(WordWrap), true);
            lineSpacing = LegacyUtils.ReadDouble(xmlNode, nameof(LineSpacing), DefaultLineSpacing);
            // A legacy text direction takes precedence over TextAngle: Up becomes 90 degrees, Down
            // 270 degrees, and any other direction 0.
            if (xmlNode.SelectSingleNode("TextDirection") != null)
            {
                switch (LegacyUtils.ReadEnum(xmlNode, "TextDirection", TextDirectionEnum.Normal))
                {
                    case TextDirectionEnum.Up: textAngle = 90; break;
                    case TextDirectionEnum.Down: textAngle = 270; break;
                    default: textAngle = 0; break;
                }
            }
            else
            {
                textAngle = LegacyUtils.ReadFloat(xmlNode, nameof(TextAngle), 0.0f);
            }
            // A subreport is read either from a nested Report element or from a report definition
            // in the node's inner text; once loaded, the field also reads its auto height and is
            // anchored to the top.
            var subNode = xmlNode.SelectSingleNode(nameof(Subreport));
            if (subNode != null)
            {
                var report = new BraneLia();
                var repNode = subNode.SelectSingleNode("Report");
                if (repNode != null)
                {
                    report.ReadReport(repNode);
                }
                else
                {
                    var reportText = subNode.GetInnerText();
                    if (!string.IsNullOrEmpty(reportText))
                        report.LoadReportDefinition(subNode.GetOwnerDocument(), reportText, out _, true);
                }
                subreport = report;
                // autoheight 
                AutoHeight = LegacyUtils.ReadAutoHeight(xmlNode, AutoSizeBehavior.None);
                // anchor
                Anchor = AnchorEnum.Top;
            }

            var shapeNode = xmlNode.SelectSingleNode(nameof(Shape));
            if (shapeNode != null)
            {
                // A shape whose Type attribute is missing or does not parse as a shape type is
                // skipped, keeping any shape already set.
                var shapeType = shapeNode.GetAttr("Type");
                if (!string.IsNullOrEmpty(shapeType))
                {
                    if (System.Enum.TryParse<C1.Win.Document.ShapeType>(shapeType, out var type))
                    {
                        var newShape = ShapeBase.CreateShape(type);
                        ReadShapeProperties(shapeNode, newShape);
                        shape = newShape;
                    }
                }
            }

            var barcodeNode = xmlNode.SelectSingleNode(nameof(BarcodeOptions));
            // BarCode has already been read above, so the BarcodeOptions getter creates the
            // options only when the field is a barcode, and options in a non-barcode field are
            // ignored.
            if (barcodeNode != null && BarcodeOptions != null)
                ReadBarcodeOptions(barcodeNode, BarcodeOptions);
        }

        /// <summary>
        /// Registers a writer and a reader for each persisted key. Writers pass the default value
        /// or skip empty and null data, and readers assign fields directly without raising change
        /// events.
        /// </summary>
        private class FieldPropsTable : FieldBase.PropertyTableBase<Field>
        {
            private const string TextKey = "Text";
            private const string FormatKey = "Format";
            private const string CheckBoxKey = "CheckBox";
            private const string BarCodeKey = "BarCode";
            private const string AlignKey = "Align";
            private const string ForeColorKey = "ForeColor";
            private const string RtfKey = "Rtf";
            private const string HideDuplicatesKey = "HideDuplicates";
            private const string WordWrapKey = "WordWrap";
            private const string PictureKey = "Picture";
            private const string PictureAlignKey = "PictureAlign";
            private const string PictureScaleKey = "PictureScale";
            private const string RunningSumKey = "RunningSum";
            private const string LineSpacingKey = "LineSpacing";
            private const string FontKey = "Font";
            private const string TextAngleKey = "TextAngle";
            private const string ShapeKey = "Shape";
            private const string SubreportKey = "Subreport";
            private const string CalculatedKey = "Calculated";
            private const string WritingModeKey = "WritingMode";
            private const string CustomPropertiesKey = "CustomProperties";
            private const string BarcodeOptionsKey = "BarcodeOptions";

            public FieldPropsTable()
            {
                RegisterProp(TextKey,
                    (C1WriterBase w, Field o) => w.WriteIfNotNullOrEmpty(TextKey, o.text),
                    (C1ReaderBase r, Field o) => o.text = r.ReadString());
                // Boolean properties live in the shared flags word, so their readers set the bit
                // in place rather than calling a property setter.
                RegisterProp(CalculatedKey,
                    (C1WriterBase w, Field o) => w.WriteBool(CalculatedKey, o.Calculated, false),
                    (C1ReaderBase r, Field o) => r.ReadFlag(ref o.flags, CalculatedFlag));
                RegisterProp(FormatKey,
                    (C1WriterBase w, Field o) => w.WriteIfNotNullOrEmpty(FormatKey, o.format),
                    (C1ReaderBase r, Field o) => o.format = r.ReadString());
                RegisterProp(CheckBoxKey,
                    (C1WriterBase w, Field o) => w.WriteEnum(CheckBoxKey, o.checkBox, CheckBoxEnum.NoCheckBox),
                    (C1ReaderBase r, Field o) => o.checkBox = r.ReadEnum<CheckBoxEnum>());
                RegisterProp(BarCodeKey,
                    (C1WriterBase w, Field o) => w.WriteEnum(BarCodeKey, o.barCode, C1.Win.Document.BarCodeEnum.None),
                    (C1ReaderBase r, Field o) => o.barCode = r.ReadEnum<C1.Win.Document.BarCodeEnum>());
                RegisterProp(AlignKey,
                    (C1WriterBase w, Field o) => w.WriteEnum(AlignKey, o.align, FieldAlignEnum.General),
                    (C1ReaderBase r, Field o) => o.align = r.ReadEnum<FieldAlignEnum>());
                RegisterProp(ForeColorKey,
                    (C1WriterBase w, Field o) => w.WriteColor(ForeColorKey, o.foreColor, DefaultForeColor),
                    (C1ReaderBase r, Field o) => o.foreColor = r.ReadColor());
                RegisterProp(RtfKey,
                    (C1WriterBase w, Field o) => w.WriteBool(RtfKey, o.RTF, false),
                    (C1ReaderBase r, Field o) => r.ReadFlag(ref o.flags, RtfFlag));
                RegisterProp(HideDuplicatesKey,
                    (C1WriterBase w, Field o) => w.WriteBool(HideDuplicatesKey, o.HideDuplicates, false),
                    (C1ReaderBase r, Field o) => r.ReadFlag(ref o.flags, HideDuplicatesFlag));
                RegisterProp(WordWrapKey,
                    (C1WriterBase w, Field o) => w.WriteBool(WordWrapKey, o.WordWrap, true),
                    (C1ReaderBase r, Field o) => r.ReadFlag(ref o.flags, WordWrapFlag));
                RegisterProp(PictureAlignKey,
                    (C1WriterBase w, Field o) => w.WriteEnum(PictureAlignKey, o.pictureAlign, PictureAlignEnum.LeftTop),
                    (C1ReaderBase r, Field o) => o.pictureAlign = r.ReadEnum<PictureAlignEnum>());
                RegisterProp(PictureScaleKey,
                    (C1WriterBase w, Field o) => w.WriteEnum(PictureScaleKey, o.pictureScale, PictureScaleEnum.Clip),
                    (C1ReaderBase r, Field o) => o.pictureScale = r.ReadEnum<PictureScaleEnum>());
                RegisterProp(RunningSumKey,
                    (C1WriterBase w, Field o) => w.WriteEnum(RunningSumKey, o.runningSum, RunningSumEnum.NoRunningSum),
                    (C1ReaderBase r, Field o) => o.runningSum = r.ReadEnum<RunningSumEnum>());
                RegisterProp(LineSpacingKey,
                    (C1WriterBase w, Field o) => w.WriteDouble(LineSpacingKey, o.lineSpacing, DefaultLineSpacing),
                    (C1ReaderBase r, Field o) => o.lineSpacing = r.ReadDouble());
                RegisterProp(FontKey,
                    (C1WriterBase w, Field o) =>
                    {
                        if (o.ShouldSerializeFont())
                            FontSerializer.Write(w, FontKey, o.font);
                    },
                    (C1ReaderBase r, Field o) => FontSerializer.Read(r, o.font));
                RegisterProp(TextAngleKey,
                    (C1WriterBase w, Field o) => w.WriteFloat(TextAngleKey, o.textAngle, 0f),
                    (C1ReaderBase r, Field o) => o.textAngle = r.ReadFloat());
                RegisterProp(ShapeKey,
                    (C1WriterBase w, Field o) =>
                    {
                        if (o.ShouldSerializeShape())
                            w.WriteObject(ShapeKey, o.shape, false, true);
                    },
                    (C1ReaderBase r, Field o) => o.SetShape(r.ReadObject(null, null) as ShapeBase));
                RegisterProp(SubreportKey,
                    (C1WriterBase w, Field o) => FontSerializer.WriteReport(w, SubreportKey, o.subreport),
                    (C1ReaderBase r, Field o) => o.subreport = FontSerializer.ReadReport(r));
                RegisterProp(PictureKey,
                    (C1WriterBase w, Field o) =>
                    {
                        if (o.picture != null)
                            w.WriteObject(PictureKey, o.picture, false, false);
                    },
                    (C1ReaderBase r, Field o) =>
                    {
                        // A new PictureHolder is created and filled by the reader, replacing any
                        // existing picture.
                        o.picture = new PictureHolder();
                        r.ReadObject(o.picture, null);
                    });
                RegisterProp(WritingModeKey,
                    (C1WriterBase w, Field o) => w.WriteEnum(WritingModeKey, o.writingMode, default(C1.Win.Document.WritingMode)),
                    (C1ReaderBase r, Field o) => o.writingMode = r.ReadEnum<C1.Win.Document.WritingMode>());
                RegisterProp(CustomPropertiesKey,
                    (C1WriterBase w, Field o) => o.WriteCustomProperties(w),
                    (C1ReaderBase r, Field o) => o.ReadCustomProperties(r));
                RegisterProp(BarcodeOptionsKey,
                    (C1WriterBase w, Field o) =>
                    {
                        if (o.ShouldSerializeBarcodeOptions())
                            w.WriteObject(BarcodeOptionsKey, o.barcodeOptions, false, false);
                    },
                    (C1ReaderBase r, Field o) =>
                    {
                        if (o.barcodeOptions == null)
                        {
                            o.barcodeOptions = new C1.Win.Document.BarcodeOptions();
                            o.barcodeOptions.Notify = o;
                        }
                        r.ReadObject(o.barcodeOptions, null);
                    });
            }
        }

        /// <summary>
        /// Deferred second-pass update: Apply evaluates the stored expression again once all
        /// identifiers are known and overwrites the fragment's value and formatted text. If
        /// evaluation fails, the first-pass text is kept.
        /// </summary>
        private class FormattedValueUpdater : DeferredAction
        {
            public Expression expression;
            public RenderValueFragment renderFragment;
            public string formatString;

            public void Apply(BraneLia report)
            {
                object result;
                if (!report.ScopeStack.Evaluate(expression, null, out result))
                    return;
                string formatted = DocUtils.FormatValueC1Report(renderFragment.RenderObject.Format, report.ActualCulture, result);
                renderFragment.RenderObject.SetValue(result, formatted, renderFragment.RenderObject.Format);
                // A non-empty format string from the second-pass preparation is attached as page
                // numbering information on the render value.
                if (!string.IsNullOrEmpty(formatString))
                    renderFragment.RenderObject.SpecialInfo = new PageNumberingInfo { FormatString = formatString };
            }
        }

        /// <summary>
        /// Text style used directly for check boxes, with the fixed font name below. Equals and
        /// GetHashCode let two instances with the same settings compare equal.
        /// </summary>
        private class TextStyleBase : FieldBase.RenderStateBase
        {
            public C1.Win.Document.AlignHorzEnum horzAlign;
            public C1.Win.Document.AlignVertEnum vertAlign;
            public System.Drawing.Color foreColor;
            public System.Drawing.FontStyle fontStyle;
            public float fontSize;
            public byte gdiCharSet;
            public float textAngle;
            public C1.Win.Document.WritingMode writingMode;

            public override void SetAttributesInto(C1.Win.Document.Style style)
            {
                base.SetAttributesInto(style);
                style.TextAlignHorz = horzAlign;
                style.TextAlignVert = vertAlign;
                style.ForeColor = foreColor;
                style.FontName = "WingDings";
                // Italic, bold, strikeout and underline are taken as separate bits from the GDI
                // font style; strikeout and underline can combine into one decoration.
                style.FontStyle = (fontStyle & System.Drawing.FontStyle.Italic) != 0 ? C1FontStyle.Italic : C1FontStyle.Normal;
                style.FontWeight = (fontStyle & System.Drawing.FontStyle.Bold) != 0 ? C1FontWeight.Bold : C1FontWeight.Normal;
                C1TextDecoration decoration = C1TextDecoration.None;
                if ((fontStyle & System.Drawing.FontStyle.Strikeout) != 0)
                    decoration |= C1TextDecoration.Strikeout;
                if ((fontStyle & System.Drawing.FontStyle.Underline) != 0)
                    decoration |= C1TextDecoration.Underline;
                style.TextDecoration = decoration;
                style.FontSize = fontSize;
                style.WritingMode = writingMode;
                style.TextAngle = textAngle;
            }

            public override bool Equals(object obj)
            {
                TextStyleBase other = obj as TextStyleBase;
                if (other == null)
                    return false;
                return base.Equals(obj)
                    && horzAlign == other.horzAlign
                    && vertAlign == other.vertAlign
                    && C1.Win.Interop.C1Colors.AreColorsEqual(foreColor, other.foreColor)
                    && fontStyle == other.fontStyle
                    && fontSize == other.fontSize
                    && gdiCharSet == other.gdiCharSet
                    && textAngle == other.textAngle
                    && writingMode == other.writingMode;
            }

            public override int GetHashCode()
            {
                return base.GetHashCode() ^ (int)horzAlign ^ (int)vertAlign ^ foreColor.ToArgb() ^ (int)fontStyle ^ (int)fontSize ^ gdiCharSet ^ (int)textAngle ^ (int)writingMode;
            }
        }

        /// <summary>
        /// Style for ordinary text; it replaces the fixed font name with the field's own font and
        /// adds line spacing and word wrap.
        /// </summary>
        private class ExtendedTextStyle : TextStyleBase
        {
            public string fontName;
            public double lineSpacing;
            public bool wordWrap;

            public override void SetAttributesInto(C1.Win.Document.Style style)
            {
                base.SetAttributesInto(style);
                style.FontName = fontName;
                style.LineSpacing = (float)lineSpacing;
                style.WordWrap = wordWrap;
            }

            public override bool Equals(object obj)
            {
                ExtendedTextStyle other = obj as ExtendedTextStyle;
                if (other == null)
                    return false;
                // Font names are compared without regard to case, so the same font in a different
                // letter case still counts as equal.
                return base.Equals(obj)
                    && string.Compare(fontName, other.fontName, true) == 0
                    && lineSpacing == other.lineSpacing
                    && wordWrap == other.wordWrap;
            }

            public override int GetHashCode()
            {
                return base.GetHashCode() ^ fontName.GetHashCode() ^ (int)lineSpacing ^ (wordWrap ? 0 : 1);
            }
        }

        /// <summary>
        /// Style for shapes: a single stroke line and a fill.
        /// </summary>
        private class BorderBackgroundStyle : StyleApplier
        {
            public C1.Win.Document.Line border;
            public C1Brush background;

            public override void SetAttributesInto(C1.Win.Document.Style style)
            {
                // Clones are stored before being handed to the document style, so the style does
                // not share the field's border and background objects. A solid brush is applied as
                // a plain fill color and any other brush as a fill brush.
                border = (C1.Win.Document.Line)border.Clone();
                background = (C1Brush)background.Clone();
                style.ShapeLine = border;
                C1SolidBrush solidBrush = background as C1SolidBrush;
                if (solidBrush != null)
                {
                    style.ShapeFillColor = solidBrush.Color;
                    return;
                }
                style.ShapeFillBrush = background;
            }

            public override bool Equals(object obj)
            {
                BorderBackgroundStyle other = obj as BorderBackgroundStyle;
                if (other == null)
                    return false;
                return base.Equals(obj)
                    && VisualPrimitive.Compare(border, other.border)
                    && VisualPrimitive.Compare(background, other.background);
            }

            public override int GetHashCode()
            {
                return base.GetHashCode() ^ border.GetHashCodeInt() ^ background.GetHashCodeInt();
            }
        }
    }
}
