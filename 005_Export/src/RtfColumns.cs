/*
 * Models a section's column layout as a collection of RtfColumn entries, and reads and writes the
 * RTF column control words. ReadRtf fills the collection from cols, colno, colw, colsr and colsx
 * tokens. Before output, RegisterColors runs DistributeWidths, which shares the leftover printable
 * width among the auto-width columns through StoredWidth. WriteRtf then writes the count, the
 * default spacing and, when any column has a fixed width, each column's number, width and
 * following space. Each RtfColumn keeps a raw width, with -1 meaning unset, and an auto flag;
 * Width hides the raw value while the flag is on.
 */
using System;
using System.IO;
using System.Xml;

/// <summary>
/// Column format description
/// </summary>
class RtfColumns : RtfObjectCollection
{
    /// <summary>
    /// Spacing in points, written as colsx. ReadRtf sets it from colsx, DefaultSpacing clamps it to
    /// zero or more, and DistributeWidths overwrites it with the smallest space between
    /// neighbouring columns.
    /// </summary>
    float _columnSpace = 35.45f;

    /// <summary>
    /// Initializes a new instance of the <see cref="RtfColumns"/> class.
    /// </summary>
    internal RtfColumns(SectionProperties parent) : base(parent)
    {
    }

    #region ** Methods

    #region ** Data Reading
    /// <summary>
    /// Read column information from rtf stream.
    /// </summary>
    /// <param name="reader">The RTF reader.</param>
    internal override void ReadRtf(RtfReader reader)
    {
        // 1-based column number set by colno. A colw or colsr whose col is outside 1..Count is
        // ignored, so either one does nothing before a colno is read.
        int col = 0;
        float x = Document.PrintableArea.Left;
        // Each pass handles reader.Current and then reads the next token. A token that does not
        // belong to the column description is pushed back so the caller sees it next. The loop
        // also ends when ReadToken returns false.
        while (true)
        {
            switch (reader.CurrentKind)
            {
                case TokenKind.ControlWord:
                    // endnhere is consumed and skipped; WriteRtf emits it right after colsx.
                    if (reader.CurrentText == "endnhere")
                    {
                        break;
                    }
                    reader.PushBack();
                    return;
                case TokenKind.Integer:
                    RtfNumberedControlWord num = (RtfNumberedControlWord)reader.Current;
                    switch (reader.CurrentText)
                    {
                        case "cols":
                            // Appends num.Value new auto-width columns to whatever the collection
                            // already holds; zero or a negative value adds none.
                            for (int i = 0; i < num.Value; i++) //set count
                                Add(new RtfColumn());
                            break;
                        case "colno":
                            col = num.Value;
                            break;
                        case "colw":
                            // RTF measures in twips, 20 per point, so colw2880 gives 144 points.
                            // Setting a positive Width also turns AutoWidth off for that column.
                            float colw = num.Value / 20.0f;
                            if (col < 1 || col > Count)
                                break;
                            this[col - 1].Width = colw;
                            x += colw;
                            // Returning on the last column's colw ends the column group without
                            // reading another token.
                            if (col < Count)
                                break;
                            return;
                        case "colsr":
                            float colsr = num.Value / 20.0f;
                            if (col < 1 || col > Count)
                                break;
                            // Space clamps a negative value to zero.
                            this[col - 1].Space = colsr;
                            x += colsr;
                            break;
                        case "colsx":
                            // Stored as read, in points; unlike the DefaultSpacing setter, this
                            // path does not clamp negatives.
                            _columnSpace = num.Value / 20.0f;
                            break;
                        default:
                            reader.PushBack();
                            return;
                    }
                    break;
                case TokenKind.Text:
                    // Empty text tokens between control words are skipped; any other text ends the
                    // column group.
                    if (reader.CurrentValue == "")
                        break;
                    reader.PushBack();
                    return;
                case TokenKind.LineBreak:
                    break;
                default:
                    reader.PushBack();
                    return;
            }
            if (!reader.ReadToken(false, false))
                break;
        }

    }
    #endregion

    #region ** Data Writing
    // Internal use only.
    internal override void WriteRtf(RtfWriter writer)
    {
        // Writes the column count first, then colsx and endnhere, which is the order ReadRtf
        // accepts.
        writer.WriteProperty(@"", this.Count);
        writer.WriteProperty(@"colsx", this._columnSpace);
        writer.WriteKeyword(@"endnhere");
        // colno, colw and colsr are written only when at least one column has a fixed width, so an
        // empty or all-auto collection writes just the count and the default spacing.
        if (!AllAutoWidth)
        {
            for (int i = 0; i < Count; i++)
            {
                RtfColumn col = this[i];
                writer.WriteProperty(@"colno", i + 1);
                // RtfColumn.WriteRtf writes the raw stored width. An auto column therefore gives
                // the width DistributeWidths last stored, or -1 if that never ran.
                col.WriteRtf(writer);
                // No colsr follows the last column, because ReadRtf returns on that column's colw.
                if (i < Count - 1)
                {
                    writer.WriteProperty(@"colsr", col.Space);
                }
            }
        }
    }
    #endregion

    #region ** text reading and writing
    // Internal use only.
    internal override void ReadXml(XmlReader reader)
    {
    }

    // Internal use only.
    internal override void WriteXml(XmlWriter writer)
    {
    }

    // Internal use only.
    internal override void ReadText(TextReader reader)
    {
    }

    // Internal use only.
    internal override void WriteText(TextWriter writer)
    {
    }
    #endregion
    #endregion

    /// <summary>
    /// IndexerName makes the indexer appear as Column rather than Item in metadata. The cast
    /// expects every item to be an RtfColumn, which ValidateItem requires.
    /// </summary>
    [System.Runtime.CompilerServices.IndexerName("Column")]
    public new RtfColumn this[int index]
    {
        get { return (RtfColumn)base[index]; }
        set { base[index] = value; }
    }

    public override RtfObjectCollection Clone(RtfNode parent)
    {
        if (!(parent is SectionProperties))
        {
            throw new FormatException("The owner is RTF section only.");
        }
        // Builds no new collection. It reuses the target section's own Columns, empties it and
        // fills it with clones of this collection's columns, so the result is parent.Columns
        // itself.
        RtfColumns cloneobj = ((SectionProperties)parent).Columns;
        cloneobj.Clear();
        for (int m = 0; m < Count; m++)
        {
            RtfColumn tmp = (RtfColumn)this[m].Clone();
            cloneobj.Add(tmp);
        }
        return cloneobj;
    }

    #region ** properties

    public float DefaultSpacing
    {
        get
        {
            return _columnSpace;
        }
        set
        {
            // Negative spacing is clamped to 0.
            _columnSpace = Math.Max(value, 0);
        }
    }

    internal bool AllAutoWidth
    {
        get
        {
            // An empty collection also yields true, since there is no column to fail the test.
            foreach (object elem in this)
            {
                if (!((RtfColumn)elem).AutoWidth)
                    return false;
            }
            return true;
        }
    }
    #endregion

    #region ** layout

    internal override void RegisterColors(DocumentContext layout)
    {
        // Computes the auto column widths during this pre-output pass, then lets the base
        // collection register its colors.
        DistributeWidths(layout);
        base.RegisterColors(layout);
    }

    internal override bool ValidateItem(RtfNode item)
    {
        if (!(item is RtfColumn))
        {
            throw new ArgumentException("Collection for only RtfColumn objects.");
        }
        return base.ValidateItem(item);
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal void DistributeWidths(DocumentContext layout)
    {
        // Counts auto-width columns; fixed columns instead add their Width to the used width.
        int notAutoCnt = 0;
        float width = 0.0f;
        float minSpace = float.MaxValue;
        for (int i = 0; i < Count; i++)
        {
            RtfColumn col = this[i];
            if (col.AutoWidth)
                notAutoCnt++;
            else
            {
                width += col.Width;
            }
            // The space after every column except the last counts as used width, and the smallest
            // of those spaces is tracked.
            if (i < Count - 1)
            {
                width += col.Space;
                if (minSpace > col.Space)
                    minSpace = col.Space;

            }
        }
        // Example: printable width 468, three auto columns and two spaces of 36 give (468 - 72) /
        // 3 = 132 points each. With no auto column, the float division by zero yields a non-finite
        // value, but no column stores it.
        width = (float)(layout.PrintableArea.Width - width) / (float)notAutoCnt;
        for (int i = 0; i < Count; i++)
        {
            RtfColumn col = this[i];
            if (col.AutoWidth)
                col.StoredWidth = width;
        }
        // With fewer than two columns no space was seen, so _columnSpace keeps its value.
        if (minSpace < float.MaxValue)
            _columnSpace = minSpace;
    }
    #endregion
}

/// <summary>
/// Column description
/// </summary>
class RtfColumn : RtfNode
{
    #region ** fields
    /// <summary>
    /// _width is -1 until a width is set; for an auto column it holds the width last stored by
    /// DistributeWidths.
    /// </summary>
    float _space;
    float _width;
    bool _auto;
    #endregion

    #region ** object model
    /// <summary>
    /// Initializes a new instance of the <see cref="RtfColumn"/> class.
    /// </summary>
    public RtfColumn()
    {
        InitColumn();
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="RtfColumn"/> class.
    /// </summary>
    /// <param name="width">The column width in points.</param>
    public RtfColumn(float width)
    {
        InitColumn();
        // Assigned directly rather than through Width, so AutoWidth stays true from InitColumn and
        // Width still returns -1. The value shows through StoredWidth and WriteRtf.
        _width = width;
    }

    void InitColumn()
    {
        _auto = true;
        _space = 35.4f;
        _width = -1;
    }
    #endregion

    #region ** properties
    /// <summary>
    /// Gets or sets if column width can be setted automaticly.
    /// </summary>
    public bool AutoWidth
    {
        get { return _auto; }
        set { _auto = value; }
    }

    /// <summary>
    /// Gets or sets width of column in points.
    /// </summary>
    public float Width
    {
        get
        {
            // Hides the stored value while the column is auto, so callers see -1 for every auto
            // column.
            return _auto ? -1 : _width;
        }
        set
        {
            // 0 is accepted but leaves AutoWidth as it was; only a positive width marks the column
            // fixed.
            _width = Math.Max(value, 0);
            if (_width > 0)
                _auto = false;
        }
    }

    /// <summary>
    /// Gets or sets the space between two columns.
    /// </summary>
    public float Space
    {
        get { return _space; }
        set { _space = Math.Max(value, 0); }
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal float StoredWidth
    {
        // Raw access used by layout: it reads and writes _width without touching AutoWidth, and
        // clamps negatives to 0.
        get { return _width; }
        set { _width = Math.Max(value, 0); }
    }
    #endregion

    #region ** data reading and writing
    /// <summary>
    /// Internal use only.
    /// </summary>
    /// <param name="reader"></param>
    internal override void ReadRtf(RtfReader reader)
    {
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    /// <param name="writer">The RTF writer.</param>
    internal override void WriteRtf(RtfWriter writer)
    {
        // Writes the raw _width, not Width, so an auto column still emits a number.
        writer.WriteProperty(@"colw", _width);
    }
    #endregion

    #region ** text reading and writing
    /// <summary>
    /// Internal use only.
    /// </summary>
    internal override void ReadXml(XmlReader reader)
    {
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal override void WriteXml(XmlWriter writer)
    {
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal override void ReadText(TextReader reader)
    {
    }

    /// <summary>
    /// Internal use only.
    /// </summary>
    internal override void WriteText(TextWriter writer)
    {
    }
    #endregion

    #region ** reset
    /// <summary>
    /// Resets the column to its initial state.
    /// </summary>
    internal override void Reset()
    {
        base.Reset();
        // Restores auto width, the default space and the -1 width after the base reset.
        InitColumn();
    }

    #endregion
}
