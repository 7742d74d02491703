/*
 * Models one paragraph: its layout settings, its inline content held in a ContentCollection, and
 * its conversion to RTF, XML and plain text. ReadRtf pulls tokens from an RtfReader until the
 * paragraph ends, sending text to the content collection and control words to ReadProperty.
 * WriteRtf emits table words, then paragraph, list or style formatting, then the content and a
 * closing par. Several getters fall back to the Style or the document when the paragraph sets
 * nothing itself, and the Get helpers report a font or colour shared across the text runs.
 * Initialize holds the defaults that the parent-taking constructor, Reset and the plain control
 * word restore.
 */
using System.Linq;

/// <summary>
/// Both an RtfShading node and an enumerable group of its own content; Count, Current, Add and the
/// enumerator all forward to the ContentCollection.
/// </summary>
class Paragraph2: RtfShading, C1.C1Word.Objects.IRtfContent, System.Collections.IEnumerable, GroupNode, IRtfWritable
{
    /// <summary>
    /// Default line spacing in points. Because Initialize uses this value, a fresh paragraph writes
    /// no sl.
    /// </summary>
    public const float DefaultFontSize = 12;
    ContentCollection content;
    Alignment alignment;
    System.Drawing.Font font;
    System.Drawing.Color foreColor;
    float firstLineIndent;
    float leftIndent;
    float rightIndent;
    float spaceBefore;
    float spaceAfter;
    float lineSpacing;
    float spacing;
    float lineGap;
    int nestingLevel;
    int listLevel;
    int listId;
    bool keepLines;
    bool widowControl;
    bool pageBreakBefore;
    RtfTextDirection textDirection;
    System.Collections.Generic.List<float> tabStops;
    float layoutValue;
    /// <summary>
    /// Starts at -1 and changes only through the Index setter.
    /// </summary>
    int index = -1;
    ParagraphStyle du;
    // Highlight of the paragraph's text, and how a drawn string is laid out in its frame.
    internal System.Drawing.Color ak { get; set; }
    internal bool Clipped { get; set; }
    internal bool NoWrap { get; set; }
    /// <summary>
    /// WordWrap stores nothing of its own; it is the inverse view of NoWrap.
    /// </summary>
    internal bool WordWrap { get => !this.NoWrap; set => this.NoWrap = !value; }
    /// <summary>
    /// Unlike the parent-taking constructor, this one skips Initialize. As a result, lineSpacing,
    /// listId, listLevel, keepLines and widowControl keep their zero or false defaults.
    /// </summary>
    public Paragraph2()
    {
        this.content = new ContentCollection(this);
        this.tabStops = new System.Collections.Generic.List<float>();
    }
    public Paragraph2(RtfNode parent):
            base(parent)
    {
        this.index = -1;
        this.content = new ContentCollection(this);
        this.tabStops = new System.Collections.Generic.List<float>();
        this.Initialize();
    }
    void Initialize()
    {
        // A listId and listLevel of -1 mean the paragraph is in no list. A null font makes Font
        // fall back to the style or the document.
        this.lineSpacing = Paragraph2.DefaultFontSize;
        this.textDirection = RtfTextDirection.LeftToRight;
        this.alignment = Alignment.Default2;
        this.foreColor = System.Drawing.Color.FromArgb(0, 0, 0, 0);
        this.keepLines = this.widowControl = true;
        this.listId = this.listLevel = -1;
        this.nestingLevel = 0;
        this.font = null;
    }
    public float FirstLineIndent
    {
        get
        {
            return this.firstLineIndent;
        }
        set
        {
            this.firstLineIndent = value;
        }
    }
    public int Index
    {
        get
        {
            return this.index;
        }
        set
        {
            this.index = value;
        }
    }
    public float LeftIndent
    {
        get
        {
            return this.leftIndent;
        }
        set
        {
            this.leftIndent = value;
        }
    }
    public float RightIndent
    {
        get
        {
            return this.rightIndent;
        }
        set
        {
            this.rightIndent = value;
        }
    }
    public float SpaceBefore
    {
        get
        {
            return this.spaceBefore;
        }
        set
        {
            // Zero and negative values are stored as 0.0001 instead, which keeps the field above
            // zero, so WriteFormatting's sb test still passes. ReadProperty writes the field
            // directly and can store 0.
            this.spaceBefore = value > 0 ? value : 0.0001f;
        }
    }
    public float SpaceAfter
    {
        get
        {
            return this.spaceAfter;
        }
        set
        {
            this.spaceAfter = value > 0 ? value : 0.0001f;
        }
    }
    public float LineSpacing
    {
        get
        {
            return this.lineSpacing;
        }
        set
        {
            this.lineSpacing = value;
        }
    }
    public float[] TabStops
    {
        get
        {
            // The getter returns a new array each time, so changing the returned array does not
            // touch the stored stops.
            if (this.tabStops == null)
            {
                return new float[0];
            }
            return this.tabStops.ToArray();
        }
        set
        {
            // A null or empty value sets the list to null rather than emptying it; the getter,
            // ReadProperty, WriteFormatting and Reset all handle null.
            if (value == null || value.Length == 0)
            {
                this.tabStops = null;
                return;
            }
            if (this.tabStops == null)
            {
                this.tabStops = new System.Collections.Generic.List<float>();
            }
            // Existing slots are overwritten, extra values are appended and surplus slots are
            // removed, then the list is sorted ascending. For example, setting [72, 36] on a list
            // of three stops leaves [36, 72].
            for (int position = 0; position < value.Length; position++)
            {
                if (position < this.tabStops.Count)
                {
                    this.tabStops[position] = value[position];
                }
                else
                {
                    this.tabStops.Add(value[position]);
                }
            }
            if (this.tabStops.Count > value.Length)
            {
                this.tabStops.RemoveRange(value.Length, this.tabStops.Count - value.Length);
            }
            this.tabStops.Sort();
        }
    }
    public ContentCollection Contents
    {
        get
        {
            return this.content;
        }
    }
    public ParagraphStyle Style
    {
        get
        {
            return this.du;
        }
        set
        {
            this.du = value;
        }
    }
    public System.Drawing.Font Font
    {
        get
        {
            // Lookup order: the paragraph's own font, then the style's child font when a style is
            // set, then the document default.
            if (this.font == null)
            {
                if (this.du == null)
                {
                    return this.Document.DefaultFont;
                }
                return this.du.ChildStyles.Font;
            }
            return this.font;
        }
        set
        {
            this.font = value;
        }
    }
    public System.Drawing.Color ForeColor
    {
        get
        {
            // When ThemeColor.IsZero accepts the stored colour (such as the one Initialize sets),
            // opaque black is returned in its place.
            if (ThemeColor.IsZero(this.foreColor))
            {
                return System.Drawing.Color.FromArgb(255, 0, 0, 0);
            }
            return this.foreColor;
        }
        set
        {
            // A changed colour is pushed onto every text run in the content. Assigning the same
            // value again does nothing, so runs that were recoloured one by one keep their
            // colours.
            if (this.foreColor != value)
            {
                foreach (var item in this.content)
                {
                    TextRun run = ((RtfNode)(object)item) as TextRun;
                    if (run != null)
                    {
                        run.ForeColor = value;
                    }
                }
                this.foreColor = value;
            }
        }
    }
    public Alignment Alignment
    {
        get
        {
            // A style alignment other than Default2 takes precedence over the paragraph's own
            // value.
            if (this.du != null && this.du.ChildStyles.Alignment != Alignment.Default2)
            {
                return this.du.ChildStyles.Alignment;
            }
            return this.alignment;
        }
        set
        {
            // The setter also stores the value as the document's Alignment.
            this.Document.Alignment = this.alignment = value;
        }
    }
    public float Spacing
    {
        get
        {
            return this.spacing;
        }
        set
        {
            this.spacing = value;
        }
    }
    public bool KeepLines
    {
        get
        {
            return this.keepLines;
        }
        set
        {
            this.keepLines = value;
        }
    }
    public bool WidowControl
    {
        get
        {
            return this.widowControl;
        }
        set
        {
            this.widowControl = value;
        }
    }
    public bool PageBreakBefore
    {
        get
        {
            return this.pageBreakBefore;
        }
        set
        {
            this.pageBreakBefore = value;
        }
    }
    public RtfTextDirection TextDirection
    {
        get
        {
            return this.textDirection;
        }
        set
        {
            this.textDirection = value;
        }
    }
    public float LineGap
    {
        get
        {
            return this.lineGap;
        }
        set
        {
            this.lineGap = value;
        }
    }
    internal string Text
    {
        get
        {
            // Text runs contribute their text and every other node contributes a newline. A run,
            // another node and a run therefore give text, newline, text.
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            foreach (var item in this.Contents)
            {
                if (item is TextRun)
                {
                    text.Append(((TextRun)item).Text);
                }
                else
                {
                    text.Append(System.Environment.NewLine);
                }
            }
            return text.ToString();
        }
    }
    internal int NestingLevel
    {
        get
        {
            // An itap value above 1 read from the input is used as is; otherwise the depth is the
            // number of RtfCell ancestors of the parent.
            if (this.nestingLevel > 1)
            {
                return this.nestingLevel;
            }
            return this.Parent.CountAncestors(typeof(RtfCell));
        }
    }
    internal int ListId
    {
        get
        {
            return this.listId;
        }
    }
    internal int ListLevel
    {
        get
        {
            return this.listLevel;
        }
    }
    internal float LayoutValue
    {
        get
        {
            return this.layoutValue;
        }
        set
        {
            this.layoutValue = value;
        }
    }
    internal bool IsTextEmpty
    {
        get
        {
            // True only when every item is a text run with empty text. Any non-run item makes it
            // false, and a paragraph with no content counts as text-empty.
            foreach (var item in this.content)
            {
                TextRun run = ((RtfNode)(object)item) as TextRun;
                if (run == null || run.Text != "")
                {
                    return false;
                }
            }
            return true;
        }
    }
    internal System.Globalization.CultureInfo Language
    {
        get
        {
            // Starts from the document culture and follows the runs, but returns the document
            // culture once a run's culture differs from a non-document culture already taken. Runs
            // [fr, de] under an en document give en, runs [fr, fr] give fr, and a paragraph with
            // no runs gives en.
            System.Globalization.CultureInfo documentCulture = this.Document.CultureValue;
            System.Globalization.CultureInfo culture = documentCulture;
            foreach (var item in this.content)
            {
                TextRun run = ((RtfNode)(object)item) as TextRun;
                if (run != null)
                {
                    if (culture != documentCulture && culture != run.Culture)
                    {
                        return documentCulture;
                    }
                    culture = run.Culture;
                }
            }
            return culture;
        }
    }
    public RtfNode Current
    {
        get
        {
            return this.content.Current;
        }
    }
    public int Count
    {
        get
        {
            return this.content.Count;
        }
    }
    public void Add(RtfNode node)
    {
        this.content.Add(node);
    }
    public System.Collections.IEnumerator GetEnumerator()
    {
        return this.content.GetEnumerator();
    }
    /// <summary>
    /// Reports the list id and level this paragraph's list items agree on; it returns false and -1
    /// values when none is found. It may also adjust the items' ListDefinitionId and Level as it
    /// goes.
    /// </summary>
    internal bool FindListPosition(out int listId, out int level)
    {
        listId = -1;
        level = -1;
        NumberFormat2 format = NumberFormat2.None;
        bool found;
        ContentCollection contents;
        if (this.ContainingRow != null)
        {
            // Inside a row, exactly one list item found up to this paragraph decides the answer on
            // its own.
            System.Collections.Generic.List<ListItem> items = this.ContainingRow.Contents.GetParagraphsUntil(this, true);
            if (items.Count == 1)
            {
                level = items[0].Level;
                listId = items[0].ListDefinitionId;
                return true;
            }
        }
        found = false;
        contents = this.Contents;
        if (contents != null)
        {
            foreach (ListItem item in contents.GetParagraphs(false))
            {
                // The first item sets the id, number format and level to compare against. A later
                // item with no id and no level adopts them.
                if (listId < 0 && level < 0)
                {
                    listId = item.ListDefinitionId;
                    format = item.NumberFormat;
                    level = item.Level;
                    found = true;
                }
                else if (listId > 0 && item.ListDefinitionId <= 0 && item.Level <= 0)
                {
                    item.ListDefinitionId = listId;
                    item.Level = level;
                }
                else
                {
                    // A later item on the same level whose NumberFormat is larger than the first
                    // item's is moved one level deeper. After that, any mismatch in id or level
                    // clears found.
                    if (format < item.NumberFormat && level == item.Level)
                    {
                        item.Level = level + 1;
                    }
                    if (listId != item.ListDefinitionId || level != item.Level)
                    {
                        found = false;
                    }
                }
            }
        }
        return found;
    }
    /// <summary>
    /// Returns true when the current token was used as a paragraph property; false leaves the token
    /// to the caller. Pattern colours and pattern types are tried first through the inherited
    /// readers.
    /// </summary>
    internal bool ReadProperty(RtfReader reader)
    {
        if (this.ReadPatternColors(reader, ""))
        {
            return true;
        }
        if (this.ReadPatternType(reader, ""))
        {
            return true;
        }
        RtfNumberedControlWord word = reader.Current as RtfNumberedControlWord;
        if (word != null)
        {
            switch (reader.CurrentText)
            {
                case "fi":
                    // Numbered values are in twips, and dividing by 20 gives points, so fi-360
                    // becomes -18.
                    this.firstLineIndent = (word.Value) / 20F;
                    return true;
                case "li":
                    this.leftIndent = (word.Value) / 20F;
                    return true;
                case "ri":
                    this.rightIndent = (word.Value) / 20F;
                    return true;
                case "sb":
                    this.spaceBefore = (word.Value) / 20F;
                    return true;
                case "sa":
                    this.spaceAfter = (word.Value) / 20F;
                    return true;
                case "sl":
                    this.lineSpacing = (word.Value) / 20F;
                    return true;
                case "tx":
                    // Each tx adds one stop in reading order; stops read this way are not sorted.
                    if (this.tabStops == null)
                    {
                        this.tabStops = new System.Collections.Generic.List<float>();
                    }
                    this.tabStops.Add((word.Value) / 20F);
                    return true;
                // These words are accepted and ignored.
                case "slmult":
                    return true;
                case "rin":
                    return true;
                case "lin":
                    return true;
                case "itap":
                    this.nestingLevel = word.Value;
                    return true;
                case "insrsid":
                    return true;
                // ls and ilvl store their values but then leave the switch and return false, so
                // ReadRtf still offers the token to ReadElement.
                case "ls":
                    this.listId = word.Value;
                    break;
                case "ilvl":
                    this.listLevel = word.Value;
                    break;
                default:
                    break;
            }
        }
        else if (reader.Current is RtfControlWord)
        {
            switch (reader.CurrentText)
            {
                case "ql":
                    // Each alignment word is also stored on the reader's context.
                    this.Alignment = Alignment.None2;
                    reader.Context.Alignment = Alignment.None2;
                    return true;
                case "qc":
                    this.Alignment = Alignment.Center2;
                    reader.Context.Alignment = Alignment.Center2;
                    return true;
                case "qr":
                    this.Alignment = Alignment.Right2;
                    reader.Context.Alignment = Alignment.Right2;
                    return true;
                case "qj":
                    this.Alignment = Alignment.Justified;
                    reader.Context.Alignment = Alignment.Justified;
                    return true;
                case "brdrt":
                case "brdrl":
                case "brdrb":
                case "brdrr":
                    // The four border words go to ReadBorderSide with the word itself, which picks
                    // the side.
                    this.ReadBorderSide(reader, reader.CurrentText);
                    return true;
                case "cgrid":
                case "aspalpha":
                case "aspnum":
                case "faauto":
                case "adjustright":
                case "nowidctlpar":
                case "widctlpar":
                case "loch":
                case "hich":
                    return true;
            }
        }
        return false;
    }
    /// <summary>
    /// Reads tokens until the paragraph ends. The end comes from a closing group below the starting
    /// depth, a par outside a cell, a pard after content, or a word that starts another structure;
    /// such a word is pushed back for the caller.
    /// </summary>
    internal override void ReadRtf(RtfReader reader)
    {
        TextRun run = null;
        int depth = reader.Depth;
        // List settings are cleared first, so they come only from this paragraph's own ls and
        // ilvl.
        this.listLevel = this.listId = -1;
        try
        {
            while (reader.Read(false, false))
            {
                if (reader.IsRunStart)
                {
                    // run carries the empty run that ReadText hands back, so the next piece of
                    // text reuses it.
                    run = this.content.ReadText(reader, run);
                }
                else
                {
                    switch (reader.CurrentKind)
                    {
                        // Line-break and text tokens that do not start a run are passed over; runs
                        // are detected through IsRunStart before this switch.
                        case TokenKind.LineBreak:
                            continue;
                        case TokenKind.Text:
                            continue;
                        case TokenKind.ControlWord:
                            switch (reader.CurrentText)
                            {
                                case "intbl":
                                    continue;
                                case "plain":
                                    // plain restores the defaults, and the reader's font and text
                                    // colour are reset to the document's default font and shape
                                    // line colour.
                                    this.Initialize();
                                    reader.Font = this.Document.DefaultFont;
                                    reader.TextColor = this.Document.ShapeLineColor;
                                    continue;
                                case "pard":
                                    // A pard before any content only restarts formatting. Once
                                    // content exists, a pard marks the next paragraph, so it is
                                    // pushed back.
                                    if (this.content.Count > 0)
                                    {
                                        reader.PushBack();
                                        return;
                                    }
                                    continue;
                                case "trowd":
                                case "field":
                                case "cell":
                                case "page":
                                case "tqr":
                                case "listtext":
                                case "nestcell":
                                case "nesttableprops":
                                case "column":
                                    reader.PushBack();
                                    return;
                                case "par":
                                    // par adds the pending empty run, or a new empty one. Outside
                                    // a cell it ends the paragraph; inside a cell, reading
                                    // continues.
                                    Add(run != null ? run : new TextRun(this.content));
                                    if (this.ContainingCell == null)
                                    {
                                        return;
                                    }
                                    continue;
                                default:
                                    // Other words go to ReadProperty, then to ReadElement, which
                                    // may add embedded elements to the content; anything left is
                                    // skipped.
                                    if (this.ReadProperty(reader) || RtfContentBlock.ReadElement(reader, this, ref this.content))
                                    {
                                        continue;
                                    }
                                    WordDocument.SkipUnknown(reader);
                                    continue;
                            }
                        case TokenKind.Integer:
                            // Integer tokens are offered only to ReadProperty, not to ReadElement.
                            if (this.ReadProperty(reader))
                            {
                                continue;
                            }

                            WordDocument.SkipUnknown(reader);
                            continue;
                        case TokenKind.Group:
                        case TokenKind.IgnorableGroup:
                            RtfGroup group = reader.Current as RtfGroup;
                            // Only a closing group that drops below the starting depth ends the
                            // paragraph; deeper groups are passed over.
                            if (depth > reader.Depth && group.IsClosing)
                            {
                                return;
                            }

                            continue;
                    }
                    WordDocument.SkipUnknown(reader);
                }
            }
        }
        finally
        {
            // Runs in finally, so the font at the starting depth is stored even when reading
            // returns early or throws.
            this.font = reader.FontAt(depth);
        }
    }
    internal override void WriteRtf(RtfWriter writer)
    {
        // Order matters here: pard resets paragraph state before anything else is written, then
        // come table words, formatting, font, colour and alignment, the content and the closing
        // par.
        writer.WriteControlWord("pard");
        RtfCell cell = this.ContainingCell;
        if (cell != null)
        {
            writer.WriteControlWord("intbl");
            // itap is written only for nesting deeper than one cell level.
            int nesting = this.CountAncestors(typeof(RtfCell));
            if (nesting > 1)
            {
                writer.WriteControlWord("itap", nesting);
            }
        }
        else
        {
            writer.WriteControlWord("plain");
        }

        // Without a named style, the paragraph writes its own formatting, or its list level's
        // formatting when FindListPosition succeeds. With a named style, the style's common
        // formatting is written instead.
        if (string.IsNullOrEmpty(this.Style?.Name))
        {
            writer.WriteControlWord("");
            if (this.FindListPosition(out int listId, out int level))
            {
                ListTable lists = this.Document.Content.Lists;
                // Only the first list definition in the document's list table is consulted, and
                // the level must fall within its count.
                ListDefinition definition = lists != null && lists.Count > 0 ? lists[0] as ListDefinition : null;
                if (definition != null && level >= 0 && level < definition.Count)
                {
                    definition[level].ParagraphProperties.WriteFormatting(writer);
                }
            }
            else
            {
                this.WriteFormatting(writer);
            }
            if (this.pageBreakBefore)
            {
                writer.WriteControlWord("pagebb");
            }
            base.WriteRtf(writer);
        }
        else
        {
            this.Style.WriteCommon(writer);
        }
        if (this.font != null)
        {
            // The font is written only when there is no style or the font differs from the style's
            // font.
            if (this.Style == null || !this.font.Equals(this.Style?.ChildStyles.Font))
            {
                TextRun.WriteFontFormat(writer, this.Document, this.font, UnderlineStyle.None);
            }
        }
        System.Drawing.Color color = this.ForeColor;
        // Colour is written only when it is neither zero nor black and differs from the style's
        // colour. The index written is one more than the value AddColor returns.
        if (!ThemeColor.IsZero(color) && !ThemeColor.IsBlack(color))
        {
            if (this.Style == null || !color.Equals(this.Style?.ChildStyles.ForeColor))
            {
                writer.WriteControlWord("cf", 1 + this.Document.AddColor(color));
            }
        }

        // Default2 writes no alignment word here.
        switch (this.Alignment)
        {
            case Alignment.Center2:
                writer.WriteControlWord("qc");
                break;
            case Alignment.Justified:
                writer.WriteControlWord("qj");
                break;
            case Alignment.None2:
                writer.WriteControlWord("ql");
                break;
            case Alignment.Right2:
                writer.WriteControlWord("qr");
                break;
        }
        writer.WriteSeparator();
        this.content.WriteRtf(writer);
        // List items write no par here. In a cell, the cell's last paragraph gets none. In either
        // case, no par is written when the current content item is an empty text run.
        if (!(this is ListItem))
        {
            if (cell != null)
            {
                int count = cell.Paragraphs.Count;
                if ((count <= 0 || cell.Paragraphs[count - 1] != this) && !(this.content.Current is TextRun && ((TextRun)this.content.Current).Text == ""))
                {
                    writer.WriteControlWord("par");
                }
            }
            else if (!(this.content.Current is TextRun && ((TextRun)this.content.Current).Text == ""))
            {
                writer.WriteControlWord("par");
            }
        }
    }

    /// <summary>
    /// Writes the full set of paragraph formatting words. Unlike the alignment switch in WriteRtf,
    /// Default2 and any unlisted value fall to ql here.
    /// </summary>
    internal void WriteFormatting(RtfWriter writer)
    {
        switch (this.Alignment)
        {
            case Alignment.None2:
            default:
                writer.WriteControlWord("ql");
                break;
            case Alignment.Right2:
                writer.WriteControlWord("qr");
                break;
            case Alignment.Center2:
                writer.WriteControlWord("qc");
                break;
            case Alignment.Justified:
                writer.WriteControlWord("qj");
                break;
        }
        writer.WriteSeparator();
        // fi is written only when it differs from li.
        if (this.firstLineIndent != this.leftIndent)
        {
            writer.WriteTwips("fi", this.firstLineIndent);
        }
        writer.WriteTwips("li", this.leftIndent);
        writer.WriteTwips("ri", this.rightIndent);
        if (this.spaceBefore > 0)
        {
            writer.WriteTwips("sb", this.spaceBefore);
        }
        if (this.spaceAfter > 0)
        {
            writer.WriteTwips("sa", this.spaceAfter);
        }
        if (this.lineSpacing != Paragraph2.DefaultFontSize)
        {
            writer.WriteTwips("sl", this.lineSpacing);
        }
        // slmult 1 is written only alongside tab stops, and each stop follows as a tx position in
        // twips.
        if (this.tabStops != null && this.tabStops.Count > 0)
        {
            writer.WriteControlWord("slmult", 1);
            foreach (float tabStop in this.tabStops)
            {
                writer.WriteTwips("tx", tabStop);
            }
        }

        writer.WriteControlWord("aspalpha");
        writer.WriteControlWord("faauto");
        writer.WriteSeparator();
        if (this.font != null)
        {
            // fs takes half-points, so a 10.5 pt font writes fs21. The cast truncates, so 10.3 pt
            // writes fs20.
            writer.WriteControlWord("fs", (int)(this.font.Size * 2));
        }
        System.Drawing.Color color = this.ForeColor;
        // Here only black is left out; ForeColor never returns the zero colour, so that case needs
        // no test.
        if (!ThemeColor.IsBlack(color))
        {
            writer.WriteControlWord("cf", 1 + this.Document.AddColor(color));
        }
        System.Globalization.CultureInfo culture = Language;
        // lang and langfe both take the LCID of Language.
        writer.WriteControlWord("lang", culture.TextInfo.LCID);
        writer.WriteControlWord("langfe", culture.TextInfo.LCID);
        if (this.font != null)
        {
            // The same font-table index is written as af after both loch and hich.
            int fontIndex = this.Document.Content.Fonts.GetFontIndex(this.font);
            writer.WriteControlWord("loch");
            writer.WriteControlWord("af", fontIndex);
            writer.WriteControlWord("hich");
            writer.WriteControlWord("af", fontIndex);
        }
    }
    internal override void ReadXml(System.Xml.XmlReader reader)
    {
    }
    internal override void WriteXml(System.Xml.XmlWriter writer)
    {
        string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
        writer.WriteStartElement("w", "p", ns);
        // pPr and the runs are written only when there is content, so a paragraph with no content
        // becomes an empty p element.
        if (this.content.Count > 0)
        {
            writer.WriteStartElement("w", "pPr", ns);
            TextRun.WriteRunProperties(writer, this.Document, (TextRun[])((RtfObjectCollection)this.content).Items.ToArray());
            writer.WriteEndElement();
            this.content.WriteXml(writer);
        }
        writer.WriteEndElement();
    }
    internal override void ReadText(System.IO.TextReader reader)
    {
    }
    internal override void WriteText(System.IO.TextWriter writer)
    {
        // In plain text, each paragraph ends with a line break after its content.
        this.content.WriteText(writer);
        writer.WriteLine();
    }
    public override bool IsEmpty
    {
        get
        {
            // Always reports non-empty, so ContentCollection.WriteRtf never skips a paragraph
            // through IsEmpty.
            return false;
        }
    }
    public override RtfNode Clone()
    {
        // The copy gets a new, empty ContentCollection of its own, so it shares no content with
        // the original and starts with none.
        RtfNode copy = base.Clone();
        ((Paragraph2)copy).content = new ContentCollection(copy);
        return copy;
    }
    internal override void Reset()
    {
        base.Reset();
        this.content.Clear();
        // tabStops can be null after the TabStops setter, hence the null-conditional call.
        this.tabStops?.Clear();
        this.Initialize();
    }
    internal override void RegisterColors(DocumentContext context)
    {
        this.content.RegisterColors(context);
        base.RegisterColors(context);
        // A named style not yet in the document's styles has its colours registered and is added,
        // so later paragraphs with the same style skip this step.
        if (this.du != null && !string.IsNullOrEmpty(this.du.Name) && !context.Content.Styles.Contains(this.du))
        {
            this.du.RegisterColors(context);
            context.Content.Styles.Add(this.du);
        }
        if (this.font != null)
        {
            context.SetFont(this.font, true);
        }
    }
    /// <summary>
    /// Keeps the last RunFont seen and returns Font as soon as a run's non-null font is a different
    /// Font object from the one kept. A null RunFont resets the kept value, so [A, null, B] gives B
    /// while [A, B] gives Font. A null result also falls back to Font.
    /// </summary>
    internal System.Drawing.Font GetFont()
    {
        System.Drawing.Font result = null;
        foreach (var item in this.content)
        {
            TextRun run = ((RtfNode)(object)item) as TextRun;
            if (run != null)
            {
                if (result != null && run.RunFont != null && result != run.RunFont)
                {
                    return this.Font;
                }
                result = run.RunFont;
            }
        }
        return result ?? this.Font;
    }
    /// <summary>
    /// Takes the runs' ForeColor only while they agree. Starting from the paragraph colour, a run
    /// may replace it only while the current value is black. With a black paragraph, runs [red,
    /// red] give red, while [red, blue] give the paragraph colour.
    /// </summary>
    internal System.Drawing.Color GetShading()
    {
        System.Drawing.Color result = this.ForeColor;
        foreach (var item in this.content)
        {
            TextRun run = ((RtfNode)(object)item) as TextRun;
            if (run != null)
            {
                if (!ThemeColor.IsBlack(result) && result != run.ForeColor)
                {
                    return this.ForeColor;
                }
                result = run.ForeColor;
            }
        }
        return result;
    }
    /// <summary>
    /// Same agreement rule for HighlightColor, starting from transparent white. Runs [yellow,
    /// yellow] give yellow, while [yellow, green] give transparent white.
    /// </summary>
    internal System.Drawing.Color GetHighlight()
    {
        System.Drawing.Color result = System.Drawing.Color.FromArgb(0, 255, 255, 255);
        foreach (var item in this.content)
        {
            TextRun run = ((RtfNode)(object)item) as TextRun;
            if (run != null)
            {
                if (!ThemeColor.IsTransparent(result) && result != run.HighlightColor)
                {
                    return System.Drawing.Color.FromArgb(0, 255, 255, 255);
                }
                result = run.HighlightColor;
            }
        }
        return result;
    }
}
