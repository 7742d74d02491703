/*
 * Represents a column break. Its RTF output is the column control word, its XML output is a w:br
 * element of type column, and plain text output and reading from any format do nothing.
 */
using System.Xml;
using System.IO;

internal class ColumnBreak : BreakNode
{
	public ColumnBreak()
	{
	}

	internal ColumnBreak(RtfNode s)
		: base(s)
	{
	}

	// from RTF

	internal override void ReadRtf(RtfReader r)
	{
	}

	internal override void WriteRtf(RtfWriter w)
	{
		w.WriteKeyword("column");
	}

	// from Xml

	internal override void ReadXml(XmlReader r)
	{
	}

	internal override void WriteXml(XmlWriter w)
	{
		string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
		w.WriteStartElement("w", "br", ns);
		w.WriteAttributeString("w", "type", ns, "column");
		w.WriteEndElement();
	}

	// from Text

	internal override void ReadText(TextReader r)
	{
	}

	internal override void WriteText(TextWriter w)
	{
	}
}
