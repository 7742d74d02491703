/*
 * Models one RTF table cell: its paragraphs, width, right edge (cellx), padding, text direction
 * and merge state, held in an RtfRowCollection owned by an RtfRow inside a Table2. Reading takes
 * two passes: ReadRtf parses the definition words up to cellx, and ReadCellContent later reads the
 * text up to cell or nestcell. Merging uses a main cell whose RowSpan and ColSpan cover other
 * cells; each covered cell links back to it through m_merged and reports zero width and height.
 * WriteRtf writes the definition, resolving borders from the cell, row, table or table style, and
 * WriteCellEnd writes the content.
 */
using System;
using System.Drawing;
using System.Xml;
using System.IO;
using C1.C1Word;

internal class RtfCell : AlignedItem
{
	/// <summary>
	/// Holds only WidthSet, which marks a width assigned through the public Width setter.
	/// </summary>
	private CellFlags m_flags;
	private ParagraphCollection m_paragraphs;
	/// <summary>
	/// Width of this cell alone, in points; the Width getter adds any spanned neighbours to it.
	/// </summary>
	private float m_nWidth;
	/// <summary>
	/// Right edge in points; a negative value means unknown, which makes Right ask the row for auto
	/// widths.
	/// </summary>
	private float m_nRight;
	private float m_nLeftPadding;
	private float m_nTopPadding;
	private float m_nRightPadding;
	private float m_nBottomPadding;
	private RtfTextDirection m_textDirection;
	/// <summary>
	/// Main cell that covers this one; null for a main or unmerged cell. MergeCell sets it and
	/// UnmergeCell clears it.
	/// </summary>
	private RtfCell m_merged;
	/// <summary>
	/// Merge kind taken from RTF words by ReadCellProperty and exposed as RawMergeKind; ApplySpan
	/// resets it to None once explicit spans exist.
	/// </summary>
	private CellMergeType m_mergeKind;

	// Initialization Methods
	#region ** Initialization Methods

	internal RtfCell(RtfRowCollection owner)
		: base(owner)
	{
		this.Initialize();
	}

	/// <summary>
	/// Reset also calls this, so it restores the default direction, spans and width and marks the
	/// right edge unknown.
	/// </summary>
	private void Initialize()
	{
		this.m_textDirection = RtfTextDirection.LeftToRightTopToBottom;
		this.m_mergeKind = CellMergeType.None;
		this.RowSpan = this.ColSpan = 1;
		this.m_nWidth = 112;
		this.m_nRight = -1;
	}

	#endregion

	// Internal Properties
	#region ** Internal Properties

	public int Index
	{
		get
		{
			return Row.Cells.IndexOf(this);
		}
	}

	#endregion

	// Public Properties
	#region ** Public Properties

	/// <summary>
	/// Gets the paragraphs of the cell.
	/// </summary>
	public ParagraphCollection Paragraphs
	{
		get
		{
			// Created on first read, so this getter never returns null; untouched cells keep
			// m_paragraphs null, which lets WriteCellEnd and WriteText skip them.
			if (m_paragraphs == null)
				m_paragraphs = new ParagraphCollection(this);
			return m_paragraphs;
		}
	}

	/// <summary>
	/// Gets the height of a spanned cell.
	/// </summary>
	public float SpannedHeight
	{
		get
		{
			// Covered cells report 0 so that the block's area is counted once, by its main cell.
			if (this.m_merged != null)
				return 0;

			float nHeight = this.Row.Height;
			if (this.RowSpan <= 1)
				return nHeight;

			int nRowIndex = this.Row.Index;
			Table2 table = this.Table;
			// Adds the spacing, height and padding of each spanned row. Example: heights 20 and
			// 30, spacing 2, padding 4 give 20 + 2 + 30 + 4 = 56. The table needs RowSpan - 1 rows
			// below this one.
			for (int iRow = 1; iRow < this.RowSpan; ++iRow)
			{
				RtfRow nextRow = table.Rows[nRowIndex + iRow];
				nHeight += nextRow.VerticalSpacing;
				nHeight += nextRow.Height;
				nHeight += nextRow.VerticalPadding;
			}
			return nHeight;
		}
	}

	/// <summary>
	/// Gets or sets the cell width.
	/// </summary>
	public float Width
	{
		get
		{
			if (this.m_merged != null)
				return 0;
			if (this.ColSpan <= 1)
				return this.m_nWidth;

			RtfRow row = this.Row;
			int nColIndex = this.Index;
			float nWidth = this.m_nWidth;
			// Adds each spanned neighbour's own width plus the row spacing and padding. Example:
			// widths 50 and 40, spacing 1, padding 2 give 50 + 1 + 40 + 2 = 93.
			for (int iCol = 1; iCol < this.ColSpan; ++iCol)
			{
				RtfCell nextCell = row.Cells[nColIndex + iCol];
				nWidth += row.HorizontalSpacing;
				nWidth += nextCell.m_nWidth;
				nWidth += row.HorizontalPadding;
			}
			return nWidth;
		}
		set
		{
			// The flag lets IsWidthSet tell a width set by a caller from a default value or one
			// read from RTF, both of which write m_nWidth directly.
			m_flags |= CellFlags.WidthSet;
			this.m_nWidth = value;
		}
	}

	/// <summary>
	/// Gets the cell right edge.
	/// </summary>
	public float Right
	{
		get
		{
			// When no cellx is known, the row's ApplyAutoWidth is called to fill it in; without a
			// document, or if that call leaves it unset, the negative value is returned.
			if (this.m_nRight < 0)
			{
				DocumentContext doc = this.Document;
				if (doc != null)
					this.Row.ApplyAutoWidth(doc);
			}
			return this.m_nRight;
		}
	}

	/// <summary>
	/// Gets or sets the left padding of the cell.
	/// </summary>
	public float LeftPadding
	{
		get
		{
			return m_nLeftPadding;
		}
		set
		{
			m_nLeftPadding = value;
		}
	}

	/// <summary>
	/// Gets or sets the top padding of the cell.
	/// </summary>
	public float TopPadding
	{
		get
		{
			return m_nTopPadding;
		}
		set
		{
			m_nTopPadding = value;
		}
	}

	/// <summary>
	/// Gets or sets the right padding of the cell.
	/// </summary>
	public float RightPadding
	{
		get
		{
			return m_nRightPadding;
		}
		set
		{
			m_nRightPadding = value;
		}
	}

	/// <summary>
	/// Gets or sets the bottom padding of the cell.
	/// </summary>
	public float BottomPadding
	{
		get
		{
			return m_nBottomPadding;
		}
		set
		{
			m_nBottomPadding = value;
		}
	}

	/// <summary>
	/// Gets or sets the cell text direction.
	/// </summary>
	public RtfTextDirection TextDirection
	{
		get
		{
			return m_textDirection;
		}
		set
		{
			m_textDirection = value;
		}
	}

	/// <summary>
	/// Gets the cell merge kind.
	/// </summary>
	public CellMergeType MergeType
	{
		get
		{
			// A main or unmerged cell takes its kind from its own spans, and a covered cell takes
			// it from its main cell's spans; m_mergeKind has no part in this.
			if (this.m_merged == null) {
				if(this.RowSpan > 1 && this.ColSpan > 1)
					return CellMergeType.BothFirst;
				if(this.ColSpan > 1) return CellMergeType.HorizontalFirst;
				if(this.RowSpan > 1) return CellMergeType.VerticalFirst;
				return CellMergeType.None;
			}
			// A covered cell whose main cell spans nothing throws FormatException.
			if(this.m_merged.RowSpan > 1 && this.m_merged.ColSpan > 1)
				return CellMergeType.BothMerged;
			if (this.m_merged.ColSpan > 1) return CellMergeType.HorizontalMerged;
			if (this.m_merged.RowSpan > 1) return CellMergeType.VerticalMerged;
			throw new System.FormatException("Incorrect merged cell.");
		}
	}

	/// <summary>
	/// Gets the cell merged with the given one.
	/// </summary>
	public RtfCell Merged
	{
		get
		{
			return this.m_merged;
		}
	}

	/// <summary>
	/// Gets a value indicating that the cell is a main merged, or this it is not a merged cell.
	/// </summary>
	public bool IsMainMerged
	{
		get
		{
			// Also true for unmerged cells; only covered cells return false.
			return this.m_merged == null;
		}
	}

	/// <summary>
	/// Gets a value indicating that the cell spans more than one cell.
	/// </summary>
	public bool IsMerged
	{
		get
		{
			return this.RowSpan > 1 || this.ColSpan > 1;
		}
	}

	/// <summary>
	/// Gets the number of rows that this cell spans.
	/// </summary>
	public int RowSpan { get; private set; }

	/// <summary>
	/// Gets the number of cells that this cell spans.
	/// </summary>
	public int ColSpan { get; private set; }

	/// <summary>
	/// Goes from the owning cell collection up to its parent row.
	/// </summary>
	public RtfRow Row
	{
		get
		{
			return this.Parent.Parent as RtfRow;
		}
	}

	internal Table2 Table
	{
		get
		{
			RtfRow nRow = this.Row;
			if (nRow == null) return null;
			return ((RtfNode)nRow).Parent.Parent as Table2;
		}
	}

	internal bool IsWidthSet
	{
		get
		{
			return (m_flags & CellFlags.WidthSet) != 0;
		}
	}

	/// <summary>
	/// Reads and writes the cell's own width without expanding spans or setting WidthSet; merging
	/// uses it for filler cells and copied widths.
	/// </summary>
	internal float StoredWidth
	{
		get
		{
			return m_nWidth;
		}
		set
		{
			m_nWidth = value;
		}
	}

	/// <summary>
	/// Reads and writes the right edge without the auto-width step that Right performs.
	/// </summary>
	internal float CellX
	{
		get
		{
			return m_nRight;
		}
		set
		{
			m_nRight = value;
		}
	}

	internal CellMergeType RawMergeKind
	{
		get
		{
			return this.m_mergeKind;
		}
	}

	#endregion

	// Public Methods
	#region ** Public Methods

	public bool SpanCells(int down, int across)
	{
		// Never inserts cells, so every slot in the requested block must already hold a cell.
		return this.ApplySpan(down, across, false);
	}

	/// <summary>
	/// Makes this cell the main cell of a block down rows tall and across columns wide, and returns
	/// false if this cell is a covered cell. The old block is released first, then every other slot
	/// is merged into this cell. Example: ApplySpan(2, 3, false) at row 1, column 0 covers rows 1
	/// and 2, columns 0 to 2, giving five covered cells.
	/// </summary>
	internal bool ApplySpan(int down, int across, bool bCreateCells)
	{
		if (!IsMainMerged)
		{
			return false;
		}

		// Values below 1 become 1, so ApplySpan(0, 0) removes any span.
		down = Math.Max(1, down);
		across = Math.Max(1, across);

		int rowIndex = Row.Index;
		int colIndex = Index;

		// Releases the previous block, skipping this cell at (0, 0) and any empty slot.
		if (IsMerged)
		{
			for (int nRow = 0; nRow < RowSpan; ++nRow)
			{
				for (int nCol = 0; nCol < ColSpan; ++nCol)
				{
					if (0 == nRow && 0 == nCol)
					{
						continue;
					}
					RtfCell fake = Table[rowIndex + nRow, colIndex + nCol];
					if (null == fake) continue;
					UnmergeCell(fake);
				}
			}
		}

		for (int nRow = 0; nRow < down; ++nRow)
		{
			for (int nCol = 0; nCol < across; ++nCol)
			{
				if (0 == nRow && 0 == nCol)
				{
					continue;
				}
				RtfCell fake = Table[rowIndex + nRow, colIndex + nCol];
				RtfRow row = Table.Rows[rowIndex + nRow];
				if (bCreateCells)
				{
					// An empty slot, or one holding another main cell, gets a zero-width filler
					// inserted at that column, which shifts the later cells right; a cell that is
					// already covered is reused.
					if (null == fake || fake.IsMainMerged)
					{
						fake = new RtfCell(row.Cells);
						fake.StoredWidth = 0;
						row.Cells.InsertItem(colIndex + nCol, fake);
					}
				}
				MergeCell(fake, 0 != nCol, 0 != nRow);
			}
		}
		// From here MergeType is derived from the explicit spans instead of the merge kind read
		// from RTF.
		m_mergeKind = CellMergeType.None;
		RowSpan = down;
		ColSpan = across;

		return true;
	}

	/// <summary>
	/// For a horizontal step the covered cell's right border, if it has width, moves to this cell;
	/// for a vertical step its bottom border does, and the covered cell takes this cell's own
	/// width.
	/// </summary>
	private void MergeCell(RtfCell merged, bool bH, bool bV)
	{
		// merged - the merged cell;
		// bH - true if H merge;
		// bV - true if Y merge.

		if (bH && merged.RightWidth > 0)
		{
			RightStyle = merged.RightStyle;
			RightWidth = merged.RightWidth;
			RightColor = merged.RightColor;
		}
		if (bV && merged.BottomWidth > 0)
		{
			BottomStyle = merged.BottomStyle;
			BottomWidth = merged.BottomWidth;
			BottomColor = merged.BottomColor;
		}
		if (bV)
		{
			merged.StoredWidth = m_nWidth;
		}

		// copy all cell's paragraphs
		Table2 table = Table;
		// With MergesContent set, the covered cell's paragraphs are appended here, with a
		// TextWrapBreak inserted first whenever this cell already has content.
		if (table != null && table.MergesContent)
		{
			foreach (RtfNode cc in merged.Paragraphs)
			{
				if (Paragraphs.Count > 0)
					Paragraphs.Add(new TextWrapBreak());
				Paragraphs.Add(cc);
			}
		}

		merged.m_mergeKind = CellMergeType.None;

		merged.m_merged = this;
	}

	private void UnmergeCell(RtfCell merged)
	{
		// Only the back link is cleared; borders, widths and copied paragraphs stay as they are.
		merged.m_merged = null;
	}

	/// <summary>
	/// Width implied by the cellx positions: from the previous cell's right edge (or the row's left
	/// edge for the first cell) to this cell's right edge, less spacing, both side borders and
	/// padding. Example: 250 - 100 - 2 - 1 - 1 - 6 = 140.
	/// </summary>
	internal float ComputeCellWidth()
	{
		int nColIndex = Index;
		RtfRow row = Row;
		float left = nColIndex == 0 ? row.Left : row.Cells[nColIndex - 1].m_nRight;
		return m_nRight - left - row.HorizontalSpacing - LeftWidth - RightWidth - row.HorizontalPadding;
	}

	/// <summary>
	/// Reads the cell's text after the row definitions. It stops at cell or nestcell, which add to
	/// the row's count, or at sectd, trowd, row or a nesting word, which it consumes. A token that
	/// begins content sets b, and then a paragraph is read, or a list item after listtext.
	/// </summary>
	internal void ReadCellContent(RtfReader r)
	{
		// Starting depth; any opening group deeper than this ends the cell.
		int nArB = r.Depth;
		System.Type type = null;
		bool b = false;
		string s = string.Empty;

		do
		{
			switch (r.CurrentKind)
			{
				case TokenKind.Text:
					// Non-empty text starts an implicit paragraph with type left null, so that
					// paragraph's runs are later added directly to the cell.
					if (r.CurrentValue != "")
					{
						r.ReadToken();
						b = true;
					}
					break;
				case TokenKind.ControlWord:
					{
						switch (r.CurrentText)
						{
							case "sectd":
							case "trowd":
							case "row":
							case "nesttableprops":
							case "nonesttables":
								{
									r.ReadToken();
									return;
								}
							case "nestcell":
							case "cell":
								{
									if (Row != null)
									{
										// The cell word is not consumed here;
										// RtfRowCollection.ReadCells reads past it before the next
										// cell.
										++Row.CellsRead;
									}
									return;
								}
							case "listtext":
								{
									this.Document.ResetFonts();
									type = typeof(ListItem);
									b = true;
									break;
								}
							case "pard":
								{
									this.Document.ResetFonts();
									type = typeof(Paragraph2);
									b = true;
									break;
								}
							case "field":
								{
									FieldBase tmp = FieldBase.ReadField(r, this.Paragraphs);
									if (tmp == null) break;
									this.Paragraphs.Add(tmp);
									break;
								}
							default:
								// A word that differs from the previous unknown word is consumed
								// and starts a paragraph read. The same word twice in a row counts
								// as no progress, so it is consumed and reading stops.
								b = !s.Equals(r.CurrentText);

								if (!b)
								{
									r.ReadToken();
									return;
								}
								s = r.CurrentText;
								r.ReadToken();
								break;
						}
						break;
					}
				case TokenKind.Integer:
					r.ReadToken();
					b = true;
					break;
				case TokenKind.Group:
				case TokenKind.IgnorableGroup:
					if (nArB < r.Depth)
						return;
					break;
				case TokenKind.LineBreak:
					break;

				default:
					WordDocument.SkipUnknown(r);
					break;
			}

			if (b)
			{
				int nParaG = r.Group;

				Paragraph2 tmp;
				if (type == typeof(ListItem)) tmp = new ListItem(this);
				else tmp = new Paragraph2(this);

				tmp.ReadRtf(r);

				int nestingLevel = this.Table.NestingLevel;

				// A paragraph nested deeper than this table marks the start of a nested table. The
				// saved group number goes to r.ReadToken, and a new Table2 then reads the row into
				// this cell.
				if (tmp.NestingLevel > nestingLevel)
				{
					r.ReadToken(nParaG);

					Table2 body = new Table2(this.Paragraphs);

					body.ReadRow(r);

					this.Paragraphs.Add(body);
				}
				else if (type != null)
				{
					this.Paragraphs.Add(tmp);
				}
				else
				{
					// dequeue from paragraph
					foreach (RtfNode c in tmp.Contents)
						this.Paragraphs.Add(c);
				}

				type = null;
				b = false;
			}
		} while (r.ReadRtfToken(false, false));
	}

	internal void WriteCellEnd(RtfWriter w)
	{
		// Covered cells write only the cell end, so merged text appears once, in the main cell.
		if (m_paragraphs != null && this.m_merged == null)
		{
			// A cell holding a single TextRun gets its own pard and intbl, plus ql, qc or qr from
			// the horizontal part of Alignment.
			if (m_paragraphs.Count == 1 && m_paragraphs[0] is TextRun)
			{
				w.WriteKeyword("pard");
				w.WriteKeyword("intbl");
				w.WriteKeyword("");
				switch (Alignment)
				{
					case ContentAlignment.TopLeft:
					case ContentAlignment.MiddleLeft:
					case ContentAlignment.BottomLeft:
						w.WriteKeyword("ql");
						break;
					case ContentAlignment.TopCenter:
					case ContentAlignment.MiddleCenter:
					case ContentAlignment.BottomCenter:
						w.WriteKeyword("qc");
						break;
					case ContentAlignment.TopRight:
					case ContentAlignment.MiddleRight:
					case ContentAlignment.BottomRight:
						w.WriteKeyword("qr");
						break;
				}
			}
			m_paragraphs.WriteRtf(w);
		}

		// Cells inside another cell end with nestcell; top-level cells end with cell.
		if (this.ContainingCell != null)
			w.WriteKeyword("nestcell");
		else
			w.WriteKeyword("cell");
	}

	/// <summary>
	/// Returns true when the token is a cell property it handles or ignores on purpose; false makes
	/// the caller skip the token. Pattern colors and types with the cl prefix are tried first.
	/// </summary>
	internal bool ReadCellProperty(RtfReader r)
	{
		if (this.ReadPatternColors(r, "cl"))
			return true;
		if (this.ReadPatternType(r, "cl"))
			return true;

		RtfNumberedControlWord i = r.Current as RtfNumberedControlWord;
		if (i != null)
		{
			switch (r.CurrentText)
			{
				case "clftsWidth":
				case "clpadfl":
				case "clpadft":
				case "clpadfr":
				case "clpadfb":
					return true;
				case "clwWidth":
					// RTF gives twips, and dividing by 20 gives points: clwWidth 2400 becomes 120.
					// The paddings below use the same conversion.
					m_nWidth = i.Value / 20f;
					return true;
				case "clcbpat":
					return true;
				case "clpadl":
					m_nLeftPadding = i.Value / 20f;
					return true;
				case "clpadt":
					m_nTopPadding = i.Value / 20f;
					return true;
				case "clpadr":
					m_nRightPadding = i.Value / 20f;
					return true;
				case "clpadb":
					m_nBottomPadding = i.Value / 20f;
					return true;
				default:
					return false;
			}
		}

		if (r.Current is RtfControlWord)
		{
			switch (r.CurrentText)
			{
				case "clmgf":
					m_mergeKind = CellMergeType.HorizontalFirst;
					return true;
				case "clvmgf":
					m_mergeKind = CellMergeType.VerticalFirst;
					return true;
				case "clmrg":
					m_mergeKind = CellMergeType.HorizontalMerged;
					return true;
				case "clvmrg":
					m_mergeKind = CellMergeType.VerticalMerged;
					return true;
				// Vertical alignment words change only the row part of Alignment and keep its
				// column, so clvertalc on BottomRight gives MiddleRight.
				case "clvertalt":
					switch (Alignment)
					{
						case ContentAlignment.MiddleLeft:
						case ContentAlignment.BottomLeft:
							Alignment = ContentAlignment.TopLeft;
							break;
						case ContentAlignment.MiddleCenter:
						case ContentAlignment.BottomCenter:
							Alignment = ContentAlignment.TopCenter;
							break;
						case ContentAlignment.MiddleRight:
						case ContentAlignment.BottomRight:
							Alignment = ContentAlignment.TopRight;
							break;
					}
					return true;
				case "clvertalc":
					switch (Alignment)
					{
						case ContentAlignment.TopLeft:
						case ContentAlignment.BottomLeft:
							Alignment = ContentAlignment.MiddleLeft;
							break;
						case ContentAlignment.TopCenter:
						case ContentAlignment.BottomCenter:
							Alignment = ContentAlignment.MiddleCenter;
							break;
						case ContentAlignment.TopRight:
						case ContentAlignment.BottomRight:
							Alignment = ContentAlignment.MiddleRight;
							break;
					}
					return true;
				case "clvertalb":
					switch (Alignment)
					{
						case ContentAlignment.TopLeft:
						case ContentAlignment.MiddleLeft:
							Alignment = ContentAlignment.BottomLeft;
							break;
						case ContentAlignment.TopCenter:
						case ContentAlignment.MiddleCenter:
							Alignment = ContentAlignment.BottomCenter;
							break;
						case ContentAlignment.TopRight:
						case ContentAlignment.MiddleRight:
							Alignment = ContentAlignment.BottomRight;
							break;
					}
					return true;
				case "cltxlrtb":
					this.TextDirection = RtfTextDirection.LeftToRightTopToBottom;
					return true;
				case "cltxbtlr":
					this.TextDirection = RtfTextDirection.BottomToTopLeftToRight;
					return true;
				case "cltxtbrl":
					this.TextDirection = RtfTextDirection.TopToBottomRightToLeft;
					return true;
				case "clshdrawnil":
					return true;
			}
		}

		return false;
	}

	#endregion

	// Overrides
	#region ** Overrides

	// from Rtf

	internal override void ReadRtf(RtfReader r)
	{
		// Reads definition words until cellx or until row or nestrow. Border-side words go to
		// ReadBorderSide, and any other word ReadCellProperty does not take is skipped.
		do
		{
			switch (r.CurrentKind)
			{
				case TokenKind.ControlWord:
					switch (r.CurrentText)
					{
						case "brdrnone":
						case "clmgf":
						case "clmrg":
						case "clvmgf":
						case "clvmrg":
							break;
						case "clbrdrt":
						case "clbrdrl":
						case "clbrdrr":
						case "clbrdrb":
							this.ReadBorderSide(r, r.CurrentText);
							break;
						case "nestrow":
						case "row":
							return;
						default:
							if (!this.ReadCellProperty(r))
								WordDocument.SkipUnknown(r);
							break;
					}
					break;

				case TokenKind.Integer:
					RtfNumberedControlWord i = (RtfNumberedControlWord)r.Current;
					// cellx arrives as an Integer token and ends this cell's definition, letting
					// RtfRowCollection.ReadRtf move to the next cell. Example: cellx 2880 gives a
					// right edge of 144.
					if (r.CurrentText == "cellx")
					{
						m_nRight = i.Value / 20f;
						return;
					}
					if (!this.ReadCellProperty(r))
						WordDocument.SkipUnknown(r);
					break;
				case TokenKind.LineBreak:
				case TokenKind.Group:
				case TokenKind.IgnorableGroup:
				case TokenKind.Text:
					break;
				default:
					WordDocument.SkipUnknown(r);
					break;
			}
		} while (r.ReadRtfToken(false, false));
	}

	/// <summary>
	/// Writes the definition in this order: merge kind, vertical alignment, four edges, inner and
	/// extra borders, shading, direction, width, padding, then cellx. Each border comes from the
	/// first source that has it; the last fallback is the table style's Cell frame, or its Grid
	/// frame when Cell has no border.
	/// </summary>
	internal override void WriteRtf(RtfWriter w)
	{
		int iRow = Row.Index;
		int iCol = Index;
		int iRowMax = Table.Rows.Count - 1;
		int iColMax = Row.Cells.Count - 1;

		// BothFirst shares the VerticalFirst branch and BothMerged shares the VerticalMerged
		// branch.
		switch (MergeType)
		{
			case CellMergeType.HorizontalFirst:
				w.WriteKeyword(U.clmgf);
				break;
			case CellMergeType.VerticalFirst:
			case CellMergeType.BothFirst:
				w.WriteKeyword(U.clvmgf);
				break;
			case CellMergeType.HorizontalMerged:
				w.WriteKeyword(U.clmrg);
				break;
			case CellMergeType.VerticalMerged:
			case CellMergeType.BothMerged:
				w.WriteKeyword(U.clvmrg);
				break;
		}

		switch (Alignment)
		{
			case ContentAlignment.TopLeft:
			case ContentAlignment.TopCenter:
			case ContentAlignment.TopRight:
				w.WriteKeyword("clvertalt");
				break;

			case ContentAlignment.MiddleLeft:
			case ContentAlignment.MiddleCenter:
			case ContentAlignment.MiddleRight:
				w.WriteKeyword("clvertalc");
				break;

			case ContentAlignment.BottomLeft:
			case ContentAlignment.BottomCenter:
			case ContentAlignment.BottomRight:
				w.WriteKeyword("clvertalb");
				break;
		}

		Color bgColor;
		BorderStyle bStyle;
		float bWidth;
		BorderedFrame borders;

		Table2 table = this.Table;
		BorderedFrame tableBorder = table.Style != null ? table.Style.Cell : null;
		if (tableBorder != null && !tableBorder.HasAnyBorder)
			tableBorder = table.Style.Grid;

		// A negative width marks a border switched off on this cell, so brdrnone is written
		// explicitly.
		if (TopWidth < 0)
		{
			w.WriteKeyword(U.clbrdrt);
			w.WriteKeyword(U.brdrnone);
		}
		else
		{
			// Top edge: the cell's own border; otherwise none for rows after the first; for the
			// first row, the table's border, then the row's, then the style frame.
			if (HasTopBorder)
				borders = this;
			else if (iRow != 0)
				borders = null;
			else if (table.HasTopBorder)
				borders = table;
			else
				borders = Row.HasTopBorder ? Row : tableBorder;

			if (borders != null && borders.TopWidth > 0 && borders.TopStyle != BorderStyle.Nil)
			{
				bgColor = borders.TopColor;
				bStyle = borders.TopStyle;
				bWidth = borders.TopWidth;
				w.WriteKeyword(U.clbrdrt);
				this.WriteBorder(w, bWidth, bgColor, bStyle);
			}
		}

		if (LeftWidth < 0)
		{
			w.WriteKeyword(U.clbrdrl);
			w.WriteKeyword(U.brdrnone);
		}
		else
		{
			// Left and right edges follow the same scheme by column, with no row level.
			if (HasLeftBorder)
				borders = this;
			else if (iCol != 0)
				borders = null;
			else
				borders = table.HasLeftBorder ? table : tableBorder;

			if (borders != null && borders.LeftWidth > 0 && borders.LeftStyle != BorderStyle.Nil)
			{
				bgColor = borders.LeftColor;
				bStyle = borders.LeftStyle;
				bWidth = borders.LeftWidth;
				w.WriteKeyword(U.clbrdrl);
				this.WriteBorder(w, bWidth, bgColor, bStyle);
			}
		}

		if (RightWidth < 0)
		{
			w.WriteKeyword(U.clbrdrr);
			w.WriteKeyword(U.brdrnone);
		}
		else
		{
			if (HasRightBorder)
				borders = this;
			else if (iCol != iColMax)
				borders = null;
			else
				borders = table.HasRightBorder ? table : tableBorder;

			if (borders != null && borders.RightWidth > 0 && borders.RightStyle != BorderStyle.Nil)
			{
				bgColor = borders.RightColor;
				bStyle = borders.RightStyle;
				bWidth = borders.RightWidth;
				w.WriteKeyword(U.clbrdrr);
				this.WriteBorder(w, bWidth, bgColor, bStyle);
			}
		}

		if (BottomWidth < 0)
		{
			w.WriteKeyword(U.clbrdrb);
			w.WriteKeyword(U.brdrnone);
		}
		else
		{
			if (HasBottomBorder)
				borders = this;
			else if (iRow != iRowMax)
				borders = null;
			else if (table.HasBottomBorder)
				borders = table;
			else
				borders = Row.HasBottomBorder ? Row : tableBorder;

			if (borders != null && borders.BottomWidth > 0 && borders.BottomStyle != BorderStyle.Nil)
			{
				bgColor = borders.BottomColor;
				bStyle = borders.BottomStyle;
				bWidth = borders.BottomWidth;
				w.WriteKeyword(U.clbrdrb);
				this.WriteBorder(w, bWidth, bgColor, bStyle);
			}
		}

		// Inner borders fall back from the cell to the row, the table and the style frame, and are
		// written only outside the last row (horizontal) or the last column (vertical).
		if (HasHorizontalBorder)
			borders = this;
		else if (Row.HasHorizontalBorder)
			borders = Row;
		else
			borders = table.HasHorizontalBorder ? table : tableBorder;

		if (iRow != iRowMax && borders != null && borders.HorizontalWidth > 0)
		{
			bgColor = borders.HorizontalColor;
			bStyle = borders.HorizontalStyle;
			bWidth = borders.HorizontalWidth;
			w.WriteKeyword("");
			this.WriteBorder(w, bWidth, bgColor, bStyle);
		}

		if (HasVerticalBorder)
			borders = this;
		else if (Row.HasVerticalBorder)
			borders = Row;
		else
			borders = table.HasVerticalBorder ? table : tableBorder;

		if (iCol != iColMax && borders != null && borders.VerticalWidth > 0 && borders.VerticalStyle != BorderStyle.Nil)
		{
			bgColor = borders.VerticalColor;
			bStyle = borders.VerticalStyle;
			bWidth = borders.VerticalWidth;
			w.WriteKeyword("");
			this.WriteBorder(w, bWidth, bgColor, bStyle);
		}

		if (HasGlBorder)
			borders = this;
		else if (Row.HasGlBorder)
			borders = Row;
		else
			borders = table.HasGlBorder ? table : tableBorder;

		if (borders != null && borders.GlBorderWidth > 0 && borders.GlBorderStyle != BorderStyle.Nil)
		{
			bgColor = borders.GlBorderColor;
			bStyle = borders.GlBorderStyle;
			bWidth = borders.GlBorderWidth;
			w.WriteKeyword("");
			this.WriteBorder(w, bWidth, bgColor, bStyle);
		}

		if (HasGrBorder)
			borders = this;
		else if (Row.HasGrBorder)
			borders = Row;
		else
			borders = table.HasGrBorder ? table : tableBorder;

		if (borders != null && borders.GrBorderWidth > 0 && borders.GrBorderStyle != BorderStyle.Nil)
		{
			bgColor = borders.GrBorderColor;
			bStyle = borders.GrBorderStyle;
			bWidth = borders.GrBorderWidth;
			w.WriteKeyword("");
			this.WriteBorder(w, bWidth, bgColor, bStyle);
		}

		// Shading comes from the first of the cell, row and table whose color alpha is above zero,
		// otherwise from the style frame.
		if (this.BackgroundColor.A > 0)
			borders = this;
		else if (Row.BackgroundColor.A > 0)
			borders = Row;
		else
			borders = table.BackgroundColor.A > 0 ? table : tableBorder;

		if (borders != null)
		{
			borders.WritePatternColors(w, "cl");
			borders.WriteShading(w, "cl");
		}

		switch (TextDirection)
		{
			case RtfTextDirection.LeftToRightTopToBottom:
				w.WriteKeyword("cltxlrtb");
				break;
			case RtfTextDirection.BottomToTopLeftToRight:
				w.WriteKeyword("cltxbtlr");
				break;
			case RtfTextDirection.TopToBottomRightToLeft:
				w.WriteKeyword("cltxtbrl");
				break;
		}

		w.WriteKeywordI("clftsWidth", 3);
		// A covered cell writes width 0 through Width, and a negative stored width is written as
		// -1.
		w.WriteKeywordT("clwWidth", m_nWidth >= 0 ? this.Width : -1);

		// Padding is written only when some side is positive, and then all four sides are written
		// with their unit words.
		if (m_nLeftPadding > 0 || m_nTopPadding > 0 || m_nRightPadding > 0 || m_nBottomPadding > 0)
		{
			w.WriteKeywordT("clpadl", m_nLeftPadding);
			w.WriteKeywordT("clpadt", m_nTopPadding);
			w.WriteKeywordT("clpadr", m_nRightPadding);
			w.WriteKeywordT("clpadb", m_nBottomPadding);
			w.WriteKeywordI("clpadfl", 3);
			w.WriteKeywordI("clpadft", 3);
			w.WriteKeywordI("clpadfr", 3);
			w.WriteKeywordI("clpadfb", 3);
		}

		// cellx comes last because it closes the definition, which is where ReadRtf stops.
		w.WriteKeywordT("cellx", m_nRight);
		w.WriteEnd();
	}

	// from Xml

	internal override void ReadXml(XmlReader r)
	{
	}

	internal override void WriteXml(XmlWriter w)
	{
	}

	// from Text

	internal override void ReadText(TextReader r)
	{
	}

	internal override void WriteText(TextWriter w)
	{
		// Covered cells contribute no text.
		if (m_paragraphs != null && this.m_merged == null)
			m_paragraphs.WriteText(w);
	}

	/// <summary>
	/// Gets or sets the cell foreground color.
	/// </summary>
	public override Color ForegroundColor
	{
		// Uses the first non-transparent color among the cell, row and table, and otherwise
		// returns fully transparent white; BackgroundColor and PatternType below fall back in the
		// same order.
		get
		{
			if (!ThemeColor.IsTransparent(base.ForegroundColor))
				return base.ForegroundColor;

			if (!ThemeColor.IsTransparent(Row.ForegroundColor))
				return Row.ForegroundColor;

			if (!ThemeColor.IsTransparent(Table.ForegroundColor))
				return Table.ForegroundColor;

			return Color.FromArgb(0, 255, 255, 255);
		}
		set
		{
			base.ForegroundColor = value;
		}
	}

	/// <summary>
	/// Gets or sets the shading color of the cell.
	/// </summary>
	public override Color BackgroundColor
	{
		get
		{
			if (!ThemeColor.IsTransparent(base.BackgroundColor))
				return base.BackgroundColor;

			if (!ThemeColor.IsTransparent(Row.BackgroundColor))
				return Row.BackgroundColor;

			if (!ThemeColor.IsTransparent(Table.BackgroundColor))
				return Table.BackgroundColor;

			return Color.FromArgb(0, 255, 255, 255);
		}
		set
		{
			base.BackgroundColor = value;
		}
	}

	/// <summary>
	/// Gets or sets the shading pattern of the cell.
	/// </summary>
	public override RtfPatternType PatternType
	{
		get
		{
			if (base.PatternType != RtfPatternType.Automatic)
				return base.PatternType;

			if (Row.PatternType != RtfPatternType.Automatic)
				return Row.PatternType;

			if (Table.PatternType != RtfPatternType.Automatic)
				return Table.PatternType;

			return RtfPatternType.Automatic;
		}
		set
		{
			base.PatternType = value;
		}
	}

	internal override void Reset()
	{
		base.Reset();
		this.Initialize();
	}

	internal override void RegisterColors(DocumentContext r)
	{
		// The main cell first copies its borders, colors and pattern to every covered cell so that
		// they write matching definitions; each slot of the block must hold a cell.
		if (this.IsMerged)
		{
			int rowIndex = Row.Index;
			int colIndex = Index;
			for (int nRow = 0; nRow < RowSpan; ++nRow)
			{
				for (int nCol = 0; nCol < ColSpan; ++nCol)
				{
					if (nRow != 0 || nCol != 0)
					{
						RtfCell o = Table[rowIndex + nRow, colIndex + nCol];

						o.LeftColor = LeftColor;
						o.LeftStyle = LeftStyle;
						o.LeftWidth = LeftWidth;
						o.TopColor = TopColor;
						o.TopStyle = TopStyle;
						o.TopWidth = TopWidth;
						o.RightColor = RightColor;
						o.RightStyle = RightStyle;
						o.RightWidth = RightWidth;
						o.BottomColor = BottomColor;
						o.BottomStyle = BottomStyle;
						o.BottomWidth = BottomWidth;
						o.ForegroundColor = ForegroundColor;
						o.BackgroundColor = BackgroundColor;
						o.PatternType = PatternType;
					}
				}
			}
		}

		if (m_paragraphs != null)
		{
			m_paragraphs.RegisterColors(r);
		}

		base.RegisterColors(r);
	}

	#endregion

	[Flags]
	private enum CellFlags : byte
	{
		WidthSet = 1,
	}
}
