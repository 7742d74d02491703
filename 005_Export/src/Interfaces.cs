using System.Drawing;

/// <summary>What draws elements: the shape an element belongs to.</summary>
internal interface Canvas2
{
}

/// <summary>A node that writes itself to RTF as a unit of the body.</summary>
internal interface IRtfWritable
{
}

/// <summary>A node that groups other nodes.</summary>
internal interface GroupNode
{
}

/// <summary>A node that stands inside a paragraph: runs, breaks, fields, pictures.</summary>
internal interface ILayoutable
{
}

/// <summary>An entry of the list table.</summary>
internal interface IRtfListItem
{
}

/// <summary>A node whose content fields are read into.</summary>
internal interface IFieldHost
{
	/// <summary>Reads the current token as a property of the host; false if it is none.</summary>
	bool TryReadContent(RtfReader reader);

	void Add(RtfNode node);
}

/// <summary>A section that holds the table of contents field.</summary>
internal interface FieldHost
{
	TocField Toc { get; set; }
}

/// <summary>A field with arguments in its field code.</summary>
internal interface ArgumentedField
{
	void Read(string[] split);

	void Write(out string fieldCommand);
}

/// <summary>The summary information of a document.</summary>
internal interface DocumentProperties
{
	string Title { get; set; }
	string Subject { get; set; }
	string Author { get; set; }
	string[] Keywords { get; set; }
	string Comments { get; set; }
	string LastModifiedBy { get; set; }
	string Company { get; set; }
	string Manager { get; set; }
	System.DateTime CreationTime { get; set; }
	System.DateTime RevisionTime { get; set; }
}
