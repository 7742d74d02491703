/*
 * Holds a document's summary properties and moves them between RTF, XML and a default state. Each
 * string getter turns a null field into an empty string, and WriteRtf skips any field whose length
 * is then zero. ReadRtf walks the tokens of an info group: it remembers the last control word it
 * saw, and the text token that follows is stored in the field of that name. WriteRtf writes each
 * field back as its own nested group. The XML methods handle a smaller set of fields in the office
 * namespace, and Reset restores the defaults set at construction.
 */
using System;
using System.ComponentModel;
using System.Xml;
using System.IO;

/// <summary>
/// DocumentInfo implement for Rtf
/// </summary>
internal class DocumentProperties2 : RtfNode, DocumentProperties
{
	/// <summary>
	/// Backing fields. A null string here reads as empty through its property, and both writers
	/// treat null or empty as not present.
	/// </summary>
	private string _title;
	private string _author;
	private string _operator;
	/// <summary>
	/// Both times start as the construction time and change only when a timestamp is read or the
	/// property is set.
	/// </summary>
	private DateTime _createTime;
	private DateTime _revisionTime;
	private string _subject;
	/// <summary>
	/// Null until set or read. The Keywords getter hands out a new zero-length array in that case.
	/// </summary>
	private string[] _keywords;
	private string _company;
	private string _manager;
	private string _comment;
	/// <summary>
	/// Zero means WriteRtf writes no version group.
	/// </summary>
	private int _version;

	internal DocumentProperties2(WordDocument owner):base(owner)
	{
		InitJustCreated();
	}

	/// <summary>
	/// Shared by the constructor and Reset, so both leave the same defaults: a placeholder title,
	/// one string for both author and last editor, and both timestamps at the current local time.
	/// </summary>
	private void InitJustCreated()
	{
		_title = "Unknown";
		_author = _operator = "C1Word";
		_createTime = _revisionTime = DateTime.Now;
		_subject = null;
		_keywords = null;
		_company = null;
		_manager = null;
		_comment = null;
		_version = 0;
	}

	/// <summary>
	/// Get/Set the title of the document
	/// </summary>
	[DefaultValue("Unknown")]
	public string Title
	{
		get
		{
			// Null is turned into empty, so the length checks in WriteRtf never see null. The
			// other string getters follow the same pattern.
			return ( _title != null ) ? _title : string.Empty;
		}
		set
		{
			_title = value;
		}
	}
	/// <summary>
	/// Get/Set the author of the document
	/// </summary>
	[DefaultValue("C1Word")]
	public string Author
	{
		get
		{
			return ( _author != null ) ? _author : string.Empty;
		}
		set
		{
			_author = value;
		}
	}
	/// <summary>
	/// Get/Set last modified author of the document
	/// </summary>
	[DefaultValue("C1Word")]
	public string LastModifiedBy
	{
		get
		{
			return ( _operator != null ) ? _operator : string.Empty;
		}
		set
		{
			_operator = value;
		}
	}
	/// <summary>
	/// Get/Set time this document was created
	/// </summary>
	public DateTime CreationTime
	{
		get
		{
			return _createTime;
		}
		set
		{
			_createTime = value;
		}
	}
	/// <summary>
	/// Get/Set time this document was last modified
	/// </summary>
	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public DateTime RevisionTime
	{
		get
		{
			return _revisionTime;
		}
		set
		{
			_revisionTime = value;
		}
	}
	/// <summary>
	/// Get/Set the subject of the document
	/// </summary>
	[DefaultValue("")]
	public string Subject
	{
		get
		{
			return ( _subject != null ) ? _subject : string.Empty;
		}
		set
		{
			_subject = value;
		}
	}
	/// <summary>
	/// Get/Set keywords associated with this document
	/// </summary>
	public string[] Keywords
	{
		get
		{
			// Each call made while no keywords are stored returns a new empty array, so changes
			// made to that array are not kept.
			return ( _keywords != null ) ? _keywords : new string[0];
		}
		set
		{
			_keywords = value;
		}
	}
	/// <summary>
	/// Get/Set organization this document was created for
	/// </summary>
	[DefaultValue("")]
	public string Company
	{
		get
		{
			return ( _company != null ) ? _company : string.Empty;
		}
		set
		{
			_company = value;
		}
	}
	/// <summary>
	/// Get/Set the manager in charge of the document
	/// </summary>
	[DefaultValue("")]
	public string Manager
	{
		get
		{
			return ( _manager != null ) ? _manager : string.Empty;
		}
		set
		{
			_manager = value;
		}
	}
	/// <summary>
	/// Get/Set comment of the document
	/// </summary>
	[DefaultValue("")]
	public string Comments
	{
		get
		{
			return ( _comment != null ) ? _comment : string.Empty;
		}
		set
		{
			_comment = value;
		}
	}
	/// <summary>
	/// Rtf version number
	/// </summary>
	[DefaultValue(0)]
	public int Version
	{
		get
		{
			return _version;
		}
		set
		{
			_version = value;
		}
	}

	/// <summary>
	/// Reads one info group token by token and returns when a closing group takes the reader below
	/// the starting depth. A control word other than a timestamp sets name, and the next text token
	/// goes into the field of that name. For example, the tokens title then Report put Report in
	/// the title field. Text that follows an unrecognised control word is dropped.
	/// </summary>
	internal override void ReadRtf(RtfReader reader)
	{
		string name = string.Empty;
		int deep = reader.Depth;
		while( reader.Read(true, false) )
		{
			switch(reader.CurrentKind)
			{
				case TokenKind.ControlWord:
				{
					RtfControlWord dest = (RtfControlWord)reader.Current;
					switch(dest.Value)
					{
						case "creatim":
							DateValue dt = new DateValue();
							// DateValue parses the timestamp from the reader, and only its
							// resulting Value is kept.
							dt.ReadRtf(reader);
							_createTime = dt.Value;
							break;
						case "revtim":
							DateValue dt2 = new DateValue();
							dt2.ReadRtf(reader);
							_revisionTime = dt2.Value;
							break;
						default:
							// Name is not cleared after use, so each further text token under the
							// same word replaces the field again.
							name = dest.Value;
							break;
					}
					break;
				}
				case TokenKind.Text:
				{
					RtfTextNode text = (RtfTextNode)reader.Current;
					switch(name)
					{
						case "title":
							_title = text.Value;
							break;
						case "author":
							_author = text.Value;
							break;
						case "operator":
							_operator = text.Value;
							break;
						case "subject":
							_subject = text.Value;
							break;
						case "keywords":
							// Splits on both commas and semicolons and keeps empty pieces. For
							// example, a,,b;c gives the four entries a, empty, b and c.
							_keywords = text.Value.Split(new char[] {',', ';'});
							break;
						case "company":
							_company = text.Value;
							break;
						case "manager":
							_manager = text.Value;
							break;
						case "doccomm":
							_comment = text.Value;
							break;
					}
					break;
				}
				case TokenKind.Integer:
				{
					RtfNumberedControlWord integer = (RtfNumberedControlWord)reader.Current;
					// Only a numbered control word spelled version is stored. Other numbered words
					// inside the group are ignored.
					if(reader.CurrentText == "version")
					{
						_version = integer.Value;
					}
					break;
				}
				case TokenKind.Group:
				{
					RtfGroup group = (RtfGroup)reader.Current;
					// A closing group below the entry depth ends the info group. Any other group
					// token must leave the depth at or above the starting level, or ThrowIfNotRtf
					// is given false.
					if(deep > reader.Depth && group.IsClosing)
						return;
					DocumentContext.ThrowIfNotRtf(deep <= reader.Depth);
					break;
				}
				case TokenKind.IgnorableGroup:
				{
					RtfGroup group = (RtfGroup)reader.Current;
					break;
				}
				case TokenKind.LineBreak:
				{
					break;
				}
				case TokenKind.Separator:
				{
					break;
				}
			}
		}
	}

	/// <summary>
	/// Writes one braced info group with each property in its own braced child. Text fields are
	/// written only when non-empty, the two timestamps are always written, and version is written
	/// only when it is non-zero.
	/// </summary>
	internal override void WriteRtf(RtfWriter writer)
	{
		writer.Begin();
		writer.WriteControl("info");
		if(Title.Length > 0)
		{
			writer.Begin();
			writer.WriteControl("title");
			writer.WriteText(Title, true, false);
			writer.End();
		}
		if(Author.Length > 0)
		{
			writer.Begin();
			writer.WriteControl("author");
			writer.WriteText(Author, true, false);
			writer.End();
		}
		if(LastModifiedBy.Length > 0)
		{
			writer.Begin();
			writer.WriteControl("operator");
			writer.WriteText(LastModifiedBy, true, false);
			writer.End();
		}
		writer.Begin();
		writer.WriteControl("creatim");
		new DateValue(_createTime).WriteRtf(writer);
		writer.End();
		writer.Begin();
		writer.WriteControl("revtim");
		new DateValue(_revisionTime).WriteRtf(writer);
		writer.End();
		if(Subject.Length > 0)
		{
			writer.Begin();
			writer.WriteControl("subject");
			writer.WriteText(Subject, true, false);
			writer.End();
		}
		if(Keywords.Length > 0)
		{
			writer.Begin();
			writer.WriteControl("keywords");
			// Each keyword is trimmed, null and blank entries are skipped, and the rest are joined
			// with commas, which ReadRtf splits on.
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			for(int n = 0; n < Keywords.Length; n++)
			{
				string word = Keywords[n];
				if(word != null && word.Trim().Length > 0)
				{
					if(n > 0)
						sb.Append(',');
					sb.Append(word.Trim());
				}
			}
			writer.WriteText(sb.ToString(), true, false);
			writer.End();
		}
		if(_version != 0)
		{
			writer.Begin();
			writer.WriteControl("version", _version);
			writer.End();
		}
		if(Company.Length > 0)
		{
			writer.Begin();
			writer.WriteControl("company");
			writer.WriteText(Company, true, false);
			writer.End();
		}
		if(Manager.Length > 0)
		{
			writer.Begin();
			writer.WriteControl("manager");
			writer.WriteText(Manager, true, false);
			writer.End();
		}
		if(Comments.Length > 0)
		{
			writer.Begin();
			writer.WriteControl("doccomm");
			writer.WriteText(Comments, true, false);
			writer.End();
		}
		writer.End();
	}

	/// <summary>
	/// Reads element by element until the reader itself ends and picks out the known names.
	/// LastAuthor is matched but nothing is stored from it.
	/// </summary>
	internal override void ReadXml(XmlReader reader)
	{
		while( reader.Read() )
		{
			if( reader.NodeType == XmlNodeType.Element)
			{
				switch(reader.Name)
				{
					case "Title":
						_title = reader.ReadString();
						break;
					case "Author":
						_author = reader.ReadString();
						break;
					case "LastAuthor":
						break;
					case "Created":
						DateValue dt = new DateValue();
						dt.ReadXml(reader);
						_createTime = dt.Value;
						break;
					case "LastSaved":
						DateValue dt2 = new DateValue();
						dt2.ReadXml(reader);
						_revisionTime = dt2.Value;
						break;
					case "Company":
						_company = reader.ReadString();
						break;
				}
			}
		}
	}

	internal override void WriteXml(XmlWriter writer)
	{
		// Every element is written with the o prefix in this namespace.
		string schemaWord = "urn:schemas-microsoft-com:office:office";
		writer.WriteStartElement("o", "DocumentProperties", schemaWord);
		if(_title != null && _title.Length > 0)
		{
			writer.WriteStartElement("o", "Title", schemaWord);
			writer.WriteString(_title);
			writer.WriteEndElement();
		}
		// The author value is written twice, as Author and as LastAuthor. The last-editor field is
		// not used by the XML writer.
		if(_author != null && _author.Length > 0)
		{
			writer.WriteStartElement("o", "Author", schemaWord);
			writer.WriteString(_author);
			writer.WriteEndElement();
			writer.WriteStartElement("o", "LastAuthor", schemaWord);
			writer.WriteString(_author);
			writer.WriteEndElement();
		}
		// The creation and saved times are written even when nothing else is.
		writer.WriteStartElement("o", "Created", schemaWord);
		new DateValue(_createTime).WriteXml(writer);
		writer.WriteEndElement();
		writer.WriteStartElement("o", "LastSaved", schemaWord);
		new DateValue(_revisionTime).WriteXml(writer);
		writer.WriteEndElement();
		if(_company != null && _company.Length > 0)
		{
			writer.WriteStartElement("o", "Company", schemaWord);
			writer.WriteString(_company);
			writer.WriteEndElement();
		}
		writer.WriteEndElement();
	}

	internal override void ReadText(TextReader reader)
	{
	}

	internal override void WriteText(TextWriter writer)
	{
	}

	/// <summary>
	/// Clears the base state first and then reapplies the construction defaults.
	/// </summary>
	internal override void Reset()
	{
		base.Reset();
		this.InitJustCreated();
	}
}
