/*
 * Represents a whole document: the root section, the header tables that describe its fonts,
 * colours, styles, lists and revisions, and document-level settings. ReadToken receives header
 * tokens that the base section reader declines, and it replaces each table with a freshly read
 * one. WriteRtf writes the header in a fixed order, then page size and margins, then the section
 * content through the base class. WriteXml wraps info, fonts and the body in an XML document.
 * Clear and Reset empty the tables and restore the default settings.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

/// <summary>
/// Whole RTF RTF Document object
/// </summary>
internal class WordDocument : SectionProperties
{
	/// <summary>
	/// Default generator text, restored by InitJustCreated.
	/// </summary>
	private const string DefaultProduction = "C1.Word";
	private DocumentProperties2 _info;
	private string _produce;
	/// <summary>
	/// Null until a listtable group is read or Lists is set. WriteRtf and RegisterColors both skip
	/// it while it is null.
	/// </summary>
	private ListTable _destinations;
	private FontTable _fonts;
	private RtfColorTable _colors;
	private StyleSheet _styles;
	private int _maxLatentStyles;
	private bool _lockdef;
	private List<int> _revisions;
	private int _rootRevision;
	internal RtfDocumentVariableTable documentVariables;
	private int _defaultLanguage;
	private int _ansiEncoding;
	private CultureInfo _cultureInfo;
	/// <summary>
	/// A counter raised by the Version setter and by Add when a new section is pending. It is
	/// separate from the RTF version, which is fixed at 1.
	/// </summary>
	private int _version;
	private DocumentContext _owner;

	/// <summary>
	/// Constructor
	/// </summary>
	/// <param name="owner">owner of this object</param>
	internal WordDocument(DocumentContext owner)
	{
		_owner = owner;
		_revisions = new List<int>();
		_info = new DocumentProperties2(this);
		_fonts = new FontTable(this);
		_colors = new RtfColorTable(this);
		_styles = new StyleSheet(this);
		documentVariables = new RtfDocumentVariableTable();
		// InitJustCreated sets the fields directly, so constructing the document does not notify
		// the owner.
		this.InitJustCreated();
	}

	private void InitJustCreated()
	{
		_defaultLanguage = 1033;		// default local id
		_version = 1;
		_produce = DefaultProduction;
	}

	public int Version
	{
		get
		{
			return _version;
		}
		set
		{
			_version = value;
			// Every assignment notifies the owner, even when the value is unchanged.
			_owner.DocumentChanged();
		}
	}

	public int RtfVersion
	{
		get
		{
			return 1;
		}
		// Values up to 1 are accepted and ignored, because the getter always reports 1. Anything
		// higher throws.
		set
		{
			if(value > 1)
				throw new ArgumentOutOfRangeException("Not support version.");
		}
	}

	public int AnsiCodePage
	{
		get
		{
			return _ansiEncoding;
		}
		set
		{
			_ansiEncoding = value;
		}
	}

	internal ListTable Lists
	{
		get
		{
			return _destinations;
		}
		set
		{
			_destinations = value;
		}
	}
	
	internal FontTable Fonts
	{
		get
		{
			return _fonts;
		}
	}

	internal RtfColorTable Colors
	{
		get
		{
			return _colors;
		}
	}

	internal StyleSheet Styles
	{
		get
		{
			return _styles;
		}
	}

	internal RtfDocumentVariableTable Variables
	{
		get
		{
			return documentVariables;
		}
	}

	internal DocumentProperties2 Info
	{
		get
		{
			return _info;
		}
	}

	internal string Generator
	{
		get
		{
			return _produce;
		}
		set
		{
			_produce = value;
		}
	}

	internal CultureInfo Culture
	{
		get
		{
			// Falls back to the current UI culture when no usable deflang value was read.
			if(_cultureInfo == null)
				return CultureInfo.CurrentUICulture;
			return _cultureInfo;
		}
		set
		{
			_cultureInfo = value;
		}
	}

	internal int[] Revisions
	{
		get
		{
			// Returns a copy, so changing the array does not change the stored ids. The setter
			// copies the values in, and null empties the list.
			return _revisions.ToArray();
		}
		set
		{
			_revisions.Clear();
			if(value != null)
				_revisions.AddRange(value);
		}
	}

	internal int PageIndex { get; set; }

	internal int PageNumber { get; set; }

	internal BookmarkTable Bookmarks { get; } = new BookmarkTable();

	internal int LatentStyleMax
	{
		get
		{
			return _maxLatentStyles;
		}
		set
		{
			_maxLatentStyles = value;
		}
	}

	internal bool LockedDefault
	{
		get
		{
			return _lockdef;
		}
		set
		{
			_lockdef = value;
		}
	}
	
	/// <summary>
	/// Add a new RTF object to collection
	/// </summary>
	/// <param name="item">the object to add</param>
	public override void Add(RtfNode item)
	{
		// A pending new section raises the version counter before the node is stored.
		if(Document.NewSectionPending)
			_version++;

		// An instance already in the collection is added again as a clone, so this method never
		// stores the same instance twice.
		if(this.Contains(item))
		{
			base.Add(item.Clone());
		}
		else
		{
			base.Add(item);
		}
	}

	/// <summary>
	/// Parse RTF file to read data
	/// </summary>
	/// <param name="reader">the RTF parser</param>
	internal override bool ReadToken(RtfReader reader)
	{
		// Returns true when the base class or this method consumed the token. It returns false for
		// control words and numbered words it does not know, so the caller can handle them. Tokens
		// of any other kind fall through and report true.
		if(base.ReadToken(reader))
			return true;
		TokenKind tc = reader.CurrentKind;
		switch(tc)
		{
			case TokenKind.ControlWord:
			{
				switch(reader.CurrentText)
				{
					case "ansi":
					{
						break;
					}
					case "fonttbl":
					{
						_fonts = new FontTable(this);	// 이전 default를 대체한다.
						_fonts.ReadRtf(reader);
						if(_fonts.Count > 0)
						{
							// The first font read becomes the document default and is also handed
							// to the reader.
							Document.DefaultFont = (Font)_fonts[0];
							Document.SetFont(Document.DefaultFont, false);
							reader.Write(Document.DefaultFont, 2);
						}
						break;
					}
					case "colortbl":
					{
						_colors = new RtfColorTable(this);
						_colors.ReadRtf(reader);
						break;
					}
					case "stylesheet":
					{
						_styles = new StyleSheet(this);
						_styles.ReadRtf(reader);
						break;
					}
					case "listtable":
					{
						_destinations = new ListTable(this);
						_destinations.ReadRtf(reader);
						break;
					}
					case "listoverridetable":
					{
						// Override entries patch the existing list table. Without an earlier
						// listtable, the group's tokens are not read here.
						if(_destinations != null)
							_destinations.ReadRtf(reader);
						break;
					}
					case "latentstyles":
					{
						// Reads latent-style words until a token that is neither one of them nor a
						// separator, and leaves that token current. A non-zero lsdlockeddef value
						// becomes true.
						while(reader.Read(false, false))
						{
							if(reader.CurrentText == "latentstyles")
							{
							}
							else if(reader.CurrentText == "lsdstimax")
							{
								_maxLatentStyles = ((RtfNumberedControlWord)reader.Current).Value;
							}
							else if(reader.CurrentText == "lsdlockeddef")
							{
								_lockdef =  ((RtfNumberedControlWord)reader.Current).Value != 0;
							}
							else if(!reader.IsAtSeparator)
								break;
						}
						break;
					}
					case "rsidtbl":
					{
						// Each rsid value is appended in order. Ids already stored are kept, so
						// reading a second table adds to the first.
						while(reader.Read(false, false))
						{
							if(reader.CurrentText == "rsidtbl")
							{
							}
							else if(reader.CurrentText == "rsid")
							{
								_revisions.Add(((RtfNumberedControlWord)reader.Current).Value);
							}
							else if(!reader.IsAtSeparator)
								break;
						}
						break;
					}
					case "info":
					{
						this._info = new DocumentProperties2(this);
						_info.ReadRtf(reader);
						break;
					}
					case "generator":
					{
						// Expects exactly a text token followed by another token. Spaces and
						// semicolons are trimmed from both ends, so "Writer 1.0;" becomes "Writer
						// 1.0".
						DocumentContext.ThrowIfNotRtf(reader.Read(false, false));		// text
						_produce = reader.CurrentValue.Trim(new char[] {' ', ';'});
						DocumentContext.ThrowIfNotRtf(reader.Read(false, false));		// }
						if(reader.CurrentKind != TokenKind.Separator)
							reader.Skip();
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenKind.Integer:
			{
				RtfNumberedControlWord ri = (RtfNumberedControlWord)reader.Current;
				switch(reader.CurrentText)
				{
					case "rtf":
					{
						break;
					}
					case "uc":
					{
						break;
					}
					case "deff":
					{
						break;
					}
					case "deflangfe":
					{
						break;
					}
					case "ansicpg":
					{
						_ansiEncoding = ri.Value;
						break;
					}
					case "deflang":
					{
						// When a positive id cannot be turned into a culture, Culture falls back
						// to the UI culture. Zero or a negative id leaves any culture read earlier
						// unchanged.
						_defaultLanguage = ri.Value;
						if(_defaultLanguage > 0)
						{
							try
							{
								_cultureInfo = new CultureInfo(_defaultLanguage);
							}
							catch(ArgumentException)
							{
								_cultureInfo = null;
							}
						}
						break;
					}
					case "rsidroot":
					{
						_rootRevision = ri.Value;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
		}
		return true;
	}

	/// <summary>
	/// Writes the header in this order: version and charset words, language words, the font, colour
	/// and style tables, optional latent styles and revision ids, lists, generator and info, then
	/// page size and margins ahead of the section content. The code page comes from the current
	/// culture rather than AnsiCodePage. Both language words use the LCID of Document.Culture.
	/// </summary>
	internal override void WriteRtf(RtfWriter writer)
	{
		writer.Begin();
		writer.WriteControl("rtf", 1);	// RTF version #1.
		writer.WriteControl("ansi");
		writer.WriteControl("ansicpg", CultureInfo.CurrentCulture.TextInfo.ANSICodePage);
		writer.WriteControl("deff", 0);
		writer.WriteControl("nouicompat");

		CultureInfo ci = Document.Culture;
		writer.WriteControl("deflang", ci.TextInfo.LCID);
		writer.WriteControl("deflangfe", ci.TextInfo.LCID);	// local ID for far east string
		
		_fonts.WriteRtf(writer);
		_colors.WriteRtf(writer);
		_styles.WriteRtf(writer);
		// Latent styles are written only when a maximum above 0 was read or set.
		if(_maxLatentStyles > 0)
		{
			writer.BeginIgnorable();
			writer.WriteControl("latentstyles");
			writer.WriteControl("lsdstimax", _maxLatentStyles);
			writer.WriteControl("lsdlockeddef", ((_lockdef)?1:0));
			writer.End();
		}

		if(_revisions.Count > 0)
		{
			writer.BeginIgnorable();
			writer.WriteControl("rsidtbl");
			writer.WriteProperty();
			foreach(int rsid in _revisions)
			{
				writer.WriteControl("rsid", rsid);
			}
			writer.End();
		}
		if(_destinations != null)
		{
			// The list table's WriteRtf runs ResolveEntries, which can change the map and list ids
			// stored in the definitions.
			_destinations.WriteRtf(writer);
		}

		writer.BeginIgnorable();
		writer.WriteControl("generator");
		writer.WriteText(_produce, true, false);
		writer.WriteSkip();
		writer.End();

		_info.WriteRtf(writer);
		// Width and height are capped at 1580, so a width of 2000 is written as 1580 while smaller
		// sizes pass through.
		writer.WriteControl("paperw", Math.Min(base.PageSize.Width, 1580f));
		writer.WriteControl("paperh", Math.Min(base.PageSize.Height, 1580f));
		writer.WriteControl("margl", base.LeftMargin);
		writer.WriteControl("margr", base.RightMargin);
		writer.WriteControl("margt", base.TopMargin);
		writer.WriteControl("margb", base.BottomMargin);

		writer.WriteProperty();

		base.WriteRtf(writer);
		writer.End();
	}

	internal override void ReadXml(XmlReader reader)
	{
		while(reader.Read())
		{
			if(reader.NodeType == XmlNodeType.Element)
			{
				DescribeNode(reader);
				while(reader.MoveToNextAttribute())
					DescribeNode(reader);
			}
			else
			{
				DescribeNode(reader);
			}
		}
	}

	/// <summary>
	/// Writes a standalone XML document: a processing instruction, a root element that declares the
	/// namespace prefixes, then info, fonts, and a body holding one sect element with the section
	/// content and an empty sectPr.
	/// </summary>
	internal override void WriteXml(XmlWriter writer)
	{
		string eol = Environment.NewLine;
		writer.WriteStartDocument(true);
		writer.WriteWhitespace(eol);
		writer.WriteProcessingInstruction("mso-application", "progid=\"Word.Document\"");
		writer.WriteWhitespace(eol);

		string wordSchema = "http://schemas.microsoft.com/office/word/2003/wordml";

		writer.WriteStartElement("w", "wordDocument", wordSchema);
		string NS = "http://www.w3.org/2000/xmlns/";
		string auxSchema = "http://schemas.microsoft.com/office/word/2003/auxHint";
		writer.WriteAttributeString("xmlns", "w", NS, "http://schemas.microsoft.com/office/word/2003/wordml");
		writer.WriteAttributeString("xmlns", "v", NS, "urn:schemas-microsoft-com:vml");
		writer.WriteAttributeString("xmlns", "w10", NS, "urn:schemas-microsoft-com:office:word");
		writer.WriteAttributeString("xmlns", "s1", NS, "http://schemas.microsoft.com/schemaLibrary/2003/core");
		writer.WriteAttributeString("xmlns", "aml", NS, "http://schemas.microsoft.com/aml/2001/core");
		writer.WriteAttributeString("xmlns", "wx", NS, auxSchema);
		writer.WriteAttributeString("xmlns", "o", NS, "urn:schemas-microsoft-com:office:office");
		writer.WriteAttributeString("xmlns", "dt", NS, "uuid:C2F41010-65B3-11d1-A29F-00AA00C14882");
		writer.WriteAttributeString("w", "macrosPresent", wordSchema, "no");
		writer.WriteAttributeString("w", "embeddedObjPresent", wordSchema, "no");
		writer.WriteAttributeString("w", "ocxPresent", wordSchema, "no");
		writer.WriteAttributeString("xml", "space", "http://www.w3.org/XML/1998/namespace", "preserve");

		_info.WriteXml(writer);
		_fonts.WriteXml(writer);

		writer.WriteStartElement("w", "body", wordSchema);
		writer.WriteStartElement("wx", "sect", auxSchema);

		base.WriteXml(writer);

		writer.WriteStartElement("w", "sectPr", wordSchema);
		writer.WriteEndElement();

		// Closes sect, body and the root element in that order. sectPr was closed just above.
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}

	internal override void ReadText(TextReader reader)
	{
	}

	internal override void WriteText(TextWriter writer)
	{
		base.WriteText(writer);
	}

	public override void Clear()
	{
		// Base content is cleared first, then Reset empties the tables and restores the defaults.
		base.Clear();
		this.Reset();
	}

	public override DocumentContext Document
	{
		get
		{
			return _owner;
		}
	}

	/// <summary>
	/// The tables are emptied in place rather than replaced, so existing references keep pointing
	/// at the same, now empty, objects. The list table is left as it is.
	/// </summary>
	internal override void Reset()
	{
		base.Reset();
		_revisions.Clear();
		_info.Reset();
		_fonts.Clear();
		_colors.Clear();
		_styles.Clear();
		documentVariables.Clear();
		this.InitJustCreated();
	}

	/// <summary>
	/// Styles and lists register their colours first, then the section content does so through the
	/// base class.
	/// </summary>
	internal override void RegisterColors(DocumentContext context)
	{
		_styles.RegisterColors(context);
		if(_destinations != null)
			_destinations.RegisterColors(context);

		base.RegisterColors(context);

		// An empty font table causes the default font built below to be registered with the
		// context.
		if(_fonts.Count == 0)
		{
			// MS Office Word receives a document containing no font descriptions as invalid RTF file.
			// It is including in specification of the RTF, but 97 cannot parse. 
			Font DEFAULT_FONT = new Font("Times New Roman", 12f);
			context.SetFont(DEFAULT_FONT, true);
		}
	}

	#region Static Methods

	internal static void SkipUnknown(RtfReader reader)
	{
	}

	internal static void DescribeNode(XmlReader reader)
	{
		StringBuilder sb = new StringBuilder();
		for(int n = 0; n < reader.Depth; n++)
			sb.Append("-- ");
		sb.Append(reader.NodeType.ToString());
		sb.Append('|').Append(reader.Name);
		sb.Append('|').Append(reader.Prefix).Append('|');
		string ns = reader.NamespaceURI;
		if(!ns.Equals("http://schemas.microsoft.com/office/word/2003/wordml"))
			sb.Append(ns);
		sb.Append('|').Append(reader.Value);
	}

	#endregion
}
