/*
 * Holds the cells of one RTF row; its parent is an RtfRow whose collection's parent is the Table2.
 * ReadRtf parses the cl-prefixed definition words into RtfCell objects, reusing existing cells by
 * position, and then ReadCells fills each cell's content in turn. Adding a cell raises the table's
 * ColumnCount when this row has more cells.
 */
using System;
using System.Xml;
using System.IO;

internal class RtfRowCollection : RtfObjectCollection
{
	internal RtfRowCollection(RtfRow row)
		: base(row)
	{
	}

	internal RtfRow OwnerRow
	{
		get
		{
			return this.Parent as RtfRow;
		}
	}

	internal Table2 Table
	{
		get
		{
			RtfRow row = this.OwnerRow;
			if (row == null) return null;
			return ((RtfNode)row).Parent.Parent as Table2;
		}
	}

	internal void ReadCells(RtfReader r)
	{
		int nArB = r.Depth;

		// Stops early when reading has returned to the starting depth or the tokens run out, so
		// later cells can stay empty.
		for (int nIndex = 0; nIndex < Count; nIndex++)
		{
			this[nIndex].ReadCellContent(r);
			if (nArB >= r.Depth || !r.ReadRtfToken(false, false))
			{
				break;
			}
		}
	}

	// from Rtf

	internal override void ReadRtf(RtfReader r)
	{
		int n = 0;

		// Tables below nesting level 2 start from an empty cell list; deeper levels keep their
		// cells, and definitions are read into them again.
		if (Table.NestingLevel < 2)
			this.Clear();

		// Each pass reads one definition up to its cellx; the loop ends at the first word that is
		// not cl-prefixed and longer than two characters.
		while (r.CurrentText.Length > 2 && r.CurrentText.StartsWith("cl", StringComparison.Ordinal))
		{
			bool exists = n < this.Count;
			RtfCell cell;
			if (exists)
				cell = this[n];
			else
				cell = new RtfCell(this);

			cell.ReadRtf(r);

			if (!exists)
				this.Add(cell);

			++n;

			do
			{
				if (!r.ReadRtfToken(false, false))
					return;
			} while (r.IsIgnorable);
		}

		if (Table.NestingLevel <= 1)
			ReadCells(r);
	}

	internal override void WriteRtf(RtfWriter w)
	{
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
	}

	/// <summary>
	/// Gets or sets a cell.
	/// </summary>
	/// <param name="index">An index of the cell to get or set.</param>
	public new RtfCell this[int index]
	{
		get
		{
			return (RtfCell)base[index];
		}
		set
		{
			base[index] = value;
		}
	}

	public override RtfObjectCollection Clone(RtfNode owner)
	{
		if (!(owner is RtfRow))
			throw new FormatException("The owner is RTF row only.");

		RtfRowCollection cells = ((RtfRow)owner).Cells;
		cells.Clear();
		for (int nC = 0; nC < this.Count; ++nC)
		{
			RtfCell cell = (RtfCell)this[nC].Clone();
			cells.Add(cell);
		}

		return cells;
	}

	internal override bool ValidateItem(RtfNode a)
	{
		if (!(a is RtfCell))
			throw new ArgumentException("Need real RTF cell object.");

		return base.ValidateItem(a);
	}

	internal override void OnItemAdded(RtfNode a)
	{
		Table2 table = this.Table;
		if (table != null)
			table.ColumnCount = Math.Max(Count, table.ColumnCount);
	}
}
