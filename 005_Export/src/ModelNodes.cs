using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

/// <summary>A break in the text flow: page, column or line.</summary>
internal abstract class BreakNode : RtfNode
{
	internal BreakNode()
	{
	}

	internal BreakNode(RtfNode parent) : base(parent)
	{
	}
}

/// <summary>
/// One end of a bookmark. RTF writes it as {\*\bkmkstart name} or {\*\bkmkend name}, Word 2003
/// XML as an annotation; DOCX is written by DocxPackageWriter.
/// </summary>
internal abstract class BookmarkMarker : RtfNode, ILayoutable, IRtfWritable
{
	private string name;
	private int id;

	internal BookmarkMarker(string name)
	{
		this.name = name;
	}

	internal BookmarkMarker(RtfNode parent) : base(parent)
	{
	}

	public string Name
	{
		get { return name ?? string.Empty; }
		set { name = value; }
	}

	/// <summary>The id that ties a start to its end in DOCX.</summary>
	public int Id
	{
		get { return id; }
		set { id = value; }
	}

	internal abstract string Keyword { get; }

	// The reader stands on the keyword; the name is the text up to the end of the group.
	internal override void ReadRtf(RtfReader reader)
	{
		int depth = reader.Depth;
		while (reader.Read())
		{
			if (reader.CurrentKind == TokenKind.Text)
				name = (name ?? string.Empty) + reader.CurrentValue;
			else if (reader.Current is RtfGroup && ((RtfGroup)reader.Current).IsClosing && reader.Depth < depth)
				break;
		}
		name = Name.Trim();
	}

	internal override void WriteRtf(RtfWriter writer)
	{
		writer.WriteIgnorableGroupStart();
		writer.WriteControlWord(Keyword);
		writer.WriteText(Name, true, false);
		writer.WriteGroupEnd();
	}

	internal override void ReadXml(XmlReader reader)
	{
	}

	internal override void WriteXml(XmlWriter writer)
	{
		writer.WriteStartElement("aml", "annotation", "http://schemas.microsoft.com/aml/2001/core");
		writer.WriteAttributeString("aml", "id", "http://schemas.microsoft.com/aml/2001/core", id.ToString());
		writer.WriteAttributeString("w", "type", DocumentContext.WordmlNamespace, this is BookmarkStart ? "Word.Bookmark.Start" : "Word.Bookmark.End");
		if (this is BookmarkStart)
			writer.WriteAttributeString("w", "name", DocumentContext.WordmlNamespace, Name);
		writer.WriteEndElement();
	}

	internal override void ReadText(TextReader reader)
	{
	}

	internal override void WriteText(TextWriter writer)
	{
	}
}

internal class BookmarkStart : BookmarkMarker
{
	public BookmarkStart(string name) : base(name)
	{
	}

	internal BookmarkStart(RtfNode parent) : base(parent)
	{
	}

	internal override string Keyword
	{
		get { return "bkmkstart"; }
	}
}

internal class BookmarkEnd : BookmarkMarker
{
	public BookmarkEnd(string name) : base(name)
	{
	}

	internal BookmarkEnd(RtfNode parent) : base(parent)
	{
	}

	internal override string Keyword
	{
		get { return "bkmkend"; }
	}
}

/// <summary>The names of the bookmarks of a document.</summary>
internal class BookmarkTable
{
	private readonly HashSet<string> names = new HashSet<string>();

	public void Add(BookmarkMarker bookmark)
	{
		names.Add(bookmark.Name);
	}

	public bool Contains(string name)
	{
		return names.Contains(name);
	}
}

/// <summary>The shapes of a drawing group (\shpgrp).</summary>
internal class ShapeCollection : RtfObjectCollection
{
	internal ShapeCollection(RtfNode owner) : base(owner)
	{
	}

	public new WordShape this[int index]
	{
		get { return (WordShape)base[index]; }
	}

	public override RtfObjectCollection Clone(RtfNode owner)
	{
		ShapeCollection shapes = new ShapeCollection(owner);
		foreach (RtfNode shape in this)
			shapes.Add(shape.Clone());
		return shapes;
	}

	internal override void ReadRtf(RtfReader reader)
	{
	}

	internal override void WriteRtf(RtfWriter writer)
	{
		foreach (RtfNode shape in this)
			shape.WriteRtf(writer);
	}

	internal override void ReadXml(XmlReader reader)
	{
	}

	internal override void WriteXml(XmlWriter writer)
	{
		foreach (RtfNode shape in this)
			shape.WriteXml(writer);
	}

	internal override void ReadText(TextReader reader)
	{
	}

	internal override void WriteText(TextWriter writer)
	{
		foreach (RtfNode shape in this)
			shape.WriteText(writer);
	}
}

/// <summary>A point of a shape outline; a curve point is a Bezier control or end point.</summary>
internal struct CurvePoint
{
	private readonly float x;
	private readonly float y;
	private readonly bool isCurve;

	public CurvePoint(float x, float y) : this(x, y, false)
	{
	}

	public CurvePoint(float x, float y, bool isCurve)
	{
		this.x = x;
		this.y = y;
		this.isCurve = isCurve;
	}

	public float X
	{
		get { return x; }
	}

	public float Y
	{
		get { return y; }
	}

	public bool IsCurve
	{
		get { return isCurve; }
	}
}

/// <summary>The document variables (\docvar) by name.</summary>
internal class RtfDocumentVariableTable : Dictionary<string, string>
{
}

/// <summary>Tells of a page added to the document, with the content of its section.</summary>
internal class ChangeTracker : EventArgs
{
	private readonly ParagraphCollection elements;

	internal ChangeTracker(ParagraphCollection elements)
	{
		this.elements = elements;
	}

	internal ParagraphCollection Elements
	{
		get { return elements; }
	}
}

internal delegate void PageAddedHandler(object sender, ChangeTracker e);
