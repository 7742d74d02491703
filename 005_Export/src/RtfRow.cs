/*
 * Models one RTF table row. It parses row-level control words into padding, spacing, height, width
 * and alignment, and writes them back out with the row's borders and its cells. It also lays out
 * cell widths. ReadRtf drives parsing: it sends property words to a paragraph holder or to
 * ApplyControlWord, and hands cell words to the cell collection. WriteRtf emits the row
 * definition, then the cells, then the cell ends and the closing row word, using the table style
 * for borders, spacing and padding the row lacks. Layout starts from RegisterColors through
 * ApplyAutoWidth, which picks a row width, splits it among cells without a fixed width, and sets
 * each cell's right edge.
 */
using System;
using System.IO;
using System.Xml;
using System.Drawing;

/// <summary>
/// Represents rtf table's row.
/// </summary>
class RtfRow : AlignedItem
{
    #region ** fields

    private RtfRowCollection _cellCollection;
    private float _height;
    private float _left;
    private float _maxWidth;
    private float _paddingLeft, _paddingRight;
    /// <summary>
    /// Space kept beside and between cells, in points. The reader converts each side from twips,
    /// and each side is written only when above zero.
    /// </summary>
    private float _spacingLeft, _spacingTop, _spacingRight, _spacingBottom;
    /// <summary>
    /// Row width as a percentage, 100 by default. MeasureWidth scales the available width by it,
    /// and WriteRtf omits it when it equals 100.
    /// </summary>
    private int _width;
    /// <summary>
    /// Row index taken from the irow word, or -1 when none has been read. IsLastRow treats -1 as
    /// the last row.
    /// </summary>
    private int _itbl = -1;
    /// <summary>
    /// Exposed as CellsRead. ReadRtf only continues past row words, and only hands pard to the cell
    /// collection, while this is zero.
    /// </summary>
    private int _ttp;
    /// <summary>
    /// Set by the lastrow control word and read through IsLastRow.
    /// </summary>
    private bool _lastRow;

    #endregion

    #region ** object model

    /// <summary>
    /// Initializes a new instance of the <see cref="RtfRow"/> class.
    /// </summary>
    internal RtfRow(TableRowCollection parent) : base(parent)
    {
        // The collection is created before InitRow here, while the other constructor calls InitRow
        // first. Both end with the same defaults.
        _cellCollection = new RtfRowCollection(this);
        InitRow();
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="RtfRow"/> class.
    /// </summary>
    /// <param name="cellcount">The cell count.</param>
    internal RtfRow(TableRowCollection parent, int cellcount) : base(parent)
    {
        InitRow();
        _cellCollection = new RtfRowCollection(this);
        // Adds cellcount empty cells, each created with the collection as its parent. A count of
        // zero or less leaves the row without cells.
        for (int i = 0; i < cellcount; i++)
        {
            RtfCell cell = new RtfCell(_cellCollection);    
            _cellCollection.Add(cell);
        }
    }
    // Initialize fields.
    void InitRow()
    {
        // Default left and right padding in points. WriteSpacing always writes these two values,
        // using the style row's padding when both are zero.
        _paddingLeft = 3.875f;
        _paddingRight = 3.875f;
        _width = 100;
        _itbl = -1;
    }
    #endregion


    #region ** properties

    /// <summary>
    /// Position of this row in the owning table's Rows, found by searching that collection on every
    /// call.
    /// </summary>
    public int Index
    {
        get
        {
            return Table.Rows.IndexOf(this);
        }
    }

    /// <summary>
    /// Gets or sets the height of the row, in points.
    /// If value is zero, RTF object assumes row's height is 
    /// size enough to fit content (auto-height).
    /// </summary>
    public float Height
    {
        get
        { 
            return _height; 
        }
        set 
        { 
            _height = value; 
        }
    }

    /// <summary>
    /// Gets or sets the left position, in points, of the row 
    /// from the left edge of the column.
    /// </summary>
    public float Left
    {
        get
        { 
            return _left;
        }
        set 
        {
            _left = value; 
        }
    }

     public float SpacingTop
    {
        get
        { 
            return _spacingTop;
        }
        set 
        {
            _spacingTop = value; 
        }
    }
    public float SpacingLeft
    {
        get
        { 
            return _spacingLeft;
        }
        set 
        {
            _spacingLeft = value; 
        }
    }
    public float SpacingRight
    {
        get
        { 
            return _spacingRight;
        }
        set 
        {
            _spacingRight = value; 
        }
    }
    public float SpacingBottom
    {
        get
        { 
            return _spacingBottom;
        }
        set 
        {
            _spacingBottom = value; 
        }
    }

    public float PaddingLeft
    {
        get { return _paddingLeft; }
        set { _paddingLeft = value; }
    }

    public float PaddingRight
    {
        get { return _paddingRight; }
        set { _paddingRight = value; }
    }
    
    /// <summary>
    /// Gets or sets the width of row as percentage to document's width.
    /// </summary>
    public int WidthPercent
    {
        get { return _width; }
        set { _width = value; }
    }

    /// <summary>
    /// Gets the cells of the row.
    /// </summary>
    public RtfRowCollection Cells
    {
        get { return _cellCollection; }
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal Table2 Table
    {
        // The row's parent is a row collection, and the owner of that collection is cast to
        // Table2. The cast throws if that owner is some other type.
        get { return (Table2)this.Parent.Parent; }
    }

    /// <summary>
    /// Indicates row's index in current parent
    /// </summary>
    internal int IndexInParent
    {
        get { return _itbl; }
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal int CellsRead
    {
        get { return _ttp; }
        set { _ttp = value; }
    }

    /// <summary>
    /// Indicates if current row is the last row of table.
    /// </summary>
    internal bool IsLastRow
    {
        // True both for a row that never received an irow word and for one that received lastrow.
        get { return _itbl == -1 || _lastRow; }
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal float MaxWidth
    {
        get { return _maxWidth; }
        // The setter keeps the larger of the stored and the new value, so the width only grows.
        // For example, setting 200 and then 150 leaves 200.
        set { _maxWidth = Math.Max(_maxWidth, value); }
    }

    /// <summary>
    /// Space that the row keeps beside and between its cells, left and right or top and bottom
    /// together; merged cells take it into their size. Rows hold no top or bottom padding.
    /// </summary>
    internal float HorizontalSpacing
    {
        get { return _spacingLeft + _spacingRight; }
    }

    internal float VerticalSpacing
    {
        get { return _spacingTop + _spacingBottom; }
    }

    internal float HorizontalPadding
    {
        get { return _paddingLeft + _paddingRight; }
    }

    internal float VerticalPadding
    {
        get { return 0f; }
    }

    #endregion

    #region ** data reading
    /// <summary>
    /// Internal use only!
    /// Read properties of the row from rtf stream.
    /// </summary>
    /// <param name="reader">The reader.</param>
    /// <returns>If succeeded</returns>
    internal bool ApplyControlWord(RtfReader reader)
    {
        // Numbered words carry a value, so they are matched here. Plain words are matched in the
        // second branch. Returning false tells ReadRtf the word does not belong to the row.
        RtfNumberedControlWord num = reader.Current as RtfNumberedControlWord;
        if (num != null)
        {
            switch (reader.CurrentText)
            {
                // Stored as is, as the percentage that WidthPercent and MeasureWidth use.
                case "trwWidth":
                    _width = num.Value;
                    return true;
                // These words are accepted without storing anything, so the caller does not skip
                // them as unknown.
                case "trftsWidthB":
                    return true;
                case "ts":
                    // Looks up the table style by its number. The check passed to ThrowIfNotRtf
                    // requires that the style exists and is a TableStyle. Then the style is
                    // assigned to the whole table, not just this row.
                    Style2 prop = reader.Context.Content.Styles.FindStyle("ts", num.Value);
                    DocumentContext.ThrowIfNotRtf(prop != null && prop is TableStyle);
                    Table.Style = (TableStyle)prop;
                    return true;
                case "trpaddfl":
                case "trpaddfr":
                case "trpaddft":
                case "trpaddfb":
                case "trspdfl":
                case "trspdft":
                case "trspdfr":
                case "trspdfb":
                    return true;
                case "trgaph":
                    return true;
                case "trrh":
                    // RTF measures in twips, twentieths of a point, so dividing by 20 gives
                    // points. For example, trrh360 becomes a height of 18.
                    _height = num.Value / 20.0f;
                    return true;
                case "trleft":
                    _left = num.Value / 20.0f;
                    return true;
                case "trspdl":
                    _spacingLeft = num.Value / 20.0f;
                    return true;
                case "trspdr":
                    _spacingRight = num.Value / 20.0f;
                    return true;
                case "trspdt":
                    _spacingTop = num.Value / 20.0f;
                    return true;
                case "trspdb":
                    _spacingBottom = num.Value / 20.0f;
                    return true;
                case "trpaddl":
                    _paddingLeft = num.Value / 20.0f;
                    return true;
                case "trpaddr":
                    _paddingRight = num.Value / 20.0f;
                    return true;
                case "trftsWidth":
                    return true;
                default: break;
            }
        }
        else if (reader.Current is RtfControlWord)
        {
            switch (reader.CurrentText)
            {
                case "trkeep":
                    // Sets a flag on the table as a whole, and WriteRtf writes it back as trkeep
                    // for every row.
                    Table.IsHeaderRepeated = true;
                    return true;
                case "lastrow":
                    _lastRow = true;
                    return true;
                // Keeps the vertical part of the alignment and makes the horizontal part left. For
                // example, MiddleCenter becomes MiddleLeft, and left values are left unchanged.
                case "trql":
                    switch (base.Alignment)
                    {
                        case ContentAlignment.TopRight: base.Alignment = ContentAlignment.TopLeft; break;
                        case ContentAlignment.MiddleRight: base.Alignment = ContentAlignment.MiddleLeft; break;
                        case ContentAlignment.BottomRight: base.Alignment = ContentAlignment.BottomLeft; break;
                        case ContentAlignment.TopCenter: base.Alignment = ContentAlignment.TopLeft; break;
                        case ContentAlignment.MiddleCenter: base.Alignment = ContentAlignment.MiddleLeft; break;
                        case ContentAlignment.BottomCenter: base.Alignment = ContentAlignment.BottomLeft; break;
                    }
                    return true;
                case "trqc":
                    // Same mapping toward center. For example, BottomRight becomes BottomCenter.
                    switch (base.Alignment)
                    {
                        case ContentAlignment.TopLeft: base.Alignment = ContentAlignment.TopCenter; break;
                        case ContentAlignment.MiddleLeft: base.Alignment = ContentAlignment.MiddleCenter; break;
                        case ContentAlignment.BottomLeft: base.Alignment = ContentAlignment.BottomCenter; break;
                        case ContentAlignment.TopRight: base.Alignment = ContentAlignment.TopCenter; break;
                        case ContentAlignment.MiddleRight: base.Alignment = ContentAlignment.MiddleCenter; break;
                        case ContentAlignment.BottomRight: base.Alignment = ContentAlignment.BottomCenter; break;
                    }
                    return true;
                case "trqr":
                    // Same mapping toward right. For example, TopLeft becomes TopRight.
                    switch (base.Alignment)
                    {
                        case ContentAlignment.TopLeft: base.Alignment = ContentAlignment.TopRight; break;
                        case ContentAlignment.TopCenter: base.Alignment = ContentAlignment.TopRight; break;
                        case ContentAlignment.MiddleLeft: base.Alignment = ContentAlignment.MiddleRight; break;
                        case ContentAlignment.MiddleCenter: base.Alignment = ContentAlignment.MiddleRight; break;
                        case ContentAlignment.BottomLeft: base.Alignment = ContentAlignment.BottomRight; break;
                        case ContentAlignment.BottomCenter: base.Alignment = ContentAlignment.BottomRight; break;
                    }
                    return true;
                default: break;
            }
        }
        return false;
    }
    #endregion

    #region ** data reading

    /// <summary>
    /// Internal use only!
    /// Read text, boder, shading and cell(s) properties from rtf stream.
    /// </summary>
    /// <param name="reader"></param>
    internal override void ReadRtf(RtfReader reader)
    {
        // Depth at entry. A group closing below this depth ends the row.
        int scopeLevel = reader.Depth;
        // Target for row property words. It starts as this row, and an irow word can redirect it
        // to an existing row of the table.
        RtfRow cell = this;
        // Paragraph property holder. It is created at pard and gets the first chance at each later
        // property word.
        Paragraph2 pprop = null;
        while (reader.ReadToken(false, false))
        {
            switch (reader.CurrentKind)
            {
                case TokenKind.ControlWord:
                    switch (reader.CurrentText)
                    {
                        case "intbl":
                            continue;
                        case "sectd":
                            // Skipped while the reader is shallower than the starting depth.
                            // Otherwise the word is pushed back, so the caller reads it as the
                            // start of a section.
                            if (scopeLevel > reader.Depth)
                                continue;
                            reader.PushBack();
                            return;
                        case "trbrdrt":
                        case "trbrdrl":
                        case "trbrdrr":
                        case "trbrdrb":
                            cell.ReadBorderSide(reader, reader.CurrentText);
                            break;
                        case "trowd":
                        case "nestrow":
                        case "row":
                            // A row word is passed over when no cells have been read and the
                            // target is not another row marked last. Then the target is reset to
                            // this row. Otherwise the word is pushed back for the caller and
                            // reading stops.
                            if (!(cell != this && cell.IsLastRow) && _ttp == 0)
                            {
                                cell = this;
                                continue;
                            }
                            reader.PushBack();
                            return;
                        case "pard":
                            // When cells exist but none have been read yet, the paragraph belongs
                            // to the cell content, so the cell collection reads it.
                            if (_ttp == 0 && this._cellCollection.Count > 0)
                            {
                                _cellCollection.ReadCells(reader);
                                continue;
                            }
                            pprop = new Paragraph2(this);
                            break;
                        default:
                            // Words starting with cl define cells. The collection reads them, and
                            // then the token it stopped on is pushed back, so this loop reads that
                            // token again.
                            if (reader.CurrentText.Length > 2 && reader.CurrentText.Substring(0, 2) == "cl")
                            {
                                _cellCollection.ReadRtf(reader);
                                reader.PushBack();
                                break;
                            }
                            // The && binds tighter than ||, so the paragraph holder, if any, tries
                            // first, and only then the target row. Words neither accepts are
                            // skipped.
                            if (pprop != null && pprop.ReadProperty(reader) || cell.ApplyControlWord(reader))
                                break;
                            WordDocument.SkipUnknown(reader);
                            break;
                    }
                    break;
                case TokenKind.Integer:
                    RtfNumberedControlWord num = (RtfNumberedControlWord)reader.Current;
                    switch (reader.CurrentText)
                    {
                        case "irow":
                            // Redirects later property words to the table's existing row at that
                            // index when one exists. The index is stored on this row either way.
                            if (Table != null && Table.Rows.Count > num.Value)
                                cell = Table.Rows[num.Value];
                            _itbl = num.Value;
                            break;
                        case "irowband":
                            break;
                        default:
                            if (pprop != null && pprop.ReadProperty(reader) || cell.ApplyControlWord(reader))
                                break;
                            WordDocument.SkipUnknown(reader);
                            break;
                    }
                    break;
                case TokenKind.Group:
                case TokenKind.IgnorableGroup:
                    // Groups nested at or below the starting depth are entered, and the loop keeps
                    // reading. A group closing above that depth ends the row.
                    if (scopeLevel <= reader.Depth)
                        continue;
                    return;
                case TokenKind.LineBreak:
                    continue;
                case TokenKind.Text:
                    continue;
                default:
                    WordDocument.SkipUnknown(reader);
                    break;
            }
        }
    }
    #endregion

    #region ** data writing
    /// <summary>
    /// Internal use only!
    /// Write properties.
    /// </summary>
    /// <param name="writer"></param>
    internal override void WriteRtf(RtfWriter writer)
    {
        // Index of this row within the table. It is used to decide which rows get the style's top
        // and bottom borders.
        int cellIndex = Index;

        writer.WriteKeyword(@"trowd");

        if (Table.Style != null)
        {
            writer.WriteProperty(@"ts", Table.Style.Id);
        }
        if (this._height != 0)
        {
            // A negative height is written as -1, and a zero height is not written at all.
            writer.WriteProperty(@"trrh", this._height > 0 ? this._height : -1);
        }
        if (_width != 100)
        {
            writer.WriteProperty(@"trwWidth", this._width);
        }
        if (Table.IsHeaderRepeated)
        {
            writer.WriteKeyword(@"trkeep");
        }
        // Rows at or before the table's header index are marked as header rows.
        if (Index <= Table.HeaderIndex)
        {
            writer.WriteKeyword(@"trhdr");
        }

        // Only the horizontal part of the alignment is written. For example, BottomCenter writes
        // trqc.
        switch (base.Alignment)
        {
            case ContentAlignment.TopLeft:
            case ContentAlignment.MiddleLeft:
            case ContentAlignment.BottomLeft:
                writer.WriteKeyword(@"trql"); break;
            case ContentAlignment.TopCenter:
            case ContentAlignment.MiddleCenter:
            case ContentAlignment.BottomCenter:
                writer.WriteKeyword(@"trqc"); break;
            case ContentAlignment.TopRight:
            case ContentAlignment.MiddleRight:
            case ContentAlignment.BottomRight:
                writer.WriteKeyword(@"trqr"); break;
        }
        writer.WriteProperty(@"", 10);

        if (_left > 0)
        {
            writer.WriteProperty(@"trleft", _left);
        }

        // Stays -1, matching no row, unless the style's cell borders are empty. In that case the
        // grid borders are used, and the last row index is taken from the table.
        int lastRowIndex = -1;
        BorderedFrame styleBorders = Table.Style != null ? Table.Style.Cell : null;
        if (styleBorders != null && !styleBorders.HasAnyBorder)
        {
            styleBorders = Table.Style.Grid;
            lastRowIndex = Table.Rows.Count - 1;
        }

        // A border set on the row or the table wins. BorderSource returns the row when the row has
        // it, else the table. Otherwise the style border applies, for top only on the first row.
        // For example, with an empty style cell frame and 5 rows, the grid's bottom border goes
        // only to row 4.
        BorderedFrame border = HasTopBorder || Table.HasTopBorder ? BorderSource(HasTopBorder) : cellIndex == 0 ? styleBorders : null;
        // A side is written only when its width is above zero and its style is not None.
        if (border != null && ((RtfBorders)border).TopWidth > 0 && border.TopStyle != BorderStyle.None)
        {
            writer.WriteKeyword(@"");
            WriteBorder(writer, ((RtfBorders)border).TopWidth, border.TopColor, border.TopStyle);
        }
        // Left, right, inner and the last two sides fall back to the style borders for every row,
        // not only the first or the last one.
        border = HasLeftBorder || Table.HasLeftBorder ? BorderSource(HasLeftBorder) : styleBorders;
        if (border != null && ((RtfBorders)border).LeftWidth > 0 && ((RtfBorders)border).LeftStyle != BorderStyle.None)
        {
            writer.WriteKeyword(@"");
            WriteBorder(writer, ((RtfBorders)border).LeftWidth, border.LeftColor, ((RtfBorders)border).LeftStyle);
        }
        border = HasRightBorder || Table.HasRightBorder ? BorderSource(HasRightBorder) : styleBorders;
        if (border != null && ((RtfBorders)border).RightWidth > 0 && ((RtfBorders)border).RightStyle != BorderStyle.None)
        {
            writer.WriteKeyword(@"");
            WriteBorder(writer, ((RtfBorders)border).RightWidth, border.RightColor, ((RtfBorders)border).RightStyle);
        }
        border = HasBottomBorder || Table.HasBottomBorder ? BorderSource(HasBottomBorder) : cellIndex == lastRowIndex ? styleBorders : null;
        if (border != null && ((RtfBorders)border).BottomWidth > 0 && ((RtfBorders)border).BottomStyle != BorderStyle.None)
        {
            writer.WriteKeyword(@"");
            WriteBorder(writer, ((RtfBorders)border).BottomWidth, border.BottomColor, ((RtfBorders)border).BottomStyle);
        }
        border = HasHorizontalBorder || Table.HasHorizontalBorder ? BorderSource(HasHorizontalBorder) : styleBorders;
        if (border != null && ((RtfBorders)border).HorizontalWidth > 0 && border.HorizontalStyle != BorderStyle.None)
        {
            writer.WriteKeyword(@"");
            WriteBorder(writer, ((RtfBorders)border).HorizontalWidth, border.HorizontalColor, border.HorizontalStyle);
        }
        border = HasVerticalBorder || Table.HasVerticalBorder ? BorderSource(HasVerticalBorder) : styleBorders;
        if (border != null && ((RtfBorders)border).VerticalWidth > 0 && border.VerticalStyle != BorderStyle.None)
        {
            writer.WriteKeyword(@"");
            WriteBorder(writer, ((RtfBorders)border).VerticalWidth, border.VerticalColor, border.VerticalStyle);
        }
        border = HasGrBorder || Table.HasGrBorder ? BorderSource(HasGrBorder) : styleBorders;
        if (border != null && border.GrBorderWidth > 0 && border.GrBorderStyle != BorderStyle.None)
        {
            writer.WriteKeyword(@"");
            WriteBorder(writer, border.GrBorderWidth, border.GrBorderColor, border.GrBorderStyle);
        }
        border = HasGlBorder || Table.HasGlBorder ? BorderSource(HasGlBorder) : styleBorders;
        if (border != null && border.GlBorderWidth > 0 && border.GlBorderStyle != BorderStyle.None)
        {
            writer.WriteKeyword(@"");
            WriteBorder(writer, border.GlBorderWidth, border.GlBorderColor, border.GlBorderStyle);
        }

        WriteSpacing(writer);

        // Writes the cells, skipping cells covered by a merge. A covered cell advances by the
        // column span of its main cell. Math.Max keeps the step at least 1 when the span is zero.
        // For example, a main cell spanning 3 at index 0 makes the next index 3.
        int i = 0;
        while (i < _cellCollection.Count)
        {
            RtfCell cell = _cellCollection[i];
            cell.WriteRtf(writer);
            if (!cell.IsMainMerged)
            {
                cell = cell.Merged;
            }
            i += Math.Max(cell.ColSpan, 1);
        }
        // A row inside a cell ends with nestrow and writes no cell-end group or row word.
        if (this.ContainingCell != null)
        {
            writer.WriteKeyword(@"nestrow");
            return;
        }
        // Cell ends go in their own group, with the same merge stepping as the loop above, before
        // the closing row word.
        writer.WriteGroupStart();
        i = 0;
        while (i < _cellCollection.Count)
        {
            RtfCell cell = _cellCollection[i];
            cell.WriteCellEnd(writer);
            if (!cell.IsMainMerged)
            {
                cell = cell.Merged;
            }
            i += Math.Max(cell.ColSpan, 1);
        }
        writer.WriteGroupEnd();
        writer.WriteKeyword(@"row");
    }

    /// <summary>
    /// Internal use only.
    /// Write spacing and padding of the row.
    /// </summary>
    internal void WriteSpacing(RtfWriter writer)
    {
        RtfRow styleRow = Table.Style != null ? Table.Style.Row : null;
        // The row's own spacing is used when any of its four sides is above zero. Otherwise the
        // table style's row is used, which may be null. For example, with all own sides zero and a
        // style row with left spacing 2, trspdl is written with 2.
        RtfRow tmp = _spacingLeft > 0 || _spacingTop > 0 || _spacingBottom > 0 || _spacingRight > 0 ? this : styleRow;
        if (tmp != null && tmp._spacingLeft > 0)
        {
            writer.WriteProperty(@"trspdl", tmp._spacingLeft);
            writer.WriteProperty(@"", 3);
        }
        if (tmp != null && tmp._spacingTop > 0)
        {
            writer.WriteProperty(@"trspdt", tmp._spacingTop);
            writer.WriteProperty(@"", 3);
        }
        if (tmp != null && tmp._spacingBottom > 0)
        {
            writer.WriteProperty(@"trspdb", tmp._spacingBottom);
            writer.WriteProperty(@"", 3);
        }
        if (tmp != null && tmp._spacingRight > 0)
        {
            writer.WriteProperty(@"trspdr", tmp._spacingRight);
            writer.WriteProperty(@"", 3);
        }

        // Padding uses the row's values when either side is above zero, else the style row's. It
        // is written even when no source exists, with 0 in that case.
        tmp = _paddingLeft > 0 || _paddingRight > 0 ? this : styleRow;
        writer.WriteProperty(@"trpaddl", tmp != null ? tmp._paddingLeft : 0);
        writer.WriteProperty(@"trpaddr", tmp != null ? tmp._paddingRight : 0);
        writer.WriteProperty(@"", 3);
        writer.WriteProperty(@"", 3);
    }

    // Returns the object whose border is written: the row itself or its table.
    private BorderedFrame BorderSource(bool own)
    {
        Table2 table = Table;
        if (!own && table != null)
        {
            return table;
        }
        return this;
    }
    #endregion

    #region ** Xml and Text writing
    /// <summary>
    /// Internal use only.
    /// </summary>
    internal override void WriteXml(XmlWriter writer)
    {
    }

    #region ** Xml and Text reading
    /// <summary>
    /// Internal use only.
    /// </summary>
    /// <param name="reader">The reader.</param>
    internal override void ReadXml(XmlReader reader)
    {
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    /// <param name="reader">The reader.</param>
    internal override void ReadText(TextReader reader)
    {
    }
    #endregion

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal override void WriteText(TextWriter writer)
    {
        for (int i = 0; i < _cellCollection.Count; )
        {
            // Cells are separated by tabs, and covered cells are stepped over as in WriteRtf.
            if (i > 0)
            {
                writer.Write('\t');
            }
            RtfCell cell = _cellCollection[i];
            cell.WriteText(writer);
            if (!cell.IsMainMerged)
            {
                cell = cell.Merged;
            }
            i += Math.Max(cell.ColSpan, 1);
        }
    }
    #endregion

    #region ** layout

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal void ApplyAutoWidth(DocumentContext layout)
    {
        // Width sources in order: the stored MaxWidth, then the largest right edge among main
        // cells, then a measured width. For example, with MaxWidth 0 and main cells at CellX 120
        // and 250, the row uses 250.
        float width = _maxWidth > 0 ? _maxWidth : 0;
        if (width == 0)
        {
            for (int i = 0; i < _cellCollection.Count; i++)
            {
                RtfCell cell = _cellCollection[i];
                if (cell.IsMainMerged && cell.CellX > 0)
                {
                    width = Math.Max(width, cell.CellX);
                }
            }
        }
        SetWidth(width > 0 ? width : MeasureWidth(layout));
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal void SetWidth(float rowMaxWidth)
    {
        // The available width excludes the row's left offset. A row nested in a cell uses that
        // cell's width instead.
        float defMaxWidth = rowMaxWidth - _left;
        RtfCell cell = (RtfCell)FindAncestor(typeof(RtfCell));
        if (cell != null)
        {
            defMaxWidth = cell.Width;
        }
        // Cell widths must be assigned before right edges are computed, because UpdateMaxWidths
        // adds up each cell's Width.
        SetDefWidth(defMaxWidth);
        UpdateMaxWidths();
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    private void UpdateMaxWidths()
    {
        // Running right edge, starting after the left padding. For example, with padding 3.875, no
        // spacing and widths 100 and 50, the two edges are 103.875 and 153.875.
        float maxWidth = _paddingLeft;

        for (int i = 0; i < _cellCollection.Count; )
        {
            RtfCell cell = _cellCollection[i];
            if (cell.IsMainMerged)
            {
                maxWidth += _spacingLeft;
                maxWidth += cell.Width;
                maxWidth += _spacingRight;
                i += Math.Max(cell.ColSpan, 1);
            }
            else
            {
                // A covered cell takes its main cell's right edge, and the index steps by the main
                // cell's span, so the cells in between are not visited.
                maxWidth = cell.Merged.CellX;
                i += Math.Max(cell.Merged.ColSpan, 1);
            }
            cell.CellX = maxWidth;
        }
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    private void SetDefWidth(float rowMaxWidth)
    {
        int nonfixedWidthCellCount = 0;

        // Subtracts the padding, each cell's spacing and every fixed width from the available
        // width. What remains goes to the cells without a set width.
        rowMaxWidth -= this._paddingLeft;
        rowMaxWidth -= this._paddingRight;

        for (int i = 0; i < _cellCollection.Count; i++)
        {
            RtfCell cell = _cellCollection[i];
            rowMaxWidth -= _spacingLeft;
            if (cell.IsWidthSet)
            {
                rowMaxWidth -= cell.Width;
            }
            else
            {
                nonfixedWidthCellCount++;
            }
            rowMaxWidth -= _spacingRight;
        }

        // A negative remainder gives those cells zero width. For example, 500 available, padding
        // 7.75 and 3 cells with one fixed at 100 leave 392.25, so 196.125 each.
        float widthForEach = rowMaxWidth < 0 ? 0 : (rowMaxWidth / nonfixedWidthCellCount);
        for (int i = 0; i < _cellCollection.Count; i++)
        {
            RtfCell cell = _cellCollection[i];
            if (!cell.IsWidthSet)
            {
                cell.StoredWidth = widthForEach;
            }
        }
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    private float GetRowFixedWidth()
    {
        // Sum of padding, spacing and fixed cell widths. It returns 0 as soon as any cell lacks a
        // fixed width. With no cells, the result is the padding alone.
        float width = 0.0f;
        width += _paddingLeft;
        width += _paddingRight;
        for (int i = 0; i < _cellCollection.Count; i++)
        {
            RtfCell cell = _cellCollection[i];
            width += _spacingLeft;
            if (!cell.IsWidthSet)
            {
                return 0;
            }
            width += cell.Width;
            width += _spacingRight;
        }
        return width;
    }
    #endregion

    #region ** private
    /// <summary>
    /// Gets the width of the row max.
    /// </summary>
    /// <param name="rtfToCellLayout">The document context.</param>
    /// <returns>max width</returns>
    internal float MeasureWidth(DocumentContext rtfToCellLayout)
    {
        // A fully fixed row returns its own total width, and the width percentage is not applied.
        float width = this.GetRowFixedWidth();
        if (width > 0)
        {
            return width;
        }

        // A top-level row measures against the printable area. A nested row uses the enclosing
        // row's measured width, less that row's left offset, left and right border widths, and
        // padding.
        RtfRow tmp = (RtfRow)FindAncestor(typeof(RtfRow));
        if (tmp == null)
        {
            width = rtfToCellLayout.PrintableArea.Width;
        }
        else
        {
            width = tmp.MeasureWidth(rtfToCellLayout) - tmp._left;
            width -= ((RtfBorders)tmp).LeftWidth;
            width -= tmp._paddingLeft;
            width -= ((RtfBorders)tmp).RightWidth;
            width -= tmp._paddingRight;
        }
        // Scales by the width percentage. For example, a printable width of 500 at 50 percent
        // gives 250.
        width *= ((float)_width / 100f);
        return width;
    }
    #endregion

    /// <summary>
    /// Resets the <see cref="RtfRow"/> to its initial state.
    /// </summary>
    internal override void Reset()
    {
        base.Reset();
        _cellCollection.Clear();
        // InitRow restores the padding, the width percentage of 100 and the row index of -1 after
        // the cells are cleared.
        InitRow();
    }

    #region ** layout preparing

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal override void RegisterColors(DocumentContext layout)
    {
        // Cell widths and right edges are computed in this pass, before the cells and the base
        // class register their colors.
        ApplyAutoWidth(layout);
        _cellCollection.RegisterColors(layout);
        base.RegisterColors(layout);
    }

    #endregion
}
