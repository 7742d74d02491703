/*
 * Reads and writes a document's RTF style sheet and its tables, and defines a family of two-point
 * shapes. StyleSheet holds Style2 objects and gives each one an id as it is added. When it reads
 * RTF it picks the style class from the first control word of each group, and it writes either an
 * RTF stylesheet group or a WordprocessingML styles element. Table2 holds rows; after reading RTF
 * it runs NormalizeColumns so every row covers the same column boundaries and merged cells carry
 * spans. Nested tables are read row by row through ReadRow and written through WriteNested, and
 * RegisterColors adds a named table style to the document's StyleSheet. The twenty-six
 * TwoPointShape classes differ only in the ShapeKind member they return.
 */
using System;
using System.Linq;
using System.Xml;
using System.Collections.Generic;
using System.Drawing;
using System.IO;


/// <summary>
/// Ordered collection of Style2 objects. ValidateItem numbers any style that has no id yet, so the
/// ids depend on the order in which styles are added.
/// </summary>
internal class StyleSheet : RtfObjectCollection {
    /// <summary>
    /// Next id for a ParagraphStyle without an id; these ids start at 0 and go up by one per such
    /// style.
    /// </summary>
    private int nextParagraphStyleId;
    /// <summary>
    /// Next id for every other style kind without an id; these ids start at 10, so they stay apart
    /// from low paragraph ids.
    /// </summary>
    private int nextStyleId;

    internal StyleSheet(WordDocument document) : base(document) {
        this.Initialize();
    }

    private void Initialize() {
        // Reset also uses these starting values, so a cleared and refilled sheet numbers its
        // styles from the start again.
        nextStyleId = 10;
        nextParagraphStyleId = 0;
    }

    /// <summary>
    /// Compares names without regard to case. An exact match wins at once; otherwise the result is
    /// the first style whose name has the same last four characters, or null. For example, "Heading
    /// 1" falls back to a style named "My Heading 1" because both end in "ng 1".
    /// </summary>
    public Style2 this[string name] {
        get {
            var lowerName = name.ToLower();
            Style2 candidate = null;
            foreach(Style2 style in this) {
                var styleName = style.Name.ToLower();
                if (lowerName.Equals(styleName))
                    return style;
                // The first test adds nothing to the second, which requires both names to have at
                // least four characters; shorter names can only match exactly. Only the first such
                // style is kept as the fallback.
                if (candidate == null && (lowerName.Length >= 4 || styleName.Length >= 4) && (lowerName.Length >= 4 && styleName.Length >= 4 && lowerName.Substring(lowerName.Length - 4).Equals(styleName.Substring(styleName.Length - 4))))
                    candidate = style;
            }
            // Reached only when no name matched exactly.
            return candidate;
        }
    }

    /// <summary>
    /// Counts only paragraph styles numbered by ValidateItem; paragraph styles added with an id of
    /// their own are not counted.
    /// </summary>
    internal int ParagraphStyleCount {
        get { return this.nextParagraphStyleId; }
    }

    /// <summary>
    /// Tells which id the next non-paragraph style without an id will get.
    /// </summary>
    internal int NextStyleId {
        get { return this.nextStyleId; }
    }

    /// <summary>
    /// Matches kind without regard to case. With id below zero it returns the first style of that
    /// kind. With an id it returns the style of that kind with that id, or else the first style of
    /// that kind, or null if the kind is absent. For example, with table styles 10 and 12,
    /// FindStyle("table", 12) returns 12 and FindStyle("table", 99) returns 10.
    /// </summary>
    internal Style2 FindStyle(string kind, int id = -1) {
        Style2 found = null;
        foreach(Style2 style in this) {
            if (kind.ToLower().Equals(style.StyleKind.ToLower())) {
                if (found == null)
                    found = style;
                if (id < 0 || id == style.Id)
                    return style;
            }
        }
        return found;
    }

    /// <summary>
    /// Consumes tokens until the group that was open on entry closes. Each nested group becomes one
    /// style object, chosen by the control word it starts with.
    /// </summary>
    internal override void ReadRtf(RtfReader reader) {
        int startDepth = reader.Depth;
        // The control word "\s" is carrying style number (IS) value.
        // The control word "\cs" is carrying character style number (ISCS) value.
        while (reader.Read(true, false)) {
            switch (reader.CurrentKind) {
                case (TokenKind.Group):
                case (TokenKind.IgnorableGroup): {
                        RtfGroup group = (RtfGroup)(reader.Current);
                        // A closing group below the starting depth ends the stylesheet, so the
                        // caller resumes after it.
                        if (startDepth > reader.Depth && group.IsClosing)
                            return;
                        // Reads one token ahead and puts it back, so the style object's own
                        // ReadRtf starts at the beginning of its group.
                        if (!reader.Read())
                            continue;
                        reader.Unread();
                        switch (reader.CurrentText) {
                            case "s":
                                var paragraphStyle = new ParagraphStyle((RtfNode)(this));
                                paragraphStyle.ReadRtf(reader);
                                Add(paragraphStyle);
                                continue;
                            case "cs":
                                var characterStyle = new CharacterStyle((RtfNode)(this));
                                characterStyle.ReadRtf(reader);
                                Add(characterStyle);
                                continue;
                            case "ts":
                                var tableStyle = new TableStyle((RtfNode)(this));
                                tableStyle.ReadRtf(reader);
                                Add(tableStyle);
                                continue;
                            case "ls":
                                var listStyle = new ListStyle((RtfNode)(this));
                                listStyle.ReadRtf(reader);
                                Add(listStyle);
                                continue;
                            default:
                                // A group with no style-kind control word is read as a
                                // ParagraphStyle only while the sheet is still empty; later such
                                // groups are not turned into styles, and the loop goes on with
                                // their tokens.
                                if (Count != 0)
                                    continue;
                                var defaultStyle = new ParagraphStyle((RtfNode)(this));
                                defaultStyle.ReadRtf(reader);
                                Add(defaultStyle);
                                continue;
                        }
                    }
                // Plain text and line breaks between style groups carry nothing and are dropped.
                case (TokenKind.LineBreak):
                case (TokenKind.Text):
                    continue;
            }
            // Any other token, such as a control word at stylesheet level, is passed to
            // SkipUnknown.
            WordDocument.SkipUnknown(reader);
        }
    }

    /// <summary>
    /// Writes styles in collection order inside one stylesheet group; each style writes its own
    /// group.
    /// </summary>
    internal override void WriteRtf(RtfWriter writer) {
        writer.WriteGroupStart();
        writer.WriteControlWord("stylesheet");
        foreach(Style2 style in this)
            style.WriteRtf(writer);
        writer.WriteGroupEnd();
    }

    internal override void ReadXml(XmlReader reader) {
    }

    /// <summary>
    /// The styles element and its version child are written before any style, so each style's XML
    /// lands inside them.
    /// </summary>
    internal override void WriteXml(XmlWriter writer) {
        string w = "http://schemas.microsoft.com/office/word/2003/wordml";
        writer.WriteStartElement("w", "styles", w);
        // Write version of the format
        writer.WriteStartElement("w", "versionOfBuiltInStylenames", w);
        writer.WriteAttributeString("w", "val", w, "4");
        writer.WriteEndElement();

        foreach(Style2 style in this)
            style.WriteXml(writer);
        writer.WriteEndElement();
    }

    internal override void ReadText(TextReader reader) {
    }

    internal override void WriteText(TextWriter writer) {
    }

    /// <summary>
    /// Hides the base indexer so that callers get Style2 objects without a cast.
    /// </summary>
    public new Style2 this[int index] {
        get { return ((Style2)(base[index])); }
        set { base[index] = value; }
    }

    /// <summary>
    /// Does not build a new collection: it empties the owner document's Styles and fills it with
    /// clones of these styles in the same order, then returns that collection. Any owner that is
    /// not a WordDocument raises FormatException.
    /// </summary>
    public override RtfObjectCollection Clone(RtfNode owner) {
        if (!(owner is WordDocument))
            throw new FormatException("The owner is RTF document main section only.");
        var styles = ((WordDocument)(owner)).Styles;
        // Styles the target document had before are dropped here.
        styles.Clear();
        for(int index = 0; index < Count; index++) {
            var style = ((Style2)(this[index].Clone()));
            styles.Add(style);
        }
        return styles;
    }

    /// <summary>
    /// Runs for every item added. It refuses anything that is not a Style2, then numbers styles
    /// whose Id is still negative before the base check runs.
    /// </summary>
    internal override bool ValidateItem(RtfNode item) {
        if (!(item is Style2))
            throw new ArgumentException("Collection for only RTF style objects.");
        // Ids that are already zero or above are kept as given, even when they repeat an id
        // already in the sheet.
        if (((Style2)(item)).Id < 0) {
            if (item is ParagraphStyle) {
                ((Style2)(item)).Id = nextParagraphStyleId;
                nextParagraphStyleId++;
            }
            else {
                ((Style2)(item)).Id = nextStyleId;
                nextStyleId++;
            }
        }
        return base.ValidateItem(item);
    }

    /// <summary>
    /// Base state is cleared first, then the id counters go back to 0 and 10.
    /// </summary>
    internal override void Reset() {
        base.Reset();
        Initialize();
    }
}

/// <summary>
/// Base of all style kinds. Id is -1 until a StyleSheet numbers it, and StyleKind is the text
/// FindStyle matches.
/// </summary>
internal abstract class Style2 : RtfNode {
    private System.Globalization.CultureInfo culture;
    private Style2 parentStyle;
    private string displayName;
    private string name;
    private int auxiliaryA;
    private int auxiliaryB;
    private int id;

    internal Style2() {
        Initialize();
    }

    internal Style2(RtfNode owner) : base(owner) {
        Initialize();
    }

    private void Initialize() {
        culture = System.Globalization.CultureInfo.CurrentUICulture;
        // -1 tells StyleSheet.ValidateItem that the style still needs an id.
        id = -1;
    }

    // The style definition name
    public string Name {
        // Null reads as an empty string, so the stylesheet's name lookups can call ToLower without
        // a null check.
        get { return (name == null) ? string.Empty : name; }
        set { name = value; }
    }

    // The style display name
    public string DisplayName {
        // Falls back to Name when no display name was set.
        get { return (displayName == null) ? this.Name : displayName; }
        set { displayName = value; }
    }

    // The style reference name
    public string ReferenceName {
        // Uses the same backing field as Name, so setting either one changes both.
        get { return (name == null) ? "" : name; }
        set { name = value; }
    }

    // Style language
    public System.Globalization.CultureInfo Culture {
        // Starts as the current UI culture; setting it to null makes it follow the owning
        // document's Culture.
        get { return (culture == null) ? this.Document.Culture : culture; }
        set { culture = value; }
    }

    // An id
    internal int Id {
        get { return id; }
        set { id = value; }
    }

    /// <summary>
    /// Stored in a general-purpose integer field that has no further meaning in this class.
    /// </summary>
    internal int UiPriority {
        get { return auxiliaryA; }
        set { auxiliaryA = value; }
    }

    internal int NextStyleId {
        // Also a plain stored integer, and not tied to StyleSheet.NextStyleId.
        get { return auxiliaryB; }
        set { auxiliaryB = value; }
    }

    // Parent STYLE
    internal Style2 ParentStyle {
        get { return parentStyle; }
        set { parentStyle = value; }
    }

    /// <summary>
    /// After the base reset the id goes back to -1, so adding the style to a sheet again gives it a
    /// new id.
    /// </summary>
    internal override void Reset() {
        base.Reset();
        Initialize();
    }
    internal abstract string StyleKind {
        get;
    }
}

/// <summary>
/// Frame with a ContentAlignment value. Initialize is empty, so Reset changes Alignment only if the
/// base Reset does.
/// </summary>
internal abstract class AlignedItem : BorderedFrame {
    private System.Drawing.ContentAlignment alignment;
    internal AlignedItem(RtfNode owner) : base(owner) {
        Initialize();
    }

    internal AlignedItem() {
        Initialize();
    }

    private void Initialize() {
    }

    public System.Drawing.ContentAlignment Alignment {
        get { return alignment; }
        set { alignment = value; }
    }

    internal override void Reset() {
        base.Reset();
        Initialize();
    }
}

/// <summary>
///  Table object.
///</summary>
internal class Table2 : BorderedFrame, GroupNode, IRtfWritable {
    /// <summary>
    /// Rows of the table; the indexer, IsEmpty, NormalizeColumns and both write paths read it.
    /// </summary>
    private TableRowCollection rows;
    private System.Drawing.ContentAlignment alignment;
    private bool isHeaderRepeated;
    private bool isHeaderRow;
    /// <summary>
    /// -1 while no header row index is set; Initialize sets it back to -1.
    /// </summary>
    private int headerIndex;
    private int columnCount;
    private float firstMeasure;
    private float secondMeasure;
    /// <summary>
    /// Starts empty and is never filled by this class.
    /// </summary>
    private List<float> columnValues;
    private TableStyle tableStyle;

    // Whether merging cells moves the merged cells' paragraphs into the first cell.
    internal bool MergesContent { get; set; } = true;

    /// <summary>
    /// Builds rowCount rows with cellCount cells each and takes cellCount as the column count.
    /// Initialize runs before rows exists, which is fine because Initialize does not touch it.
    /// </summary>
    public Table2(int rowCount, int cellCount) {
        Initialize();
        rows = new TableRowCollection(this);
        for(int iter = 0; iter < rowCount; iter++)
            rows.Add(new RtfRow(this.Rows, cellCount));
        columnCount = cellCount;
    }

    /// <summary>
    /// Used when parsing; ColumnCount stays zero until NormalizeColumns runs.
    /// </summary>
    internal Table2(RtfNode owner) : base(owner) {
        this.rows = new TableRowCollection(this);
        Initialize();
    }

    /// <summary>
    /// Resets column values and header settings; IsHeaderRow, ColumnCount, width and indent are
    /// left as they are.
    /// </summary>
    private void Initialize() {
        columnValues = new List<float>();
        isHeaderRepeated = false;
        headerIndex = -1;
    }

    public bool IsHeaderRepeated {
        get {
            return isHeaderRepeated;
        }
        set {
            isHeaderRepeated = value;
        }
    }

    public bool IsHeaderRow {
        get {
            return isHeaderRow;
        }
        set {
            isHeaderRow = value;
        }
    }

    public int HeaderIndex {
        get {
            return headerIndex;
        }
        set {
            headerIndex = value;
        }
    }

    // How many columns, maximum
    public int ColumnCount {
        get {
            return columnCount;
        }

        internal set {
            columnCount = value;
        }
    }

    // Get table rows
    public TableRowCollection Rows {
        get { return this.rows; }
    }

    //  Cell by row and column index
    public RtfCell this[int row, int col] {
        // Only the upper bounds are checked, so an index past the end returns null while a
        // negative index goes to the collections unchanged.
        get { return ((row < this.rows.Count && col < this.rows[row].Cells.Count) ? rows[row].Cells[col] : null); }
    }

    public TableStyle Style {
        get {
            return tableStyle;
        }

        set {
            tableStyle = value;
        }
    }

    public System.Drawing.ContentAlignment Alignment {
        get { return this.alignment; }
        set { this.alignment = value; }
    }

    internal float PreferredWidth {
        get { return secondMeasure; }
        set { secondMeasure = value; }
    }

    internal List<float> ColumnValues {
        get { return this.columnValues; }
    }

    internal float Indent {
        get { return this.firstMeasure; }
        set { this.firstMeasure = value; }
    }

    // The nesting level of the current table.
    internal int NestingLevel {
        get {
            // A top-level table gives 1; a table inside a cell of a top-level table gives 2.
            return (1 + this.CountAncestors(typeof(Table2)));
        }
    }

    // Read the table from RTF document
    internal override void ReadRtf(RtfReader reader) {
        // Normalization runs right after the rows are read, so every later step sees rows with
        // matching column boundaries.
        rows.ReadRtf(reader);
        // The table may has wrong attributes. We have to correct the table like Word 9.0 does.
        NormalizeColumns();
    }

    // Write the table to RTF document
    internal override void WriteRtf(RtfWriter writer) {
        writer.WriteGroupStart();
        // A table inside a cell is written in nested form; otherwise the rows write themselves.
        if(((RtfNode)(this)).ContainingCell != null)
            this.WriteNested(writer);
        else
            rows.WriteRtf(writer);
        writer.WriteGroupEnd();
    }

    internal override void ReadXml(XmlReader reader) {
    }

    internal override void WriteXml(XmlWriter writer) {
    }

    internal override void ReadText(TextReader reader) {
    }

    internal override void WriteText(TextWriter writer) {
        // Only the row text is written, with no table framing.
        rows.WriteText(writer);
    }

    public override bool IsEmpty {
        get { return (this.rows == null || this.rows.Count == 0); }
    }

    internal override void Reset() {
        base.Reset();
        // Rows are cleared before Initialize, so a reset table is empty (IsEmpty is true).
        this.rows.Clear();
        Initialize();
    }

    internal override void RegisterColors(DocumentContext context) {
        // A named table style that is not yet in the document's stylesheet registers its colors
        // and is added there, where it gets an id if it has none. Rows and the base class register
        // their colors after it.
        if(this.tableStyle != null && !string.IsNullOrEmpty(this.tableStyle.Name) && !context.Content.Styles.Contains(this.tableStyle)) {
            this.tableStyle.RegisterColors(context);
            context.Content.Styles.Add(this.tableStyle);
        }
        rows.RegisterColors(context);
        base.RegisterColors(context);
    }

    /// <summary>
    /// Makes every row cover the same column boundaries and turns merge markers into spans.
    /// Boundaries closer than the tolerance count as one. Nothing happens for a table with no rows.
    /// </summary>
    internal void NormalizeColumns() {
        // Rows may differ the quantity of columns (cells). We have to edit a table like
        // Word 9.0 does. The solution is very simple. We retrieve the maximum column quantity by rows.
        // Then collect the columns x position. They are our colums boundaries.
        // Finally we have to correct each row to have the columns boundaries.

        // The minimum distance between columns
        List<float> colsXPos = new List<float>();
        // Two boundaries closer than this are treated as the same column edge.
        float minDistBWCols = 0.25f;

        int rowQty = this.rows.Count;
        int maxColQty = 0;

        // Collect the columns positions. These are our columns boudaries.
        for(int rowIndx = 0; rowIndx < rowQty; rowIndx++) {
            int cellQty = this.rows[rowIndx].Cells.Count;
            maxColQty = Math.Max(maxColQty, cellQty);
            for(int cellIndx = 0; cellIndx < cellQty; cellIndx++) {
                RtfCell m = this.rows[rowIndx].Cells[cellIndx];
                // Horizontally merged cells are left out here, so their edges do not add
                // boundaries.
                if(m.RawMergeKind == CellMergeType.HorizontallyMerged)
                    continue;
                bool found = false;
                foreach(float x in colsXPos) {
                    // Each boundary is kept only once; a value within the tolerance of one already
                    // kept is dropped.
                    if(Math.Abs(x - m.CellX) < minDistBWCols) {
                        found = true;
                        break;
                    }
                }
                if(!found)
                    colsXPos.Add(m.CellX);
            }
        }
        // Takes the larger of the widest row's cell count and the number of distinct boundaries.
        ColumnCount = maxColQty = Math.Max(maxColQty, colsXPos.Count); // Assign table columns count

        // Repeats the last boundary until there is one per column; cells placed on these repeated
        // boundaries get zero width.
        while(colsXPos.Count < maxColQty)
            colsXPos.Add(colsXPos[(colsXPos.Count - 1)]);

        for(int rowIndx = 0; rowIndx < rowQty; rowIndx++) {
            // Correct the row collumns quantity
            var r = rows[rowIndx];
            // Short rows get new cells on the shared boundaries, each as wide as the gap to the
            // previous boundary. With boundaries 1440, 2880 and 4320, a row with one cell gains
            // cells at 2880 and 4320, each 1440 wide.
            for(int colIndx = rows[rowIndx].Cells.Count; colIndx < maxColQty; colIndx++) {
                var c = new RtfCell(r.Cells);
                c.CellX = colsXPos[colIndx];
                c.StoredWidth = c.CellX - colsXPos[colIndx - 1];
                r.Cells.Add(c);
            }

            //<  recognize contructed columns from verticaly merged cells >//
            for(int colIndx = 0; colIndx < maxColQty; colIndx++) {
                var c = r.Cells[colIndx];
                CellMergeType mergeKind = c.RawMergeKind;
                // A main merged cell may reach past several boundaries. j2 walks forward to the
                // boundary that matches the cell's own right edge.
                if(c.IsMainMerged) {
                    int j2 = colIndx;
                    while(j2 < colsXPos.Count && Math.Abs(colsXPos[j2] - c.CellX) >= minDistBWCols) {
                        // Checks that the walk does not run past the last column.
                        DocumentContext.ThrowIfNotRtf(j2 < maxColQty);
                        j2++;
                    }
                    // Create the new cells which construct the width of the current collomn.
                    for(int j3 = colIndx; j3 < j2; j3++)
                        r.Cells.InsertItem((colIndx + 1), new RtfCell(r.Cells));
                    // With boundaries 1440, 2880 and 4320 and a cell at column 0 whose edge is
                    // 4320, j2 stops at 2 and w is 3.
                    int w = (j2 - colIndx + 1); // Constructed collumns
                    c.SpanCells(1, w); // Width not equal 0, assume 1.

                    // Reculculate constructed collumns width
                    if(w > 1) {
                        float cellSpace = r.SpacingLeft + r.SpacingRight;
                        // The stored width minus the spacing between the w cells is shared
                        // equally. A 4320-wide cell with spacing 108 over three columns gives
                        // (4320 - 216) / 3 = 1368 for each.
                        float width = (c.StoredWidth - (cellSpace * (w - 1))) / w;
                        for(int j = 0; j < w; j++)
                            r.Cells[colIndx + j].StoredWidth = width;
                    }
                }
                // A vertical merge continuation looks upward for the main merged cell in the same
                // column, and that cell's row span is set to cover the rows down to this one.
                if(mergeKind == CellMergeType.VerticallyMerged) {
                    int k2 = 1;
                    while(!this.rows[(rowIndx - k2)].Cells[colIndx].IsMainMerged) {
                        // Checks that the search does not pass the top row.
                        DocumentContext.ThrowIfNotRtf(k2 < rowIndx);
                        k2++;
                    }
                    RtfCell u = this.rows[(rowIndx - k2)].Cells[colIndx];
                    // Checks that the continuation cell spans the same number of columns as the
                    // main cell.
                    DocumentContext.ThrowIfNotRtf(c.ColSpan == u.ColSpan);
                    // Each later continuation row sets the span again, so the last one wins. With
                    // the main cell in row 0 and continuations in rows 1 and 2, the span becomes 2
                    // and then 3.
                    u.SpanCells((k2 + 1), u.ColSpan);
                }
            }

            // Recognize the leftmost cell in the table
            int num3 = 0;
            // num3 is the largest number of other cells in the row whose width is within the
            // tolerance of some cell's width, which is the size of the most common width group
            // minus one.
            for(int colIndx = 0; colIndx < maxColQty; colIndx++) {
                // Recognize the leftmost cell in the row
                // The leftmost cell width should be different of other cells width
                float w = r.Cells[colIndx].StoredWidth;
                int k2 = 0;
                for(int cellIndx = 0; cellIndx < maxColQty; cellIndx++) {
                    if(cellIndx != colIndx && Math.Abs(w - r.Cells[cellIndx].StoredWidth) < minDistBWCols)
                        k2++;
                }
                num3 = Math.Max(k2, num3);
            }
            // A cell whose width differs from the common width gets that width set explicitly.
            // With widths 2000, 1440, 1440 and 1440 and no width set, num3 is 2. The first cell
            // counts no similar cells, so its Width becomes 2000; each 1440 cell counts two, which
            // is not below 2, so those cells stay unset.
            for(int colIndx = 0; colIndx < maxColQty; colIndx++) {
                // Recognize the leftmost cell in the row
                // The leftmost cell width should be different of other cells width
                var c = r.Cells[colIndx];
                float w = c.StoredWidth;
                int k2 = 0;
                int l2 = 0;
                for(int cellIndx = 0; cellIndx < maxColQty; cellIndx++) {
                    if(cellIndx == colIndx)
                        continue;
                    if(r.Cells[cellIndx].IsWidthSet)
                        l2++;
                    else if(Math.Abs(w - r.Cells[cellIndx].StoredWidth) < minDistBWCols)
                        k2++;
                }
                // The cell is skipped when more than half the columns share its width or when
                // every other cell already has its width set.
                if(k2 <= maxColQty / 2 && l2 != maxColQty - 1) {
                    if(k2 == 0 || k2 < num3)
                        c.Width = w;
                }
            }
        }
    }

    // Recursive creation of tables, read block inside table row settings
    internal void ReadRow(RtfReader reader) {
        // Reads one nested table row per pass, then keeps going while the next token opens a group
        // or is trowd or nestrow; any other token is put back for the caller.
        int startDepth = reader.Depth;
        do {
            RtfRow row = new RtfRow(this.rows);
            bool flag = true;
            // Depth at which a nonesttables group began; tokens at or below it are skipped until a
            // cell starts.
            int skipDepth = int.MaxValue;
            while(flag) {
                // nestrow markers, ignorable groups and tokens inside a nonesttables group carry
                // no cell content and are passed over. The method returns if the input ends.
                if(reader.CurrentText == "nestrow" || reader.Depth >= skipDepth || reader.IsIgnorable) {
                    if(reader.Read())
                        continue;
                    return;
                }
                // Plain-reader fallback content is skipped by remembering the depth at which it
                // starts.
                if(reader.CurrentText == "nonesttables") {
                    skipDepth = reader.Depth;
                    if(reader.Read())
                        continue;
                    return;
                }
                // Saved so that a plain cell ending can rewind the reader to before this cell's
                // content.
                int position = reader.Position;
                skipDepth = int.MaxValue;
                RtfCell cell = new RtfCell(row.Cells);
                // Reads the content up to a control word that ends it.
                cell.ReadCellContent(reader);
                if(reader.CurrentKind == TokenKind.ControlWord) {
                    string word;
                    switch (word = reader.CurrentText) {
                        // A row end or a new row definition ends this row.
                        case "row":
                        case "trowd":
                            flag = false;
                            continue;
                        // Consecutive nesttableprops and trowd words are consumed, and the token
                        // after them is put back so row.ReadRtf starts on it.
                        case "nesttableprops":
                            while (((reader.CurrentText == "nesttableprops") || (reader.CurrentText == "trowd"))) {
                                reader.Read();
                            }
                            reader.Unread();
                            flag = false;
                            break;
                        // Only a nestcell ending adds the cell to the row.
                        case "nestcell":
                            row.Cells.Add(cell);
                            reader.Read();
                            continue;
                        case "cell":
                            // A plain cell ending belongs to the enclosing table, so the reader
                            // goes back to where this cell began and the caller reads it again.
                            reader.Seek(position);
                            return;
                        default:
                            // Unknown control words are passed over while inside the row's depth;
                            // leaving that depth ends reading.
                            if(reader.Depth >= startDepth)
                                continue;
                            return;
                    }
                }
            }
            // The count is taken before the row properties are read, and a row whose CellsRead is
            // zero is dropped.
            int count = row.CellsRead;
            row.ReadRtf(reader);
            if(count > 0)
                this.rows.Add(row);

            // Stops when the reader is deeper than where the row began.
            if(startDepth < reader.Depth) return;
            if(!reader.Read()) return;
        } while(reader.IsGroupStart || reader.IsIgnorableGroupStart || reader.CurrentText == "trowd" || (reader.CurrentText == "nestrow"));
        // The token that did not start another row is returned to the caller.
        reader.Unread();
    }

    // Write table rows and define table cell boundaries
    private void WriteNested(RtfWriter writer) {
        // Nested form: each row's cell endings come first, then its properties in an ignorable
        // nesttableprops group, then a nonesttables group holding a par.
        for(int rowIndx = 0; rowIndx < this.rows.Count; rowIndx++) {
            RtfRow row = rows[rowIndx];
            int cellIndx = 0;
            while(cellIndx < row.Cells.Count) {
                RtfCell cell = row.Cells[cellIndx];
                cell.WriteCellEnd(writer);
                // For a cell that is not a main merged cell, the step size comes from its Merged
                // cell's ColSpan.
                if(!cell.IsMainMerged)
                    cell = cell.Merged;
                // Advances by at least one column. With cells A spanning 2, B merged into A, then
                // C, endings are written for A and C.
                cellIndx += Math.Max(cell.ColSpan, 1);
            }

            // Row properties are written after the cell endings, inside an ignorable group.
            writer.WriteIgnorableGroupStart();
            writer.WriteControlWord("nesttableprops");
            row.WriteRtf(writer);
            writer.WriteGroupEnd();
            // The par sits in a nonesttables group, so only readers without nested table support
            // see it.
            writer.WriteGroupStart();
            writer.WriteControlWord("nonesttables");
            writer.WriteControlWord("par");
            writer.WriteGroupEnd();
        }
        ParagraphCollection paragraphs = ((RtfNode)(this)).Parent as ParagraphCollection;
        // After the last table in a paragraph collection, paragraph settings are restored so the
        // enclosing cell's following text stays in the table.
        if(paragraphs != null && paragraphs.GetNextSibling(this) == null) {
            writer.WriteControlWord("pard");
            writer.WriteControlWord("intbl");
            // itap carries the cell depth only when it is above 1; for a table two cells deep it
            // writes itap 2.
            int cellDepth = ((RtfNode)(this)).Parent.CountAncestors(typeof(RtfCell));
            if(cellDepth > 1)
                writer.WriteNumberedControlWord("itap", cellDepth);
            writer.WriteDelimiter();
        }
    }
}

/// <summary>
/// Two-point shape with start and end points that reports ShapeKind.gi and category Default2.
/// </summary>
internal class TwoPointShape01 : RtfShape {
    /// <summary>
    /// With no arguments, the start is (0, 0), the end is (-1, -1) and no canvas is given.
    /// </summary>
    public TwoPointShape01() : this((Canvas2)null, 0, 0, -1, -1) { }

    /// <summary>
    /// Copies the X and Y of both points and passes a null canvas.
    /// </summary>
    public TwoPointShape01(Point start, Point end) : this((Canvas2)null, start.X, start.Y, end.X, end.Y) { }

    public TwoPointShape01(int startX, int startY, int endX, int endY) : this((Canvas2)null, startX, startY, endX, endY) { }

    /// <summary>
    /// Every other constructor leads here, so all of them set StartPoint and EndPoint in the same
    /// way.
    /// </summary>
    public TwoPointShape01(Canvas2 canvas, int startX, int startY, int endX, int endY) : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    /// <summary>
    /// This value is the only member that sets TwoPointShape01 apart from the other two-point
    /// shapes here.
    /// </summary>
    internal override ShapeKind Kind {
        get { return ShapeKind.gi; }
    }

    /// <summary>
    /// All twenty-six two-point shapes report the same category.
    /// </summary>
    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gj.
/// </summary>
internal class TwoPointShape02 : RtfShape {
    public TwoPointShape02()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape02(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape02(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape02(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gj; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gk.
/// </summary>
internal class TwoPointShape03 : RtfShape {
    public TwoPointShape03() : this((Canvas2)null, 0, 0, -1, -1) { }

    public TwoPointShape03(Point start, Point end) : this((Canvas2)null, start.X, start.Y, end.X, end.Y) { }

    public TwoPointShape03(int startX, int startY, int endX, int endY) : this((Canvas2)null, startX, startY, endX, endY) { }

    public TwoPointShape03(Canvas2 canvas, int startX, int startY, int endX, int endY) : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gk; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gl.
/// </summary>
internal class TwoPointShape04 : RtfShape {
    public TwoPointShape04() : this((Canvas2)null, 0, 0, -1, -1) { }

    public TwoPointShape04(Point start, Point end) : this((Canvas2)null, start.X, start.Y, end.X, end.Y) { }

    public TwoPointShape04(int startX, int startY, int endX, int endY) : this((Canvas2)null, startX, startY, endX, endY) { }

    public TwoPointShape04(Canvas2 canvas, int startX, int startY, int endX, int endY) : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gl; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gm.
/// </summary>
internal class TwoPointShape05 : RtfShape {
    public TwoPointShape05() : this((Canvas2)null, 0, 0, -1, -1) { }

    public TwoPointShape05(Point start, Point end) : this((Canvas2)null, start.X, start.Y, end.X, end.Y) { }

    public TwoPointShape05(int startX, int startY, int endX, int endY) : this((Canvas2)null, startX, startY, endX, endY) { }

    public TwoPointShape05(Canvas2 canvas, int startX, int startY, int endX, int endY) : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gm; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gn.
/// </summary>
internal class TwoPointShape06 : RtfShape {
    public TwoPointShape06()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape06(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape06(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape06(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gn; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.go.
/// </summary>
internal class TwoPointShape07 : RtfShape {
    public TwoPointShape07()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape07(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape07(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape07(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.go; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gp.
/// </summary>
internal class TwoPointShape08 : RtfShape {
    public TwoPointShape08()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape08(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape08(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape08(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gp; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gq.
/// </summary>
internal class TwoPointShape09 : RtfShape {
    public TwoPointShape09()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape09(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape09(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape09(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gq; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gr.
/// </summary>
internal class TwoPointShape10 : RtfShape {
    public TwoPointShape10()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape10(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape10(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape10(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gr; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gs.
/// </summary>
internal class TwoPointShape11 : RtfShape {
    public TwoPointShape11()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape11(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape11(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape11(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gs; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.gt.
/// </summary>
internal class TwoPointShape12 : RtfShape {
    public TwoPointShape12()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape12(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape12(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape12(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.gt; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.bo.
/// </summary>
internal class TwoPointShape13 : RtfShape {
    public TwoPointShape13()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape13(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape13(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape13(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.bo; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.bp.
/// </summary>
internal class TwoPointShape14 : RtfShape {
    public TwoPointShape14()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape14(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape14(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape14(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.bp; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.bq.
/// </summary>
internal class TwoPointShape15 : RtfShape {
    public TwoPointShape15()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape15(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape15(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape15(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.bq; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.br.
/// </summary>
internal class TwoPointShape16 : RtfShape {
    public TwoPointShape16()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape16(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape16(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape16(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.br; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.bs.
/// </summary>
internal class TwoPointShape17 : RtfShape {
    public TwoPointShape17()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape17(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape17(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape17(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.bs; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.by.
/// </summary>
internal class TwoPointShape18 : RtfShape {
    public TwoPointShape18()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape18(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape18(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape18(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.by; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.cl.
/// </summary>
internal class TwoPointShape19 : RtfShape {
    public TwoPointShape19()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape19(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape19(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape19(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.cl; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.cm.
/// </summary>
internal class TwoPointShape20 : RtfShape {
    public TwoPointShape20()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape20(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape20(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape20(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.cm; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.cn.
/// </summary>
internal class TwoPointShape21 : RtfShape {
    public TwoPointShape21()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape21(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape21(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape21(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.cn; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.cp.
/// </summary>
internal class TwoPointShape22 : RtfShape {
    public TwoPointShape22()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape22(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape22(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape22(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.cp; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.cq.
/// </summary>
internal class TwoPointShape23 : RtfShape {
    public TwoPointShape23()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape23(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape23(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape23(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.cq; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.cv.
/// </summary>
internal class TwoPointShape24 : RtfShape {
    public TwoPointShape24()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape24(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape24(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape24(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.cv; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.cw.
/// </summary>
internal class TwoPointShape25 : RtfShape {
    public TwoPointShape25()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape25(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape25(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    public TwoPointShape25(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.cw; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}

/// <summary>
/// Same constructors and category as TwoPointShape01; reports ShapeKind.cx.
/// </summary>
internal class TwoPointShape26 : RtfShape {
    public TwoPointShape26()
        : this((Canvas2)null, 0, 0, -1, -1) {
    }

    public TwoPointShape26(Point start, Point end)
        : this((Canvas2)null, start.X, start.Y, end.X, end.Y) {
    }

    public TwoPointShape26(int startX, int startY, int endX, int endY)
        : this((Canvas2)null, startX, startY, endX, endY) {
    }

    /// <summary>
    /// With a canvas, this constructor passes it to RtfShape; the shorter ones pass null.
    /// </summary>
    public TwoPointShape26(Canvas2 canvas, int startX, int startY, int endX, int endY)
        : base(canvas) {
        this.StartPoint = new Point(startX, startY);
        this.EndPoint = new Point(endX, endY);
    }

    internal override ShapeKind Kind {
        get { return ShapeKind.cx; }
    }

    internal override ElementCategory Category {
        get { return ElementCategory.Default2; }
    }
}
