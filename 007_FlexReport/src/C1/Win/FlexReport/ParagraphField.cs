/*
 * A report field whose text is a sequence of items, each of which may carry its own text format.
 * GetText joins the items' texts. When a run creates the render object, the field builds one
 * render paragraph holding one linked child per item, in content order, and UpdateRenderObject
 * later refreshes those children by index. Measurement lays out all items together through the
 * report's text layout. Items set up and release their style state alongside the field's style
 * observer, expression texts are marked stale when script values reset, and the content is saved
 * only when it has items.
 */
using System;
using System.ComponentModel;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using c1 = C1.Win.Document.Util;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents a field that shows a paragraph made of several items (texts, each with its own
    /// font, colour and hyperlink) that flow one after the other.
    /// </summary>
    public class ParagraphField : TextFieldBase
    {
        /// <summary>
        /// Created once in the constructor with this field as owner; AssignFrom and deserialization
        /// fill this same collection instead of replacing it.
        /// </summary>
        private readonly ParagraphItemCollection content;

        /// <summary>
        /// Initializes a new instance of the <see cref="ParagraphField"/> class.
        /// </summary>
        public ParagraphField()
        {
            content = new ParagraphItemCollection(this);
        }

        /// <summary>
        /// Gets the items of the paragraph.
        /// </summary>
        [C1Category("Data")]
        [C1Description("ParagraphField.Content", "The items of the paragraph.")]
        public ParagraphItemCollection Content
        {
            get { return content; }
        }

        /// <summary>
        /// Gets the text of the paragraph: the texts of its items, one after the other.
        /// </summary>
        public override string GetText()
        {
            // Item texts are joined with no separator, e.g. items "Total: " and "42" give "Total:
            // 42".
            var sb = new System.Text.StringBuilder();
            foreach (ParagraphItem item in content)
                sb.Append(item.GetText());
            return sb.ToString();
        }

        protected internal override ReportObject CreateSame()
        {
            return new ParagraphField();
        }

        public override void AssignFrom(ReportObject source, bool assignName)
        {
            base.AssignFrom(source, assignName);
            // Only a ParagraphField source has items to copy; any other source gets only the base
            // properties copied.
            ParagraphField pf = source as ParagraphField;
            if (pf != null)
                content.CopyItemsFrom(pf.content);
        }

        #region Run

        internal override void CreateStyleObserver()
        {
            base.CreateStyleObserver();
            // Each item sets up its own style state after the field's; ReleaseStyleObserver resets
            // the items after the base release.
            foreach (ParagraphItem item in content)
                item.InitializeStyle();
        }

        internal override void ReleaseStyleObserver()
        {
            base.ReleaseStyleObserver();
            foreach (ParagraphItem item in content)
                item.ResetStyleState();
        }

        internal override void ResetScriptValues()
        {
            base.ResetScriptValues();
            foreach (ParagraphItem item in content)
            {
                // Only text items whose text is an expression are marked stale; plain texts and
                // other item kinds keep their values.
                ParagraphText text = item as ParagraphText;
                if (text != null && text.Text.IsExpression)
                    text.Text.MarkStale();
            }
        }

        internal override FieldLayoutItem CreateRenderObject(SubSectionLayout section)
        {
            FormattedValueRenderObject item = new FormattedValueRenderObject(this);
            RenderParagraph paragraph = new RenderParagraph();
            RenderParagraphFragment fragment = new RenderParagraphFragment(paragraph);
            // The layout item records the paragraph as its render origin and the fragment as its
            // default fragment. The paragraph goes into the section's area and the fragment into
            // the area fragment, so both trees carry this field.
            item.RenderTextOrigin = paragraph;
            item.FragmentDefaultMode = fragment;
            section.Area.ChildObjects.Add(paragraph);
            section.AreaFragment.ChildFragments.Add(fragment);
            // SplitHorzBehavior feeds VerticalSplit and SplitVertBehavior feeds HorizontalSplit,
            // as written here.
            item.VerticalSplit = SplitHorzBehavior;
            item.HorizontalSplit = SplitVertBehavior;
            item.SetOwnHorizontalLines(Align, false, WritingMode);
            item.SetOwnVerticalLines(Align, false, WritingMode);
            // One linked render object per item, in content order; UpdateRenderObject relies on
            // this order to match items to children.
            foreach (ParagraphItem pi in content)
                paragraph.Content.Add(pi.CreateLinkedRenderObject(fragment));
            ApplyParagraphStyle(paragraph);
            return item;
        }

        internal override void UpdateRenderObject(FieldLayoutItem item)
        {
            RenderParagraph paragraph = (RenderParagraph)item.Render;
            // Items and paragraph children are matched by index, up to the smaller of the two
            // counts.
            for (int i = 0; i < content.Count && i < paragraph.Content.Count; i++)
                content[i].ApplyToRenderObject(paragraph.Content[i]);
            ApplyParagraphStyle(paragraph);
        }

        private void ApplyParagraphStyle(RenderParagraph paragraph)
        {
            // The paragraph style is built once and kept in StyleCache; later calls only attach
            // the cached style as the paragraph's parent style.
            if (StyleCache.Style == null)
            {
                ParagraphStyle style = new ParagraphStyle();
                ApplyStyle(style);
                AlignHorzEnum alignH;
                AlignVertEnum alignV;
                // The field's single Align value is split into the document's separate horizontal
                // and vertical alignment.
                Utils.FieldAlignEnumToDocAlign(Align, null, out alignH, out alignV);
                style.AlignHorz = alignH;
                style.AlignVert = alignV;
                style.ForeColor = ForeColor;
                style.FontValue = Font.Font;
                StyleCache.SetRelevantStyle(style);
            }
            paragraph.Style.Parents = StyleCache.Style;
        }

        #endregion

        #region Measurement

        private void Measure(double? layoutW, double? layoutH, out double w, out double h)
        {
            // With no items nothing is measured: a given bound is returned as is and a missing one
            // gives 0, so GetAutoSize gives 0 by 0.
            if (content.Count == 0)
            {
                w = layoutW ?? 0;
                h = layoutH ?? 0;
                return;
            }
            c1.IC1TextMeasurementContext tmc = ParentReport.TextMeasurement;
            c1.C1TextLayout layout = tmc.TextLayout;
            layout.Clear();
            // Bounds arrive in document units and are converted to pixels for the layout; a
            // missing bound is passed as null.
            layout.MaxWidth = layoutW.HasValue ? tmc.ToPixelsX(layoutW.Value, UnitTypeEnum.Document) : null;
            layout.MaxHeight = layoutH.HasValue ? tmc.ToPixelsY(layoutH.Value, UnitTypeEnum.Document) : null;
            layout.WordWrap = WordWrap;
            layout.RightToLeft = ActualRightToLeft;
            // LineSpacing is a percentage, so 100 gives a factor of 1.0 and 150 gives 1.5.
            layout.LineSpacing = LineSpacing / 100d;
            layout.TextAngle = TextAngle;
            layout.WritingMode = WritingMode;
            foreach (ParagraphItem item in content)
            {
                c1.C1TextFormat? format = item.GetTextFormat();
                // An item with no format of its own is measured with the format made from the
                // field's Font.
                layout.AddText(item.GetText(), (c1.IC1TextFormat)(format ?? GetTextFormat(Font)));
            }
            layout.MeasureAutoSize();
            // A bound that was given comes back unchanged, and only the free side comes from the
            // layout. For example, GetHeightForWidth(2) yields w = 2 and the measured height
            // converted back from pixels.
            w = layoutW ?? tmc.FromPixelsX(layout.Width, UnitTypeEnum.Document);
            h = layoutH ?? tmc.FromPixelsY(layout.Height, UnitTypeEnum.Document);
        }

        internal override double GetHeightForWidth(double width)
        {
            double w, h;
            Measure(width, null, out w, out h);
            return h;
        }

        internal override double GetWidthForHeight(double height)
        {
            double w, h;
            Measure(null, height, out w, out h);
            return w;
        }

        internal override void GetAutoSize(out double width, out double height)
        {
            Measure(null, null, out width, out height);
        }

        #endregion

        #region Serialization

        /// <summary>
        /// One props table is shared by all ParagraphField instances.
        /// </summary>
        private static readonly ParagraphFieldProps props = new ParagraphFieldProps();

        internal override IC1PropsTable GetPropsTable()
        {
            return props;
        }

        private class ParagraphFieldProps : TextFieldProps<ParagraphField>
        {
            private const string ContentKey = "Content";

            public ParagraphFieldProps()
            {
                // Content is written only when it has items; reading loads the saved items into
                // the existing collection.
                RegisterProp(ContentKey,
                    (w, o) => { if (o.content.Count > 0) w.WriteCollection(ContentKey, o.content, false, false, false, true); },
                    (r, o) => r.ReadCollection(o.content, null));
            }
        }

        private class ParagraphStyle : TextStyleData
        {
            public System.Drawing.Color ForeColor;
            public System.Drawing.Font FontValue;

            public override void SetAttributesInto(Style style)
            {
                base.SetAttributesInto(style);
                style.ForeColor = ForeColor;
                // ForeColor is always applied; the font's attributes only when FontValue is not
                // null.
                if (FontValue != null)
                    SetMainAttributesInto(FontValue, style, null);
            }

            public override bool Equals(object obj)
            {
                ParagraphStyle other = obj as ParagraphStyle;
                // Colours are compared by ARGB value and fonts with Equals. The hash leaves out
                // the font, which keeps equal styles at equal hashes.
                return other != null && base.Equals(obj) && ForeColor.ToArgb() == other.ForeColor.ToArgb() && Equals(FontValue, other.FontValue);
            }

            public override int GetHashCode()
            {
                return base.GetHashCode() ^ ForeColor.ToArgb();
            }
        }

        #endregion
    }
}
