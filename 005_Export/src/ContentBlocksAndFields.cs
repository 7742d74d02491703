/*
 * Reads the content, colours, dates and fields of an RTF document model from an RTF token reader
 * and writes them back as RTF, plain text or XML. Reading runs through
 * RtfContentBlock.ReadContent, which loops over tokens and lets ReadElement and CreateNode turn
 * each group start into a node chosen by its first control word. Inline nodes are filed into the
 * paragraph being filled, whose contents are passed between these three methods by reference as a
 * ContentCollection. A \field group goes to FieldBase.ReadField, which picks the field class from
 * the instruction text and hands the result group to that class's ReadRtf. Writing goes the other
 * way: collections write their non-empty items, and FieldWithCode writes the instruction and
 * result groups from FieldCode, Switches and Argument.
 */
using System;
using System.IO;
using System.Drawing;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Globalization;

using C1.C1Word.Objects;

#pragma warning disable 1591

/// <summary>
/// A colour read from one entry of an RTF colour table and kept in _color, with static helpers that
/// compare and tint System.Drawing colours by their ARGB components alone.
/// </summary>
internal class ThemeColor : RtfNode
{
    private Color _color;

    public ThemeColor(Color color)
    {
        _color = color;
    }

    internal ThemeColor()
    {
    }

    public Color Color
    {
        get
        {
            return _color;
        }
    }

    /// <summary>
    /// Reads words up to the entry's separator or the closing brace at the starting depth. Alpha is
    /// fixed at 255, so a read colour is opaque before any tint is applied.
    /// </summary>
    internal override void ReadRtf(RtfReader r)
    {
        byte alpha = 255;
        byte red = 0;
        byte green = 0;
        byte blue = 0;
        int tint = 0;
        int depth = r.Depth;
        RtfNumberedControlWord token = null;

        while (r.Read(false, false))
        {
            switch (r.CurrentKind)
            {
                case TokenKind.ControlWord:
                    switch (r.CurrentText)
                    {
                        // Theme colour names are passed over; the value comes only from the red,
                        // green and blue words and the tint.
                        case "ctextone": continue;
                        case "caccenttwo": continue;
                        case "caccentsix": continue;
                        case "chyperlink": continue;
                    }
                    break;
                case TokenKind.Integer:
                    token = (RtfNumberedControlWord)r.Current;
                    switch (r.CurrentText)
                    {
                        // Components are cast to byte, so in the default unchecked context a value
                        // above 255 keeps only its low eight bits, e.g. 300 gives 44.
                        case "red": red = (byte)token.Value; break;
                        case "green": green = (byte)token.Value; break;
                        case "blue": blue = (byte)token.Value; break;
                        // The shade word is recognised but not applied.
                        case "cshade": break;
                        case "ctint": tint = 255 - token.Value; break; // \ctint is the share of the colour kept, 255 for no tint
                    }
                    break;
                case TokenKind.Separator:
                    // The separator ends the entry. Example: \ctint191 gives tint 64, and 64/255 ≈
                    // 0.251, so ApplyTint keeps 0.75 of each component and red 0 becomes
                    // round(63.75) = 64.
                    this._color = System.Drawing.Color.FromArgb(alpha, red, green, blue);
                    if (tint != 0)
                    {
                        this._color = ApplyTint(this._color, tint / 255d);
                    }
                    return;
                case TokenKind.Group:
                    RtfGroup group = (RtfGroup)r.Current;
                    // The closing brace at the starting depth also ends the read; on this path the
                    // colour is built from the components alone, without the tint.
                    if ((depth == r.Depth) && group.IsClosing == true)
                    {
                        this._color = System.Drawing.Color.FromArgb(alpha, red, green, blue);
                        return;
                    }
                    break;
                case TokenKind.LineBreak:
                    break;
                case TokenKind.Text:
                    break;
            }
        }
    }

    /// <summary>
    /// Alpha is not written, so a colour with alpha below 255 reads back as opaque.
    /// </summary>
    internal override void WriteRtf(RtfWriter w)
    {
        w.WriteByteParameter("red", this._color.R);
        w.WriteByteParameter("green", this._color.G);
        w.WriteByteParameter("blue", this._color.B);
    }

    internal override void ReadXml(XmlReader reader)
    {
    }

    internal override void WriteXml(XmlWriter writer)
    {
    }

    internal override void ReadText(TextReader reader)
    {
    }

    internal override void WriteText(TextWriter writer)
    {
    }

    /// <summary>
    /// Only alpha counts: any colour with alpha 0 is transparent, whatever its RGB values.
    /// </summary>
    public static bool IsTransparent(Color color)
    {
        if (color.A == 0)
        {
            return true;
        }

        return false;
    }

    /// <summary>
    /// True only for transparent black, the all-zero value, which is also the ARGB value of
    /// Color.Empty.
    /// </summary>
    public static bool IsZero(Color color)
    {
        return (color.A == 0 && color.R == 0 && color.G == 0 && color.B == 0);
    }

    /// <summary>
    /// IsWhite and IsBlack both require full opacity, so a half-transparent white is neither.
    /// </summary>
    public static bool IsWhite(Color color)
    {
        return (color.A == 255 && color.R == 255 && color.G == 255 && color.B == 255);
    }

    public static bool IsBlack(Color color)
    {
        return (color.A == 255 && color.R == 0 && color.G == 0 && color.B == 0);
    }

    /// <summary>
    /// An alpha of 254 or 255 counts as opaque here; any lower alpha never matches.
    /// </summary>
    internal static bool MatchesRgb(Color color, byte r, byte g, byte b)
    {
        return (color.A >= 254 && color.R == r && color.G == g && color.B == b);
    }

    internal static bool MatchesArgb(Color color, byte a, byte r, byte g, byte b)
    {
        return (color.A == a && color.R == r && color.G == g && color.B == b);
    }

    /// <summary>
    /// Compares the four components only. Color's own equality also compares names, so a named
    /// colour and a FromArgb colour with the same value are the same here but not equal there.
    /// </summary>
    internal static bool IsSameAs(Color colorX, Color colorY)
    {
        return (colorX.A == colorY.A && colorX.R == colorY.R && colorX.G == colorY.G && colorX.B == colorY.B);
    }

    /// <summary>
    /// A positive tint blends toward white, keeping round(1 − tint, 2) of each RGB component. A
    /// negative tint scales alpha and RGB by round(1 + tint, 2), toward transparent black. Zero or
    /// NaN returns the colour unchanged.
    /// </summary>
    internal static Color ApplyTint(Color color, double tint)
    {
        if (tint == 0 || double.IsNaN(tint))
        {
            return color;
        }

        byte a = color.A;
        byte r = color.R;
        byte g = color.G;
        byte b = color.B;

        if (tint > 0)
        {
            // Example: tint 0.4 keeps 0.6, so red 100 becomes round(60 + 102) = 162.
            double black = Math.Round(1 - tint, 2);
            r = (byte)Math.Round(r * black + 255 * (1.0 - black));
            g = (byte)Math.Round(g * black + 255 * (1.0 - black));
            b = (byte)Math.Round(b * black + 255 * (1.0 - black));
        }
        else
        {
            // Example: tint −0.25 gives the factor 0.75, so ARGB (255, 200, 100, 40) becomes (191,
            // 150, 75, 30).
            double white = Math.Round(1 + tint, 2);
            a = (byte)Math.Round(a * white);
            r = (byte)Math.Round(r * white);
            g = (byte)Math.Round(g * white);
            b = (byte)Math.Round(b * white);
        }

        return System.Drawing.Color.FromArgb(a, r, g, b);
    }

    /// <summary>
    /// Lets a ThemeColor stand wherever a Color is expected; converting a null ThemeColor throws
    /// NullReferenceException.
    /// </summary>
    public static implicit operator Color(ThemeColor color)
    {
        return color.Color;
    }
}

/// <summary>
/// A collection of content nodes that writes its items as RTF, text or XML. When it belongs to
/// section properties, it wraps loose inline items in paragraphs. Its static ReadContent,
/// ReadElement and CreateNode read a group's nodes, and SectionBreak reads itself through them as
/// well.
/// </summary>
internal abstract class RtfContentBlock : RtfObjectCollection, C1.C1Word.Objects.IRtfContent, IEnumerable
{
    internal RtfContentBlock(RtfNode owner)
        : base(owner)
    {
    }

    /// <summary>
    /// The item being built, taken from the base collection's currentItem, or the owning node when
    /// no item is current.
    /// </summary>
    public RtfNode Current
    {
        get
        {
            if (currentItem == null)
            {
                return Parent;
            }

            return currentItem;
        }
    }

    internal override void ReadRtf(RtfReader r)
    {
    }

    /// <summary>
    /// Under SectionProperties, each run of consecutive inline items is written as one synthesized
    /// paragraph owned by the section, and any other item first flushes that paragraph. Example:
    /// [run, run, table, run] writes paragraph(run, run), table, paragraph(run). Empty items are
    /// skipped and do not break a run.
    /// </summary>
    internal override void WriteRtf(RtfWriter w)
    {
        Paragraph2 customIndicator = null;
        SectionProperties section = Parent as SectionProperties;
        foreach (RtfNode item in this)
        {
            if (item.IsEmpty)
            {
                continue;
            }

            if (section != null && item.IsInline)
            {
                if (customIndicator == null)
                {
                    customIndicator = new Paragraph2(section);
                }

                customIndicator.Add(item.Clone());
                continue;
            }

            if (customIndicator != null)
            {
                customIndicator.WriteRtf(w);
                customIndicator = null;
            }
            item.WriteRtf(w);

        }
        // Flushes a paragraph left open by trailing inline items.
        if (customIndicator != null)
        {
            customIndicator.WriteRtf(w);
        }
    }

    internal override void ReadXml(XmlReader reader)
    {
    }

    /// <summary>
    /// Writes the non-empty items one by one; unlike the RTF and text writers, it does not wrap
    /// inline items in a paragraph.
    /// </summary>
    internal override void WriteXml(XmlWriter writer)
    {
        foreach (RtfNode c in this)
        {
            if (c.IsEmpty)
            {
                continue;
            }

            c.WriteXml(writer);
        }
    }

    internal override void ReadText(TextReader reader)
    {
    }

    /// <summary>
    /// Uses the same grouping as WriteRtf: consecutive inline items under SectionProperties go out
    /// through one synthesized paragraph, flushed before the next block item and at the end.
    /// </summary>
    internal override void WriteText(TextWriter writer)
    {
        Paragraph2 pending = null;
        foreach (RtfNode c in this)
        {
            if (c.IsEmpty)
            {
                continue;
            }

            SectionProperties section = Parent as SectionProperties;
            if (section != null && c.IsInline)
            {
                if (pending == null)
                {
                    pending = new Paragraph2(section);
                }

                pending.Add(c.Clone());
                continue;
            }

            if (pending != null)
            {
                pending.WriteText(writer);
                pending = null;
            }
            c.WriteText(writer);
        }

        if (pending != null)
        {
            pending.WriteText(writer);
        }
    }

    /// <summary>
    /// Reads nodes into content until the group it started in closes. It returns true when a
    /// consumed node takes the depth below the start, or when the closing brace comes after at
    /// least one new item. It returns false for a group that closed with nothing added, and
    /// reader.EndOfStream when the tokens run out.
    /// </summary>
    internal static bool ReadContent(RtfReader reader, C1.C1Word.Objects.IRtfContent content)
    {
        int depth = reader.Depth;
        // The count is compared on the closing brace to tell whether this group added anything.
        int count = content.Count;
        ContentCollection indicator = null;
        // When content is a field host, control words that no node claims are offered to it;
        // without a host they are ignored.
        IFieldHost host = content as IFieldHost;

        while (reader.Read(false, false))
        {
            // A paragraph whose \par was read (its last run is the empty one) takes nothing more: what follows starts the next one.
            if ((indicator?.Current as TextRun)?.Text == "")
            {
                indicator = null;
            }
            // A consumed element whose reading also closed the starting group ends this read.
            if (ReadElement(reader, content, ref indicator))
            {
                if (depth > reader.Depth)
                {
                    return true;
                }
                continue;
            }

            switch (reader.CurrentKind)
            {
                case TokenKind.ControlWord:
                case TokenKind.Integer:
                    // A control word is skipped only when a host exists and declines it.
                    if (host != null && !host.TryReadContent(reader))
                    {
                        WordDocument.SkipUnknown(reader);
                        break;
                    }
                    break;

                case TokenKind.Group:
                case TokenKind.IgnorableGroup:
                    RtfGroup group = (RtfGroup)reader.Current;

                    // A closing brace that takes the depth below the start ends this block.
                    if (depth > reader.Depth && group.IsClosing == true)
                    {
                        return content.Count > count;
                    }
                    // Any other group token below the starting depth fails the ThrowIfNotRtf
                    // check.
                    DocumentContext.ThrowIfNotRtf(depth <= reader.Depth);
                    break;

                case TokenKind.LineBreak:
                case TokenKind.Text:
                    break;
                default:
                    WordDocument.SkipUnknown(reader);
                    break;
            }
        }

        // The reader stopped before the closing brace was found.
        return reader.EndOfStream;
    }

    /// <summary>
    /// Creates the node for the current token and files it: list labels and inline nodes go into
    /// the paragraph being filled, and anything else goes into content. False means no node was
    /// made, and the caller must handle the token itself.
    /// </summary>
    internal static bool ReadElement(RtfReader r, C1.C1Word.Objects.IRtfContent content, ref ContentCollection customIndicator)
    {
        RtfNode c = CreateNode(r, content, ref customIndicator);
        if (c == null)
        {
            return false;
        }

        if (c is RtfEmptyNode)
        {
            // Skip the unknown object.
            return true;
        }

        // A list label opens a paragraph with the label's alignment if none is open; the
        // paragraph's own properties are then read right after the label.
        if (c is ListItem)
        {
            if (customIndicator == null)
            {
                Paragraph2 p = new Paragraph2(c.Parent);
                p.Alignment = ((ListItem)c).Alignment;
                content.Add(p);
                customIndicator = p.Contents;
            }
            customIndicator.Add(c);
            // ContainingRow is the paragraph that holds the current contents. Its list id and
            // level are saved before the read so the label can fall back on them.
            Paragraph2 row = ((RtfNode)customIndicator).ContainingRow;
            int listId = row.ListId, level = row.ListLevel;
            // Example: if row.ListId is −1 after the read but was 2 with level 1 before, the label
            // gets list 2, level 1. If it reads 5 with ListLevel −1, Max gives level 0.
            row.ReadRtf(r);
            // The label takes the list and level that its paragraph names before or after it (\ls, \ilvl).
            if (row.ListId != -1 || listId != -1)
            {
                ((ListItem)c).ListDefinitionId = row.ListId != -1 ? row.ListId : listId;
                ((ListItem)c).Level = Math.Max(0, row.ListId != -1 ? row.ListLevel : level);
            }
        }
        else if (customIndicator != null && c is ILayoutable)
        {
            // Inline nodes join the paragraph being filled.
            customIndicator.Add(c);
        }
        else
        {
            // A non-paragraph block node ends the current paragraph. A paragraph becomes the one
            // being filled, so the runs that follow go into it.
            if (!(c is Paragraph2))
            {
                customIndicator = null;
            }

            content.Add(c);
            Paragraph2 p = c as Paragraph2;
            if (p != null)
            {
                customIndicator = p.Contents;
            }
        }

        return true;
    }

    /// <summary>
    /// Turns the current token into a node that has read its own RTF. Text and \par are put into
    /// the current paragraph here and reported by an RtfEmptyNode; null means the token starts no
    /// node.
    /// </summary>
    private static RtfNode CreateNode(RtfReader r, C1.C1Word.Objects.IRtfContent content, ref ContentCollection customIndicator)
    {
        RtfNode owner = content as RtfNode;

        // When reading straight into a paragraph or a hyperlink, their contents are the paragraph
        // being filled.
        if (customIndicator == null)
        {
            Paragraph2 paragraph = content as Paragraph2;
            if (paragraph != null)
            {
                customIndicator = paragraph.Contents;
            }
            else
            {
                HyperlinkField hyperlink = content as HyperlinkField;
                if (hyperlink != null)
                {
                    customIndicator = hyperlink.Content;
                }
            }
        }

        if (r.IsText)
        {
            // Text with no paragraph open starts one with the document's alignment, which
            // SectionBreak.Alignment also sets.
            if (customIndicator == null)
            {
                Paragraph2 p = new Paragraph2(owner);
                p.Alignment = owner.Document.Alignment;
                customIndicator = p.Contents;
                content.Add(p);
            }
            customIndicator.ReadText(r, null);
            return new RtfEmptyNode();
        }

        // On an opening brace, the next token (the group's first word) decides the node, and the
        // reader enters the group first.
        if (r.IsGroupStart)
        {
            if (!r.Read(false, false))
            {
                return null;
            }
            r.EnterGroup();
        }

        if (r.CurrentKind == TokenKind.ControlWord)
        {
            switch (r.CurrentText)
            {
                case "line":
                    return new TextWrapBreak(owner);
                case "column":
                    return new ColumnBreak(owner);
                case "page":
                    return new PageBreak(owner);
                case "pict":
                    Picture2 p = new Picture2(owner);
                    p.ReadRtf(r);
                    return p;
                case "shppict":
                    PictureShape shppict = new PictureShape(owner);
                    shppict.ReadRtf(r);
                    return shppict;
                case "listtext":
                    ListItem li = new ListItem(customIndicator != null ? customIndicator : owner);
                    li.ReadRtf(r);
                    return li;
                case "pard":
                    // When list labels are already in the paragraph, \pard only re-reads that
                    // paragraph's properties and updates the list of its last label. Null is
                    // returned, so the caller's switch handles the token on which that read
                    // stopped.
                    if (customIndicator != null && customIndicator.GetParagraphs(false).Count > 0)
                    {
                        Paragraph2 p0 = ((RtfNode)customIndicator).ContainingRow;
                        // These are the level and list before the re-read, used when the re-read
                        // names no list.
                        int x1 = p0.ListLevel;
                        int y1 = p0.ListId;
                        p0.ReadRtf(r);
                        ListItem listItem = customIndicator.LastParagraph as ListItem;
                        if (listItem != null)
                        {
                            // Example: if p0.ListId is 3 and ListLevel is −1, the label gets list
                            // 3, level 0. If p0.ListId is −1 but was 2 with level 1 before, and
                            // ListLevel is now −1, it gets list 2, level 1.
                            if (p0.ListId != -1)
                            {
                                listItem.ListDefinitionId = p0.ListId;
                                if (p0.ListLevel != -1)
                                {
                                    listItem.Level = p0.ListLevel;
                                }
                                else
                                {
                                    listItem.Level = 0;
                                }
                            }
                            else if (y1 != -1)
                            {
                                listItem.ListDefinitionId = y1;
                                if (p0.ListLevel != -1)
                                {
                                    listItem.Level = p0.ListLevel;
                                }
                                else if (x1 != -1)
                                {
                                    listItem.Level = x1;
                                }
                            }
                        }
                        return null;
                    }
                    // Otherwise \pard starts a new paragraph with the context's alignment and
                    // fresh fonts.
                    Paragraph2 p1 = new Paragraph2(owner);
                    p1.Alignment = r.Context.Alignment;
                    r.Context.ResetFonts();
                    p1.ReadRtf(r);

                    // A paragraph whose properties stop at \tqr is read as a section break
                    // instead. This matches the \pard \plain, alignment, \tqr \tldot \tx sequence
                    // that SectionBreak.WriteRtf writes. p1 is then dropped and only its alignment
                    // is kept.
                    if (r.CurrentText == "tqr")
                    {
                        SectionBreak section = new SectionBreak(owner);
                        ((SectionBreak)section).Alignment = p1.Alignment;
                        section.ReadRtf(r);
                        return section;
                    }

                    return p1;
                // \par marks the end of the current paragraph with an empty TextRun; ReadContent
                // sees that run on the next token and lets the next content start a new paragraph.
                case "par":
                    if (customIndicator == null)
                    {
                        Paragraph2 p0 = new Paragraph2(owner);
                        customIndicator = p0.Contents;
                        content.Add(p0);
                    }
                    TextRun text = new TextRun((RtfNode)customIndicator);
                    customIndicator.Add(text);
                    return new RtfEmptyNode();
                // Each bookmark start is also registered in the document's bookmark list.
                case "bkmkstart":
                    BookmarkStart p3 = new BookmarkStart(owner);
                    p3.ReadRtf(r);
                    owner.Document.Content.Bookmarks.Add(p3);
                    return p3;
                case "bkmkend":
                    BookmarkEnd p4 = new BookmarkEnd(owner);
                    p4.ReadRtf(r);
                    return p4;
                case "shpgrp":
                    DrawingNode shpgrp = new DrawingNode(owner);
                    shpgrp.ReadRtf(r);
                    return shpgrp;
                // The field reader picks the field class from the instruction text and may return
                // null.
                case "field":
                    return FieldBase.ReadField(r, owner);

                case "trowd":
                    Table2 tableRow = new Table2(owner);
                    tableRow.ReadRtf(r);
                    return tableRow;
            }
        }

        return null;
    }

    /// <summary>
    /// Reads and discards tokens until a closing brace takes the depth below the starting depth; at
    /// end of stream it simply returns.
    /// </summary>
    internal static void SkipGroup(RtfReader r)
    {
        int depth = r.Depth;
        while (r.Read(false, false))
        {
            if (r.CurrentKind == TokenKind.Group || r.CurrentKind == TokenKind.IgnorableGroup)
            {
                RtfGroup group = (RtfGroup)r.Current;

                if (depth > r.Depth && group.IsClosing == true)
                {
                    return;
                }
            }
        }
    }
}

/// <summary>
/// Content items of a document body, limited to IRtfWritable nodes, with helpers that find list
/// labels, the last paragraph and an item's next sibling.
/// </summary>
internal class ParagraphCollection : RtfContentBlock
{
    internal ParagraphCollection(RtfNode owner)
        : base(owner)
    {
    }

    /// <summary>
    /// True when every item is a paragraph or an inline layout node, and also for an empty
    /// collection.
    /// </summary>
    public bool HasOnlyLayoutContent
    {
        get
        {
            foreach (RtfNode c in this)
            {
                if (!(c is ILayoutable) && !(c is Paragraph2))
                {
                    return false;
                }
            }

            return true;
        }
    }

    /// <summary>
    /// Get the last paragraph of the paragraphs collection.
    /// </summary>
    internal Paragraph2 LastParagraph
    {
        get
        {
            // Scans from the end, so trailing non-paragraph items are passed over; returns null
            // when there is no paragraph.
            for (Int32 i = Items.Count; i > 0; i--)
            {
                if (Items[i - 1] is Paragraph2)
                {
                    return (Paragraph2)Items[i - 1];
                }
            }
            return null;
        }
    }

    /// <summary>
    /// Adds each item to paragraph in order. The first item that is neither kind throws
    /// FormatException after the earlier items have already been added.
    /// </summary>
    public void MoveToParagraph(Paragraph2 paragraph)
    {
        foreach (RtfNode c in this)
        {
            if (c is ILayoutable || c is Paragraph2)
            {
                paragraph.Add(c);
            }
            else
            {
                throw new FormatException("Not IParagraphContent object.");
            }
        }
    }

    public void CopyTo(C1.C1Word.Objects.IRtfContent content)
    {
        foreach (RtfNode c in this)
        {
            content.Add(c);
        }
    }

    /// <summary>
    /// Returns the list labels (ListItem items) of the whole collection; b set to true reverses
    /// their order.
    /// </summary>
    internal List<ListItem> GetParagraphs(bool b)
    {
        return this.GetParagraphsUntil(null, b);
    }

    /// <summary>
    /// Collects ListItem items up to and including current, which is added before the stop check.
    /// With recursion, items are inserted at the front, so the list comes out last-first. Example:
    /// [L1, run, L2, L3] with current L2 and recursion gives [L2, L1]; a current that is not in the
    /// collection gives all labels.
    /// </summary>
    internal List<ListItem> GetParagraphsUntil(RtfNode current, bool recursion)
    {
        List<ListItem> list = new List<ListItem>();
        foreach (RtfNode c in this)
        {
            ListItem item = c as ListItem;
            if (item != null)
            {
                if (recursion)
                {
                    list.Insert(0, item);
                }
                else
                {
                    list.Add(item);
                }
            }

            if (current != null && current.Equals(c))
            {
                break;
            }
        }
        return list;
    }

    /// <summary>
    /// Get the Next ContentObject.
    /// </summary>
    internal IRtfWritable GetNextSibling(IRtfWritable begin)
    {
        // Returns null when begin is absent or is the last item; begin must be an RtfNode, or the
        // cast throws.
        int index = Items.IndexOf((RtfNode)begin);
        if (index != -1 && index + 1 < Items.Count)
        {
            return (IRtfWritable)Items[index + 1];
        }
        return null;
    }

    /// <summary>
    /// Only a WordDocument can own the copy; the Clone of each item is added in order.
    /// </summary>
    public override RtfObjectCollection Clone(RtfNode owner)
    {
        if (!(owner is WordDocument))
        {
            throw new FormatException("The owner is RTF document main section only.");
        }

        ParagraphCollection copy = new ParagraphCollection(owner as WordDocument);
        for (int i = 0; i < Count; i++)
        {
            RtfNode c = (this[i] as RtfNode).Clone();
            copy.Add(c);
        }
        return copy;
    }

    /// <summary>
    /// Items must be IRtfWritable; any other item throws ArgumentException before the base check
    /// runs.
    /// </summary>
    internal override bool ValidateItem(RtfNode value)
    {
        if (!(value is IRtfWritable))
        {
            throw new ArgumentException("Collection for only content's objects.");
        }
        return base.ValidateItem(value);
    }
}

/// <summary>
/// A section break that reads its items with ReadContent and writes a \pard with a right-aligned
/// dotted tab at page width ahead of them. It keeps a paragraph whose first run holds the run
/// properties, a separate end run, the TOC field, and the gallery and unique values.
/// </summary>
internal class SectionBreak : ParagraphCollection, GroupNode, IRtfWritable, FieldHost
{
    private Alignment _alignment;
    private Paragraph2 _headerParagraph;
    private TextRun _headerText;
    private int _number;
    private TocField _toc;
    private string _firstValue;
    private string _secondValue;

    internal SectionBreak(RtfNode owner)
        : base(owner)
    {
        // The end run and the properties paragraph get their runs here, so RunProperties can read
        // Contents[0] at once.
        _headerText = new TextRun(owner);
        _headerParagraph = new Paragraph2(owner);
        _headerParagraph.Add(new TextRun(owner));
    }

    public int Id
    {
        get
        {
            return this._number;
        }

        internal set
        {
            this._number = value;
        }
    }

    public Paragraph2 Content
    {
        get
        {
            return this._headerParagraph;
        }
    }

    public TextRun RunProperties
    {
        get
        {
            // The first run of the properties paragraph, created by the constructor.
            return (TextRun)this._headerParagraph.Contents[0];
        }
    }

    public TextRun EndRunProperties
    {
        get
        {
            return this._headerText;
        }
    }

    /// <summary>
    /// Get the table of contents.
    /// </summary>
    public TocField Toc
    {
        get
        {
            return _toc;
        }

        set
        {
            _toc = value;
        }
    }

    public string DocPartGallery
    {
        get
        {
            return _firstValue;
        }

        internal set
        {
            _firstValue = value;
        }
    }

    public string DocPartUnique
    {
        get
        {
            return _secondValue;
        }

        internal set
        {
            _secondValue = value;
        }
    }

    public Alignment Alignment
    {
        get
        {
            return this._alignment;
        }

        set
        {
            // Also sets the document's alignment, which CreateNode gives to new paragraphs that
            // begin with bare text.
            this.Document.Alignment = this._alignment = value;
        }
    }

    internal override void ReadRtf(RtfReader r)
    {
        // When the group closes with nothing added, the rest is skipped as unknown.
        if (!RtfContentBlock.ReadContent(r, this))
        {
            WordDocument.SkipUnknown(r);
        }
    }

    internal override void WriteRtf(RtfWriter w)
    {
        w.WriteControlWord("pard");
        w.WriteControlWord("plain");
        // Any other alignment value writes no alignment word.
        switch (this.Alignment)
        {
            case Alignment.Center2:
                w.WriteControlWord("qc");
                break;
            case Alignment.Justified:
                w.WriteControlWord("qj");
                break;
            case Alignment.None2:
                w.WriteControlWord("ql");
                break;
            case Alignment.Right2:
                w.WriteControlWord("qr");
                break;
        }
        // The right tab with a dot leader at page width is what CreateNode looks for (\tqr after
        // \pard) to read this node back as a SectionBreak.
        w.WriteControlWord("tqr");
        w.WriteControlWord("tldot");
        SizeF size = this.Document.PageSize;
        w.WriteFloatParameter("tx", size.Width);
        w.WriteControlWord("");
        _headerParagraph.WriteFormatting(w);
        // The items are then written by the content block, which groups inline items only under
        // SectionProperties.
        base.WriteRtf(w);
    }

    internal override void ReadXml(XmlReader reader)
    {
    }

    /// <summary>
    /// Writes only an empty sect element under the wx prefix; the items are not written to XML.
    /// </summary>
    internal override void WriteXml(XmlWriter writer)
    {
        const String wordMlUri = "http://schemas.microsoft.com/office/word/2003/wordml";

        writer.WriteStartElement("wx", "sect", wordMlUri);

        writer.WriteEndElement();
    }

    internal override void ReadText(TextReader reader)
    {
    }

    internal override void WriteText(TextWriter writer)
    {
        base.WriteText(writer);
    }

    /// <summary>
    /// List labels and paragraphs are accepted without the base check; any other item must be an
    /// inline layout node and pass the IRtfWritable check.
    /// </summary>
    internal override bool ValidateItem(RtfNode value)
    {
        if (value is ListItem)
        {
            return true;
        }

        if (value is Paragraph2)
        {
            return true;
        }

        if (!(value is ILayoutable))
        {
            throw new ArgumentException("Collection for only IParagraphContent objects.");
        }
        return base.ValidateItem(value);
    }
}

/// <summary>
/// A date and time read from \yr, \mo, \dy, \hr, \min and \sec words, and written back as RTF words
/// or as XML universal time.
/// </summary>
internal class DateValue : RtfNode
{
    private DateTime v;

    public DateValue(DateTime dateTime)
    {
        this.v = dateTime;
    }

    internal DateValue()
    {
    }

    public DateTime Value
    {
        get
        {
            return this.v;
        }
    }

    internal override void ReadRtf(RtfReader r)
    {
        // Year, month and day start at −1 so that the closing brace can require all three; the
        // time parts default to 0.
        Int32 year = -1;
        Int32 month = -1;
        Int32 day = -1;
        Int32 hour = 0;
        Int32 minute = 0;
        Int32 second = 0;
        while (r.Read(false, false))
        {
            RtfNumberedControlWord token = null;

            switch (r.CurrentKind)
            {
                case TokenKind.Integer:
                    token = (RtfNumberedControlWord)r.Current;
                    switch (r.CurrentText)
                    {
                        case "yr": year = token.Value; break;
                        case "mo": month = token.Value; break;
                        case "dy": day = token.Value; break;
                        case "hr": hour = token.Value; break;
                        case "min": minute = token.Value; break;
                        case "sec": second = token.Value; break;
                    }
                    break;
                case TokenKind.Group:
                    // The first group token ends the read. It must be a closing brace that follows
                    // a positive year, month and day, and DateTime still throws
                    // ArgumentOutOfRangeException for a value such as month 13.
                    DocumentContext.ThrowIfNotRtf(((RtfGroup)r.Current).IsClosing && year > 0 && month > 0 && day > 0);
                    v = new DateTime(year, month, day, hour, minute, second);
                    return;
                default:
                    // Any token other than a numbered word or a group fails the RTF check.
                    DocumentContext.ThrowIfNotRtf(false);
                    break;
            }
        }
    }

    /// <summary>
    /// Seconds are not written, so a value read back from this output has second 0.
    /// </summary>
    internal override void WriteRtf(RtfWriter w)
    {
        DateTime value = this.Value;
        w.WriteIntParameter("yr", value.Year);
        w.WriteIntParameter("mo", value.Month);
        w.WriteIntParameter("dy", value.Day);
        w.WriteIntParameter("hr", value.Hour);
        w.WriteIntParameter("min", value.Minute);
    }

    internal override void ReadXml(XmlReader reader)
    {
        if (reader.Read())
        {
            DocumentContext.ThrowIfNotXml(reader.NodeType == XmlNodeType.Attribute);
        }
    }

    /// <summary>
    /// ToUniversalTime treats a value of unspecified kind as local time. The "u" format with its
    /// space turned into 'T' gives the date, 'T', the time and a trailing 'Z'.
    /// </summary>
    internal override void WriteXml(XmlWriter writer)
    {
        DateTime d = this.Value.ToUniversalTime();
        writer.WriteString(d.ToString("u").Replace(' ', 'T'));
    }

    internal override void ReadText(TextReader reader)
    {
    }

    internal override void WriteText(TextWriter writer)
    {
    }

    public static implicit operator DateTime(DateValue dt)
    {
        return dt.Value;
    }
}

/// <summary>
/// Base of all fields: it holds the result text, the merge-format, edit and lock flags, the
/// revision id and a FieldCharKind owner. ReadField reads a \field group and chooses the subclass.
/// </summary>
internal abstract class FieldBase : RtfNode
{
    private string m_DisplayText;
    private bool m_HasMergeFormat;
    private bool m_IsEditable;
    private bool m_IsLocked;
    private Int32 m_RevisionId;
    private FieldCharKind m_Owner;
    /// <summary>
    /// Each construction takes the next number from this shared counter as its revision id, until
    /// ReadField sets the value read from \insrsid.
    /// </summary>
    internal static Int32 NextId = 16128160;
    // Run properties that the field's result takes from the run that holds it.
    internal TextRun f;

    internal FieldBase()
    {
        this.m_RevisionId = ++NextId;
    }

    internal FieldBase(RtfNode owner)
        : base(owner)
    {
        this.m_RevisionId = ++NextId;
    }

    internal Int32 RevisionId
    {
        get
        {
            return this.m_RevisionId;
        }
    }

    /// <summary>
    /// Never null: an unset result reads as an empty string. ReadField stores the instruction's
    /// switch text here.
    /// </summary>
    internal virtual string Result
    {
        get
        {
            if (m_DisplayText == null)
            {
                return "";
            }
            return m_DisplayText;
        }
        set
        {
            m_DisplayText = value;
        }
    }

    internal virtual Boolean HasMergeFormat
    {
        get
        {
            return m_HasMergeFormat;
        }
    }

    internal virtual Boolean IsEditable
    {
        get
        {
            return m_IsEditable;
        }
    }

    internal virtual Boolean IsLocked
    {
        get
        {
            return m_IsLocked;
        }
    }

    internal FieldCharKind Owner
    {
        get
        {
            return m_Owner;
        }
        set
        {
            m_Owner = value;
        }
    }

    /// <summary>
    /// Reads a \field group until its closing brace. Instruction text creates the field, \fldrslt
    /// is handed to that field's reader, and the flags and revision id read so far are copied into
    /// the field. Returns null for a SHAPE field, for an unknown code, or when no instruction text
    /// was read.
    /// </summary>
    internal static FieldBase ReadField(RtfReader r, RtfNode owner)
    {
        Int32 revisionId = -1;
        Boolean isEditable = false;
        Boolean isLocked = false;
        FieldBase field = null;
        Int32 depth = r.Depth;

        while (r.Read(false, false))
        {
            switch (r.CurrentKind)
            {
                case TokenKind.ControlWord:
                    switch (r.CurrentText)
                    {
                        case "fldinst":
                        case "hich":
                        case "dbch":
                            continue;

                        // Hyperlinks parse their result body themselves. Other fields read it
                        // through their ReadRtf below, and nothing reads it when no field has been
                        // made yet.
                        case "fldrslt":
                            if (field is HyperlinkField)
                            {
                                ((HyperlinkField)field).ParseBody(r);
                                continue;
                            }
                            break;

                        // The edit and lock flags reach the field only if they come before the
                        // instruction text, where they are copied.
                        case "fldedit":
                            isEditable = true;
                            continue;

                        case "fldlock":
                            isLocked = true;
                            continue;

                        default:
                            WordDocument.SkipUnknown(r);
                            continue;
                    }

                    if (field != null)
                    {
                        field.ReadRtf(r);
                    }
                    break;

                case TokenKind.Integer:
                    {
                        RtfNumberedControlWord token = (RtfNumberedControlWord)r.Current;
                        String value = r.CurrentText;

                        switch (value)
                        {
                            case "insrsid":
                                // Stays −1 when the group has no \insrsid, and that −1 then
                                // replaces the id the field took from the counter.
                                revisionId = token.Value;
                                break;

                            case "lang":
                            case "langfe":
                            case "af":
                            case "f":
                            case "cs":
                                break;

                            default:
                                WordDocument.SkipUnknown(r);
                                break;
                        }
                        break;
                    }

                case TokenKind.Group:
                case TokenKind.IgnorableGroup:
                    if (depth > r.Depth && ((RtfGroup)r.Current).IsClosing == true)
                    {
                        return field;
                    }
                    break;

                case TokenKind.Text:
                    {
                        // Instruction text is trimmed, and empty text is ignored.
                        String text = r.CurrentValue.Trim();
                        if (text.Length > 0)
                        {
                            Boolean hasMergeFormat = false;
                            // The merge-format switch and everything after it are cut off.
                            // Example: NUMPAGES followed by the switch is cut to "NUMPAGES ",
                            // giving a NumPagesField with HasMergeFormat true.
                            Int32 pos = text.IndexOf("\\\\* MERGEFORMAT");
                            if (pos != -1)
                            {
                                hasMergeFormat = true;
                                text = text.Substring(0, pos);
                            }

                            String format = String.Empty;
                            // The remaining text from the first double backslash on becomes the
                            // field's Result.
                            pos = text.IndexOf("\\\\");
                            if (pos != -1)
                            {
                                format = text.Substring(pos);
                            }

                            if (text.StartsWith("HYPERLINK"))
                            {
                                field = new HyperlinkField(owner);
                                bool localhyper = false;
                                // Example: HYPERLINK \l "top" leaves \l "top"; the \l is dropped
                                // and marks a local link, and trimming quotes and spaces gives the
                                // target top.
                                String address = text.Substring(9).Trim();
                                if (address.StartsWith("\\l"))
                                {
                                    address = address.Substring(2);
                                    localhyper = true;
                                }
                                ((HyperlinkField)field).Target = address.Trim(' ', '"');
                                ((HyperlinkField)field).IsRelative = localhyper;
                            }
                            else if (text.StartsWith("SHAPE"))
                            {
                                // Shape fields are ignored.
                            }
                            else if (text.StartsWith("TOC"))
                            {
                                TocField tableOfContents = new TocField(owner);
                                // The TOC field is also stored on the section: the owner itself if
                                // it is a SectionBreak, otherwise its ContainingSpan.
                                SectionBreak section = owner is SectionBreak ? (SectionBreak)owner : owner.ContainingSpan;
                                if (section != null)
                                {
                                    section.Toc = tableOfContents;
                                }
                                field = tableOfContents;
                            }
                            else if (text.StartsWith("PAGEREF"))
                            {
                                // PAGEREF is tested before PAGE because it also starts with PAGE;
                                // in the other order, every PAGEREF would become a PageField.
                                field = new PageRefField(owner);
                            }
                            else if (text.StartsWith("PAGE"))
                            {
                                field = new PageField(owner);
                            }
                            else if (text.StartsWith("NUMPAGES"))
                            {
                                field = new NumPagesField(owner);
                            }
                            else if (text.StartsWith("DATE"))
                            {
                                field = new DateField(owner);
                            }
                            else if (text.StartsWith("TIME"))
                            {
                                field = new TimeField(owner);
                            }
                            else if (text.StartsWith("FILENAME"))
                            {
                                field = new FileNameField(owner);
                            }
                            else
                            {
                                // An unknown field code leaves field null and skips what follows
                                // through SkipUnknown.
                                WordDocument.SkipUnknown(r);
                            }

                            if (field == null)
                            {
                                break;
                            }

                            // Argumented fields also get the instruction split into words at
                            // single spaces, so a double space yields an empty word.
                            if (field is ArgumentedField)
                            {
                                ((ArgumentedField)field).Read(text.Trim().Split(' '));
                            }
                            // The flags and revision id read so far overwrite the field's
                            // defaults, including the id it took from the counter.
                            field.m_DisplayText = format;
                            field.m_HasMergeFormat = hasMergeFormat;
                            field.m_IsEditable = isEditable;
                            field.m_IsLocked = isLocked;
                            field.m_RevisionId = revisionId;
                        }
                        break;
                    }

                case TokenKind.LineBreak:
                    break;

                default:
                    WordDocument.SkipUnknown(r);
                    break;
            }
        }
        // At end of stream, whatever field was made is returned.
        return field;
    }

    public override String ToString()
    {
        return base.ToString();
    }
}

/// <summary>
/// A field written as an instruction (FieldCode followed by Switches) and a result (Argument).
/// Subclasses map Argument to their own value and Data; the culture, proofing and result revision
/// id come from the result group.
/// </summary>
internal abstract class FieldWithCode : FieldBase, GroupNode, IRtfWritable, ILayoutable
{
    private System.Globalization.CultureInfo _culture;
    private Boolean _proofEnabled;
    private Int32 _resultRevisionId;

    public abstract string FieldCode
    {
        get;
    }

    public abstract string Argument
    {
        get;
        set;
    }

    public abstract Object Data
    {
        get;
    }

    /// <summary>
    /// Represents a DOC field, which is a placeholder for specific information.
    /// </summary>
    internal FieldWithCode()
    {
        this.Initialize();
    }

    internal FieldWithCode(RtfNode owner)
        : base(owner)
    {
        this.Initialize();
    }

    /// <summary>
    /// Sets the defaults: the current UI culture, proofing on and result revision −1. Reset
    /// restores them.
    /// </summary>
    private void Initialize()
    {
        _culture = System.Globalization.CultureInfo.CurrentUICulture;
        this._proofEnabled = true; //Word Default
        this._resultRevisionId = -1;
    }

    internal global::System.Globalization.CultureInfo Culture
    {
        get
        {
            return _culture;
        }
        set
        {
            _culture = value;
        }
    }

    internal Boolean ProofEnabled
    {
        get { return this._proofEnabled; }
    }

    internal Int32 ResultRevisionId
    {
        get
        {
            return _resultRevisionId;
        }
    }

    /// <summary>
    /// Reads the result group. Its non-empty text becomes Argument, \lang sets the culture,
    /// \noproof turns proofing off and \insrsid sets the result revision. It stops at a closing
    /// brace below the starting depth.
    /// </summary>
    internal override void ReadRtf(RtfReader r)
    {
        Int32 depth = r.Depth;
        while (r.Read(false, false))
        {
            switch (r.CurrentKind)
            {
                case TokenKind.Text:
                    if (r.CurrentValue != "")
                    {
                        // Subclasses parse the text in their Argument setter. The numeric ones use
                        // Convert.ToInt32, which throws FormatException for text such as "iv".
                        this.Argument = r.CurrentValue.Trim();
                    }
                    break;
                case TokenKind.ControlWord:
                    if (r.CurrentText == "noproof")
                    {
                        _proofEnabled = false;
                    }
                    else
                    {
                        WordDocument.SkipUnknown(r);
                    }
                    break;
                case TokenKind.Integer:
                    RtfNumberedControlWord token = (RtfNumberedControlWord)r.Current;
                    switch (r.CurrentText)
                    {
                        case "lang":
                            CultureInfo culture = DocumentContext.GetCultureByLcid(token.Value);
                            // The language also goes to the reader's context, and the reader
                            // updates its encoding, so the text that follows is decoded for that
                            // language.
                            r.Context.Culture = _culture = culture;
                            r.UpdateEncoding();
                            break;
                        case "langfe":
                        case "langnp":
                        case "langfenp":
                            break;
                        case "insrsid":
                            _resultRevisionId = token.Value;
                            break;
                        default:
                            WordDocument.SkipUnknown(r);
                            break;
                    }
                    break;
                case TokenKind.Group:
                    RtfGroup group = (RtfGroup)r.Current;

                    if (depth > r.Depth && group.IsClosing == true)
                    {
                        return;
                    }
                    break;
                case TokenKind.LineBreak:
                case TokenKind.IgnorableGroup:
                    break;
                default:
                    WordDocument.SkipUnknown(r);
                    break;
            }
        }
    }

    /// <summary>
    /// Writes the field group, then an ignorable instruction group holding \fldinst, the language,
    /// the revision and the code with its switches, then the result group holding the language,
    /// \noproof if set, the result revision and Argument. The begins and ends balance to zero.
    /// </summary>
    internal override void WriteRtf(RtfWriter array)
    {
        array.BeginGroup();
        array.WriteControlWord("field");

        array.BeginIgnorableGroup();
        array.WriteControlWord("fldinst");
        array.WriteDelimiter();

        array.BeginGroup();

        this.WriteLanguage(array);

        // The instruction carries RevisionId and the result carries ResultRevisionId, which is −1
        // unless it was read from a result group.
        array.WriteIntParameter("insrsid", RevisionId);
        array.WriteDelimiter();

        array.WriteText(this.FieldCode, true, false);

        StringBuilder sb = new StringBuilder();
        sb.Append(this.Switches);

        if (this.HasMergeFormat)
        {
            // This is the same switch text that ReadField searches for when reading.
            sb.Append("  \\\\* MERGEFORMAT");
        }

        if (sb.Length > 0)
        {
            array.WriteText(sb.ToString(), true, false);
        }

        array.WriteDelimiter();

        array.EndGroup();
        array.EndGroup();

        array.BeginGroup();
        array.WriteControlWord("");
        array.WriteDelimiter();

        array.BeginGroup();

        this.WriteLanguage(array);

        if (!this.ProofEnabled)
        {
            array.WriteControlWord("noproof");
        }

        array.WriteIntParameter("insrsid", this.ResultRevisionId);

        array.WriteText(this.Argument, true, false);
        array.EndGroup();
        array.EndGroup();

        array.EndGroup();
    }

    /// <summary>
    /// Both \lang and \langfe take the culture's text LCID.
    /// </summary>
    internal void WriteLanguage(RtfWriter array)
    {
        array.WriteIntParameter("lang", this.Culture.TextInfo.LCID);
        array.WriteIntParameter("langfe", this.Culture.TextInfo.LCID);
    }

    internal override void ReadXml(XmlReader reader)
    {
    }

    internal override void WriteXml(XmlWriter writer)
    {
    }

    /// <summary>
    /// Gives the same text as the written instruction: the code, the switches, then the
    /// merge-format switch.
    /// </summary>
    public override String ToString()
    {
        StringBuilder sb = new StringBuilder();
        sb.Append(this.FieldCode);
        sb.Append(this.Switches);
        if (this.HasMergeFormat)
            sb.Append("  \\\\* MERGEFORMAT");
        return sb.ToString();
    }

    internal override void Reset()
    {
        base.Reset();
        this.Initialize();
    }

    /// <summary>
    /// Instruction switches written after the field code; none by default.
    /// </summary>
    internal virtual string Switches
    {
        get
        {
            return string.Empty;
        }
    }
}

internal abstract class ParagraphFieldBase : FieldWithCode
{
    internal ParagraphFieldBase()
        : base()
    {
        this.Initialize();
    }

    internal ParagraphFieldBase(RtfNode owner)
        : base(owner)
    {
        this.Initialize();
    }

    private void Initialize()
    {
    }

    /// <summary>
    /// Returns the nearest SectionBreak up the parent chain, or null when there is none.
    /// </summary>
    public SectionBreak ContainingSectionBreak
    {
        get
        {
            for (RtfNode obj = this.Parent; obj != null; obj = obj.Parent)
            {
                if (obj is SectionBreak)
                {
                    return (SectionBreak)obj;
                }
            }
            return null;
        }
    }
}

/// <summary>
/// A numbered field whose Argument and Data are the integer Number.
/// </summary>
internal class AutoNumberField : FieldWithCode
{
    internal Int32 Number;

    public AutoNumberField()
    {
    }

    internal AutoNumberField(RtfNode owner)
        : base(owner)
    {
    }

    internal override void ReadRtf(RtfReader reader)
    {
        base.ReadRtf(reader);
    }

    internal override void WriteRtf(RtfWriter writer)
    {
        base.WriteRtf(writer);
    }

    internal override void ReadXml(XmlReader reader)
    {
    }

    internal override void WriteXml(XmlWriter writer)
    {
    }

    internal override void ReadText(TextReader reader)
    {
    }

    internal override void WriteText(TextWriter writer)
    {
    }

    /// <summary>
    /// Reset sets the number back to 0.
    /// </summary>
    internal override void Reset()
    {
        base.Reset();
        this.Number = 0;
    }

    public override string FieldCode
    {
        get
        {
            return "AUTONUM";
        }
    }

    public override string Argument
    {
        get
        {
            return this.Number.ToString();
        }
        set
        {
            // Convert.ToInt32 turns null into 0 and throws FormatException for non-numeric text.
            this.Number = Convert.ToInt32(value);
        }
    }

    public override Object Data
    {
        get
        {
            return this.Number;
        }
    }
}

/// <summary>
/// Handles its number like AutoNumberField, but is written with the SEQ code.
/// </summary>
internal class SequenceField : AutoNumberField
{
    public SequenceField()
    {
    }

    internal SequenceField(RtfNode owner)
        : base(owner)
    {
    }

    public override string FieldCode
    {
        get
        {
            return "SEQ";
        }
    }
}

/// <summary>
/// A page number field whose number starts at 1, and returns to 1 after Reset.
/// </summary>
internal class PageField : AutoNumberField
{
    public PageField()
        : base()
    {
        this.Number = 1;
    }

    internal PageField(RtfNode owner)
        : base(owner)
    {
        this.Number = 1;
    }

    internal Int32 PageNumber
    {
        get
        {
            // A negative number reads as page 1 here, while Argument and Data return Number
            // itself.
            if (this.Number < 0)
            {
                return 1;
            }
            return this.Number;
        }
        set
        {
            this.Number = value;
        }
    }

    internal override void Reset()
    {
        base.Reset();
        this.Number = 1;
    }

    public override string FieldCode
    {
        get
        {
            return "PAGE";
        }
    }

    public override string Argument
    {
        get
        {
            return this.Number.ToString();
        }
        set
        {
            this.Number = Convert.ToInt32(value);
        }
    }

    public override Object Data
    {
        get
        {
            return this.Number;
        }
    }
}

/// <summary>
/// A page count field. PageCount maps a negative count to 1, and Argument and Data both use it, so
/// a count of −3 is written as 1.
/// </summary>
internal class NumPagesField : FieldWithCode
{
    private Int32 pageCount;

    public NumPagesField()
        : base()
    {
        pageCount = 1;
    }

    internal NumPagesField(RtfNode owner)
        : base(owner)
    {
        pageCount = 1;
    }

    internal Int32 PageCount
    {
        get
        {
            if (pageCount < 0)
            {
                return 1;
            }
            return pageCount;
        }
        set
        {
            pageCount = value;
        }
    }

    internal override void ReadRtf(RtfReader reader)
    {
        base.ReadRtf(reader);
    }

    internal override void WriteRtf(RtfWriter writer)
    {
        base.WriteRtf(writer);
    }

    internal override void ReadXml(XmlReader reader)
    {
    }

    internal override void WriteXml(XmlWriter writer)
    {
    }

    internal override void ReadText(TextReader reader)
    {
    }

    internal override void WriteText(TextWriter writer)
    {
    }

    internal override void Reset()
    {
        base.Reset();
        pageCount = 1;
    }

    public override string FieldCode
    {
        get
        {
            return "NUMPAGES";
        }
    }

    public override string Argument
    {
        get
        {
            return this.PageCount.ToString();
        }
        set
        {
            pageCount = Convert.ToInt32(value);
        }
    }

    public override Object Data
    {
        get
        {
            return this.PageCount;
        }
    }
}

/// <summary>
/// A word count field handled like NumPagesField, with a default result of "0" and a numeric
/// picture switch built from the stored result.
/// </summary>
internal class NumWordsField : FieldWithCode
{
    private Int32 wordCount;

    public NumWordsField()
        : base()
    {
        wordCount = 1;
    }

    internal NumWordsField(RtfNode owner)
        : base(owner)
    {
        wordCount = 1;
    }

    internal Int32 WordCount
    {
        get
        {
            if (wordCount < 0)
            {
                return 1;
            }
            return wordCount;
        }
        set
        {
            wordCount = value;
        }
    }

    internal override void ReadRtf(RtfReader reader)
    {
        base.ReadRtf(reader);
    }

    internal override void WriteRtf(RtfWriter writer)
    {
        base.WriteRtf(writer);
    }

    internal override void ReadXml(XmlReader reader)
    {
    }

    internal override void WriteXml(XmlWriter writer)
    {
    }

    internal override void ReadText(TextReader reader)
    {
    }

    internal override void WriteText(TextWriter writer)
    {
    }

    internal override void Reset()
    {
        base.Reset();
        wordCount = 1;
    }

    public override string FieldCode
    {
        get
        {
            return "NUMWORDS";
        }
    }

    public override string Argument
    {
        get
        {
            return this.WordCount.ToString();
        }
        set
        {
            wordCount = Convert.ToInt32(value);
        }
    }

    public override Object Data
    {
        get
        {
            return this.WordCount;
        }
    }

    internal override string Result
    {
        get
        {
            // An empty stored result reads as "0".
            if (base.Result == string.Empty)
            {
                return "0"; // "0" = Default
            }
            return base.Result;
        }
        set
        {
            base.Result = value;
        }
    }

    /// <summary>
    /// Uses base.Result rather than the "0" default, so an empty result adds no switch. Example: a
    /// result of #,##0 gives the switch \# "#,##0" after NUMWORDS.
    /// </summary>
    internal override string Switches
    {
        get
        {
            if (base.Result == string.Empty)
            {
                return string.Empty;
            }

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.Append(" \\# ").Append('"').Append(base.Result).Append('"');

            return sb.ToString();
        }
    }
}
