/*
 * Line break node, which RtfCell.MergeCell inserts between contents copied from covered cells. XML
 * output is a text-wrapping w:br that clears all, text output is one line end, and reading does
 * nothing.
 */
using System.Xml;
using System.IO;

internal class TextWrapBreak : BreakNode, ILayoutable, IRtfWritable
{
	public TextWrapBreak()
	{
	}

	internal TextWrapBreak(RtfNode s)
		: base(s)
	{
	}

	// from RTF

	internal override void ReadRtf(RtfReader r)
	{
	}

	internal override void WriteRtf(RtfWriter w)
	{
		// Outside any cell but inside a row it writes line; inside a cell, or outside any row, it
		// writes par.
		if (this.ContainingCell == null && this.ContainingRow != null)
			w.WriteKeyword("line");
		else
			w.WriteKeyword("par");
	}

	// from Xml

	internal override void ReadXml(XmlReader r)
	{
	}

	internal override void WriteXml(XmlWriter w)
	{
		string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
		w.WriteStartElement("w", "br", ns);
		w.WriteAttributeString("w", "type", ns, "text-wrapping");
		w.WriteAttributeString("w", "clear", ns, "all");
		w.WriteEndElement();
	}

	// from Text

	internal override void ReadText(TextReader r)
	{
	}

	internal override void WriteText(TextWriter w)
	{
		w.WriteLine();
	}
}
