/*
 * Turns an in-memory document tree of RtfNode objects into WordprocessingML through an XmlWriter:
 * namespace declarations for a root element, paragraphs and their properties, runs and their
 * formatting, hyperlinks, bookmarks and breaks. WriteItem sends each node through
 * WriteItemDispatch, which picks a writer by runtime type, and container nodes are walked
 * recursively. Instance fields link the calls: a page break sets hasChanges, and the next drawing
 * or bookmark outside a paragraph then gets a paragraph first; runStyleName is set only while
 * hyperlink content is written; hyperlinkTargets and abs give relationship and bookmark ids by
 * list position. Paragraph, run and font properties are written as differences from an optional
 * base, so a caller that passes a base gets only the changed attributes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml;

internal partial class DocxPackageWriter {
    /// <summary>
    /// Adds xmlns attributes to the element the writer has open, one group for each set bit in
    /// flags. It must run right after that element's WriteStartElement and before any child,
    /// because XmlWriter accepts attributes only there. When context.Wrapped is true a smaller set
    /// is written: markup compatibility is bound to "ve" instead of "mc", and the wpc, cx, aink,
    /// am3d, wp14, w14 to w16se, wpg, wpi and wps prefixes and the Ignorable attribute are all left
    /// out.
    /// </summary>
    private void WriteNamespaceDeclarations(XmlWriter writer, BorderFlags flags)
    {
        if (!context.Wrapped)
        {
            // Canvas2 declares only the wpc prefix.
            if ((flags & BorderFlags.Canvas2) != 0)
            {
                writer.WriteAttributeString("xmlns", "wpc", null, "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas");
            }
            if ((flags & BorderFlags.MarkupCompatibility) != 0)
            {
                writer.WriteAttributeString("xmlns", "mc", null, "http://schemas.openxmlformats.org/markup-compatibility/2006");
            }
            // ChartEx controls two separate blocks in this branch. This one declares cx, cx1 to
            // cx8, aink and am3d; a later one declares wp14 and wp. ChartEx also appends wp14 to
            // the Ignorable list below.
            if ((flags & BorderFlags.ChartEx) != 0)
            {
                writer.WriteAttributeString("xmlns", "cx", null, "http://schemas.microsoft.com/office/drawing/2014/chartex");
                writer.WriteAttributeString("xmlns", "cx1", null, "http://schemas.microsoft.com/office/drawing/2015/9/8/chartex");
                writer.WriteAttributeString("xmlns", "cx2", null, "http://schemas.microsoft.com/office/drawing/2015/10/21/chartex");
                writer.WriteAttributeString("xmlns", "cx3", null, "http://schemas.microsoft.com/office/drawing/2016/5/9/chartex");
                writer.WriteAttributeString("xmlns", "cx4", null, "http://schemas.microsoft.com/office/drawing/2016/5/10/chartex");
                writer.WriteAttributeString("xmlns", "cx5", null, "http://schemas.microsoft.com/office/drawing/2016/5/11/chartex");
                writer.WriteAttributeString("xmlns", "cx6", null, "http://schemas.microsoft.com/office/drawing/2016/5/12/chartex");
                writer.WriteAttributeString("xmlns", "cx7", null, "http://schemas.microsoft.com/office/drawing/2016/5/13/chartex");
                writer.WriteAttributeString("xmlns", "cx8", null, "http://schemas.microsoft.com/office/drawing/2016/5/14/chartex");
                writer.WriteAttributeString("xmlns", "aink", null, "http://schemas.microsoft.com/office/drawing/2016/ink");
                writer.WriteAttributeString("xmlns", "am3d", null, "http://schemas.microsoft.com/office/drawing/2017/model3d");
            }
            // Office declares o and is also the second condition for w10 inside the Word2 block.
            if ((flags & BorderFlags.Office) != 0)
            {
                writer.WriteAttributeString("xmlns", "o", null, "urn:schemas-microsoft-com:office:office");
            }
            if ((flags & BorderFlags.Relationships) != 0)
            {
                writer.WriteAttributeString("xmlns", "r", null, "http://schemas.openxmlformats.org/officeDocument/2006/relationships");
            }
            if ((flags & BorderFlags.Math2) != 0)
            {
                writer.WriteAttributeString("xmlns", "m", null, "http://schemas.openxmlformats.org/officeDocument/2006/math");
            }
            if ((flags & BorderFlags.Vml) != 0)
            {
                writer.WriteAttributeString("xmlns", "v", null, "urn:schemas-microsoft-com:vml");
            }
            // Second ChartEx block. Its two declarations come after o, r, m and v in the attribute
            // order and before the w group.
            if ((flags & BorderFlags.ChartEx) != 0)
            {
                writer.WriteAttributeString("xmlns", "wp14", null, "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing");
                writer.WriteAttributeString("xmlns", "wp", null, "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            }
            if ((flags & BorderFlags.Word2) != 0)
            {
                // w10 is declared only when both Word2 and Office are set.
                if ((flags & BorderFlags.Office) != 0)
                {
                    writer.WriteAttributeString("xmlns", "w10", null, "urn:schemas-microsoft-com:office:word");
                }
                // The elements in this class are written with this URI. When Word2 is clear, no w
                // binding is declared here, and XmlWriter has to bind the "w" prefix it is given
                // in WriteAttributeString on its own.
                writer.WriteAttributeString("xmlns", "w", null, "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("xmlns", "w14", null, "http://schemas.microsoft.com/office/word/2010/wordml");
                writer.WriteAttributeString("xmlns", "w15", null, "http://schemas.microsoft.com/office/word/2012/wordml");
                writer.WriteAttributeString("xmlns", "w16cex", null, "http://schemas.microsoft.com/office/word/2018/wordml/cex");
                writer.WriteAttributeString("xmlns", "w16cid", null, "http://schemas.microsoft.com/office/word/2016/wordml/cid");
                writer.WriteAttributeString("xmlns", "w16", null, "http://schemas.microsoft.com/office/word/2018/wordml");
                writer.WriteAttributeString("xmlns", "w16se", null, "http://schemas.microsoft.com/office/word/2015/wordml/symex");
            }
            if ((flags & BorderFlags.WordGroup) != 0)
            {
                writer.WriteAttributeString("xmlns", "wpg", null, "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup");
            }
            if ((flags & BorderFlags.WordInk) != 0)
            {
                writer.WriteAttributeString("xmlns", "wpi", null, "http://schemas.microsoft.com/office/word/2010/wordprocessingInk");
            }
            if ((flags & BorderFlags.WordWne) != 0)
            {
                writer.WriteAttributeString("xmlns", "wne", null, "http://schemas.microsoft.com/office/word/2006/wordml");
            }
            if ((flags & BorderFlags.WordShape) != 0)
            {
                writer.WriteAttributeString("xmlns", "wps", null, "http://schemas.microsoft.com/office/word/2010/wordprocessingShape");
            }
            if ((flags & BorderFlags.SchemaLibrary) != 0)
            {
                writer.WriteAttributeString("xmlns", "sl", null, "http://schemas.openxmlformats.org/schemaLibrary/2006/main");
            }
            // Every prefix listed as Ignorable must be declared on the same element. This list
            // matches the w14 to w16se declarations made under Word2, and wp14 is appended only
            // when ChartEx declared it. Keep the two in step when adding namespaces.
            if ((flags & BorderFlags.Word2) != 0)
            {
                string ignorable = "w14 w15 w16se w16cid w16 w16cex";
                if ((flags & BorderFlags.ChartEx) != 0)
                {
                    ignorable += " wp14";
                }
                // This uses the "mc" prefix, which is declared above only when MarkupCompatibility is set.
                writer.WriteAttributeString("mc", "Ignorable", "http://schemas.openxmlformats.org/markup-compatibility/2006", ignorable);
            }
        }
        else
        {
            // Wrapped branch. The same compatibility namespace gets the "ve" prefix here, and no
            // Ignorable attribute follows, because none of the extension prefixes it would list
            // are declared in this branch.
            if ((flags & BorderFlags.MarkupCompatibility) != 0)
            {
                writer.WriteAttributeString("xmlns", "ve", null, "http://schemas.openxmlformats.org/markup-compatibility/2006");
            }
            if ((flags & BorderFlags.Office) != 0)
            {
                writer.WriteAttributeString("xmlns", "o", null, "urn:schemas-microsoft-com:office:office");
            }
            if ((flags & BorderFlags.Relationships) != 0)
            {
                writer.WriteAttributeString("xmlns", "r", null, "http://schemas.openxmlformats.org/officeDocument/2006/relationships");
            }
            if ((flags & BorderFlags.Math2) != 0)
            {
                writer.WriteAttributeString("xmlns", "m", null, "http://schemas.openxmlformats.org/officeDocument/2006/math");
            }
            if ((flags & BorderFlags.Vml) != 0)
            {
                writer.WriteAttributeString("xmlns", "v", null, "urn:schemas-microsoft-com:vml");
            }
            // In the wrapped set, ChartEx yields only wp, with no wp14 and none of the chart-ex
            // prefixes.
            if ((flags & BorderFlags.ChartEx) != 0)
            {
                writer.WriteAttributeString("xmlns", "wp", null, "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            }
            if ((flags & BorderFlags.Word2) != 0)
            {
                if ((flags & BorderFlags.Office) != 0)
                {
                    writer.WriteAttributeString("xmlns", "w10", null, "urn:schemas-microsoft-com:office:word");
                }
                // In the wrapped set, Word2 declares w and, with Office, w10, but none of the w14
                // to w16se extension prefixes.
                writer.WriteAttributeString("xmlns", "w", null, "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            }
            if ((flags & BorderFlags.WordWne) != 0)
            {
                writer.WriteAttributeString("xmlns", "wne", null, "http://schemas.microsoft.com/office/word/2006/wordml");
            }
            if ((flags & BorderFlags.SchemaLibrary) != 0)
            {
                writer.WriteAttributeString("xmlns", "sl", null, "http://schemas.openxmlformats.org/schemaLibrary/2006/main");
            }
        }
    }

    /// <summary>
    /// Writes one node with markers enabled, so bookmarks, breaks and section properties are all
    /// emitted. WriteParagraph, WriteHyperlink and WriteRtfContent use this for each child they
    /// write.
    /// </summary>
    private void WriteItem(XmlWriter writer, RtfNode node)
    {
        this.WriteItemDispatch(writer, node, false);
    }

    /// <summary>
    /// Chooses a writer from the runtime type of node. The tests run in a fixed order, and the
    /// first match wins, so a node that fits several branches goes to the earliest one; a type that
    /// matches no branch writes nothing. When skipMarkers is true, bookmarks, breaks and section
    /// properties are dropped, and the same value is passed to children when a container is walked.
    /// The IRtfContent test is last, so a node that is both a Paragraph2 and IRtfContent is written
    /// by WriteParagraph and not as a flat list of its children.
    /// </summary>
    private void WriteItemDispatch(XmlWriter writer, RtfNode node, bool skipMarkers)
    {
        // ListItem nodes are dropped before any other test, so they produce no output even if they
        // would match a later branch.
        if (node is ListItem)
        {
            return;
        }
        if (node is Paragraph2)
        {
            this.WriteParagraph(writer, (Paragraph2)node);
        }
        else if (node is TextRun)
        {
            this.WriteTextRun(writer, (TextRun)node);
        }
        else if (node is Picture2)
        {
            this.WritePicture(writer, (Picture2)node, null);
        }
        else if (node is PictureShape)
        {
            // A PictureShape hands its inner Picture and its Element to the same picture writer. A
            // plain Picture2 passes null as the element.
            this.WritePicture(writer, ((PictureShape)node).Picture, ((PictureShape)node).Element);
        }
        else if (node is Table2)
        {
            this.WriteTable(writer, (Table2)node);
        }
        else if (node is FieldWithCode)
        {
            this.WriteFieldRuns(writer, (FieldWithCode)node);
        }
        else if (node is BookmarkMarker)
        {
            // In skip mode a bookmark marker is dropped without output.
            if (skipMarkers)
            {
                return;
            }
            this.WriteBookmark(writer, (BookmarkMarker)node);
        }
        else if (node is HyperlinkField)
        {
            this.WriteHyperlink(writer, (HyperlinkField)node);
        }
        else if (node is BreakNode)
        {
            if (skipMarkers)
            {
                return;
            }
            this.WriteBreak(writer, (BreakNode)node);
        }
        else if (node is SectionProperties)
        {
            if (skipMarkers)
            {
                return;
            }
            this.WriteSection(writer, (SectionProperties)node, true);
        }
        else if (node is DrawingNode)
        {
            // After a page break has set hasChanges, a drawing whose ContainingRow is null is put
            // into a new Paragraph2 under the current section and written through WriteParagraph.
            // The flag is then cleared, so only the first such drawing after the break is wrapped;
            // later ones go to WriteDrawing directly.
            if (hasChanges && node.ContainingRow == null)
            {
                Paragraph2 paragraph = new Paragraph2((RtfNode)context.Section);
                paragraph.Add(node);
                this.WriteParagraph(writer, paragraph);
                hasChanges = false;
            }
            else
            {
                this.WriteDrawing(writer, (DrawingNode)node);
            }
        }
        else if (node is SectionBreak)
        {
            // SectionBreak nodes are written by the content control writer.
            this.WriteContentControl(writer, (SectionBreak)node);
        }
        else if (node is C1.C1Word.Objects.IRtfContent)
        {
            // Any other node that enumerates children is flattened here. Each child is dispatched
            // with the caller's skipMarkers value, so nesting never turns markers back on.
            foreach (RtfNode child in (C1.C1Word.Objects.IRtfContent)node)
            {
                this.WriteItemDispatch(writer, child, skipMarkers);
            }
        }
    }

    /// <summary>
    /// Writes the w:pPr element in this order: borders, style, numbering, shading, tabs, spacing,
    /// indentation, paragraph-mark run properties, alignment. When baseParagraph is given, spacing
    /// and indentation values equal to the base are left out. A named style turns
    /// writeRunProperties off, but a list item still gets run properties.
    /// </summary>
    private void WriteParagraphProperties(XmlWriter writer, Paragraph2 paragraph, Paragraph2 baseParagraph = null, bool writeRunProperties = true, bool force = false)
    {
        writer.WriteStartElement("pPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        this.WriteBorders(writer, "pBdr", paragraph);
        ParagraphStyle style = paragraph.Style;
        // A style with a null or empty name writes no pStyle and leaves writeRunProperties as the
        // caller passed it.
        if (style != null && !string.IsNullOrEmpty(((Style2)style).Name))
        {
            writer.WriteStartElement("pStyle", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ((Style2)style).Name);
            writer.WriteEndElement();
            writeRunProperties = false;
        }
        int numId;
        int level;
        // FindListPosition fills numId and level. Those values are read only when it returns true.
        bool isListItem = paragraph.FindListPosition(out numId, out level);
        // Numbering and shading are written for paragraphs with a ContainingCell, paragraphs with
        // no ContainingRow, and any list item. The single "|" evaluates both sides, but the
        // outcome is the same as with "||".
        if (((((RtfNode)paragraph).ContainingCell != null) | (((RtfNode)paragraph).ContainingRow == null)) || isListItem)
        {
            if (isListItem)
            {
                writer.WriteStartElement("numPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteStartElement("ilvl", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", level.ToString());
                writer.WriteEndElement();
                writer.WriteStartElement("numId", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", numId.ToString());
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
            // Shading is written only for a background that is not transparent. The pattern comes
            // from PatternType, and ColorToXml receives opaque black for the pattern color and
            // transparent white for the fill as its second arguments.
            if (!ThemeColor.IsTransparent(paragraph.BackgroundColor))
            {
                writer.WriteStartElement("shd", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", PatternToXml(paragraph.PatternType));
                writer.WriteAttributeString("w", "color", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ColorToXml(paragraph.ForegroundColor, Color.FromArgb(255, 0, 0, 0)));
                writer.WriteAttributeString("w", "fill", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ColorToXml(paragraph.BackgroundColor, Color.FromArgb(0, 255, 255, 255)));
                writer.WriteEndElement();
            }
        }
        // indentBase shifts both the tab positions and the left indent. It stays 0 unless the
        // paragraph has tab stops. Then it is Spacing, or context.LineSpacing when Spacing is 0.
        // Example: Spacing 0, context.LineSpacing 18 and a tab at 36 give pos ToTwips(54); a
        // LeftIndent of 10 then gives left ToTwips(28).
        float indentBase = 0f;
        float[] tabs = paragraph.TabStops;
        if (((tabs != null) && (tabs.Length != 0)))
        {
            indentBase = ((paragraph.Spacing != 0f) ? (paragraph.Spacing) : (this.context.LineSpacing));
            writer.WriteStartElement("tabs", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            for (int i = 0; i < tabs.Length; i++)
            {
                writer.WriteStartElement("tab", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                // Every tab gets the type "num" when the paragraph's parent is a ListLevel, and
                // "left" otherwise.
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ((RtfNode)paragraph).Parent is ListLevel ? "num" : "left");
                writer.WriteAttributeString("w", "pos", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips((indentBase + tabs[i])));
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }
        // The spacing element needs two things: at least one of before, after or line differs from
        // the base (or there is no base), and at least one value is not the default (before or
        // after above 0, or line not 12). Each attribute then repeats its own test. Example: with
        // a base that has the same SpaceBefore of 6 but a different SpaceAfter of 4, only w:after
        // is written.
        if (((((baseParagraph == null) || (baseParagraph.SpaceBefore != paragraph.SpaceBefore)) || (baseParagraph.SpaceAfter != paragraph.SpaceAfter)) || !(baseParagraph.LineSpacing == paragraph.LineSpacing)) && ((paragraph.SpaceAfter > 0f) || (paragraph.SpaceBefore > 0f) || (paragraph.LineSpacing != 12f)))
        {
            writer.WriteStartElement("spacing", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            if (paragraph.SpaceBefore > 0f)
            {
                if ((baseParagraph == null) || (baseParagraph.SpaceBefore != paragraph.SpaceBefore))
                {
                    writer.WriteAttributeString("w", "before", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(paragraph.SpaceBefore));
                }
            }
            if (paragraph.SpaceAfter > 0f)
            {
                if ((baseParagraph == null) || (baseParagraph.SpaceAfter != paragraph.SpaceAfter))
                {
                    writer.WriteAttributeString("w", "after", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(System.Math.Max(0f, paragraph.SpaceAfter)));
                }
            }
            if (paragraph.LineSpacing != 12f)
            {
                if ((baseParagraph == null) || (baseParagraph.LineSpacing != paragraph.LineSpacing))
                {
                    writer.WriteAttributeString("w", "line", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(paragraph.LineSpacing));
                    // With lineRule "atLeast", the line value is a minimum line height, not an
                    // exact height or a multiple.
                    writer.WriteAttributeString("w", "lineRule", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "atLeast");
                }
            }
            writer.WriteEndElement();
        }
        // The indentation element follows the same two-part test using first-line, left and right
        // indents. Spacing is not part of that test, so a paragraph whose only non-zero value is
        // Spacing writes no ind and therefore no hanging indent.
        if (((((baseParagraph == null) || (baseParagraph.FirstLineIndent != paragraph.FirstLineIndent)) || (baseParagraph.LeftIndent != paragraph.LeftIndent)) || !(baseParagraph.RightIndent == paragraph.RightIndent)) && ((paragraph.FirstLineIndent != 0f) || (paragraph.LeftIndent != 0f) || (paragraph.RightIndent != 0f)))
        {
            writer.WriteStartElement("ind", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            // leftChars is written whenever Index is non-negative, including 0, formatted by
            // FormatFloatTrimmed.
            if (paragraph.Index >= 0)
            {
                writer.WriteAttributeString("w", "leftChars", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", FormatFloatTrimmed(paragraph.Index));
            }
            if (paragraph.LeftIndent != 0f)
            {
                // The left indent includes indentBase, so it moves by the same amount as the tab
                // stops written above.
                writer.WriteAttributeString("w", "left", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips((indentBase + paragraph.LeftIndent)));
            }
            if (paragraph.RightIndent != 0f)
            {
                writer.WriteAttributeString("w", "right", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(paragraph.RightIndent));
            }
            if (paragraph.FirstLineIndent != 0f)
            {
                writer.WriteAttributeString("w", "firstLine", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(paragraph.FirstLineIndent));
            }
            // hanging uses Spacing when it is non-zero. Otherwise, for a paragraph whose parent is
            // a ListLevel, it falls back to context.LineSpacing. hanging can appear together with
            // firstLine.
            if (paragraph.Spacing != 0f)
            {
                writer.WriteAttributeString("w", "hanging", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(paragraph.Spacing));
            }
            else if ((this.context.LineSpacing != 0f) && ((RtfNode)paragraph).Parent is ListLevel)
            {
                writer.WriteAttributeString("w", "hanging", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(this.context.LineSpacing));
            }
            writer.WriteEndElement();
        }
        if (writeRunProperties | isListItem)
        {
            new TextRun((RtfNode)paragraph) { Font = context.DefaultFont };
            // A temporary run is built from the paragraph's text, font, language, shading and
            // highlight. It is written with no base run as the paragraph-mark rPr, so every value
            // that differs from the document defaults is emitted.
            TextRun run = new TextRun((RtfNode)paragraph);
            run.Text = paragraph.Text;
            run.Font = paragraph.GetFont();
            run.Culture = paragraph.Language;
            run.ForeColor = paragraph.GetShading();
            run.HighlightColor = paragraph.GetHighlight();
            this.WriteRunProperties(writer, run, null, false, false, false);
        }
        Alignment alignment = paragraph.Alignment;
        // A paragraph with default alignment whose single child is a Picture2 takes the picture's
        // alignment. So a lone centered image still produces a jc element.
        if ((paragraph.Contents.Count == 1) && (alignment == Alignment.Default2))
        {
            RtfNode onlyChild = paragraph.Contents[0];
            if (onlyChild is Picture2)
            {
                alignment = ((Picture2)onlyChild).Alignment;
            }
        }
        // Default2 means no jc element at all.
        if (alignment != Alignment.Default2)
        {
            writer.WriteStartElement("jc", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", AlignmentToXml(alignment));
            writer.WriteEndElement();
        }
        writer.WriteEndElement();
    }

    /// <summary>
    /// Writes one w:p. The style's ChildStyles is passed as the base paragraph, so properties it
    /// shares are left out. Children are written in order, but in a paragraph with several
    /// children, a TextRun with empty text acts as a split point: the non-empty children after it
    /// are added to a clone of the paragraph, and each clone is written as its own w:p after this
    /// one closes. Example: for contents A, "", B, "", C, A is written here, B is added to one
    /// clone and C to a second. Children whose IsEmpty is true are skipped before the split test.
    /// </summary>
    private void WriteParagraph(XmlWriter writer, Paragraph2 paragraph)
    {
        writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        WriteParagraphProperties(writer, paragraph, ((paragraph.Style != null) ? (paragraph.Style.ChildStyles) : (null)), true, false);
        // The count is taken once. Children added to clones go into the clones' own Contents, so
        // this loop only walks the original children.
        int count = paragraph.Contents.Count;
        Paragraph2 target;
        List<Paragraph2> splitParagraphs;
        // A paragraph with no children still gets one run carrying its ForeColor. Its text is
        // empty, so WriteTextRun writes only the rPr.
        if (count == 0)
        {
            TextRun emptyRun = new TextRun((RtfNode)paragraph);
            emptyRun.ForeColor = paragraph.ForeColor;
            WriteItem(writer, emptyRun);
        }
        target = paragraph;
        splitParagraphs = new List<Paragraph2>();
        for (int i = 0; i < count; i++)
        {
            RtfNode child = paragraph.Contents[i];
            if (!child.IsEmpty)
            {
                if (((count > 1) && ((child is TextRun) && ((TextRun)child).Text.Equals(string.Empty))))
                {
                    // Setting target to null makes the next non-empty child start a new clone
                    // instead of continuing the current one.
                    target = null;
                    continue;
                }
                if (target == null)
                {
                    target = (Paragraph2)paragraph.Clone();
                    ((RtfNode)target).Parent = ((RtfNode)paragraph).Parent;
                    splitParagraphs.Add(target);
                }
                if (target == paragraph)
                {
                    // A drawing in the paragraph being written is wrapped in a w:r whose rPr holds
                    // only noProof. That run is left open while WriteItem writes the drawing and
                    // is closed right after.
                    if (child is DrawingNode)
                    {
                        writer.WriteStartElement("r", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                        writer.WriteStartElement("rPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                        writer.WriteStartElement("noProof", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                        writer.WriteEndElement();
                        writer.WriteEndElement();
                    }
                    this.WriteItem(writer, child);
                    if (child is DrawingNode)
                    {
                        writer.WriteEndElement();
                    }
                }
                else
                {
                    target.Contents.Add(child);
                }
            }
        }
        // This w:p is closed before the clones are written, so they appear as siblings and not
        // nested inside it.
        writer.WriteEndElement();
        foreach (Paragraph2 split in splitParagraphs)
        {
            this.WriteParagraph(writer, split);
        }
    }

    /// <summary>
    /// Writes font children into an rPr that the caller already has open; it does not open one
    /// itself. With baseFont, the name and size are written only when they differ from the base.
    /// Bold, italic and strike are written only in their on state, and only when the base lacks
    /// them. A font that is not bold writes nothing for bold, whatever the base has. The
    /// defaultFont local is not read afterwards.
    /// </summary>
    private void WriteFontProperties(XmlWriter writer, Font font, Font baseFont = null, bool eastAsian = false, bool skipSize = false, bool defaultHint = false)
    {
        Font defaultFont = context.DefaultFont;
        if (((baseFont == null) || !font.Name.Equals(baseFont.Name)))
        {
            writer.WriteStartElement("rFonts", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "ascii", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", font.Name);
            writer.WriteAttributeString("w", "hAnsi", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", font.Name);
            // The East Asian case also sets the eastAsia font and the hint "eastAsia". Otherwise
            // defaultHint writes the hint "default", and with neither, no hint attribute is
            // written.
            if (eastAsian)
            {
                writer.WriteAttributeString("w", "eastAsia", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", font.Name);
            }
            if (eastAsian)
            {
                writer.WriteAttributeString("w", "hint", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "eastAsia");
            }
            else if (defaultHint)
            {
                writer.WriteAttributeString("w", "hint", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "default");
            }
            writer.WriteEndElement();
        }
        if (!skipSize)
        {
            if (((baseFont == null) || (font.Size != baseFont.Size)))
            {
                // Size is written in half-points and truncated, not rounded: 10.5 becomes 21 and
                // 11.3 becomes 22 (from 22.6). The same value goes to sz and szCs.
                string halfPoints = ((int)(2f * font.Size)).ToString();
                writer.WriteStartElement("sz", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", halfPoints);
                writer.WriteEndElement();
                writer.WriteStartElement("szCs", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", halfPoints);
                writer.WriteEndElement();
            }
        }
        if (font.Bold)
        {
            if (((baseFont == null) || !baseFont.Bold))
            {
                writer.WriteStartElement("b", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteEndElement();
                writer.WriteStartElement("bCs", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteEndElement();
            }
        }
        if (font.Italic)
        {
            if (((baseFont == null) || !baseFont.Italic))
            {
                writer.WriteStartElement("i", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteEndElement();
                writer.WriteStartElement("iCs", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteEndElement();
            }
        }
        if (font.Strikeout)
        {
            if (((baseFont == null) || !baseFont.Strikeout))
            {
                writer.WriteStartElement("strike", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteEndElement();
            }
        }
    }

    /// <summary>
    /// Two fonts count as the same only when name (an ordinal, case-sensitive string compare),
    /// style flags and size all match. No other font property is compared.
    /// </summary>
    private bool IsSameFont(Font first, Font second)
    {
        if (!first.Name.Equals(second.Name))
        {
            return false;
        }
        if (first.Style != second.Style)
        {
            return false;
        }
        if (first.Size != second.Size)
        {
            return false;
        }
        return true;
    }

    /// <summary>
    /// Writes w:rPr for run. Font properties are written only when the font differs from
    /// context.DefaultFont, or when force is set. They are compared against baseRun's font, or
    /// against the default font when there is no baseRun. omitDefaults does two jobs: it is passed
    /// as skipSize, and it suppresses a black color. Every other property is written when it is set
    /// and differs from baseRun, or is simply set when baseRun is null.
    /// </summary>
    private void WriteRunProperties(XmlWriter writer, TextRun run, TextRun baseRun = null, bool omitDefaults = false, bool force = false, bool defaultHint = false)
    {
        Font font = run.Font;
        // A run is treated as East Asian if it is flagged so or its text contains East Asian
        // characters. This affects rFonts and lets an English language tag through.
        bool eastAsian = run.EastAsianHint || TextRun.HasEastAsianChars(run.Text);
        writer.WriteStartElement("rPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // runStyleName is non-null only while WriteHyperlink writes link content, so those runs
        // get its style.
        if (((runStyleName != null) && (runStyleName.Length > 0)))
        {
            writer.WriteStartElement("rStyle", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", runStyleName);
            writer.WriteEndElement();
        }
        if ((!this.IsSameFont(font, context.DefaultFont)) | (force))
        {
            Font baseFont = ((baseRun != null) ? (baseRun.Font) : (context.DefaultFont));
            this.WriteFontProperties(writer, font, baseFont, eastAsian, omitDefaults, defaultHint);
        }
        if (((run.Underline != UnderlineStyle.None) && ((baseRun == null) || (baseRun.Underline != run.Underline))))
        {
            writer.WriteStartElement("u", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", UnderlineToXml(run.Underline));
            writer.WriteEndElement();
        }
        // Subscript is tested first. If it is set but equal to the base, the check falls through
        // to superscript. Example: Subscript true on both, Superscript true and different from the
        // base, gives "superscript".
        if (run.Subscript && ((baseRun == null) || (baseRun.Subscript != run.Subscript)))
        {
            writer.WriteStartElement("vertAlign", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "subscript");
            writer.WriteEndElement();
        }
        else if (run.Superscript)
        {
            if (((baseRun == null) || (baseRun.Superscript != run.Superscript)))
            {
                writer.WriteStartElement("vertAlign", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "superscript");
                writer.WriteEndElement();
            }
        }
        if (run.CharacterSpacing != 0f)
        {
            if (((baseRun == null) || (baseRun.CharacterSpacing != run.CharacterSpacing)))
            {
                writer.WriteStartElement("spacing", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                // Character spacing is multiplied by 20 and rounded: 1.5 gives 30, and -0.25 gives
                // -5.
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ((int)System.Math.Round((double)(run.CharacterSpacing * 20f))).ToString());
                writer.WriteEndElement();
            }
        }
        // No color output when ForeColor equals context.ShapeLineColor. A transparent color that
        // is not zero marks the text hidden with vanish. An opaque color writes w:color, except a
        // black color when omitDefaults is set.
        if (((run.ForeColor != context.ShapeLineColor) && (((baseRun == null) || (baseRun.ForeColor != run.ForeColor)) | (force))))
        {
            if (((!ThemeColor.IsZero(run.ForeColor)) && ThemeColor.IsTransparent(run.ForeColor)))
            {
                writer.WriteStartElement("vanish", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteEndElement();
            }
            if ((!ThemeColor.IsTransparent(run.ForeColor)))
            {
                if (((!omitDefaults) || (!ThemeColor.IsBlack(run.ForeColor))))
                {
                    writer.WriteStartElement("color", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", DocumentContext.ColorToHex(run.ForeColor));
                    writer.WriteEndElement();
                }
            }
        }
        // White or transparent highlights write nothing. If ColorToName returns a name starting
        // with "#", there is no named highlight for that color, so a clear shd with the hex fill
        // is written instead.
        if (((baseRun == null) || (baseRun.HighlightColor != run.HighlightColor)))
        {
            if (((!ThemeColor.IsWhite(run.HighlightColor)) && (!ThemeColor.IsTransparent(run.HighlightColor))))
            {
                string highlightName = DocumentContext.ColorToName(run.HighlightColor, true);
                if ((!highlightName.StartsWith("#")))
                {
                    writer.WriteStartElement("highlight", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", highlightName);
                    writer.WriteEndElement();
                }
                else
                {
                    writer.WriteStartElement("shd", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "clear");
                    writer.WriteAttributeString("w", "color", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "auto");
                    writer.WriteAttributeString("w", "fill", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", DocumentContext.ColorToHex(run.HighlightColor));
                    writer.WriteEndElement();
                }
            }
        }
        // A language is written only when it differs from both the document culture and the base.
        // English cultures with the "en-" prefix are skipped unless the run is East Asian.
        // Examples: fr-FR is written, en-GB is skipped, and en-US with Chinese text is written.
        if ((((run.Culture != context.Culture)) && ((baseRun == null) || !(baseRun.Culture == run.Culture))))
        {
            string language = run.Culture.Name;
            if (((!string.IsNullOrEmpty(language)) && (!language.StartsWith("en-") | eastAsian)))
            {
                writer.WriteStartElement("lang", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", language);
                writer.WriteEndElement();
            }
        }
        writer.WriteEndElement();
    }

    /// <summary>
    /// Writes one w:r. Its base run comes from the Formatting of the containing paragraph's style,
    /// if any. Tabs split the text: each split point becomes a w:tab, empty pieces write nothing,
    /// and pieces with a leading or trailing space get xml:space="preserve". Example: "a\t b" gives
    /// t "a", a tab, and t " b" with preserve. Text made only of NUL characters yields a run with
    /// just its rPr.
    /// </summary>
    private void WriteTextRun(XmlWriter writer, TextRun run)
    {
        writer.WriteStartElement("r", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        ParagraphStyle style = ((RtfNode)run).ContainingRow != null ? ((RtfNode)run).ContainingRow.Style : null;
        this.WriteRunProperties(writer, run, style != null ? ((style).Formatting) : (null), false, false, false);
        if ((run.Text.Trim(new char[] { (char)0 }).Length > 0))
        {
            string[] parts = run.Text.Split('\t');
            for (int i = 0; i < parts.Length; i++)
            {
                if ((i > 0))
                {
                    writer.WriteStartElement("tab", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteEndElement();
                }
                string part = parts[i];
                if (part.Length != 0)
                {
                    writer.WriteStartElement("t", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    if ((part.StartsWith(" ") || part.EndsWith(" ")))
                    {
                        writer.WriteAttributeString("xml", "space", null, "preserve");
                    }
                    // Each piece is converted with TextRun.FromCp1252 before XmlWriter escapes it.
                    writer.WriteValue(TextRun.FromCp1252(part));
                    writer.WriteEndElement();
                }
            }
        }
        writer.WriteEndElement();
    }

    /// <summary>
    /// Walks containers depth-first and sends every leaf to WriteItem, so markers are never skipped
    /// here. A node that enumerates children is always flattened, so if a paragraph also
    /// implemented IRtfContent, its children would be written without its w:p wrapper.
    /// </summary>
    private void WriteRtfContent(XmlWriter writer, RtfNode node)
    {
        C1.C1Word.Objects.IRtfContent content = node as C1.C1Word.Objects.IRtfContent;
        if (content == null)
        {
            this.WriteItem(writer, node);
            return;
        }
        foreach (RtfNode child in content)
        {
            this.WriteRtfContent(writer, child);
        }
    }

    /// <summary>
    /// Writes a w:hyperlink. A link with no containing paragraph is wrapped in its own w:p whose
    /// pPr carries the document language. Content with more than one node makes an anchor link:
    /// w:anchor is set to Target and the content goes through WriteRtfContent, without the
    /// Hyperlink run style. Otherwise a relationship id is used: the target gets a "#" prefix when
    /// it names a known bookmark and is looked up in the list for the current part.
    /// </summary>
    private void WriteHyperlink(XmlWriter writer, HyperlinkField hyperlink)
    {
        Paragraph2 paragraph = ((RtfNode)hyperlink).ContainingRow;
        if (paragraph == null)
        {
            writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteStartElement("pPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteStartElement("lang", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", context.Culture.Name);
            writer.WriteEndElement();
            writer.WriteEndElement();
        }
        string target = hyperlink.Target;
        ContentCollection content = hyperlink.Content;
        writer.WriteStartElement("hyperlink", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // w:history is always "1".
        writer.WriteAttributeString("w", "history", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "1");
        if ((content.Count > 1))
        {
            writer.WriteAttributeString("w", "anchor", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", target);
            this.WriteRtfContent(writer, hyperlink);
        }
        else
        {
            if ((context.Content.Bookmarks.Contains(target)))
            {
                target = "#" + target;
            }
            // IndexOf returns -1 for an unknown target, which makes this 0. Known targets map to
            // their position plus 1. Example: with a list of x and y, target y gives rId2, and a
            // new target z is appended and gives rId3.
            int relationshipIndex = 1 + (this.hyperlinkTargets[this.currentPartName].IndexOf(target));
            if ((relationshipIndex == 0))
            {
                relationshipIndex = 1 + this.hyperlinkTargets[this.currentPartName].Count;
                this.hyperlinkTargets[this.currentPartName].Add(target);
            }
            writer.WriteAttributeString("r", "id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", string.Format("rId{0}", relationshipIndex));
            // The run style is set before the children are written and cleared in finally, so an
            // exception does not leave later runs styled as hyperlinks.
            this.runStyleName = "Hyperlink";
            try
            {
                if ((content.Count == 0))
                {
                    content = new ContentCollection(hyperlink);
                    // Empty content is replaced by a run showing hyperlink.Target, the value
                    // without any "#" added above.
                    content.Add(new TextRun(hyperlink.Target));
                }
                foreach (RtfNode child in content)
                {
                    this.WriteItem(writer, child);
                }
            }
            finally
            {
                this.runStyleName = null;
            }
        }
        writer.WriteEndElement();
        // Closes the wrapper w:p opened at the top, and only when one was opened.
        if ((paragraph == null))
        {
            writer.WriteEndElement();
        }
    }

    /// <summary>
    /// After a page break, a bookmark with no ContainingRow first gets an empty paragraph under the
    /// current section, and hasChanges is cleared. That happens even when the name then turns out
    /// to be empty and nothing else is written. Ids come from the name's position in abs, so a
    /// start and end with the same name share an id. Example: with abs empty, start "a" gives 0,
    /// start "b" gives 1, and end "a" gives 0 again.
    /// </summary>
    private void WriteBookmark(XmlWriter writer, BookmarkMarker bookmark)
    {
        if (hasChanges && bookmark.ContainingRow == null)
        {
            this.WriteParagraph(writer, new Paragraph2((RtfNode)context.Section));
            hasChanges = false;
        }
        string name = bookmark.Name;
        if (name.Equals(string.Empty))
        {
            return;
        }
        int id = abs.IndexOf(name);
        if ((id == -1))
        {
            id = abs.Count;
            abs.Add(name);
        }
        string elementName = null;
        if (bookmark is BookmarkStart)
        {
            elementName = "bookmarkStart";
        }
        else if (bookmark is BookmarkEnd)
        {
            elementName = "bookmarkEnd";
        }
        writer.WriteStartElement(elementName, "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "id", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", id.ToString());
        if (bookmark is BookmarkStart)
        {
            // Only bookmarkStart carries the name; bookmarkEnd is matched to it by the shared id.
            writer.WriteAttributeString("w", "name", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", name);
        }
        writer.WriteEndElement();
    }

    /// <summary>
    /// Inside a paragraph, the break becomes a w:r with an rPr holding the paragraph's font and a
    /// non-black color, followed by w:br, and the run is closed at the end. A TextWrapBreak
    /// directly inside a ParagraphCollection under SectionProperties becomes an empty paragraph
    /// instead. Any other break outside a paragraph writes a bare w:br.
    /// </summary>
    private void WriteBreak(XmlWriter writer, BreakNode breakNode)
    {
        Paragraph2 paragraph = breakNode.ContainingRow;
        if (paragraph != null)
        {
            writer.WriteStartElement("r", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteStartElement("rPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            // A null base font means every font attribute is written, not just the differences
            // from a default.
            this.WriteFontProperties(writer, paragraph.Font, null, false, false, false);
            if (!ThemeColor.IsBlack(paragraph.ForeColor))
            {
                writer.WriteStartElement("color", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ColorToXml(paragraph.ForeColor, Color.FromArgb(255, 0, 0, 0)));
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }
        else if (breakNode is TextWrapBreak && breakNode.Parent is ParagraphCollection && breakNode.Parent.Parent is SectionProperties)
        {
            paragraph = new Paragraph2(breakNode.Parent);
            this.WriteParagraph(writer, paragraph);
            return;
        }
        writer.WriteStartElement("br", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        string breakType = null;
        if (breakNode is PageBreak)
        {
            breakType = "page";
            // A page break sets hasChanges, so the next drawing or bookmark outside a paragraph
            // gets a paragraph first.
            hasChanges = true;
        }
        else if (breakNode is TextWrapBreak)
        {
            // An empty type means no w:type attribute, which is a plain line break. A break of any
            // other type also gets no type.
            breakType = string.Empty;
        }
        else if (breakNode is ColumnBreak)
        {
            breakType = "column";
        }
        if (!string.IsNullOrEmpty(breakType))
        {
            writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", breakType);
        }
        writer.WriteEndElement();
        // Closes the w:r opened above, which exists only when the break sits inside a paragraph.
        if (paragraph != null)
        {
            writer.WriteEndElement();
        }
    }
}
