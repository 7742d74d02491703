/*
 * Converts laid-out report pages into a word-processing document model, which GenerateSection then
 * writes as RTF or Open XML depending on the OpenXml setting. GetGenerationAction walks the
 * selected pages. In Paged mode it replays each page's fragments as positioned shapes; otherwise
 * it builds a render tree per page, and the node callbacks emit flowing paragraphs, tables,
 * drawing frames, headers and footers. All emitters share mutable state on the instance:
 * CurrentContainer is where new nodes land, CurrentParagraphContainer is the paragraph later
 * objects may append to, and XOffset/YOffset turn page coordinates into margin-relative integer
 * positions. RenderArea, RenderParagraph and GenerateNode redirect CurrentContainer and restore it
 * in finally blocks. Text goes through SplitString, which turns page-number and date placeholders
 * into field nodes.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Drawing;
using C1.C1Word;
using C1.C1Word.Objects;
using C1.Win.Interop;

namespace C1.Win.Document.Export
{
    public partial class RtfFilter : RtfStructureFilter
    {

        #region Locals

        /// <summary>
        /// Document model being built. Each GetGenerationAction call creates a new one, which is
        /// also the first value of CurrentContainer.
        /// </summary>
        private DocumentContext _RtfDocument;
        /// <summary>
        /// Page currently being converted. SplitString and ProcessString read its page number and
        /// page count, and AddObjectLinks and GenerateRenderObject record its index.
        /// </summary>
        private C1Page Page;
        /// <summary>
        /// Integer offsets added to scaled positions in SetDrawingMetrics and SetBackgroundMetrics.
        /// GetGenerationAction sets them to the negated page margins times 20; RenderArea and
        /// RenderSection shift them for children and restore them afterwards.
        /// </summary>
        private int XOffset;
        private int YOffset;
        /// <summary>
        /// Half of the outline width last chosen by ApplyShapeStyle. RenderArea adds it to the
        /// child offsets, so children sit inside the border, and then resets both to zero.
        /// </summary>
        private int ClipXOffset2d;
        private int ClipYOffset2d;

        /// <summary>
        /// Paragraph that following objects may append to instead of starting a new one. When null,
        /// the next CurrentPara call creates a fresh paragraph and adds it.
        /// </summary>
        private Paragraph2 CurrentParagraphContainer;
        /// <summary>
        /// Target collection for new nodes. It is redirected into sections, cells, shapes and
        /// hyperlink contents, and most redirecting methods restore the previous value when done.
        /// </summary>
        private IRtfContent CurrentContainer;

        /// <summary>
        /// Render objects already emitted, mapped to the page index where they were first met. It
        /// keeps an object referenced by several pages from being written twice in flowing mode,
        /// and from getting its bookmark and link twice in AddObjectLinks.
        /// </summary>
        private Dictionary<RenderObject, int> ObjectPageIndex;
        /// <summary>
        /// Fragments of objects that have no dedicated converter, collected in GenerateRenderObject
        /// until FlushHeaderFooter processes them.
        /// </summary>
        private List<RenderFragment> Fragments;
        private Dictionary<int, int> TabIndex;

        /// <summary>
        /// Last render object passed to GenerateRenderObject or GenerateNode. At a page change
        /// GetGenerationAction checks whether it was a PDF object.
        /// </summary>
        private RenderObject rawLastRO;

        /// <summary>
        /// True while the children of a canvas or header/footer frame are generated. Text and
        /// images then go into positioned shapes instead of flowing paragraphs.
        /// </summary>
        private bool isInDrawing;
        /// <summary>
        /// Set when a paragraph ended with a trailing line break, so that CurrentPara starts a new
        /// paragraph instead of reusing CurrentParagraphContainer.
        /// </summary>
        private bool isInlineParagraph;
        /// <summary>
        /// Set once an object without its own converter is met. From then until the next new
        /// section, centred text and images are no longer sent to the generic path.
        /// </summary>
        private bool isGeneralObject;

        /// <summary>
        /// Content index at which RenderValue inserts a single text node, right after a tab added
        /// by CurrentPara. -1 disables tab insertion; RenderArea sets 0 between siblings to enable
        /// it.
        /// </summary>
        private int tabPos;

        /// <summary>
        /// Header or footer block of the current section while such a node is generated. A non-null
        /// value also changes placeholder handling in SplitString and makes GenerateChildren draw
        /// into a frame.
        /// </summary>
        private ContentBlock headerFooterContent;

        /// <summary>
        /// Drawing frame per parent fragment, so that later canvas nodes from the same parent
        /// fragment extend one frame instead of opening another.
        /// </summary>
        private Dictionary<RenderFragment, DrawingNode> renderFragmentRanges = new Dictionary<RenderFragment, DrawingNode>();

        #endregion Locals

        #region Sections

        /// <summary>
        /// Builds the whole model first, then lets the model write it in the chosen format to the
        /// filter's output stream.
        /// </summary>
        internal override void GenerateSection(IExecutionContext context)
        {
            var action = GetGenerationAction();
            _RtfDocument.PerformGenerationAction(this.GetOutputStream(), action);
        }

        internal OutputFormat GetGenerationAction()
        {
            // Paged output replays fragments as shapes; otherwise handlePages is true and each
            // page becomes a render tree of flowing content.
            var handlePages = !this.Paged;

            // Each call starts from an empty model and empty lookup tables, so objects emitted in
            // an earlier call do not count as already emitted.
            this.CurrentContainer = this._RtfDocument = new DocumentContext();

            this.ObjectPageIndex = new Dictionary<RenderObject, int>();
            this.TabIndex = new Dictionary<int, int>();
            this.Fragments = new List<RenderFragment>();
            this.rawLastRO = null;

            // Stays true until the first selected page has been processed, so that page reuses the
            // model's initial section instead of opening a new one.
            var corrSection = true;

            // Document Info
            var docInfo = this._RtfDocument.ColorPalette;
            // Default value for the last-modified-by field, replaced by the document's Operator
            // when document info is present.
            docInfo.LastModifiedBy = "VelteNor FlexReport";
            // Document info set on the filter takes precedence over the document's own.
            var di = this.DocumentInfo != null ? this.DocumentInfo : this.Document.DocumentInfo;
            if (di != null)
            {
                docInfo.Title = di.Title;
                docInfo.Author = di.Author;
                docInfo.Subject = di.Subject;
                docInfo.Keywords = (di.Keywords ?? string.Empty).Split(new[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries); // the model keeps a list
                docInfo.Manager = di.Manager;
                docInfo.LastModifiedBy = di.Operator;
                docInfo.Company = di.Company;
                docInfo.Comments = di.Comment;
                // MinValue marks an unset time; in that case the model's revision time is left as
                // it is.
                if (di.RevisionTime != DateTime.MinValue) docInfo.RevisionTime = di.RevisionTime;
            }

            // Page settings, when given, fix the size and margins of the first section up front.
            // When they are null nothing is set here and the per-page margins below are used
            // instead.
            this.InitMarginBook(_RtfDocument.CurrentSectionBody, this.PageSettings);

            var range = this.Range;
            // Example: with three pages and an inverted range, pi 0, 1 and 2 visit pages 2, 1 and
            // 0.
            for (int pi = 0; pi < this.Pages.Count; ++pi)
            {
                int page = (range != null) && range.Inverted ? this.Pages.Count - pi - 1 : pi;
                this.Page = Pages[page];

                // Pages outside the range are skipped entirely, without opening a section.
                if ((range == null) || range.Contains(this.Page.PageNo))
                {
                    var pc = new SizeF(this.ToInch(this.Page.FullWidth, 0d), this.ToInch(this.Page.FullHeight, 0d));

                    if (!handlePages)
                    {
                        // for second pass: check the page size change
                        if ((Math.Abs(pc.Width - _RtfDocument.PageSize.Width) > 25f) ||
                            (Math.Abs(pc.Height - _RtfDocument.PageSize.Height) > 25f))
                        {
                            // Example: a current width of 612 against a page width of 792 differs
                            // by 180, which is more than 25, so the model takes the new size and
                            // the page counts as a section correction; a difference of 10 is
                            // ignored.
                            _RtfDocument.PageSize = pc;
                            corrSection = true;
                        }
                    }

                    var pm = this.Page.Margins;
                    var left = ToInch(pm.Left, 0d);
                    var top = ToInch(pm.Top, 0d);
                    var right = ToInch(pm.Right, 0d);
                    var bottom = ToInch(pm.Bottom, 0d);
                    // Paged output always takes its margins from the page; flowing output does so
                    // only when no PageSettings were applied by InitMarginBook.
                    if (!handlePages)
                    {
                        _RtfDocument.SectionLeft = left;
                        _RtfDocument.SectionRight = right;
                        _RtfDocument.SectionTop = top;
                        _RtfDocument.SectionBottom = bottom;
                    }
                    else if (this.PageSettings == null)
                    {
                        _RtfDocument.SectionLeft = left;
                        _RtfDocument.SectionRight = right;
                        _RtfDocument.SectionTop = top;
                        _RtfDocument.SectionBottom = bottom;
                    }

                    // Negated margins, scaled by 20 and rounded, turn page-absolute fragment
                    // coordinates into margin-relative ones. Example: a left margin of 36 gives
                    // XOffset -720, and a fragment at 100 lands at 2000 - 720 = 1280.
                    this.XOffset = -(int)Math.Round((double)(left * 20f));
                    this.YOffset = -(int)Math.Round((double)(top * 20f));

                    // Every processed page after the first opens a section, except a paged page
                    // whose size change was just detected.
                    if (!corrSection)
                    {
                        // If the previous page ended with a PDF object (and the model is not in
                        // wrapped paged output), the flag passed to StartNewSection tells whether
                        // this page's height matches the PDF's first page within 5 units.
                        var ro = this.rawLastRO as RenderPdf;
                        if (!(!handlePages && _RtfDocument.Wrapped) &&
                            ro != null &&
                            ro.Pdf != null)
                        {
                            var pages = ro.Pdf.Pages;
                            _RtfDocument.StartNewSection(Math.Abs(pc.Height - pages[0].Size.Height) < 5f);
                        }
                        else
                        {
                            _RtfDocument.StartNewSection(false);
                        }

                        // A new section turns centring detection in GenerateRenderObject back on.
                        this.isGeneralObject = false;
                    }
                    if (handlePages)
                    {
                        var tree = RtfRenderTree.Build(this, this.Page);

                        // A page whose tree holds nothing but a single PDF object gives the model
                        // its page size.
                        if (tree.Root.RenderObject == null &&
                            tree.Root.Children.Count == 1 &&
                            tree.Root.Children[0].RenderObject is RenderPdf)
                            _RtfDocument.PageSize = pc;

                        RtfStructureFilter.ClipRenderedPdf(tree.Root);
                        this.GenerateNode(tree.Root);
                    }
                    else
                        foreach (RenderFragment rf2 in this.Page.Fragments)
                            GenerateFragment(rf2);
                    // After the first processed page, later pages start their own sections.
                    corrSection = false;
                }
            }

            // Wrapped is assigned only after the loop, so the Wrapped check inside the loop sees
            // the value the new model started with.
            this._RtfDocument.Wrapped = this.ShapesWord2007Compatible;

            if (!this.OpenXml)
                return OutputFormat.Rtf;
            return OutputFormat.OpenXml;
        }

        /// <summary>
        /// Converts a pixel value at 96 DPI to twips and then through Unit.Convert from twips at 96
        /// DPI. RenderImage uses it for an image's pixel size.
        /// </summary>
        private static float Coord2PointH(double val)
        {
            return (float)C1.Win.Document.Unit.Convert(Utils.ToTwips(val, 96d), UnitTypeEnum.Twip, 96d);
        }

        /// <summary>
        /// Converts a value in the given unit at 96 DPI. FlushHeaderFooter uses it with Document
        /// units.
        /// </summary>
        private static float Coord2Point(UnitTypeEnum unit, double val)
        {
            return (float)C1.Win.Document.Unit.Convert(val, unit, 96d);
        }

        /// <summary>
        /// Converts fragment bounds with ToInch. A null fragment gives an empty rectangle, which
        /// RenderImage and RenderValue read as having no fragment box. The last two values are
        /// width and height, not a right/bottom corner.
        /// </summary>
        private RectangleF FragmentRect(RenderFragment renderFragment)
        {
            RectangleF result;
            if (renderFragment == null) result = RectangleF.Empty;
            else
            {
                var clipRect = renderFragment.Bounds;
                float x0 = (float)this.ToInch(clipRect.Left, 0d);
                float y0 = (float)this.ToInch(clipRect.Top, 0d);
                float x1 = (float)this.ToInch(clipRect.Width, 0d);
                float y1 = (float)this.ToInch(clipRect.Height, 0d);
                result = new RectangleF(x0, y0, x1, y1);
            }
            return result;
        }

        /// <summary>
        /// Same conversion for a C1Position through Offset2Point. ObjectRect passes null for a
        /// position of another type, which yields an empty rectangle.
        /// </summary>
        private RectangleF Position2Rect(C1Position position)
        {
            RectangleF result;
            if (position == null) result = RectangleF.Empty;
            else
            {
                float x0 = Offset2Point(position.X, 0d);
                float y0 = Offset2Point(position.Y, 0d);
                float x1 = Offset2Point(position.Width, 0d);
                float y1 = Offset2Point(position.Height, 0d);
                result = new RectangleF(x0, y0, x1, y1);
            }
            return result;
        }

        /// <summary>
        /// A given fragment takes precedence over the object's own position.
        /// </summary>
        private RectangleF ObjectRect(RenderObject renderObject, RenderFragment renderFragment = null)
        {
            if (renderFragment != null) return this.FragmentRect(renderFragment);
            if (renderObject != null) return this.Position2Rect(renderObject.Position as C1Position);
            return RectangleF.Empty;
        }

        /// <summary>
        /// Counts nodes other than bookmark markers. RenderArea reads a non-zero count as meaning
        /// the section already holds content.
        /// </summary>
        private static int GetLinksCount(IRtfContent content)
        {
            int linksCount = 0;
            if (content != null)
                foreach (RtfNode o in content)
                    if (!(o is BookmarkMarker))
                        linksCount++;
            return linksCount;
        }

        /// <summary>
        /// Replaces the bracket placeholders that SplitString left in place with literal numbers
        /// and the current date and time, taken from the local clock and culture. Ampersands and
        /// quotes are removed only if a [Page] or [Pages] replacement changed the length, which
        /// strips what remains of a quoted concatenation expression.
        /// </summary>
        private void ProcessString(StringBuilder sb, C1Hyperlink hyperlink)
        {
            int curPageNo = Page.PageNo;
            int pagesCount = Page.PageCount;

            var count = sb.Length;
            string page = "[Page]", pages = "[Pages]";
            sb.Replace(pages, pagesCount.ToString());
            sb.Replace(page, curPageNo.ToString());
            if (count != sb.Length)
            {
                sb.Replace(" & ", string.Empty);
                sb.Replace("&", string.Empty);
                sb.Replace("\"", string.Empty);
            }

            string pageno = "[PageNo]", pagecount = "[PageCount]";
            sb.Replace(pageno, curPageNo.ToString());
            sb.Replace(pagecount, pagesCount.ToString());
            sb.Replace(
                "[GeneratedDateTime]",
                DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString());
            sb.Replace(
                "[PrintedDateTime]",
                DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString()
                );
        }

        /// <summary>
        /// Turns raw text into model nodes: text runs, line breaks, and page, page-count, date and
        /// time fields. Placeholders are first mapped to control characters 1 to 4, then the loop
        /// cuts text runs at each control character. Example: "Page [PageNo] of [PageCount]"
        /// becomes the run "Page ", a page field, the run " of " and a page-count field.
        /// </summary>
        private RtfNode[] SplitString(string rawText, Style style, C1Hyperlink hyperlink, double docScale)
        {
            int pageIndex = Page.PageIndex;
            // Field arguments here use the page index plus one, while ProcessString uses
            // Page.PageNo.
            int curPageNo = 1 + pageIndex;
            int pagesCount = Page.PageCount;

            // A placeholder preceded by the closing quote and ampersand of a concatenation
            // expression becomes a field together with that prefix, so the prefix does not show as
            // text.
            string appendChar = "\" & ";

            var text = new StringBuilder(rawText);
            // Tabs become eight spaces, and both CRLF and lone LF become CR, so the loop only has
            // to recognise one break character.
            text.Replace("\t", new string(' ', 8));
            text.Replace(Environment.NewLine, "\r");
            text.Replace('\n', '\r');

            text.Replace(appendChar + "[Page]", "\u0001");
            text.Replace(appendChar + "[Pages]", "\u0002");

            // Brace placeholders count only in flowing text (docScale 0) or inside a header or
            // footer.
            if (docScale == 0 || this.headerFooterContent != null)
            {
                text.Replace("{Page}", "\u0001");
                text.Replace("{Pages}", "\u0002");
            }

            string pageNoString = "[PageNo]", pageCountString = "[PageCount]", printedString = "[PrintedDateTime]";
            // The printed date-time placeholder becomes a date field, a space and a time field.
            text.Replace(printedString, "\u0003 \u0004");
            text.Replace(pageCountString, "\u0002");
            text.Replace(pageNoString, "\u0001");

            // Bracket placeholders that are still present become plain numbers and text.
            this.ProcessString(text, hyperlink);

            var sb = new StringBuilder();
            var items = new List<RtfNode>();

            for (int i = 0; i < text.Length; i++)
            {
                // Any character below space, including ones the switch does not handle, first
                // closes the pending text run. An unhandled control character then starts the next
                // run.
                if ((sb.Length > 0) && (text[i] < ' '))
                {
                    var str = this.ProcessText(sb.ToString(), style, docScale);
                    items.Add(str);
                    sb.Remove(0, sb.Length);
                }

                switch (text[i])
                {
                    case '\x0001':
                        {
                            var num = new PageField();
                            num.Argument = curPageNo.ToString();
                            items.Add(num);
                            continue;
                        }
                    case '\x0002':
                        {
                            var num = new NumPagesField();
                            num.Argument = pagesCount.ToString();
                            items.Add(num);
                            continue;
                        }
                    case '\x0003':
                        {
                            var date = new DateField();
                            date.Argument = DateTime.Now.ToShortDateString();
                            items.Add(date);
                            continue;
                        }
                    case '\x0004':
                        {
                            var time = new TimeField();
                            time.Argument = DateTime.Now.ToShortTimeString();
                            items.Add(time);
                            continue;
                        }
                    // Each CR becomes a break node, so an empty source line yields two breaks in a
                    // row.
                    case '\r':
                        items.Add(new TextWrapBreak());
                        continue;
                    default:
                        sb.Append(text[i]);
                        break;
                }
            }

            // Flushes the trailing text. Empty input yields an empty array.
            if (sb.Length > 0)
            {
                var str = this.ProcessText(sb.ToString(), style, docScale);
                items.Add(str);
            }

            return items.ToArray();
        }

        /// <summary>
        /// Builds one run with the style's font, or with the model's current font when the style is
        /// null, in which case no colour or fit settings are applied.
        /// </summary>
        private TextRun ProcessText(string text, Style style, double docScale)
        {
            var cdg = style != null ? StructureFilter.GetFont(style) : this._RtfDocument.CurrentFontValue;
            var rtfText = new TextRun(text, cdg);
            if (style != null)
            {
                var fc = style.ForeColor;
                // A fully transparent fore colour is left unset, so the run keeps the paragraph's
                // colour.
                if (fc.A > 0) rtfText.ForeColor = style.ForeColor;

                // Highlighting is applied only to flowing text. Inside a positioned shape
                // (docScale > 0), ApplyShapeStyle has already filled the shape with the back
                // colour.
                if (docScale == 0)
                {
                    var bc = style.BackColor;
                    if (bc.A > 0)
                        rtfText.HighlightColor = style.BackColor;
                    else if (style.Brush != null)
                        rtfText.HighlightColor = StructureFilter.GetBrushColor(style.Brush);
                }

                switch (style.TextPosition)
                {
                    case TextPositionEnum.Subscript:
                        rtfText.Subscript = true;
                        break;

                    case TextPositionEnum.Superscript:
                        rtfText.Superscript = true;
                        break;
                }

                // The auto-fit modes pass docScale, the shape width divided by 20 from RenderValue
                // and RenderParagraph, to the model's fitting helpers.
                switch (style.TextFitMode)
                {
                    case TextFitMode.AutoFontSize:
                        rtfText.Font = DocumentContext.FitTextCharHeight(text, cdg, docScale);
                        break;
                    case TextFitMode.AutoCharSpacing:
                        rtfText.CharacterSpacing = DocumentContext.FitTextCharSpacing(text, cdg, docScale);
                        break;
                }
            }
            return rtfText;
        }

        /// <summary>
        /// Gives a run a box border only when all four sides share one positive width, using the
        /// left side's colour. Example: widths 1, 1, 1, 1 give a single border of width ToInch(1);
        /// widths 1, 2, 1, 1 give no border.
        /// </summary>
        private void ApplyStyleBorder(TextRun rtfText, Style style)
        {
            if (style == null || style.Borders == null) return;

            var line = style.Borders.Left;
            if (line == null) return;

            if (line.Width == style.Borders.Top.Width &&
                line.Width == style.Borders.Right.Width &&
                line.Width == style.Borders.Bottom.Width)
            {
                if (line.Width <= 0) return;
                rtfText.BorderColor = line.Color;
                rtfText.BorderStyle = BorderStyle.Single;
                rtfText.BorderWidth = this.ToInch(line.Width, 1d);
            }
        }

        /// <summary>
        /// Copies page size and margins from page settings into a section through Offset2Point.
        /// Null settings leave the section unchanged.
        /// </summary>
        private void InitMarginBook(SectionProperties mb, C1PageSettings p)
        {
            if (p == null) return;
            var pageWidth = Offset2Point(p.Width, 0d);
            var pageHeight = Offset2Point(p.Height, 0d);
            var docSize = new SizeF(pageWidth, pageHeight);
            mb.PageSize = docSize;

            mb.LeftMargin = Offset2Point(p.LeftMargin, 0d);
            mb.TopMargin = Offset2Point(p.TopMargin, 0d);
            mb.RightMargin = Offset2Point(p.RightMargin, 0d);
            mb.BottomMargin = Offset2Point(p.BottomMargin, 0d);
        }

        /// <summary>
        /// Returns the paragraph an object's content should go into. That is
        /// CurrentParagraphContainer, restyled for this object, when it exists and the previous
        /// text did not end with a line break; otherwise a new paragraph already added to
        /// CurrentContainer. It then applies hyperlink colours and turns the object's x position
        /// into a tab stop (reused paragraph) or a left indent.
        /// </summary>
        private Paragraph2 CurrentPara(RenderObject renderObject, bool forceText = false)
        {
            Paragraph2 result;
            bool assigned = false;
            if (CurrentParagraphContainer != null && !isInlineParagraph)
            {
                result = this.CurrentPara2(renderObject.Style, CurrentParagraphContainer, forceText);
                assigned = true;
            }
            else
            {
                result = this.NewPara(renderObject.Style, forceText);
                this.CurrentContainer.Add(result);
                isInlineParagraph = false;
            }

            if (renderObject.Hyperlink != null)
            {
                var ha = GetHyperlinkAttrs(renderObject.Style, renderObject.Hyperlink.HyperlinkKind);
                if (ha != null)
                {
                    // Recolours every run already in the paragraph, not just this object's runs.
                    foreach (RtfNode o in result.Contents)
                        if (o is TextRun)
                            ((TextRun)o).ForeColor = ha.ForeColor;
                    if (ha.Underline.Value && !result.Font.Underline)
                        result.Font = new Font(result.Font, FontStyle.Underline);
                }
            }

            // If the horizontal position is known, a tab stop is inserted for it.
            if (renderObject.Position is C1Position)
            {
                var co = renderObject.Position as C1Position;
                float x = Offset2Point(co.X, 0d);

                // A tab is inserted only when the paragraph is reused and RenderArea has enabled
                // it. It goes before the first tab run found from the index of the first larger
                // stop, or at the end. Example: stops [100, 300] and x 200 pick s = 1; with a tab
                // run at content index 3 the new tab goes in at 3, the stops become [100, 300,
                // 200] and tabPos becomes 4.
                if (assigned && tabPos != -1)
                {
                    var tabStops = new List<float>(result.TabStops);
                    int index = result.Contents.Count;
                    for (int s = 0; s < tabStops.Count; s++)
                    {
                        if (x < tabStops[s])
                        {
                            for (int i = s; i < result.Contents.Count; i++)
                            {
                                if ((result.Contents[i] is TextRun) && (((TextRun)result.Contents[i]).Text.Equals("\t")))
                                {
                                    index = i;
                                    break;
                                }
                            }
                            break;
                        }
                    }

                    tabStops.Add(x);
                    result.Contents.InsertItem(index, new TextRun("\t"));
                    result.TabStops = tabStops.ToArray();
                    // RenderValue inserts the object's text at this index, right after the new
                    // tab.
                    tabPos = index + 1;
                }
                else
                    if (x > 0)
                    {
                        // Keeps the smallest positive x as the left indent. Example: an indent of
                        // 50 and x 30 give 30; x 80 leaves 50.
                        if (result.LeftIndent == 0 || x < result.LeftIndent)
                            result.LeftIndent = (float)x;
                    }

                // LayoutValue grows to the tallest object height seen on this paragraph.
                float h = Offset2Point(co.Height, 0d);
                if (h > result.LayoutValue)
                    result.LayoutValue = (float)h;
            }

            return result;
        }

        /// <summary>
        /// Creates a paragraph under the container's current node and styles it. The caller adds it
        /// to a container.
        /// </summary>
        private Paragraph2 NewPara(Style style, bool forceText = false)
        {
            var para = new Paragraph2(this.CurrentContainer.Current);
            return this.CurrentPara2(style, para, forceText);
        }

        /// <summary>
        /// Applies a style to a paragraph; a null style leaves it unchanged. Spacing and padding
        /// only raise or add to existing values, so applying the styles of several objects to one
        /// shared paragraph adds up their spacing.
        /// </summary>
        private Paragraph2 CurrentPara2(Style style, Paragraph2 hc, bool forceText = false)
        {
            if (style == null) return hc;

            bool rotate = false;

            var decWritingModeEnum = style.WritingMode;
            if (decWritingModeEnum == WritingMode.VerticalRightToLeft)
            {
                hc.TextDirection = RtfTextDirection.TopToBottom;
                rotate = true;
            }
            else if (style.WritingMode == WritingMode.VerticalLeftToRight)
            {
                hc.TextDirection = RtfTextDirection.BottomToTop;
                rotate = true;
            }
            var cdg = StructureFilter.GetFont(style);
            if (cdg != null && !cdg.Equals(hc.Font))
            {
                // The size is truncated to an integer of at least 1, and vertical writing modes
                // set the vertical-font flag. Example: 10.7 becomes 10 and 0.4 becomes 1.
                int size = (int)cdg.Size;
                hc.Font = new Font(cdg.FontFamily, Math.Max(size, 1), cdg.Style, cdg.Unit, cdg.GdiCharSet, cdg.GdiVerticalFont || rotate);
            }

            // Near alignment, and any value not listed, leaves the alignment as it was.
            switch (style.TextAlignHorz)
            {
                case AlignHorzEnum.Center: hc.Alignment = Alignment.Center2; break;
                case AlignHorzEnum.Justify:
                case AlignHorzEnum.JustifyChars: hc.Alignment = Alignment.Justified; break;
                case AlignHorzEnum.Far: hc.Alignment = Alignment.Right2; break;
            }

            hc.FirstLineIndent = this.ToInch(style.TextIndent, hc.FirstLineIndent);

            hc.LineSpacing = this.ToInch(style.LineSpacing, hc.LineSpacing);

            // Spacing takes the larger of the existing and the new value, and padding is then
            // added on top. Example: SpaceBefore 2, Spacing.Top 5 and Padding.Top 1 give 6.
            var top = style.Spacing.Top;
            if (top > 0) hc.SpaceBefore = (float)Math.Max(hc.SpaceBefore, this.ToInch(top, 0d));

            var bottom = style.Spacing.Bottom;
            if (bottom > 0) hc.SpaceAfter = (float)Math.Max(hc.SpaceAfter, this.ToInch(bottom, 0d));

            if (style.Padding.Top > 0) hc.SpaceBefore += this.ToInch(style.Padding.Top, 0d);
            if (style.Padding.Left > 0) hc.LeftIndent += this.ToInch(style.Padding.Left, 0d);
            if (style.Padding.Right > 0) hc.RightIndent += this.ToInch(style.Padding.Right, 0d);
            if (style.Padding.Bottom > 0) hc.SpaceAfter += this.ToInch(style.Padding.Bottom, 0d);


            if (!ThemeColor.IsTransparent(style.ForeColor))
            {
                hc.ForeColor = style.ForeColor;
            }

            this.ApplyStyleBackgroundColor(hc, style, forceText);

            // Only rotations within half a degree of 90 or 270 change the text direction. Any
            // other angle leaves the paragraph horizontal.
            if (style.Rotation != 0)
            {
                if (Math.Abs(style.Rotation - 90.0f) < 0.5f)
                    hc.TextDirection = RtfTextDirection.TopToBottom;
                if (Math.Abs(style.Rotation - 270.0f) < 0.5f)
                    hc.TextDirection = RtfTextDirection.BottomToTop;
            }


            // Word wrap is copied on every call, so the last style applied decides it.
            hc.WordWrap = style.WordWrap;

            return hc;
        }

        /// <summary>
        /// Gets the paragraph through CurrentPara. Inside a table cell, it copies the cell's
        /// colours when the paragraph has none and sets the cell's content alignment from the
        /// style's vertical alignment combined with the paragraph's horizontal alignment. Justified
        /// or unset horizontal alignment maps to the left column.
        /// </summary>
        private Paragraph2 CurrentRtfContainer(RtfCell cell, RenderObject renderObject, bool forceText = false)
        {
            Paragraph2 result = this.CurrentPara(renderObject, forceText);

            var verticalAlignment = renderObject.Style.TextAlignVert;

            if (cell != null)
            {
                var color2 = cell.BackgroundColor;
                if (color2.A > 0 && result.BackgroundColor.A == 0)
                {
                    result.BackgroundColor = cell.BackgroundColor;
                }
                color2 = cell.ForegroundColor;
                if (color2.A > 0 && result.ForegroundColor.A == 0) result.ForegroundColor = cell.ForegroundColor;

                // Example: Bottom with Right2 gives BottomRight; Top, or any unlisted vertical
                // value, with Justified gives TopLeft.
                switch (verticalAlignment)
                {
                    case AlignVertEnum.Center:
                        switch (result.Alignment)
                        {
                            case Alignment.Right2:
                                ((AlignedItem)cell).Alignment = ContentAlignment.MiddleRight;
                                break;
                            case Alignment.Center2:
                                ((AlignedItem)cell).Alignment = ContentAlignment.MiddleCenter;
                                break;
                            default:
                                ((AlignedItem)cell).Alignment = ContentAlignment.MiddleLeft;
                                break;
                        }
                        break;
                    case AlignVertEnum.Bottom:
                        switch (result.Alignment)
                        {
                            case Alignment.Right2:
                                ((AlignedItem)cell).Alignment = ContentAlignment.BottomRight;
                                break;
                            case Alignment.Center2:
                                ((AlignedItem)cell).Alignment = ContentAlignment.BottomCenter;
                                break;
                            default:
                                ((AlignedItem)cell).Alignment = ContentAlignment.BottomLeft;
                                break;
                        }
                        break;
                    default:
                        switch (result.Alignment)
                        {
                            case Alignment.Right2:
                                ((AlignedItem)cell).Alignment = ContentAlignment.TopRight;
                                break;
                            case Alignment.Center2:
                                ((AlignedItem)cell).Alignment = ContentAlignment.TopCenter;
                                break;
                            default:
                                ((AlignedItem)cell).Alignment = ContentAlignment.TopLeft;
                                break;
                        }
                        break;
                }

            }

            // When the paragraph is not forced into a shape and has no background, it takes its
            // parent's back colour or, failing that, the parent brush colour.
            if (!forceText && renderObject.Parent != null && renderObject.Parent.Style != null)
            {
                var color = result.BackgroundColor;
                if (color.A == 0)
                {
                    color = renderObject.Parent.Style.BackColor;
                    if (color.A > 0) result.BackgroundColor = color;
                    else if (renderObject.Parent.Style.Brush != null)
                        result.BackgroundColor = StructureFilter.GetBrushColor(renderObject.Parent.Style.Brush);
                }
            }

            return result;
        }

        /// <summary>
        /// Creates a picture for an image, applies horizontal alignment, copies the vertical
        /// alignment onto the enclosing cell, and shrinks the picture to fit the printable area.
        /// </summary>
        private Picture2 RtfPicture(C1Image c1Image, Style style)
        {
            var result = new Picture2(this.CurrentContainer.Current, StructureFilter.ToImage(c1Image));

            // Without a style or image alignment, the picture keeps its natural size, even when it
            // is larger than the printable area.
            if (style == null || style.ImageAlign == null) return result;

            var iAlign = style.ImageAlign;
            switch (iAlign.AlignHorz)
            {
                case ImageAlignHorzEnum.Center: result.Alignment = Alignment.Center2; break;
                case ImageAlignHorzEnum.Right: result.Alignment = Alignment.Right2; break;
                // Left and unlisted values clear the alignment.
                default: result.Alignment = Alignment.None2; break;
            }

            var cc = this.CurrentContainer.Current.ContainingCell;
            if (cc != null)
            {
                switch (iAlign.AlignVert)
                {
                    case ImageAlignVertEnum.Center:
                        switch (result.Alignment)
                        {
                            case Alignment.Center2: ((AlignedItem)cc).Alignment = ContentAlignment.MiddleCenter; break;
                            case Alignment.Right2: ((AlignedItem)cc).Alignment = ContentAlignment.MiddleRight; break;
                            default: ((AlignedItem)cc).Alignment = ContentAlignment.MiddleLeft; break;
                        }
                        break;
                    case ImageAlignVertEnum.Bottom:
                        switch (result.Alignment)
                        {
                            case Alignment.Center2: ((AlignedItem)cc).Alignment = ContentAlignment.BottomCenter; break;
                            case Alignment.Right2: ((AlignedItem)cc).Alignment = ContentAlignment.BottomRight; break;
                            default: ((AlignedItem)cc).Alignment = ContentAlignment.BottomLeft; break;
                        }
                        break;
                    default:
                        switch (result.Alignment)
                        {
                            case Alignment.Center2: ((AlignedItem)cc).Alignment = ContentAlignment.TopCenter; break;
                            case Alignment.Right2: ((AlignedItem)cc).Alignment = ContentAlignment.TopRight; break;
                            default: ((AlignedItem)cc).Alignment = ContentAlignment.TopLeft; break;
                        }
                        break;
                }
            }

            RectangleF docSize = _RtfDocument.PrintableArea;
            if (result.Width > docSize.Width || result.Height > docSize.Height)
            {
                // Example: an 800×400 picture in a 600×900 area with aspect kept has ratio 2 and
                // becomes 600×300; the second check then catches a result that is still too tall.
                // Without aspect the picture takes the area's exact size, 600×900.
                if (iAlign.KeepAspectRatio)
                {
                    float korr = result.Width / result.Height;
                    if (result.Width > docSize.Width)
                    {
                        result.Width = (float)docSize.Width;
                        result.Height = result.Width / korr;
                    }
                    if (result.Height > docSize.Height)
                    {
                        result.Height = (float)docSize.Height;
                        result.Width = result.Height * korr;
                    }
                }
                else
                {
                    result.Height = (float)docSize.Height;
                    result.Width = (float)docSize.Width;
                }
            }

            return result;
        }

        /// <summary>
        /// Builds a picture from image data, used for background images, sized to the fragment box
        /// when one is given. Oversized pictures become exactly the printable area with aspect
        /// locking on. Inside a cell, the image alignment sets the cell's alignment, and the
        /// stretch flags fill the cell width or row height when there is no fragment box.
        /// </summary>
        private Picture2 RtfPicture(RtfCell cell, C1Image rImage, IImageAlign iAlign, RectangleF pictRect)
        {
            // Decodes the stored image data with System.Drawing.
            var imgPict = System.Drawing.Image.FromStream(rImage.GetData());
            var result = new Picture2(this.CurrentContainer.Current, imgPict);
            if (!pictRect.IsEmpty)
            {
                result.Width = (float)pictRect.Width;
                result.Height = (float)pictRect.Height;
            }

            if (iAlign == null) return result;

            switch (iAlign.AlignHorz)
            {
                case ImageAlignHorzEnum.Center: result.Alignment = Alignment.Center2; break;
                case ImageAlignHorzEnum.Right: result.Alignment = Alignment.Right2; break;
            }

            if (result.Width > _RtfDocument.PrintableArea.Width || result.Height > _RtfDocument.PrintableArea.Height)
            {
                result.LockAspectRatio = true;
                result.Height = (float)_RtfDocument.PrintableArea.Height;
                result.Width = (float)_RtfDocument.PrintableArea.Width;
            }
            // Outside a cell, alignment and stretching stop here.
            if (cell == null) return result;

            // Unlisted vertical or horizontal values leave the cell alignment unchanged.
            switch (iAlign.AlignVert)
            {
                case ImageAlignVertEnum.Top:
                    switch (iAlign.AlignHorz)
                    {
                        case ImageAlignHorzEnum.Center: ((AlignedItem)cell).Alignment = ContentAlignment.TopCenter; break;
                        case ImageAlignHorzEnum.Right: ((AlignedItem)cell).Alignment = ContentAlignment.TopRight; break;
                        case ImageAlignHorzEnum.Left: ((AlignedItem)cell).Alignment = ContentAlignment.TopLeft; break;
                    }
                    break;
                case ImageAlignVertEnum.Center:
                    switch (iAlign.AlignHorz)
                    {
                        case ImageAlignHorzEnum.Center: ((AlignedItem)cell).Alignment = ContentAlignment.MiddleCenter; break;
                        case ImageAlignHorzEnum.Right: ((AlignedItem)cell).Alignment = ContentAlignment.MiddleRight; break;
                        case ImageAlignHorzEnum.Left: ((AlignedItem)cell).Alignment = ContentAlignment.MiddleLeft; break;
                    }
                    break;
                case ImageAlignVertEnum.Bottom:
                    switch (iAlign.AlignHorz)
                    {
                        case ImageAlignHorzEnum.Center: ((AlignedItem)cell).Alignment = ContentAlignment.BottomCenter; break;
                        case ImageAlignHorzEnum.Right: ((AlignedItem)cell).Alignment = ContentAlignment.BottomRight; break;
                        case ImageAlignHorzEnum.Left: ((AlignedItem)cell).Alignment = ContentAlignment.BottomLeft; break;
                    }
                    break;
            }

            // Example: a cell 300 wide and a 150×100 picture with aspect kept give height
            // 300/150×100 = 200 and width 300.
            if (pictRect.IsEmpty && iAlign.StretchHorz)
            {
                if (iAlign.KeepAspectRatio)
                {
                    result.Height = cell.Width / result.Width * result.Height;
                }
                result.Width = cell.Width;
            }

            if (pictRect.IsEmpty && iAlign.StretchVert)
            {
                if (iAlign.KeepAspectRatio)
                {
                    result.Width = cell.Row.Height / result.Height * result.Width;
                }
                result.Height = cell.Row.Height;
            }

            return result;
        }

        /// <summary>
        /// Picks the attribute set for the link state; unknown kinds use the normal attributes.
        /// </summary>
        private static C1HyperlinkAttrs GetHyperlinkAttrs(Style style, HyperlinkKind kind)
        {
            switch (kind)
            {
                case HyperlinkKind.Active:
                    return style.ActiveHyperlinkAttrs;
                case HyperlinkKind.Hover:
                    return style.HoverHyperlinkAttrs;
                case HyperlinkKind.Visited:
                    return style.VisitedHyperlinkAttrs;
                default:
                    return style.HyperlinkAttrs;
            }
        }

        /// <summary>
        /// Bookmark targets become "#" plus the bookmark with spaces turned into underscores; a
        /// null bookmark gives "#". File targets are trimmed of '#' at both ends. If the trimmed
        /// name is not URL-like, an existing local file gets a file: prefix and a web-host-like
        /// name an http: prefix; otherwise the untrimmed name is returned. Other target kinds give
        /// null.
        /// </summary>
        private string BuildHyperlinkPath(C1Hyperlink hyperlink)
        {
            if (hyperlink.LinkTarget is C1LinkTarget)
            {
                var target = (C1LinkTarget)hyperlink.LinkTarget;
                string bookmark = target.Bookmark == null ? "" : target.Bookmark.Replace(" ", "_");
                return string.Format("#{0}", bookmark);
            }
            if (hyperlink.LinkTarget is C1LinkTargetFile)
            {
                string fileName = ((C1LinkTargetFile)hyperlink.LinkTarget).FileName;
                string name = fileName.Trim(new char[] { '#' });
                if (!IsUrl(name))
                {
                    if (IsExistingFile(name))
                        return "file:\\\\" + name;
                    // The web-host test looks at the untrimmed name, while the prefix goes on the
                    // trimmed one.
                    if (IsWebHost(fileName))
                        return "http:\\\\" + name;
                }
                return fileName;
            }
            return null;
        }

        /// <summary>
        /// Recognises URLs by scheme prefix or by a trailing slash or page extension. The string
        /// tests are case-sensitive, so an upper-case scheme does not match.
        /// </summary>
        internal static bool IsUrl(string text)
        {
            if (text != null && text.Length > 0)
            {
                if (text.StartsWith("http:") || text.StartsWith("https:") || text.StartsWith("mailto:") || text.StartsWith("ftp:") || text.StartsWith("file:"))
                    return true;
                if (text.EndsWith("/") || text.EndsWith(".htm") || text.EndsWith(".html") || text.EndsWith(".asp") || text.EndsWith(".aspx"))
                    return true;
            }
            return false;
        }

        internal static bool IsWebHost(string text)
        {
            if (text != null && text.Length > 0)
            {
                if (text.StartsWith("www."))
                    return true;
                if (text.EndsWith(".com") || text.EndsWith(".net") || text.EndsWith(".biz") || text.EndsWith(".info") || text.EndsWith(".gov") || text.EndsWith(".org") || text.EndsWith(".de") || text.EndsWith(".ru") || text.EndsWith(".it") || text.EndsWith(".tw") || text.EndsWith(".fr") || text.EndsWith(".jp"))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Queries the file system, so the result depends on the machine running the export. Names
        /// starting with '#' are never treated as files.
        /// </summary>
        internal static bool IsExistingFile(string text)
        {
            if (text != null && text.Length > 0 && !text.StartsWith("#") && System.IO.File.Exists(text))
                return true;
            return false;
        }

        /// <summary>
        /// Returns null when there is no hyperlink or no usable path. Link colours come from the
        /// normal hyperlink attributes whatever the link kind, and an empty fore colour turns the
        /// underline off.
        /// </summary>
        private HyperlinkField CurrentHyperLink(Style style, C1Hyperlink hyperlink)
        {
            if (hyperlink == null) return null;
            string path = this.BuildHyperlinkPath(hyperlink);
            if (!string.IsNullOrEmpty(path))
            {
                var attrs = style.HyperlinkAttrs;
                var link = new HyperlinkField(path);
                if (attrs != null)
                {
                    link.ForeColor = attrs.ForeColor;
                    link.BackColor = attrs.BackColor;
                    if (StructureFilter.IsEmptyColor(link.ForeColor))
                        link.Underline = UnderlineStyle.None;
                    else
                        link.Underline = attrs.Underline.Value ? UnderlineStyle.Single : UnderlineStyle.None;
                }
                return link;
            }
            return null;
        }

        /// <summary>
        /// Emits bookmark and hyperlink once per render object. Start and end markers are added
        /// back to back, so the bookmark marks a point. A hyperlink gets its own paragraph, and
        /// CurrentContainer is left pointing into the link's content, so later content goes inside
        /// the link until the caller restores the container.
        /// </summary>
        private void AddObjectLinks(RenderObject renderObject)
        {
            if (renderObject == null || ObjectPageIndex.ContainsKey(renderObject)) return;
            ObjectPageIndex.Add(renderObject, Page.PageIndex);
            if (!string.IsNullOrEmpty(renderObject.Bookmark))
            {
                BookmarkMarker marker = new BookmarkStart(renderObject.Bookmark);
                CurrentContainer.Add(marker);
                marker = new BookmarkEnd(renderObject.Bookmark);
                CurrentContainer.Add(marker);
            }
            var link = this.CurrentHyperLink(renderObject.Style, renderObject.Hyperlink);
            if (link != null)
            {
                var para = this.NewPara(renderObject.Style, false);
                para.Add(link);
                CurrentContainer.Add(para);
                CurrentContainer = link.Content;
            }
        }

        /// <summary>
        /// Maps dash styles to the shape model; unlisted styles, including Empty, become solid.
        /// </summary>
        private DashStyle2 ToElementDashStyle(DashStyle style)
        {
            switch (style)
            {
                case DashStyle.Dash:
                    return DashStyle2.Dash;
                case DashStyle.DashDot:
                    return DashStyle2.DashDot;
                case DashStyle.DashDotDot:
                    return DashStyle2.DashDotDot;
                case DashStyle.Dot:
                    return DashStyle2.Dot;
                default:
                    return DashStyle2.Solid;
            }
        }

        /// <summary>
        /// Creates a positioned text shape for a fragment and points CurrentContainer into its
        /// content. Text written afterwards goes into the shape until the caller restores the
        /// container.
        /// </summary>
        private TextElement CreateShape(RenderFragment renderFragment)
        {
            var element = new TextElement();
            this.SetDrawingMetrics(element, renderFragment.RenderObject, renderFragment.Bounds);
            this.CurrentContainer = ((RtfShape)element).Content;
            this.AddObjectLinks(renderFragment.RenderObject);
            return element;
        }

        /// <summary>
        /// Rasterises the fragment at 96×96 DPI into an image shape at the fragment's position.
        /// </summary>
        private ImageElement CreateImageShape(RenderFragment renderFragment)
        {
            var element = new ImageElement(StructureFilter.ToImage(this.GetFragmentImage(renderFragment, (C1.Win.Interop.Point)new System.Drawing.Point(96, 96))));
            this.SetDrawingMetrics(element, renderFragment.RenderObject, renderFragment.Bounds);
            this.AddObjectLinks(renderFragment.RenderObject);
            return element;
        }

        /// <summary>
        /// Picks the outline: the shape line when it is fully visible, otherwise the widest border,
        /// but only when all four borders are visible (ties keep the earlier of top, left, right,
        /// bottom). Without an outline the line colour is fully transparent white. Shapes also get
        /// a solid fill from the back colour or brush, and an optional background image.
        /// </summary>
        private void ApplyShapeStyle(Element2 element, Style style)
        {
            ILine line = null;
            if (style.ShapeLine != null && style.ShapeLine.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(style.ShapeLine.Color) && style.ShapeLine.Width > 0d)
            {
                line = style.ShapeLine;
            }
            else
            {
                var borders = style.Borders;
                if (borders.Top.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(borders.Top.Color) && borders.Top.Width > 0d &&
                    borders.Left.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(borders.Left.Color) && borders.Left.Width > 0d &&
                    borders.Right.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(borders.Right.Color) && borders.Right.Width > 0d &&
                    borders.Bottom.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(borders.Bottom.Color) && borders.Bottom.Width > 0d)
                {
                    line = borders.Top;
                    if (line.Width < borders.Left.Width) line = borders.Left;
                    if (line.Width < borders.Right.Width) line = borders.Right;
                    if (line.Width < borders.Bottom.Width) line = borders.Bottom;
                }
            }
            if (line != null && line.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(line.Color) && line.Width > 0d)
            {
                element.LineColor = line.Color;
                element.Pattern = CompoundBorderType.Single;
                element.Gradient = this.ToElementDashStyle(line.Style);
                // Line width in integer units, ToInch times 20 and rounded. Half of it is left in
                // ClipXOffset2d/ClipYOffset2d for RenderArea.
                element.LineWidth = (int)Math.Round((double)(20f * this.ToInch(line.Width, 1d)));
                ClipXOffset2d = element.LineWidth / 2;
                ClipYOffset2d = element.LineWidth / 2;
            }
            else
            {
                element.LineColor = Color.FromArgb(0, 255, 255, 255);
            }
            if (style.Rotation != 0f)
            {
                // The style rotation is stored in Thickness; SetDoFlipSAXs may add a triangle
                // angle to it later.
                element.Thickness = style.Rotation;
            }
            if (element is RtfShape)
            {
                var shape = (RtfShape)element;
                Color backColor = style.BackColor;
                if (StructureFilter.IsEmptyColor(backColor) && style.Brush != null)
                    backColor = StructureFilter.GetBrushColor(style.Brush);
                if (!StructureFilter.IsEmptyColor(backColor))
                {
                    shape.Fill2.FillMode = C1.C1Word.Canvas.FillType.Solid;
                    shape.Fill2.FillColor = backColor;
                    // Alpha is scaled into 0 to 65536 with integer division. Example: alpha 128
                    // gives 65536×128/255 = 32896.
                    if (backColor.A < 255)
                        shape.Fill2.Scale = 65536 * backColor.A / 255;
                }
                if (style.BackgroundImage != null)
                {
                    shape.Fill2.ImageName = style.BackgroundImageName;
                    shape.Fill2.Image = StructureFilter.ToImage(style.BackgroundImage);
                }
            }
        }

        /// <summary>
        /// Positions a shape from a rectangle in page coordinates using the current offsets, then
        /// applies outline and fill. For text shapes it copies padding into the indents; for value
        /// text it also applies vertical alignment and right-to-left alignment by enlarging the
        /// indents, and maps near-vertical text angles to a text direction.
        /// </summary>
        private void SetDrawingMetrics(Element2 element, RenderObject renderObject, C1.Win.Interop.Rect rect)
        {
            // Example: XOffset -720 and a left edge of 100 ToInch units give x = 2000 - 720 =
            // 1280.
            int x = XOffset + (int)Math.Round((double)(20f * this.ToInch(rect.Left, 0d)));
            int y = YOffset + (int)Math.Round((double)(20f * this.ToInch(rect.Top, 0d)));
            int width = (int)Math.Round((double)(20f * this.ToInch(rect.Width, 0d)));
            int height = (int)Math.Round((double)(20f * this.ToInch(rect.Height, 0d)));
            element.Bounds = new Rectangle(x, y, width, height);
            this.ApplyShapeStyle(element, renderObject.Style);
            if (element is TextElement)
            {
                var textElement = (TextElement)element;
                // Padding is rounded to integers without unit conversion.
                textElement.LeftIndent = (int)Math.Round(renderObject.Style.Padding.Left);
                textElement.TopIndent = (int)Math.Round(renderObject.Style.Padding.Top);
                textElement.RightIndent = (int)Math.Round(renderObject.Style.Padding.Right);
                textElement.BottomIndent = (int)Math.Round(renderObject.Style.Padding.Bottom);
                if (renderObject is RenderValue)
                {
                    string text = ((RenderValue)renderObject).Text;
                    Font font = StructureFilter.GetFont(renderObject.Style);
                    // Measures the text at the shape width divided by 20 with the model's helper;
                    // the size feeds the free-space calculation below.
                    SizeF textSize = _RtfDocument.ListLevelFormat(text, font, width / 20);
                    // Free vertical space in scaled units. Example: a bounds height of 400 gives
                    // 13000, a text height of 12 uses 7800, and with zero indents freeHeight is
                    // 5200; Center then adds 2600 to the top indent.
                    int boxHeight = (int)Math.Round(32.5 * element.Bounds.Height);
                    int freeHeight = Math.Max(0, boxHeight - (int)Math.Round((double)(650f * textSize.Height)) - textElement.TopIndent - textElement.BottomIndent);
                    // Right-to-left text is pushed right by adding all free width to the left
                    // indent. The measured width is scaled by 96/72 first.
                    if (renderObject.Style.RightToLeft)
                    {
                        int boxWidth = (int)Math.Round(32.5 * element.Bounds.Width);
                        int freeWidth = Math.Max(0, boxWidth - (int)Math.Round((double)(650f * textSize.Width * 96f / 72f)) - textElement.LeftIndent - textElement.RightIndent);
                        textElement.LeftIndent += freeWidth;
                    }
                    // Top and unlisted values keep the padding-only top indent.
                    switch (renderObject.Style.TextAlignVert)
                    {
                        case AlignVertEnum.Center:
                            textElement.TopIndent += freeHeight / 2;
                            break;
                        case AlignVertEnum.Bottom:
                            textElement.TopIndent += freeHeight;
                            break;
                    }
                    if (renderObject.Style.TextAngle != 0f)
                    {
                        // Angles within 10 degrees of 90 (or -270) get bottom-to-top and end the
                        // method early. Angles near 270 (or -90) get top-to-bottom and fall through.
                        float angle = renderObject.Style.TextAngle % 360f;
                        // The C# remainder keeps the sign, so -270 stays -270 and 450 becomes 90;
                        // both pass the first test.
                        if (Math.Abs(angle - 90f) < 10f || Math.Abs(angle + 270f) < 10f)
                        {
                            textElement.TextDirection = RtfTextDirection.BottomToTop;
                            return;
                        }
                        if (Math.Abs(angle - 270f) < 10f || Math.Abs(angle + 90f) < 10f)
                        {
                            textElement.TextDirection = RtfTextDirection.TopToBottom;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies a triangle's flip flags to the shape and adds its angle to Thickness, which
        /// already holds the style rotation. Other shapes are left unchanged.
        /// </summary>
        private void SetDoFlipSAXs(WordShape shape, RenderShape renderObject)
        {
            if (renderObject.Shape is TriangleShapeBase)
            {
                var triangle = (TriangleShapeBase)renderObject.Shape;
                shape.FlipH = triangle.FlipHorizontal;
                shape.FlipV = triangle.FlipVertical;
                if (triangle.Angle != 0f)
                    shape.Element.Thickness += triangle.Angle;
            }
        }

        /// <summary>
        /// Adds a rectangle behind the shape when the style has any border or a back colour. The
        /// fill uses BackColor even when only the borders caused it, and a fully transparent colour
        /// gives scale 0.
        /// </summary>
        private void ShapeBackColor(Style style, C1.Win.Interop.Rect rect)
        {
            if (HasBorders(style) || !StructureFilter.IsEmptyColor(style.BackColor))
            {
                var background = new SegmentAnnotation42();
                this.SetBackgroundMetrics(background, style, rect);
                background.Fill2.FillMode = C1.C1Word.Canvas.FillType.Solid;
                background.Fill2.FillColor = style.BackColor;
                if (style.BackColor.A < 255)
                    background.Fill2.Scale = 65536 * style.BackColor.A / 255;
                _RtfDocument.CurrentFrame.CreateFromSource(background);
            }
        }

        /// <summary>
        /// Positions a background rectangle like SetDrawingMetrics. It gets an outline only when
        /// all four borders are visible, using the widest one; otherwise the line is fully
        /// transparent white.
        /// </summary>
        private void SetBackgroundMetrics(SegmentAnnotation42 element, Style style, C1.Win.Interop.Rect rect)
        {
            int x = XOffset + (int)Math.Round((double)(20f * this.ToInch(rect.Left, 0d)));
            int y = YOffset + (int)Math.Round((double)(20f * this.ToInch(rect.Top, 0d)));
            int width = (int)Math.Round((double)(20f * this.ToInch(rect.Width, 0d)));
            int height = (int)Math.Round((double)(20f * this.ToInch(rect.Height, 0d)));
            element.Bounds = new Rectangle(x, y, width, height);
            ILine line = null;
            var borders = style.Borders;
            if (borders.Top.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(borders.Top.Color) && borders.Top.Width > 0d &&
                borders.Left.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(borders.Left.Color) && borders.Left.Width > 0d &&
                borders.Right.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(borders.Right.Color) && borders.Right.Width > 0d &&
                borders.Bottom.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(borders.Bottom.Color) && borders.Bottom.Width > 0d)
            {
                line = borders.Top;
                if (line.Width < borders.Left.Width) line = borders.Left;
                if (line.Width < borders.Right.Width) line = borders.Right;
                if (line.Width < borders.Bottom.Width) line = borders.Bottom;
            }
            if (line != null && line.Style != DashStyle.Empty && !StructureFilter.IsEmptyColor(line.Color) && line.Width > 0d)
            {
                element.LineColor = line.Color;
                element.Pattern = CompoundBorderType.Single;
                element.Gradient = this.ToElementDashStyle(line.Style);
                element.LineWidth = (int)Math.Round((double)(20f * this.ToInch(line.Width, 1d)));
                return;
            }
            element.LineColor = Color.FromArgb(0, 255, 255, 255);
        }

        /// <summary>
        /// True when any single side has a positive width, unlike ApplyShapeStyle, which needs all
        /// four sides.
        /// </summary>
        private static bool HasBorders(Style style)
        {
            if (style == null || style.Borders == null) return false;
            if (style.Borders.Left != null && style.Borders.Left.Width > 0d) return true;
            if (style.Borders.Top != null && style.Borders.Top.Width > 0d) return true;
            if (style.Borders.Right != null && style.Borders.Right.Width > 0d) return true;
            if (style.Borders.Bottom != null && style.Borders.Bottom.Width > 0d) return true;
            return false;
        }

        /// <summary>
        /// Maps dash styles to paragraph border styles; Empty gives no border and anything unlisted
        /// gives a single line.
        /// </summary>
        private BorderStyle ToBorderObject(DashStyle style)
        {
            if (style == DashStyle.Dash) return BorderStyle.Dashed;
            if (style == DashStyle.DashDot) return BorderStyle.DotDash;
            if (style == DashStyle.DashDotDot) return BorderStyle.DotDotDash;
            if (style == DashStyle.Dot) return BorderStyle.Dotted;
            if (style == DashStyle.Empty) return BorderStyle.None;
            return BorderStyle.Single;
        }

        /// <summary>
        /// Merges style borders into a target side by side. A side is replaced only when its colour
        /// is not fully transparent and its width is larger than the current one, so applying
        /// several styles keeps the widest border per side. Example: an existing left width of 1
        /// and a style left of 2 give 2, and applying them in the other order also ends at 2.
        /// </summary>
        private void ApplyBorders(RtfBorders borders, Style style)
        {
            if (style == null || style.Borders == null) return;

            var line = style.Borders.Left;
            if ((line != null) && (line.Width > 0))
            {
                if (line.Color.A > 0 && this.ToInch(line.Width, 0d) > borders.LeftWidth)
                {
                    borders.LeftColor = line.Color;
                    borders.LeftStyle = ToBorderObject(line.Style);
                    borders.LeftWidth = this.ToInch(line.Width, 1d);
                }
            }

            line = style.Borders.Top;
            if ((line != null) && (line.Width > 0))
            {
                if (line.Color.A > 0 && this.ToInch(line.Width, 0d) > borders.TopWidth)
                {
                    borders.TopColor = line.Color;
                    borders.TopStyle = ToBorderObject(line.Style);
                    borders.TopWidth = this.ToInch(line.Width, 1d);
                }
            }

            line = style.Borders.Right;
            if ((line != null) && (line.Width > 0))
            {
                if (line.Color.A > 0 && this.ToInch(line.Width, 0d) > borders.RightWidth)
                {
                    borders.RightColor = line.Color;
                    borders.RightStyle = ToBorderObject(line.Style);
                    borders.RightWidth = this.ToInch(line.Width, 1d);
                }
            }

            line = style.Borders.Bottom;
            if ((line != null) && (line.Width > 0))
            {
                if (line.Color.A > 0 && this.ToInch(line.Width, 0d) > borders.BottomWidth)
                {
                    borders.BottomColor = line.Color;
                    borders.BottomStyle = ToBorderObject(line.Style);
                    borders.BottomWidth = this.ToInch(line.Width, 1d);
                }
            }
        }

        /// <summary>
        /// Uses only the plain back colour, not the brush.
        /// </summary>
        private void ApplyStyleBackgroundColor(RtfShading hc, Style style, bool forceText)
        {
            if (style == null) return;
            Color backColor = style.BackColor;
            if (!ThemeColor.IsTransparent(backColor))
                hc.BackgroundColor = backColor;
        }

        /// <summary>
        /// Like ApplyStyleBackgroundColor, but falls back to the brush colour when the back colour
        /// is transparent.
        /// </summary>
        private void ApplyStyleMarginBorderColor(RtfShading hc, Style style)
        {
            if (style == null) return;
            Color backColor = style.BackColor;
            if (ThemeColor.IsTransparent(backColor) && style.Brush != null)
            {
                backColor = StructureFilter.GetBrushColor(style.Brush);
            }


            if (!ThemeColor.IsTransparent(backColor))
                hc.BackgroundColor = backColor;
        }

        /// <summary>
        /// Emits a container object. In paged mode with a fragment it becomes a text shape, and
        /// child fragments are placed relative to it. In flowing mode at document level its borders
        /// go on a section, a new one if the current section already has content. Children are
        /// generated in order, and vertical gaps between positioned children become space before
        /// the paragraph. The finally block restores the container and offsets on every exit.
        /// </summary>
        private void RenderArea(RenderArea item, RenderFragment renderFragment = null)
        {
            // A fragment must belong to this object; a mismatch is treated as an error.
            if ((renderFragment != null) && (item != renderFragment.RenderObject))
                throw new Exception(ErrMsg_WrongFragment);
            var curContainer = this.CurrentContainer;
            var x = this.XOffset;
            var y = this.YOffset;
            var curDocument = this.CurrentContainer as DocumentContext;
            isInlineParagraph = false;
            CurrentParagraphContainer = null;

            if (Paged && renderFragment != null)
            {
                var rectangle3 = this.CreateShape(renderFragment);
                this._RtfDocument.CurrentFrame.CreateFromSource(rectangle3);
                // Children are placed relative to the shape's top-left corner plus half its
                // outline width.
                XOffset = ClipXOffset2d + rectangle3.Bounds.Left;
                YOffset = ClipYOffset2d + rectangle3.Bounds.Top;
                ClipXOffset2d = ClipYOffset2d = 0;
            }
            else if (curDocument != null)
            {
                SectionProperties section = null;
                // A section that already holds content other than bookmarks gets a new section
                // copying its columns, so the area's borders do not apply to earlier content.
                if (GetLinksCount(curDocument.Section) > 0)
                {
                    section = new SectionProperties();
                    section.BreakType = RtfBorderSide.All;
                    curDocument.Section.Columns.Clone(section);
                    this.CurrentContainer.Add(section);
                }
                if (section == null)
                    section = curDocument.Section;
                this.ApplyBorders(section, item.Style);
                this.CurrentContainer = section.Paragraphs;
            }

            try
            {
                if (renderFragment != null)
                {
                    // Child fragments, when present, take the place of the child-object loop; a
                    // fragment without them emits nothing more.
                    if (renderFragment.ChildFragments != null)
                    {
                        foreach (RenderFragment fragment in renderFragment.ChildFragments)
                        {
                            this.GenerateFragment(fragment);
                        }
                        return;
                    }
                }
                else
                {
                    RenderObject rawLast = null;
                    foreach (RenderObject curRO in item.ChildObjects)
                    {
                        var fl = this.ObjectRect(curRO);
                        // Later siblings may share the current paragraph with tab insertion
                        // enabled. The first child starts a fresh paragraph unless it lies above
                        // the area's top.
                        if (rawLast != null)
                        {
                            this.isInlineParagraph = false;
                            this.tabPos = 0;
                        }
                        else if (fl.Y >= 0)
                            CurrentParagraphContainer = null;

                        this.GenerateRenderObject(curRO);
                        if (rawLast != null && rawLast.Position is C1Position)
                        {
                            C1Position posCurrent = curRO.Position as C1Position;
                            C1Position posLast = rawLast.Position as C1Position;
                            var currentHeight = Offset2Point(posLast.Height, 1d);
                            // lines distance
                            if (posCurrent != null)
                            {
                                // Example: a previous child at y 100 with height 20 and this one
                                // at y 150 give sp 50, so the current paragraph gets at least 30
                                // space before.
                                var sp = Offset2Point(posCurrent.Y, 0d) - Offset2Point(posLast.Y, 0d);
                                if (CurrentParagraphContainer != null && sp > currentHeight)
                                {
                                    CurrentParagraphContainer.SpaceBefore = (float)Math.Max(CurrentParagraphContainer.SpaceBefore, sp - currentHeight);
                                }
                            }
                        }
                        // Tab insertion stays off until the next sibling turns it back on.
                        this.tabPos = -1;
                        rawLast = curRO;
                    }
                    return;
                }
            }
            finally
            {
                CurrentContainer = curContainer;
                XOffset = x;
                YOffset = y;
            }
        }

        /// <summary>
        /// Handles a section object like RenderArea. A fragment shifts the offsets by its scaled
        /// top-left and generates its child fragments; without a fragment, the gaps between
        /// children feed the current paragraph's space before. The container and offsets are
        /// restored afterwards.
        /// </summary>
        private void RenderSection(RenderSection item, RenderFragment renderFragment = null)
        {
            if (renderFragment != null && item != renderFragment.RenderObject)
                throw new Exception(ErrMsg_WrongFragment);
            var curContainer = this.CurrentContainer;
            var cXOffset = XOffset;
            var cYOffset = YOffset;
            isInlineParagraph = false;
            CurrentParagraphContainer = null;

            try
            {
                if (renderFragment != null)
                {
                    var offs = this.FragmentRect(renderFragment);
                    // Example: a fragment left of 10 adds 200 to XOffset.
                    this.XOffset += (int)Math.Round((double)(20f * offs.Left));
                    this.YOffset += (int)Math.Round((double)(20f * offs.Top));

                    if (renderFragment.ChildFragments != null)
                    {
                        foreach (RenderFragment fragment in renderFragment.ChildFragments)
                        {
                            this.GenerateFragment(fragment);
                        }
                        return;
                    }
                }
                else
                {
                    RenderObject rawLast = null;
                    foreach (RenderObject item2 in item.ChildObjects)
                    {
                        if (rawLast != null && rawLast.Position is C1Position)
                        {
                            C1Position posCurrent = item2.Position as C1Position;
                            C1Position posLast = rawLast.Position as C1Position;
                            var currentHeight = Offset2Point(posLast.Height, 1d);
                            if (posCurrent != null)
                            {
                                var sp = Offset2Point(posCurrent.Y, 0d) - Offset2Point(posLast.Y, 0d);
                                if (CurrentParagraphContainer != null && sp > currentHeight)
                                {
                                    CurrentParagraphContainer.SpaceBefore = (float)Math.Max(CurrentParagraphContainer.SpaceBefore, (sp - currentHeight));
                                }
                            }
                        }

                        this.tabPos = -1;
                        rawLast = item2;
                    }
                    return;
                }
            }
            finally
            {
                CurrentContainer = curContainer;
                XOffset = cXOffset;
                YOffset = cYOffset;
            }
        }

        /// <summary>
        /// Adds a rasterised image shape for the fragment to the current drawing frame.
        /// </summary>
        private void AddFragmentImage(RenderFragment renderFragment)
        {
            var image = this.CreateImageShape(renderFragment);
            _RtfDocument.CurrentFrame.CreateFromSource(image);
        }

        private void RenderImage(RenderImage renderObject, RenderFragment renderFragment = null)
        {
            this.RenderImage(renderObject.Image, renderObject, renderFragment);
        }

        /// <summary>
        /// Does nothing for a null image. In paged mode with a fragment the image is rasterised as
        /// a shape. Otherwise a picture is added to the current paragraph, sized to the fragment
        /// box or fitted into the object's position, and that paragraph becomes the current one if
        /// there was none.
        /// </summary>
        private void RenderImage(C1Image image, RenderObject rd, RenderFragment renderFragment = null)
        {
            if (image == null) return;
            if (Paged && renderFragment != null)
            {
                this.AddFragmentImage(renderFragment);
                return;
            }

            var curParagraph = this.CurrentPara(rd, false);
            var pict = this.RtfPicture(image, rd.Style);
            var bmp = pict.Image;
            // Aspect locking is switched off while the size is set and restored afterwards.
            bool stretch = pict.LockAspectRatio;
            pict.LockAspectRatio = false;
            var box = this.FragmentRect(renderFragment);

            double br;
            double swh; // scaled width, height.
            if (box.IsEmpty)
            {
                // Fits the picture into the position box while keeping its aspect. Example: a
                // 200×100 picture in a 100×100 box has ratios 2 and 1, so the height becomes
                // 100×100/200 = 50 and the target is 100×50.
                if (rd is RenderImage && rd.Position is C1Position)
                {
                    var rdPos = rd.Position as C1Position;
                    swh = Offset2Point(rdPos.Width, 1d);
                    br = Offset2Point(rdPos.Height, 1d);
                    if ((pict.Width / swh) > (pict.Height / br))
                    {
                        br = pict.Height * swh / pict.Width;
                    }
                    else
                    {
                        swh = pict.Width * br / pict.Height;
                    }
                }
                else
                {
                    swh = Coord2PointH(bmp.Width);
                    br = Coord2PointH(bmp.Height);
                }
            }
            else
            {
                swh = box.Width;
                br = box.Height;
            }
            // The new size is applied only when both axes scale by nearly the same factor;
            // otherwise the picture keeps its size.
            if (Math.Abs((pict.Width / swh) - (pict.Height / br)) < 0.1)
            {
                pict.Width = (float)swh;
                pict.Height = (float)br;
            }

            pict.LockAspectRatio = stretch;
            this.ApplyBorders(pict, rd.Style);

            curParagraph.Add(pict);

            // The picture's paragraph becomes the one later objects append to, added to the
            // container if it is not already its current node.
            if (CurrentParagraphContainer == null)
            {
                CurrentParagraphContainer = curParagraph;
                if (this.CurrentContainer.Current != curParagraph) this.CurrentContainer.Add(curParagraph);
            }
        }

        /// <summary>
        /// Emits a rich paragraph: each part gets its own hyperlink when it has one, and its text
        /// is split into runs and fields. In paged mode the text goes into a new shape; for a
        /// continued fragment, the characters shown on earlier pages are skipped. The container is
        /// restored in the finally block.
        /// </summary>
        private void RenderParagraph(RenderParagraph renderObject, RenderFragment renderFragment = null)
        {
            var mainFontSize = 0.0d;
            var curContainer = this.CurrentContainer;
            TextElement container = null;
            CurrentParagraphContainer = null;

            int fi = 0;
            // A continued fragment starts at this character index of the full paragraph text.
            if (renderFragment is RenderParagraphFragment) fi = ((RenderParagraphFragment)renderFragment).FirstCharIndex;

            if (Paged && renderFragment != null)
            {
                container = this.CreateShape(renderFragment);
                // The shape width divided by 20 serves as docScale for SplitString and forces
                // text-only styling; it stays 0 in flowing output.
                mainFontSize = this._RtfDocument.CurrentFrame.CreateFromSource(container).Element.Width / 20;
            }

            try
            {
                var cell = (this.CurrentContainer is RtfNode) ? ((RtfNode)this.CurrentContainer).ContainingCell : null;
                var curPara = this.CurrentRtfContainer(cell, renderObject, (mainFontSize > 0));
                this.ApplyBorders(curPara, renderObject.Style);
                // Vertical text inside a shape: top-to-bottom text is pushed down by the shape
                // width minus 4/3 of the font size, bottom-to-top text is right-aligned, and the
                // shape takes the paragraph's direction.
                if (mainFontSize > 0 && curPara.TextDirection != RtfTextDirection.Horizontal)
                {
                    var direction = curPara.TextDirection;
                    if (direction == RtfTextDirection.TopToBottom)
                    {
                        curPara.SpaceBefore = (float)(container.Width / 20 - 4f * curPara.Font.Size / 3f);
                    }
                    else if (direction == RtfTextDirection.BottomToTop)
                    {
                        curPara.Alignment = Alignment.Right2;
                    }

                    container.TextDirection = curPara.TextDirection;
                }

                // Right-to-left text without an explicit alignment is right-aligned.
                if (renderObject.Style.RightToLeft && curPara.Alignment == Alignment.Default2)
                {
                    curPara.Alignment = Alignment.Right2;
                }

                int drawedLength = 0;
                foreach (RenderParagraphObject curPO in renderObject.Content)
                {
                    ContentCollection curContent = curPara.Contents;
                    HyperlinkField hyper2 = this.CurrentHyperLink(curPO.Style, curPO.Hyperlink);
                    if (hyper2 != null)
                    {
                        curPara.Add(hyper2);
                        curContent = hyper2.Content;
                    }

                    if (curPO is RenderParagraphValue || curPO is RenderParagraphText)
                    {
                        Style textStyle;
                        C1Hyperlink objHyper;
                        var rawLine = string.Empty;
                        if (curPO is RenderParagraphValue)
                        {
                            objHyper = ((RenderParagraphValue)curPO).Hyperlink;
                            textStyle = ((RenderParagraphValue)curPO).Style;
                            rawLine = ((RenderParagraphValue)curPO).Text;

                        }
                        else
                        {
                            objHyper = ((RenderParagraphText)curPO).Hyperlink;
                            textStyle = ((RenderParagraphText)curPO).Style;
                            rawLine = ((RenderParagraphText)curPO).Text;
                        }

                        // Example: parts "Hello" and "World" with fi 7: the first part covers 0 to
                        // 5 and is skipped; the second covers 5 to 10, so "rld" is emitted from
                        // offset 2.
                        if (!string.IsNullOrEmpty(rawLine))
                        {
                            var length = drawedLength;
                            drawedLength += rawLine.Length;
                            if (fi <= drawedLength)
                            {
                                if (fi > length)
                                {
                                    rawLine = rawLine.Substring(fi - length);
                                }
                                var arr = this.SplitString(rawLine, textStyle, objHyper, mainFontSize);
                                for (int ri = 0; ri < arr.Length; ri++)
                                {
                                    // A trailing line break is not added.
                                    if (ri == arr.Length - 1 && arr[ri].IsEmpty)
                                    {
                                        // Remembering the dangling break makes the next
                                        // CurrentPara open a new paragraph.
                                        if (ri > 0 && !arr[ri - 1].IsEmpty)
                                            isInlineParagraph = true;
                                        break;
                                    }
                                    // Runs styled differently from the paragraph get their own box
                                    // border.
                                    if ((textStyle != renderObject.Style) && (arr[ri] is TextRun) && !arr[ri].IsEmpty)
                                        ApplyStyleBorder((TextRun)arr[ri], textStyle);
                                    curContent.Add(arr[ri]);
                                    isInlineParagraph = false;
                                }
                            }
                        }
                    }
                }

                // The paragraph becomes the one later objects append to, added to the container if
                // it is not already its current node.
                if (CurrentParagraphContainer == null)
                {
                    CurrentParagraphContainer = curPara;
                    if (this.CurrentContainer.Current != curPara) this.CurrentContainer.Add(curPara);
                }
            }
            finally
            {
                this.CurrentContainer = curContainer;
            }
        }

        /// <summary>
        /// Only value objects are converted here; other text objects produce nothing.
        /// </summary>
        private void RenderTextBase(RenderTextBase renderObject, RenderFragment renderFragment = null)
        {
            if (renderObject is RenderValue)
                this.RenderValue(((RenderValue)renderObject).Text, renderObject, renderFragment);
        }

        /// <summary>
        /// Emits a value's text into the current paragraph (or into a new shape in paged mode),
        /// with optional background image and header/footer page numbering format. The container is
        /// restored afterwards.
        /// </summary>
        private void RenderValue(string rawLine, RenderObject binding, RenderFragment renderFragment = null)
        {
            var mainFontSize = 0.0d;
            var curContainer = this.CurrentContainer;
            RtfCell lastContainer = null;
            if (this.CurrentContainer is RtfNode) lastContainer = ((RtfNode)this.CurrentContainer).ContainingCell;
            if (Paged && renderFragment != null)
            {
                var container = this.CreateShape(renderFragment);
                mainFontSize = this._RtfDocument.CurrentFrame.CreateFromSource(container).Element.Width / 20;
            }

            try
            {
                var curPara = this.CurrentRtfContainer(lastContainer, binding, (mainFontSize > 0));

                if (mainFontSize == 0)
                    this.ApplyBorders(curPara, binding.Style);

                if (rawLine == null) rawLine = string.Empty;
                // A single trailing CRLF is removed only when the text is longer than two
                // characters, so text that is only a CRLF stays as it is.
                if (rawLine.Length > 2 && rawLine.Substring(rawLine.Length - 2, 2) == Environment.NewLine)
                    rawLine = rawLine.Substring(0, rawLine.Length - 2);

                // In flowing mode a background image is placed into the paragraph before the text.
                if (mainFontSize == 0 && binding.Style.BackgroundImage != null)
                {
                    var oRect = this.FragmentRect(renderFragment);
                    var pict = this.RtfPicture(
                        lastContainer,
                        binding.Style.BackgroundImage,
                        binding.Style.BackgroundImageAlign,
                        oRect
                        );
                    curPara.Add(pict);
                }
                if (rawLine.Length > 0)
                {
                    RtfNode[] arr;
                    // In a header or footer, a page numbering format string replaces the value's
                    // text, so SplitString turns its placeholders into fields.
                    if (headerFooterContent != null && binding.SpecialInfo is PageNumberingInfo)
                    {
                        var pageInfo = ((PageNumberingInfo)binding.SpecialInfo).FormatString;
                        if (!string.IsNullOrEmpty(pageInfo)) rawLine = pageInfo;
                    }
                    arr = this.SplitString(rawLine, binding.Style, binding.Hyperlink, mainFontSize);
                    // A single node goes right after the tab that CurrentPara inserted, when that
                    // index lies inside the paragraph.
                    if (arr.Length == 1 && tabPos != -1 && curPara.Contents.Count > tabPos)
                    {
                        curPara.Contents.InsertItem(tabPos, arr[0]);
                    }
                    else
                        foreach (var curRtfItem in arr)
                            curPara.Add(curRtfItem);
                }
                if (CurrentParagraphContainer == null)
                {
                    CurrentParagraphContainer = curPara;
                    if (this.CurrentContainer.Current != curPara) this.CurrentContainer.Add(curPara);
                }
            }
            finally
            {
                this.CurrentContainer = curContainer;
            }
        }

        private void RenderRtf(RenderRtf renderObject, RenderFragment renderFragment = null)
        {
            this.RenderString(renderObject.Rtf, renderObject.Style, renderFragment);
        }

        /// <summary>
        /// Parses the RTF string into a separate model, applies the style's borders to its section
        /// and appends its content to CurrentContainer. In paged mode a shape is created first,
        /// which points CurrentContainer into that shape.
        /// </summary>
        private void RenderString(string rawParagraph, Style style, RenderFragment renderFragment = null)
        {
            if (Paged && renderFragment != null)
            {
                var containerFooterHeader = this.CreateShape(renderFragment);
                this._RtfDocument.CurrentFrame.CreateFromSource(containerFooterHeader);
            }
            var para = new DocumentContext();
            para.LoadFromString(rawParagraph);

            // Later objects start a new paragraph after the appended RTF.
            this.isInlineParagraph = false;
            this.CurrentParagraphContainer = null;

            this.ApplyBorders(para.CurrentSectionBody, style);

            this._RtfDocument.AppendContent(para, this.CurrentContainer);
        }

        /// <summary>
        /// Converts a shape object. Ellipses, lines and rectangles always become native shapes;
        /// arcs, pies, polygons and unrotated triangles do so only in flowing mode. A native shape
        /// gets a background rectangle, position, outline, fill and flips. Any other case with a
        /// fragment is rasterised as an image.
        /// </summary>
        internal override void DrawShapeInternal(RenderShape renderObject, C1.Win.Interop.Rect rect, RenderFragment renderFragment = null)
        {
            if (renderFragment != null) rect = renderFragment.Bounds;

            Element2 rtfObject = null;

            switch (renderObject.ShapeType)
            {
                case ShapeType.Ellipse:
                    rtfObject = new SegmentAnnotation44();
                    break;
                case ShapeType.Line:
                    rtfObject = new PointPairShape12();
                    break;
                case ShapeType.Rectangle:
                    rtfObject = new SegmentAnnotation42();
                    break;
                case ShapeType.Arc:
                    if (!Paged)
                    {
                        var arc = (ArcShape)renderObject.Shape;
                        // The arc shape's angle is the start angle minus the sweep angle.
                        rtfObject = new PointPairShape11() { Angle = arc.StartAngle - arc.SweepAngle };
                    }
                    break;
                case ShapeType.IsoscelesTriangle:
                    if (!Paged && ((IsoscelesTriangleShape)renderObject.Shape).Angle == 0f)
                        rtfObject = new SegmentAnnotation46();
                    break;
                case ShapeType.Pie:
                    if (!Paged)
                        rtfObject = new PointPairShape34();
                    break;
                case ShapeType.RightTriangle:
                    if (!Paged && ((RightTriangleShape)renderObject.Shape).Angle == 0f)
                        rtfObject = new SegmentAnnotation47();
                    break;
                case ShapeType.Polygon:
                    if (!Paged)
                    {
                        var style = renderObject.Style;
                        this.ShapeBackColor(style, rect);
                        var polygon = (PolygonShape)renderObject.Shape;
                        if (polygon.Angle == 0f && polygon.EditMode == EditModeEnum.None)
                        {
                            var wUnit = this.ToInch(rect.Width, 0d);
                            var hUnit = this.ToInch(rect.Height, 0d);
                            var ps = polygon.BaseSize;
                            var points = polygon.GetUpdatedPoints(new C1.Win.Interop.Rect(0d, 0d, (double)wUnit, (double)hUnit));

                            PointF[] pointsF = new PointF[points.Length];
                            for (int i = 0; i < points.Length; i++)
                            {
                                // Scales each point from the polygon's base size to the target
                                // box. Example: a base width of 100 and a box width of 200 double
                                // each x.
                                float x = (float)(points[i].X * wUnit / ps.Width);
                                float y = (float)(points[i].Y * hUnit / ps.Height);
                                pointsF[i] = new PointF(x, y);
                            }
                            var freeform = this._RtfDocument.CurrentFrame.AddPolygon(pointsF);
                            this.SetDrawingMetrics(freeform.Element, renderObject, rect);
                            if (!StructureFilter.IsEmptyColor(style.ShapeFillColor))
                                ((RtfShape)freeform.Element).Fill2.FillColor = style.ShapeFillColor;
                            // Clearing the fragment prevents the raster fallback below, since the
                            // polygon is already drawn.
                            renderFragment = null;
                            this.SetDoFlipSAXs(freeform, renderObject);
                        }
                    }
                    break;
            }

            if (rtfObject != null)
            {
                var style = renderObject.Style;
                // The background rectangle is added before the shape so it sits underneath.
                this.ShapeBackColor(style, rect);
                this.SetDrawingMetrics(rtfObject, renderObject, rect);
                var rtfObject2 = this._RtfDocument.CurrentFrame.CreateFromSource(rtfObject);
                this._RtfDocument.CurrentFrame.Shapes.Add(rtfObject2);
                if (!StructureFilter.IsEmptyColor(style.ShapeFillColor))
                {
                    var rsObj = rtfObject2.Element as RtfShape;
                    if (rsObj != null) rsObj.Fill2.FillColor = style.ShapeFillColor;
                }
                this.SetDoFlipSAXs(rtfObject2, renderObject);
            }
            else if (renderFragment != null)
                this.AddFragmentImage(renderFragment);

            // Line endpoints follow the slant: Down runs top-left to bottom-right, Up runs
            // bottom-left to top-right.
            if (rtfObject is PointPairShape12)
            {
                var lineShape = (LineShape)renderObject.Shape;
                var line = (PointPairShape12)rtfObject;
                switch (lineShape.LineSlant)
                {
                    case LineSlantEnum.Down:
                        line.StartPoint = new System.Drawing.Point(rtfObject.Left, rtfObject.Top);
                        line.EndPoint = new System.Drawing.Point(rtfObject.Right, rtfObject.Bottom);
                        break;
                    case LineSlantEnum.NoSlant:
                        // With no slant, a box taller than wide gives a vertical line on the left
                        // edge; otherwise the line runs horizontally along the top.
                        if (rect.Height > rect.Width)
                        {
                            line.StartPoint = new System.Drawing.Point(rtfObject.Left, rtfObject.Top);
                            line.EndPoint = new System.Drawing.Point(rtfObject.Left, rtfObject.Bottom);
                            break;
                        }
                        line.StartPoint = new System.Drawing.Point(rtfObject.Left, rtfObject.Top);
                        line.EndPoint = new System.Drawing.Point(rtfObject.Right, rtfObject.Top);
                        break;
                    case LineSlantEnum.Up:
                        line.StartPoint = new System.Drawing.Point(rtfObject.Left, rtfObject.Bottom);
                        line.EndPoint = new System.Drawing.Point(rtfObject.Right, rtfObject.Top);
                        break;
                }
            }
        }

        /// <summary>
        /// Combines the bounds of the collected fragments. If the combined box has no area the list
        /// is kept; otherwise it is cleared.
        /// </summary>
        private void FlushHeaderFooter(bool exclude)
        {
            var curUnit = UnitTypeEnum.Document;

            RectangleF rczAll = RectangleF.Empty;
            RectangleF arrValR = RectangleF.Empty;
            foreach (RenderFragment rf in this.Fragments)
            {
                var rValue = this.FragmentRect(rf);
                if (rczAll.IsEmpty)
                {
                    arrValR = rValue;
                }
                else
                {
                    var left = Math.Min(arrValR.Left, rValue.Left);
                    var top = Math.Min(arrValR.Top, rValue.Top);
                    var right = Math.Max(arrValR.Right, rValue.Right);
                    var bottom = Math.Max(arrValR.Bottom, rValue.Bottom);
                    arrValR = new RectangleF(left, top, right - left, bottom - top);
                }
                // The same bounds in Document units, relative to the section's left and top
                // margins.
                var _asal = Coord2Point(curUnit, rValue.X) - _RtfDocument.SectionLeft;
                var _atop = Coord2Point(curUnit, rValue.Y) - _RtfDocument.SectionTop;
                var _awid = Coord2Point(curUnit, rValue.Width);
                var _ahei = Coord2Point(curUnit, rValue.Height);

                var fragmentRect = new RectangleF(_asal, _atop, _awid, _ahei);
                rczAll = rczAll.IsEmpty ? fragmentRect : RectangleF.Union(fragmentRect, rczAll);
            }
            if (arrValR.Width <= 0 || arrValR.Height <= 0)
                return;
            this.Fragments.Clear();
        }

        private void GenerateFragment(RenderFragment f)
        {
            this.GenerateRenderObject(f.RenderObject, f);
        }

        /// <summary>
        /// Dispatches one render object to its converter, wrapped in its bookmark markers and
        /// hyperlink. Fully centred text or images, and unknown types, take the generic path:
        /// rasterised in paged mode, or collected as fragments and flushed into a new paragraph in
        /// flowing mode. The container and current paragraph changed for a hyperlink are restored
        /// at the end.
        /// </summary>
        private void GenerateRenderObject(RenderObject curRO, RenderFragment curFrag = null)
        {
            this.rawLastRO = curRO;
            if (curRO == null) return;
            if (curFrag != null && curRO != curFrag.RenderObject) throw new Exception(ErrMsg_WrongFragment);
            var firstDeep = false;
            // Detects whether the current container lies inside a ContentBlock; collected
            // fragments are not flushed there.
            for (var node = this.CurrentContainer as RtfNode; node != null && node.Parent != null; node = node.Parent)
            {
                if (node.Parent is ContentBlock)
                {
                    firstDeep = true;
                    break;
                }
            }
            // In flowing mode each object is emitted only once, even when several pages reference
            // it.
            if (!this.Paged)
            {
                if (this.ObjectPageIndex.ContainsKey(curRO)) return;
                this.ObjectPageIndex.Add(curRO, this.Page.PageIndex);
            }
            // In paged mode each object starts its own paragraph.
            if (Paged) this.CurrentParagraphContainer = null;

            // Bookmarks and links come from here except for paged fragments, where CreateShape and
            // CreateImageShape add them through AddObjectLinks.
            if (!Paged || curFrag == null)
            {
                var bm = curRO.Bookmark;
                if (!string.IsNullOrEmpty(bm))
                {
                    var bms = new BookmarkStart(bm);
                    this.CurrentContainer.Add(bms);
                }
            }
            var isLink = false;

            IRtfContent oldContainer = null;
            Paragraph2 oldParagraph = null;
            if (!Paged || curFrag == null)
            {
                var rv = this.CurrentHyperLink(curRO.Style, curRO.Hyperlink);

                // The object's output goes inside the link, in a paragraph of its own; the
                // previous paragraph and container are kept for restoring.
                if (rv != null)
                {
                    var cp = this.NewPara(curRO.Style, false);
                    cp.Add(rv);
                    this.CurrentContainer.Add(cp);
                    oldParagraph = this.CurrentParagraphContainer;
                    oldContainer = this.CurrentContainer;
                    this.CurrentContainer = rv.Content;
                    this.CurrentParagraphContainer = null;
                    isLink = true;
                }
            }
            var curCS = curRO.Style;
            bool isCenter = false;
            // Centring detection applies only to objects at z-order 0, and only until a generic
            // object has been met in this section.
            if (!this.isGeneralObject && curCS != null && curRO.ZOrder == 0)
            {
                if (curRO is RenderTextBase)
                    isCenter = (curCS.TextAlignHorz == AlignHorzEnum.Center && curCS.TextAlignVert == AlignVertEnum.Center);
                if (curRO is RenderImage && curCS.ImageAlign != null)
                    isCenter = (curCS.ImageAlign.AlignHorz == ImageAlignHorzEnum.Center &&
                                curCS.ImageAlign.AlignVert == ImageAlignVertEnum.Center);
            }
            if (curRO is RenderArea)
            {
                this.RenderArea((RenderArea)curRO, curFrag);
            }
            else if (curRO is RenderSection)
            {
                this.RenderSection((RenderSection)curRO, curFrag);
            }
            else if (curRO is RenderParagraph && !isCenter)
            {
                this.RenderParagraph((RenderParagraph)curRO, curFrag);
            }
            else if (curRO is RenderTextBase && !isCenter)
            {
                this.RenderTextBase((RenderTextBase)curRO, curFrag);
            }
            else if (curRO is RenderImage && !isCenter)
            {
                this.RenderImage((RenderImage)curRO, curFrag);
            }
            else if (curRO is RenderRtf)
            {
                this.RenderRtf((RenderRtf)curRO, curFrag);
            }
            else if (curRO is RenderShape)
            {
                this.DrawShapeInternal((RenderShape)curRO, C1.Win.Interop.Rect.Empty, curFrag);
            }
            else
            {
                // From here until the next new section, centred objects are converted normally.
                this.isGeneralObject = true;
                if (Paged && curFrag != null)
                    this.AddFragmentImage(curFrag);
                else
                {
                    // Only fragments of the current page are collected.
                    if (curFrag != null && curFrag.Page == this.Page) this.Fragments.Add(curFrag);
                    if (!firstDeep && this.Fragments.Count > 0)
                    {
                        var container = this.NewPara(curRO.Style, false);
                        this.CurrentContainer.Add(container);
                        IRtfContent saveContainer = this.CurrentContainer;
                        var isDrawing = this.isInDrawing;
                        try
                        {
                            this.CurrentContainer = container.Contents;
                            this.isInDrawing = false;
                            this.FlushHeaderFooter(false);
                        }
                        finally
                        {
                            this.CurrentContainer = saveContainer;
                            this.isInDrawing = isDrawing;
                        }
                        this.isInlineParagraph = false;
                        this.CurrentParagraphContainer = null;
                    }
                }
            }
            // Content after the object goes back to the container it had before the link.
            if (isLink)
            {
                this.CurrentParagraphContainer = oldParagraph;
                this.CurrentContainer = oldContainer;
            }
            if (!Paged || curFrag == null)
            {
                var bm = curRO.Bookmark;
                if (!string.IsNullOrEmpty(bm))
                {
                    var bme = new BookmarkEnd(bm);
                    this.CurrentContainer.Add(bme);
                }
            }
        }

        /// <summary>
        /// Adds a bookmark start marker to the current container.
        /// </summary>
        internal override void RenderBookmarkBegin(string name)
        {
            var bms = new BookmarkStart(name);
            this.CurrentContainer.Add(bms);
        }

        /// <summary>
        /// Adds a bookmark end marker to the current container.
        /// </summary>
        internal override void RenderBookmarkEnd(string name)
        {
            var bms = new BookmarkEnd(name);
            this.CurrentContainer.Add(bms);
        }

        /// <summary>
        /// Each tree page start opens a new section.
        /// </summary>
        internal override void RenderPageStart()
        {
            this._RtfDocument.StartNewSection(false);
        }

        internal override void RenderEmbeddingStart(RtfRenderNode node)
        {
        }

        internal override void RenderEmbeddingEnd(RtfRenderNode node)
        {
        }

        /// <summary>
        /// Emits a value node as a paragraph, inside a new text shape while drawing. In a header or
        /// footer the paragraph goes into that block; otherwise it goes into the container. Text,
        /// or a page numbering format string, is split with docScale 0, so brace placeholders
        /// become fields.
        /// </summary>
        internal override void RenderValueHeader(RtfRenderNode node)
        {
            var rv = node.RenderObject as RenderValue;
            if (rv == null) return;
            IRtfContent docFilter = this.CurrentContainer;
            TextElement shape = null;
            if (this.isInDrawing)
            {
                shape = new TextElement();
                this.SetDrawingMetrics(shape, node.RenderObject, node.Bounds);
                _RtfDocument.CurrentFrame.CreateFromSource(shape);
                docFilter = ((RtfShape)shape).Content;
            }
            var para = this.CreateNodePara(node, docFilter.Current);
            if (this.isInDrawing && para.TextDirection != RtfTextDirection.Horizontal)
            {
                shape.TextDirection = para.TextDirection;
            }

            if (this.headerFooterContent != null)
                this.headerFooterContent.Add(para);
            else
                docFilter.Add(para);
            docFilter = para.Contents;

            var rtfObj1 = this.CurrentHyperLink(node.RenderObject.Style, node.RenderObject.Hyperlink);
            if (rtfObj1 != null)
            {
                para.Add(rtfObj1);
                docFilter = rtfObj1.Content;
            }

            var rawTx = rv.Text;
            var pni = node.RenderObject.SpecialInfo as PageNumberingInfo;
            var values = SplitString(pni != null && !string.IsNullOrEmpty(pni.FormatString) ? pni.FormatString : rawTx,
                node.RenderObject.Style, node.RenderObject.Hyperlink, 0d);
            for (int j = 0; j < values.Length; j++)
                docFilter.Add(values[j]);
        }

        /// <summary>
        /// Emits a paragraph node, inside a new text shape while drawing. Each part may get its own
        /// hyperlink, and a page numbering format replaces the part's text. The paragraph is added
        /// to its target only after all parts are in.
        /// </summary>
        internal override void RenderParagraphHeader(RtfRenderNode node)
        {
            var lastPara = node.RenderObject as RenderParagraph;
            IRtfContent docFilter = this.CurrentContainer;
            TextElement shape = null;
            this.CurrentParagraphContainer = null;
            if (this.isInDrawing)
            {
                shape = new TextElement();
                this.SetDrawingMetrics(shape, node.RenderObject, node.Bounds);
                _RtfDocument.CurrentFrame.CreateFromSource(shape);
                docFilter = ((RtfShape)shape).Content;
            }

            var para = this.CreateNodePara(node, null);
            if (this.isInDrawing && para.TextDirection != RtfTextDirection.Horizontal)
            {
                shape.TextDirection = para.TextDirection;
            }

            if (lastPara.Style.RightToLeft && para.Alignment == Alignment.Default2)
            {
                para.Alignment = Alignment.Right2;
            }

            foreach (RenderParagraphObject linePart in lastPara.Content)
            {
                ContentCollection destContent = para.Contents;
                var hyper = this.CurrentHyperLink(linePart.Style, linePart.Hyperlink);
                if (hyper != null)
                {
                    para.Add(hyper);
                    destContent = hyper.Content;
                }

                PageNumberingInfo pni = linePart.SpecialInfo as PageNumberingInfo;
                if (linePart is RenderParagraphValue || linePart is RenderParagraphText)
                {
                    Style txtStyle;
                    C1Hyperlink txtHyp;
                    var rawTx = string.Empty;
                    if (linePart is RenderParagraphValue)
                    {
                        txtHyp = ((RenderParagraphValue)linePart).Hyperlink;
                        txtStyle = ((RenderParagraphValue)linePart).Style;
                        rawTx = ((RenderParagraphValue)linePart).Text;
                    }
                    else
                    {
                        txtHyp = ((RenderParagraphText)linePart).Hyperlink;
                        txtStyle = ((RenderParagraphText)linePart).Style;
                        rawTx = ((RenderParagraphText)linePart).Text;
                    }
                    if (pni != null && !string.IsNullOrEmpty(pni.FormatString)) rawTx = pni.FormatString;
                    if (!string.IsNullOrEmpty(rawTx))
                    {
                        var splitedStr = this.SplitString(rawTx, txtStyle, txtHyp, 0d);
                        for (int sslq = 0; sslq < splitedStr.Length; sslq++)
                        {
                            // A trailing line break is not added.
                            if (sslq == splitedStr.Length - 1 && splitedStr[sslq].IsEmpty)
                            {
                                if (sslq > 0 && !splitedStr[sslq - 1].IsEmpty)
                                    isInlineParagraph = true;
                                break;
                            }
                            if (txtStyle != lastPara.Style && splitedStr[sslq] is TextRun && !splitedStr[sslq].IsEmpty)
                            {
                                ApplyStyleBorder(splitedStr[sslq] as TextRun, txtStyle);
                            }
                            destContent.Add(splitedStr[sslq]);
                            isInlineParagraph = false;
                        }
                    }
                }
            }

            docFilter.Add(para);
        }

        /// <summary>
        /// Adds a near-invisible paragraph (1-point font, empty run) for an empty node, unless the
        /// node sits in a chain of container nodes whose parent is a table.
        /// </summary>
        internal override void RenderEmptyNode(RtfRenderNode node)
        {
            for (var current = node; current != null && current.Parent != null && RtfStructureFilter.IsContainerNode(current); current = current.Parent)
            {
                if (current.Parent.Kind == RtfNodeKind.Table)
                    return;
            }
            var para = new Paragraph2();
            para.Font = new Font(para.Font.FontFamily, 1f);
            para.Add(new TextRun(""));
            this.CurrentContainer.Add(para);
        }

        /// <summary>
        /// Appends the RTF, then applies the style's borders and background to the container's
        /// current node when it supports shading.
        /// </summary>
        internal override void RenderRtfNode(RtfRenderNode node)
        {
            var rtf = node.RenderObject as RenderRtf;
            this.RenderString(rtf.Rtf, rtf.Style, node.Fragment);

            var cp = this.CurrentContainer.Current as RtfShading;
            if (cp != null)
            {
                this.ApplyBorders(cp, rtf.Style);
                this.ApplyStyleMarginBorderColor(cp, rtf.Style);
            }
        }

        /// <summary>
        /// In a header or footer without a fragment, the image goes behind the text: as an image
        /// element while drawing, otherwise as a picture shape centred on the page when
        /// centre-aligned. Otherwise the fragment is rasterised at 96 DPI and added as a picture
        /// whose width comes from the node bounds, with the height keeping the aspect.
        /// </summary>
        internal override void RenderImageNode(RtfRenderNode node)
        {
            var renderImage = node.RenderObject as RenderImage;
            if (node.Fragment == null && this.headerFooterContent != null)
            {
                if (this.isInDrawing)
                {
                    var element = new ImageElement(StructureFilter.ToImage(renderImage.Image));
                    element.DashStyle = DashStyle3.Fixed;
                    element.Fill = WrapType2.Behind;
                    element.Reversed = true;
                    _RtfDocument.CurrentFrame.CreateFromSource(element);
                    return;
                }
                var pict = this.RtfPicture(renderImage.Image, node.RenderObject.Style);
                var pictureShape = new PictureShape(pict.Image, -1f, -1f);
                pictureShape.Element.Fill = WrapType2.Behind;
                pictureShape.Element.DashStyle = DashStyle3.Fixed;
                if (pict.Alignment == Alignment.Center2)
                {
                    // Example: a page width of 612 and a picture width of 200 give a left edge of
                    // 206.
                    pictureShape.Element.Bounds = new Rectangle(
                        (int)(_RtfDocument.PageSize.Width - pict.Width) / 2,
                        (int)(_RtfDocument.PageSize.Height - pict.Height) / 2,
                        (int)pict.Width,
                        (int)pict.Height);
                }
                this.headerFooterContent.Add(pictureShape);
                return;
            }

            C1Image image = this.GetFragmentImage(node.Fragment, (C1.Win.Interop.Point)new System.Drawing.Point(96, 96));
            if (image == null) return;

            IRtfContent container = this.CurrentContainer;
            container = this.GetNodeContainer(node, container);
            var style = node.RenderObject.Style;
            var picture = new Picture2(StructureFilter.ToImage(image));
            var cell = container.Current as RtfCell;
            if (style != null)
            {
                if (cell != null)
                    ((AlignedItem)cell).Alignment = ToContentAlignment(style.ImageAlign);
                picture.Alignment = ToImageAlignment(style.ImageAlign);
                this.ApplyStyleBackgroundColor(picture, style, false);
            }
            // Example: a 400×300 picture and a node width of 200 give height 150.
            float ratio = picture.Width / picture.Height;
            picture.Width = this.ToInch(node.Bounds.Width, 0d);
            picture.Height = picture.Width / ratio;
            this.ApplyBorders(picture, node.RenderObject.Style);
            container.Add(picture);
        }

        /// <summary>
        /// Adds a rasterised image shape for the node's fragment, with fills from the style.
        /// </summary>
        internal override void RenderFragmentImage(RtfRenderNode node)
        {
            if (node != null && node.Fragment != null)
            {
                var element = this.CreateImageShape(node.Fragment);
                ApplyShapeFill(element, node.RenderObject.Style);
                _RtfDocument.CurrentFrame.CreateFromSource(element);
            }
        }

        /// <summary>
        /// Children of a canvas node are drawn into a frame opened by BeginDrawing; the frame is
        /// cleared afterwards.
        /// </summary>
        internal override void RenderCanvasNode(RtfRenderNode node)
        {
            this.BeginDrawing(node);
            this.isInDrawing = true;
            base.GenerateChildren(node);
            this.isInDrawing = false;
            _RtfDocument.CurrentFrame = null;
        }

        /// <summary>
        /// Inside a header or footer the table goes into that block, and the block is cleared so
        /// nested nodes use the table's cells. GenerateNode restores both afterwards.
        /// </summary>
        internal override void RenderTableNode(RtfRenderNode node)
        {
            if (this.headerFooterContent != null)
            {
                this.CurrentContainer = this.headerFooterContent;
                this.headerFooterContent = null;
            }
            var table = (RtfTableNode)node;
            IRtfContent target;
            // Without a container the table goes into the model itself.
            if (this.CurrentContainer == null)
            {
                IRtfContent document = _RtfDocument;
                target = document;
            }
            else
            {
                target = this.CurrentContainer;
            }
            this.RenderTable(table, target);
        }

        /// <summary>
        /// Header and footer nodes set the section's header or footer distance to the margin plus
        /// the node height, and route their content to that block. The previous container and block
        /// are restored afterwards.
        /// </summary>
        internal override void GenerateNode(RtfRenderNode node)
        {
            this.rawLastRO = node.RenderObject;
            var savedContainer = this.CurrentContainer;
            var savedContent = this.headerFooterContent;
            if (node.Kind == RtfNodeKind.Header)
            {
                // Example: a top margin of 36 and a node height of 50 give a header distance of
                // 86.
                _RtfDocument.CurrentSectionBody.HeaderDistance = _RtfDocument.CurrentSectionBody.TopMargin + this.ToInch(node.Bounds.Height, 0d);
                this.headerFooterContent = _RtfDocument.CurrentSectionBody.Header;
            }
            else if (node.Kind == RtfNodeKind.Footer)
            {
                _RtfDocument.CurrentSectionBody.FooterDistance = _RtfDocument.CurrentSectionBody.BottomMargin + this.ToInch(node.Bounds.Height, 0d);
                this.headerFooterContent = _RtfDocument.CurrentSectionBody.Footer;
            }
            try
            {
                base.GenerateNode(node);
            }
            finally
            {
                this.CurrentContainer = savedContainer;
                this.headerFooterContent = savedContent;
            }
        }

        /// <summary>
        /// Inside a header or footer, children are drawn into a frame instead of flowing.
        /// </summary>
        internal override void GenerateChildren(RtfRenderNode node)
        {
            if (this.headerFooterContent != null)
            {
                this.RenderHeaderFooterDrawing(node, this.headerFooterContent);
                return;
            }
            base.GenerateChildren(node);
        }

        /// <summary>
        /// Builds a table from a table node: column widths and row heights are converted with
        /// ToInch, and the row and table styles give backgrounds and borders. Empty space above the
        /// topmost cell content becomes top padding of the first cell, with the children moved up
        /// by the same amount.
        /// </summary>
        private void RenderTable(RtfTableNode node, IRtfContent container)
        {
            var table = new Table2(node.RowCount, node.ColumnCount);
            container.Add(table);
            // Starts from the first cell's first child; if that cell is empty the start is 0 and
            // no shift happens.
            double top = node.Children[0].Children.Count > 0 ? node.Children[0].Children[0].Bounds.Top : 0d;
            for (int r = 0; r < node.RowCount; r++)
            {
                for (int c = 0; c < node.ColumnCount; c++)
                {
                    table.Rows[r].Cells[c].Width = this.ToInch(node.ColumnWidths[c], 0d);
                }
            }
            for (int i = 0; i < node.Children.Count; i++)
            {
                if (node.Children[i].Children.Count > 0)
                {
                    if (node.Children[i].Children[0].Bounds.Top < top)
                        top = node.Children[i].Children[0].Bounds.Top;
                }
            }
            // Example: a smallest child top of 12 gives 12 of top padding, moves every child up by
            // 12 and reduces row 0's height by 12.
            if (top > 0d)
            {
                table.Rows[0].Cells[0].TopPadding = this.ToInch(top, 0d);
                for (int i = 0; i < node.Children.Count; i++)
                {
                    for (int j = 0; j < node.Children[i].Children.Count; j++)
                    {
                        RtfStructureFilter.OffsetNode(node.Children[i].Children[j], 0d, -top);
                    }
                }
                node.RowHeights[0] -= top;
            }
            for (int r = 0; r < node.RowCount; r++)
            {
                table.Rows[r].Height = this.ToInch(node.RowHeights[r], 0d);
                if (node.RowStyles[r] != null)
                {
                    this.ApplyStyleMarginBorderColor(table.Rows[r], node.RowStyles[r]);
                    this.ApplyBorders(table.Rows[r], node.RowStyles[r]);
                }
            }
            if (node.Style != null)
            {
                this.ApplyStyleMarginBorderColor(table, node.Style);
                this.ApplyBorders(table, node.Style);
            }
            this.RenderTableCells(node, table, -1, -1);
        }

        /// <summary>
        /// Fills the cells by generating each cell node's children into the cell's paragraphs. When
        /// row and column are given, a non-separate nested table is flattened into that parent
        /// cell, and the parent row's height grows to fit the nested rows.
        /// </summary>
        private void RenderTableCells(RtfTableNode node, Table2 table, int row = -1, int column = -1)
        {
            bool nested = row != -1 && column != -1;
            // Example: a parent row of 40 and nested rows of 20 and 30 give 10 + 20 + 30 = 60, so
            // the row becomes 60 tall.
            float height = nested ? table.Rows[row].Height / 4f : 0f;
            for (int r = 0; r < node.RowCount; r++)
            {
                if (nested)
                    height += this.ToInch(node.RowHeights[r], 0d);
                for (int c = 0; c < node.ColumnCount; c++)
                {
                    var savedContainer = this.CurrentContainer;
                    // Cell nodes are stored row by row: index r × ColumnCount + c.
                    var cellNode = (RtfTableCellNode)node.Children[r * node.ColumnCount + c];
                    if (!nested)
                    {
                        // Spanning is applied only at the top level; flattened nested tables
                        // ignore spans.
                        if (cellNode.RowSpan > 1 || cellNode.ColumnSpan > 1)
                            table.Rows[r].Cells[c].SpanCells(cellNode.RowSpan, cellNode.ColumnSpan);
                    }
                    this.CurrentContainer = nested ? table.Rows[row].Cells[column].Paragraphs : table.Rows[r].Cells[c].Paragraphs;
                    for (int i = 0; i < cellNode.Children.Count; i++)
                    {
                        var child = cellNode.Children[i];
                        if (child is RtfTableNode)
                        {
                            if (((RtfTableNode)child).IsSeparate)
                                this.RenderTable(child as RtfTableNode, this.CurrentContainer);
                            else
                                this.RenderTableCells(child as RtfTableNode, table, r, c);
                        }
                        else
                        {
                            this.GenerateNode(child);
                        }
                    }
                    // Drawing mode ends with each cell, so a canvas does not carry over into the
                    // next cell.
                    this.isInDrawing = false;
                    this.CurrentContainer = savedContainer;
                }
            }
            if (nested)
                table.Rows[row].Height = Math.Max(height, table.Rows[row].Height);
        }

        /// <summary>
        /// Draws header or footer content into a frame: fragments are replayed with Paged switched
        /// on, so they become positioned shapes. Drawing mode, Paged, the frame and the container
        /// are reset at the end.
        /// </summary>
        private void RenderHeaderFooterDrawing(RtfRenderNode node, IRtfContent container)
        {
            var savedContainer = this.CurrentContainer;
            var savedFrame = _RtfDocument.CurrentFrame;
            this.isInDrawing = true;
            this.CurrentContainer = container;
            this.Paged = true;
            var frame = new DrawingNode(container.Current);
            frame.Left = 0f;
            // A header frame starts above the content by the node height. Example: a top margin of
            // 36 and a header distance of 86 give Top -50.
            if (node.Kind == RtfNodeKind.Header)
                frame.Top = -(_RtfDocument.CurrentSectionBody.HeaderDistance - _RtfDocument.CurrentSectionBody.TopMargin);
            else if (node.Kind == RtfNodeKind.Footer)
                frame.Top = 0f;
            frame.Right = this.ToInch(node.Bounds.Width, 0d);
            frame.Bottom = frame.Top + this.ToInch(node.Bounds.Height, 0d);
            container.Add(frame);
            _RtfDocument.CurrentFrame = frame;
            if (node.Fragment != null)
            {
                foreach (RenderFragment fragment in node.Fragment.ChildFragments)
                {
                    this.GenerateFragment(fragment);
                }
            }
            this.Paged = false;
            this.isInDrawing = false;
            _RtfDocument.CurrentFrame = savedFrame;
            this.CurrentContainer = savedContainer;
        }

        /// <summary>
        /// Opens or reuses the drawing frame for a canvas node. A frame already registered for the
        /// parent fragment is enlarged to cover this fragment plus a margin; otherwise a new frame
        /// the size of the node is created, wrapped in a one-cell table when not already inside a
        /// cell.
        /// </summary>
        private void BeginDrawing(RtfRenderNode node)
        {
            IRtfContent container = this.CurrentContainer;
            RenderFragment fragment = node.Fragment;
            // Without its own fragment, the node uses the first child that has one.
            if (fragment == null && node.Children.Count > 0)
            {
                foreach (RtfRenderNode child in node.Children)
                {
                    if (child.Fragment != null)
                    {
                        fragment = child.Fragment;
                        break;
                    }
                }
            }
            bool isNew = false;
            DrawingNode frame;
            if (fragment != null && fragment.ParentFragment != null && renderFragmentRanges.TryGetValue(fragment.ParentFragment, out frame))
            {
                // Example: a fragment right edge of 100 grows the frame's right to at least 105.
                int margin = 5;
                frame.Right = Math.Max(frame.Right, margin + this.ToInch(fragment.Bounds.Right, 0d));
                frame.Bottom = Math.Max(frame.Bottom, margin + this.ToInch(fragment.Bounds.Bottom, 0d));
            }
            else
            {
                frame = new DrawingNode(container.Current)
                {
                    Left = 0f,
                    Top = 0f,
                    Right = this.ToInch(node.Bounds.Width, 0d),
                    Bottom = this.ToInch(node.Bounds.Height, 0d)
                };
                if (this.CurrentContainer.Current.ContainingCell == null)
                {
                    var table = new Table2(1, 1);
                    this.CurrentContainer.Add(table);
                    table.Rows[0].Height = this.ToInch(node.Bounds.Height, 0d);
                    table.Rows[0].Cells[0].Width = this.ToInch(node.Bounds.Width, 0d);
                    container = table.Rows[0].Cells[0].Paragraphs;
                }
                container.Add(frame);
                isNew = true;
            }
            if (isNew && fragment != null && fragment.ParentFragment != null)
            {
                // Later canvas nodes of the same parent fragment reuse this frame.
                renderFragmentRanges.Add(fragment.ParentFragment, frame);
            }
            _RtfDocument.CurrentFrame = frame;
        }

        /// <summary>
        /// Applies the back colour or brush, then the shape fill colour or brush, which overrides
        /// it when set, then any background image.
        /// </summary>
        private static void ApplyShapeFill(RtfShape shape, Style style)
        {
            if (shape != null)
            {
                ApplyFill(shape, style.BackColor, style.Brush);
                ApplyFill(shape, style.ShapeFillColor, style.ShapeFillBrush);
                if (style.BackgroundImage != null)
                {
                    shape.Fill2.ImageName = style.BackgroundImageName;
                    shape.Fill2.Image = StructureFilter.ToImage(style.BackgroundImage);
                }
            }
        }

        /// <summary>
        /// Uses the brush colour when the colour is empty; does nothing when both are empty.
        /// </summary>
        private static void ApplyFill(RtfShape shape, Color color, C1Brush brush)
        {
            if (StructureFilter.IsEmptyColor(color) && brush != null)
                color = StructureFilter.GetBrushColor(brush);
            if (!StructureFilter.IsEmptyColor(color))
            {
                shape.Fill2.FillMode = C1.C1Word.Canvas.FillType.Solid;
                shape.Fill2.FillColor = color;
                if (color.A < 255)
                    shape.Fill2.Scale = 65536 * color.A / 255;
            }
        }

        /// <summary>
        /// Builds a paragraph for a tree node. The style's font name and size replace the font set
        /// by CurrentPara2, so the size is not truncated here. Outside drawing, indents, space
        /// before and borders come from the node's position.
        /// </summary>
        private Paragraph2 CreateNodePara(RtfRenderNode node, RtfNode parent = null)
        {
            var style = node.RenderObject.Style;
            var para = this.CurrentPara2(style, new Paragraph2(parent), false);
            para.Font = new Font(style.FontName, style.FontSize);
            if (!this.isInDrawing)
            {
                para.LeftIndent = this.ToInch(node.Bounds.Left + style.Padding.Left, 0d);
                double right = RtfStructureFilter.GetRightIndent(node);
                para.RightIndent = this.ToInch(right + style.Padding.Right, 0d);
                double before = RtfStructureFilter.GetSpaceBefore(node);
                para.SpaceBefore = (float)Math.Max(para.SpaceBefore, this.ToInch(before, 0d));
                this.ApplyBorders(para, style);
            }
            var writingMode = style.WritingMode;
            if (writingMode == WritingMode.VerticalRightToLeft)
                para.TextDirection = RtfTextDirection.TopToBottom;
            else if (writingMode == WritingMode.VerticalLeftToRight)
                para.TextDirection = RtfTextDirection.BottomToTop;
            this.ApplyStyleBackgroundColor(para, style, this.isInDrawing);
            // The alignment is always overwritten; near or unlisted values clear it.
            para.Alignment = ToAlignment(style.TextAlignHorz);
            return para;
        }

        /// <summary>
        /// While drawing, content goes into a new text shape at the node's bounds; otherwise the
        /// given container is returned unchanged.
        /// </summary>
        private IRtfContent GetNodeContainer(RtfRenderNode node, IRtfContent container)
        {
            if (this.isInDrawing)
            {
                var element = new TextElement();
                this.SetDrawingMetrics(element, node.RenderObject, node.Bounds);
                _RtfDocument.CurrentFrame.CreateFromSource(element);
                container = ((RtfShape)element).Content;
            }
            return container;
        }

        /// <summary>
        /// Maps horizontal text alignment; near and unlisted values give no alignment.
        /// </summary>
        private static Alignment ToAlignment(AlignHorzEnum align)
        {
            if (align == AlignHorzEnum.Center) return Alignment.Center2;
            if (align == AlignHorzEnum.Justify || align == AlignHorzEnum.JustifyChars) return Alignment.Justified;
            if (align == AlignHorzEnum.Far) return Alignment.Right2;
            return Alignment.None2;
        }

        /// <summary>
        /// Maps horizontal image alignment; left and unlisted values give no alignment.
        /// </summary>
        private static Alignment ToImageAlignment(IImageAlign align)
        {
            if (align.AlignHorz == ImageAlignHorzEnum.Center) return Alignment.Center2;
            if (align.AlignHorz == ImageAlignHorzEnum.Right) return Alignment.Right2;
            return Alignment.None2;
        }

        /// <summary>
        /// Combines image alignments into a cell alignment; vertical values other than Top and
        /// Bottom give the middle row.
        /// </summary>
        private static ContentAlignment ToContentAlignment(IImageAlign align)
        {
            ContentAlignment result;
            switch (align.AlignHorz)
            {
                case ImageAlignHorzEnum.Center:
                    if (align.AlignVert == ImageAlignVertEnum.Top)
                        result = ContentAlignment.TopCenter;
                    else if (align.AlignVert == ImageAlignVertEnum.Bottom)
                        result = ContentAlignment.BottomCenter;
                    else
                        result = ContentAlignment.MiddleCenter;
                    break;
                case ImageAlignHorzEnum.Right:
                    if (align.AlignVert == ImageAlignVertEnum.Top)
                        result = ContentAlignment.TopRight;
                    else if (align.AlignVert == ImageAlignVertEnum.Bottom)
                        result = ContentAlignment.BottomRight;
                    else
                        result = ContentAlignment.MiddleRight;
                    break;
                default:
                    if (align.AlignVert == ImageAlignVertEnum.Top)
                        result = ContentAlignment.TopLeft;
                    else if (align.AlignVert == ImageAlignVertEnum.Bottom)
                        result = ContentAlignment.BottomLeft;
                    else
                        result = ContentAlignment.MiddleLeft;
                    break;
            }
            return result;
        }

        #endregion Sections
    }
}
