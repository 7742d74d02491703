/*
 * Models RTF list numbering: ListLevel reads and writes one \listlevel group (number format, start
 * value, indents in points, a level-text template and its label formatting), ListOverride reads
 * one \listoverride group, and ListItem is a paragraph that builds its own label from them. A
 * ListItem looks up its ListDefinition by id and takes the ListLevel at its level. It counts the
 * earlier ListItems in the paragraphs of the enclosing content to get one counter per level, and
 * feeds those counters to FormatText, which replaces each %n in the level text. Level text is kept
 * in %n form in memory; the RTF form, with a leading length character and control characters as
 * placeholders, is converted on read by Unescape and on write by Escape. ListItem also keeps the
 * document's current list id and level in step, so new items under the same document start with
 * them.
 */
using System;
using System.Collections.Generic;

internal class ListLevel : RtfNode
{
	private bool old;
	/// <summary>
	/// Level text in %n form, e.g. "%1.%2"; each %n stands for the counter of level n-1.
	/// </summary>
	private string ltext;
	/// <summary>
	/// Level numbers held as a string with one character per int value; LevelNumbers converts it to
	/// and from an int array.
	/// </summary>
	private string nbrs;
	/// <summary>
	/// Holds the level's paragraph properties (fi, li, lin) and, as its first content item, the
	/// TextRun carrying the label's character formatting.
	/// </summary>
	private Paragraph2 input;
	private int _id;
	private int _start;
	/// <summary>
	/// _indent and _space are in points; RTF gives them in twips, which are divided by 20 on read.
	/// </summary>
	private float _indent;
	private float _space;
	private NumberFormat2 _nfc;
	private FollowCharacter _follow;
	private Alignment _jc;
	#region COnstructor
	internal ListLevel(ListDefinition definition)
		: base(definition)
	{
		InitBind();
	}
	#endregion COnstructor
	#region Internal Methods
	/// <summary>
	/// Rebuilds the formatting paragraph with exactly one TextRun, which RunProperties depends on
	/// as Contents[0], and sets the number format back to Decimal; called from the constructor and
	/// from Reset.
	/// </summary>
	private void InitBind()
	{
		input = new Paragraph2(this);
		input.Add(new TextRun(input));
		_nfc = NumberFormat2.Decimal;
	}
	#endregion Internal Methods
	#region Public Properties
	public int Level
	{
		get
		{
			return _id;
		}
		internal set
		{
			_id = value;
		}
	}
	// <summary>
	// Gets or sets the starting number of an auto-numbered list.
	// </summary>
	public int StartAt
	{
		get
		{
			return _start;
		}
		set
		{
			_start = value;
		}
	}
	// <summary>
	// Gets or sets number of points that the text is indented from the indentation set for this list level in the list data.
	// </summary>
	public float Indent
	{
		get
		{
			return _indent;
		}
		set
		{
			_indent = value;
		}
	}
	// <summary>
	// Gets or sets space in points between the number and the text when this list level is applied to a paragraph.
	// </summary>
	public float Space
	{
		get
		{
			return _space;
		}
		set
		{
			_space = value;
		}
	}
	// <summary>
	// Gets or sets string containing a series of Unicode text characters that represent the formatting of the level.
	// </summary>
	public string LevelText
	{
		get
		{
			// Never returns null: an unset text reads as empty, which FormatText turns into an
			// empty label.
			if (ltext == null)
				return string.Empty;
			return ltext;
		}
		set
		{
			ltext = value;
		}
	}
	// <summary>
	// Gets or sets values for a series of single byte characters that specify where the list level numbers are to be inserted into the level text string.
	// </summary>
	public int[] LevelNumbers
	{
		get
		{
			string d = (nbrs != null) ? nbrs : string.Empty;
			int[] r = new int[d.Length];
			for (int i = 0; i < d.Length; ++i)
				r[i] = d[i];
			return r;
		}
		set
		{
			// A null or empty array leaves the field null, so the getter then returns an empty
			// array; each value is cast to char, keeping only its low 16 bits.
			nbrs = null;
			if (value != null)
			{
				System.Text.StringBuilder s = new System.Text.StringBuilder();
				for (int i = 0; i < value.Length; ++i)
					s.Append((char)value[i]);
				if (s.Length > 0)
					nbrs = s.ToString();
			}
		}
	}
	// <summary>
	// Get sor set a value that specifies the type of number to be used in an automatic list.
	// </summary>
	public NumberFormat2 NumberFormat
	{
		get
		{
			return _nfc;
		}
		set
		{
			_nfc = value;
		}
	}
	// <summary>
	// Gets or sets the type of character that is used to separate a list item's number from the item's text.
	// </summary>
	public FollowCharacter Follow
	{
		get
		{
			return _follow;
		}
		set
		{
			_follow = value;
		}
	}
	// <summary>
	// Gets or sets a value that specifies the justification of the list level.
	// </summary>
	public Alignment Alignment
	{
		get
		{
			return _jc;
		}
		set
		{
			_jc = value;
		}
	}
	#endregion Public Properties
	#region Internal Properties
	internal Paragraph2 ParagraphProperties
	{
		get
		{
			return input;
		}
	}
	internal TextRun RunProperties
	{
		get
		{
			// Relies on InitBind having placed a TextRun first in the paragraph.
			return input.Contents[0] as TextRun;
		}
	}
	#endregion Internal Properties
	#region Private Methods
	private string GetText(RtfReader reader)
	{
		bool unicode = false;
		// Depth at entry; the group is finished when a closing brace takes the depth below it.
		int level = reader.Depth;
		System.Text.StringBuilder sb = new System.Text.StringBuilder();
		while (reader.ReadToken(false, false))
		{
			switch (reader.CurrentKind)
			{
				case TokenKind.ControlWord:
					#region Command
					WordDocument.SkipUnknown(reader);
					#endregion
					break;
				case TokenKind.Integer:
					#region Control
					RtfNumberedControlWord cs = reader.Current as RtfNumberedControlWord;
					string kwd = reader.CurrentText;

					switch (kwd)
					{
						case "leveltemplateid":
							break;

						case "uc":
							unicode = true;
							break;

						case "u":
							if (unicode)
							{
								int code = cs.Value;
								// RTF writes codes above 32767 as negative numbers, so e.g. -3966
								// becomes 61570.
								if (code < 0)
									code = 65536 + code;

								if (code > 255)
									sb.Append((char)code);
							}
							break;

						default:
							WordDocument.SkipUnknown(reader);
							break;
					}
					#endregion Control
					break;
				case TokenKind.Group:
				case TokenKind.IgnorableGroup:
					#region ObenBrace/Closebrace
					RtfGroup bb = reader.Current as RtfGroup;
					if (level > reader.Depth && bb.IsClosing)
					{
						// text in the leveltext keyword has the format of a token stream
						// that looks like {\leveltext\'02\'00;}
						// we have to stop when we first reach the ';'
						return sb.ToString().TrimEnd(';');
					}
					// Any other brace must not take the depth below the entry depth; ThrowIfNotRtf
					// is given that condition.
					DocumentContext.ThrowIfNotRtf(level <= reader.Depth);

					#endregion
					break;
				case TokenKind.Text:
					#region Text
					if (!unicode || reader.CurrentValue != "?")
						sb.Append(reader.CurrentValue);
					unicode = false;
					#endregion
					break;
				case TokenKind.LineBreak:
				case TokenKind.Separator:
					break;

				default:
					WordDocument.SkipUnknown(reader);
					break;
			}
		}
		return sb.ToString().TrimEnd(';');
	}
	/// <summary>
	/// Reads the body of a \listlevel group, filling fields as keywords arrive, and returns at the
	/// brace that closes the group. Twip values are converted to points, enum values are cast
	/// directly from the RTF numbers, and character and paragraph keywords are passed to the
	/// level's run and paragraph.
	/// </summary>
	internal override void ReadRtf(RtfReader reader)
	{
		int level = reader.Depth;
		while (reader.ReadToken(false, false))
		{
			switch (reader.CurrentKind)
			{
				case TokenKind.ControlWord:
					#region Command
					switch (reader.CurrentText)
					{
						case "lvltentative":
						case "levelpicturenosize":
						case "jclisttab":
							break;
						case "levelnumbers":		// text
							string s1 = GetText(reader);
							// \levelnumbers replaces the stored numbers only when its text is not
							// empty.
							if (s1.Length > 0)
								nbrs = s1;
							break;
						case "leveltext":		// text
							string s2 = GetText(reader);
							// The first character of \leveltext is the count of the characters
							// after it, and the text is accepted only when that count matches.
							// E.g. the characters 2, 0, '.' have count 2 with 2 following, so
							// "\0." is unescaped to "%1." and the level numbers are set to the
							// single value 1.
							if (s2.Length > 0 && (s2.Length - 1) == s2[0])
							{
								ltext = Unescape(s2.Substring(1));
								nbrs = "\u0001";
							}
							break;
						default:
							WordDocument.SkipUnknown(reader);
							break;
					}
					#endregion
					break;
				case TokenKind.Integer:
					#region Control
					RtfNumberedControlWord cs = reader.Current as RtfNumberedControlWord;
					switch (reader.CurrentText)
					{
						case "levelpicture":		// not implemented
						case "levelprev":			// not implemented
						case "levelprevspace":		// not implemented
						case "levelnorestart":		// not implemented
						case "levellegal":			// not implemented
							break;

						case "levelstartat":
							_start = cs.Value;
							break;
						case "levelnfc":
						case "levelnfcn":
							// Cast without a range check; an RTF value outside NumberFormat2 is
							// stored as is.
							_nfc = (NumberFormat2)cs.Value;
							break;
						case "leveljcn":
						case "leveljc":
							_jc = (Alignment)cs.Value;
							break;
						case "levelold":
							old = cs.Value == 1;
							break;
						case "levelindent":
							// Twips to points: 360 twips give 18 points.
							_indent = cs.Value / 20.0f;
							break;
						case "levelspace":
							_space = cs.Value / 20.0f;
							break;
						case "levelfollow":
							_follow = (FollowCharacter)cs.Value;
							break;

						case "fs":
						case "strike":
						case "b":
						case "f":
						case "i":
							// Font-related keywords go to the run; when TryApplyProperty accepts
							// one, ApplyFont is called with the run's current Font.
							if (RunProperties.TryApplyProperty(reader))
							{
								RunProperties.ApplyFont(reader, RunProperties.Font);
							}
							break;
						case "highlight":
						case "expndtw":
						case "cf":
						case "lang":
							RunProperties.TryApplyProperty(reader);
							break;

						case "fi":
						case "li":
						case "lin":
							// Indent keywords go to the paragraph, whose FirstLineIndent and
							// LeftIndent WriteRtf writes back out.
							this.ParagraphProperties.ReadProperty(reader);
							break;

						default:
							WordDocument.SkipUnknown(reader);
							break;
					}
					#endregion
					break;
				case TokenKind.Group:
				case TokenKind.IgnorableGroup:
					#region OpenBrace/CloseBrace
					RtfGroup bb = reader.Current as RtfGroup;
					if (level > reader.Depth && bb.IsClosing)
						return;
					DocumentContext.ThrowIfNotRtf(level <= reader.Depth);
					#endregion
					break;
				case TokenKind.LineBreak:
					break;
				case TokenKind.Text:
					break;
				default:
					WordDocument.SkipUnknown(reader);
					break;
			}
		}
	}
	/// <summary>
	/// Writes a complete {\listlevel ...} group: format, alignment, follow and start values,
	/// spacing and indent, a nested leveltext group, an optional levelnumbers group, the run
	/// formatting and finally fi/li/lin. The plain and the n-suffixed keyword of format and
	/// alignment get the same value.
	/// </summary>
	internal override void WriteRtf(RtfWriter writer)
	{
		writer.StartScope();
		writer.WriteKeyword("listlevel");

		writer.WriteProperty("levelnfc", (int)this._nfc);
		writer.WriteProperty("levelnfcn", (int)this._nfc);
		writer.WriteProperty("leveljc", (int)this._jc);
		writer.WriteProperty("leveljcn", (int)this._jc);
		writer.WriteProperty("levelfollow", (int)this._follow);
		writer.WriteProperty("levelstartat", this._start);

		// The stored point values go back out in twips (WriteProperty of a float is WriteTwips).
		writer.WriteProperty("levelspace", this._space);
		writer.WriteProperty("levelindent", this._indent);

		// leveltemplateid is written only when the parent is a ListDefinition.
		ListDefinition targetLS = base.Parent as ListDefinition;
		writer.StartScope();
		writer.WriteKeyword("leveltext");

		if (targetLS != null)
			writer.WriteProperty("leveltemplateid", targetLS.TemplateId);

		if (!string.IsNullOrEmpty(ltext))
		{
			// Escape turns %n back into the character with code n-1, and the length character
			// written first counts the escaped string, so "%1." goes out as characters 2, 0, '.'.
			string s = Escape(this.ltext);
			writer.WriteText(new string((char)s.Length, 1), false, false);
			writer.WriteText(s, true, false);
		}
		writer.EndText();
		writer.EndScope();

		NumberFormat2 format = this._nfc;
		// Kanji, Formula, Bullet and None levels get no levelnumbers group; every other format
		// gets one, holding the single value 1 when nothing is stored.
		if (format != NumberFormat2.Kanji && format != NumberFormat2.Formula &&
			format != NumberFormat2.Bullet && format != NumberFormat2.None)
		{
			writer.StartScope();
			writer.WriteKeyword("levelnumbers");

			if (!string.IsNullOrEmpty(nbrs))
				writer.WriteText(nbrs, true, false);
			else
				writer.WriteText("\u0001", true, false);
			writer.EndText();
			writer.EndScope();
		}
		// Character formatting is written only when the run's font differs from the document
		// default; WriteExtraFormat is called in both cases.
		if (!Document.DefaultFont.Equals(RunProperties.Font))
			RunProperties.WriteCharFormat(writer);
		RunProperties.WriteExtraFormat(writer, true);

		writer.EndParagraph();

		// li and lin both take the paragraph's LeftIndent.
		float p = this.ParagraphProperties.LeftIndent;

		writer.WriteProperty("fi", this.ParagraphProperties.FirstLineIndent);
		writer.WriteProperty("li", p);
		writer.WriteProperty("lin", p);
		writer.EndScope();
	}
	internal override void ReadXml(System.Xml.XmlReader r)
	{
	}
	internal override void WriteXml(System.Xml.XmlWriter w)
	{
		// Writes only an empty aml:annotation element in the WordprocessingML 2003 namespace; no
		// level data goes to XML.
		string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
		w.WriteStartElement("aml", "annotation", ns);
		w.WriteEndElement();
	}
	internal override void ReadText(System.IO.TextReader r)
	{
	}
	internal override void WriteText(System.IO.TextWriter w)
	{
	}
	#endregion Private Methods
	#region Cloning
	/// <summary>
	/// InitBind replaces the formatting paragraph and the number format only; start, indent, space
	/// and text fields are not touched here.
	/// </summary>
	internal override void Reset()
	{
		base.Reset();
		this.InitBind();
	}
	/// <summary>
	/// Passes the context on to the level's formatting paragraph as well, so colors used by the
	/// label run are registered too.
	/// </summary>
	internal override void RegisterColors(DocumentContext context)
	{
		base.RegisterColors(context);
		if (this.input != null)
			this.input.RegisterColors(context);
	}
	#endregion Cloning

	// string representation of the characters that serve as
	// target for ListNumbers replacement i.e. \'00
	private static string Escape(string list)
	{
		// Each '%' followed by digits becomes one character with code n-1, e.g. "%1.%2" gives
		// codes 0, '.', 1; a '%' with no digit after it is copied as is.
		System.Text.StringBuilder sb = new System.Text.StringBuilder();
		for (int i = 0; i < list.Length; ++i)
		{
			if (list[i] == '%')
			{
				System.Text.StringBuilder c = new System.Text.StringBuilder();
				while (i + 1 < list.Length && char.IsDigit(list[i + 1]))
				{
					i++;
					c.Append(list[i]);
				}
				if (c.Length > 0)
				{
					int e = int.Parse(c.ToString());
					sb.Append((char)(e - 1));
					continue;
				}
			}
			sb.Append(list[i]);
		}
		return sb.ToString();
	}
	// unescape ListText values
	private static string Unescape(string levelText)
	{
		// Inverse of Escape for codes below 32: the character with code c becomes "%" plus c+1,
		// e.g. code 1 becomes "%2"; all other characters are copied.
		System.Text.StringBuilder sb = new System.Text.StringBuilder();
		string s = levelText;
		for (int i = 0; i < s.Length; ++i)
		{
			// spaces and up chars are left untouched.
			// leaves < 32 to %n where n = 1 + c
			char c = s[i];
			if (c < (char)32)
				sb.AppendFormat("%{0}", 1 + (int)c);
			else
				sb.Append(c);
		}
		return sb.ToString();
	}
}
/// <summary>
/// Holds the values read from one \listoverride group; WriteRtf writes nothing for it.
/// </summary>
internal class ListOverride : RtfNode
{
	/// <summary>
	/// format holds \listoverridecount, start holds \listoverrideformat and _ls holds \ls; the
	/// properties below expose them under their own names.
	/// </summary>
	private int format;
	private int start;
	private int list;
	private int _ls;
	private bool hasStart;


	#region Constructor
	internal ListOverride(ListTable table)
		: base(table)
	{
		InitBind();
	}
	#endregion

	#region Internal Methods
	void InitBind()
	{
	}
	#endregion

	#region Public Properties
	// <summary>
	// Gets or sets integer that is the ID of the list definition whose level settings are being overridden.
	// </summary>
	public int ListId
	{
		get
		{
			return list;
		}
		internal set
		{
			list = value;
		}
	}

	public int OverrideCount
	{
		get
		{
			// Clamped to 0..9 on read, so a stored 12 reads as 9 and -3 as 0; the setter stores
			// the value unclamped.
			return Math.Max(0, Math.Min(format, 9));
		}
		set
		{
			format = value;
		}
	}

	public int Start
	{
		get
		{
			// Same 0..9 clamp as OverrideCount.
			return Math.Max(0, Math.Min(start, 9));
		}
		set
		{
			start = value;
		}
	}

	// <summary>
	// Gets or sets an integer value indicating an index into an internal table of list override format structures.
	// </summary>
	public int OverrideIndex
	{
		get
		{
			return _ls;
		}
		set
		{
			_ls = value;
		}
	}

	// <summary>
	// Gets a value indicating whether level-numbering restarts at the starting number for this list override format.
	// </summary>
	public bool HasStart
	{
		get
		{
			return hasStart;
		}
		set
		{
			hasStart = value;
		}
	}

	#endregion Public Properties
	#region Private Methods
	/// <summary>
	/// Reads keywords until the brace that closes the group being read; \listoverridestartat only
	/// sets the HasStart flag, and any other bare control word is skipped.
	/// </summary>
	private void ReadOverrideFormat(RtfReader reader)
	{
		int level = reader.Depth;
		while (reader.ReadToken(false, false))
		{
			switch (reader.CurrentKind)
			{
				case TokenKind.ControlWord:
					#region Command
					if (reader.CurrentText == "listoverridestartat")
						hasStart = true;
					else
						WordDocument.SkipUnknown(reader);
					#endregion
					break;

				case TokenKind.Integer:
					#region Control
					RtfNumberedControlWord cs = reader.Current as RtfNumberedControlWord;
					switch (reader.CurrentText)
					{
						case "listid":
							list = cs.Value;
							break;

						case "listoverridecount":
							format = cs.Value;
							break;

						case "ls":
							_ls = cs.Value;
							break;

						case "listoverrideformat":
							start = cs.Value;
							break;

						default:
							WordDocument.SkipUnknown(reader);
							break;
					}
					#endregion
					break;
				case TokenKind.Group:
				case TokenKind.IgnorableGroup:
					#region OpenBrace/CloseBrace
					RtfGroup bb = reader.Current as RtfGroup;
					if (level > reader.Depth && bb.IsClosing)
						return;

					DocumentContext.ThrowIfNotRtf(level <= reader.Depth);
					#endregion
					break;
				case TokenKind.LineBreak:
					break;
				case TokenKind.Text:
					break;
				default:
					WordDocument.SkipUnknown(reader);
					break;
			}
		}
	}
	#endregion

	#region Xml and Ole conversion
	internal override void ReadRtf(RtfReader reader)
	{
		ReadOverrideFormat(reader);
	}
	internal override void WriteRtf(RtfWriter writer)
	{
	}
	internal override void ReadXml(System.Xml.XmlReader r)
	{
	}
	internal override void WriteXml(System.Xml.XmlWriter w)
	{
		string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
		w.WriteStartElement("aml", "annotation", ns);
		w.WriteEndElement();
	}
	internal override void ReadText(System.IO.TextReader r)
	{
	}
	internal override void WriteText(System.IO.TextWriter w)
	{
	}
	#endregion Xml and Ole conversion

	#region Cloning
	internal override void Reset()
	{
		base.Reset();
		InitBind();
	}

	#endregion Cloning
}
/// <summary>
/// A paragraph that carries a list id and level and produces its label from the matching ListLevel.
/// </summary>
internal class ListItem : Paragraph2, ILayoutable, IRtfWritable
{
	private string text;
	private NumberFormat2 list_Format = NumberFormat2.None;
	/// <summary>
	/// -1 marks no level or list; the constructor replaces both with the document's current values
	/// when a parent is given.
	/// </summary>
	private int _level = -1;
	private int _list = -1;
	#region Constructor
	internal ListItem(RtfNode parent)
		: base(parent)
	{
		if (parent != null)
		{
			// Takes over the document's current list id and level, so items created one after
			// another continue the same list unless changed.
			_level = parent.Document.ListLevelValue;
			_list = parent.Document.ListIdValue;
		}
	}
	#endregion
	#region Public Properties
	public int ListDefinitionId
	{
		get
		{
			return _list;
		}
		set
		{
			// Moving to a smaller list id sets the level back to 0, without updating
			// Document.ListLevelValue; the id is also stored as the document's current list id.
			if (_list > value)
				_level = 0;
			Document.ListIdValue = _list = value;
		}
	}

	public int Level
	{
		get
		{
			return _level;
		}
		set
		{
			// Also records the level as the document's current level for items created later.
			Document.ListLevelValue = _level = value;
		}
	}
	#endregion Public Properties
	#region Private Methods
	/// <summary>
	/// Leaves text null and the format None when the table, definition or level is missing, so
	/// Label and NumberFormat retry on every access.
	/// </summary>
	private void InitLabel()
	{
		ListTable table = Document.Content.Lists;
		if (table != null && table.Count > 0)
		{
			ListDefinition definition = table.FindById(this.ListDefinitionId);
			if (definition != null && this.Level >= 0 && this.Level < definition.Count)
			{
				ListLevel l = definition[this.Level];
				this.text = FormatText(l, this.ComputeCounters(table, l));
				list_Format = l.NumberFormat;
			}
		}
	}
	#endregion Private Methods
	#region Label Properties
	// <summary>
	// Gets the number that was created to label the item.
	// </summary>
	public string Label
	{
		get
		{
			if (text == null)
				InitLabel();
			return text;
		}
	}

	// <summary>
	// Gets a value designating the number format for the list. (Read-only.)
	// </summary>
	public NumberFormat2 NumberFormat
	{
		get
		{
			// None doubles as "not yet computed": a level whose format really is None runs
			// InitLabel, which also recomputes the label, on every read.
			if (list_Format == NumberFormat2.None)
				InitLabel();
			return list_Format;
		}
	}
	#endregion Label Properties

	/// <summary>
	/// Returns one counter per level from 0 up to this item's level, counted from the ListItems
	/// that come before this one in the paragraphs of the content enclosing its row.
	/// </summary>
	internal int[] ComputeCounters(ListTable table, ListLevel listLevel = null)
	{
		NumberFormat2 format = NumberFormat2.None;
		// A negative level is treated as level 0.
		int startat = Math.Max(0, this.Level);
		if (table != null && table.Count > 0)
		{
			ListDefinition definition = table.FindById(this.ListDefinitionId);
			// A passed-in level is used as given; otherwise the definition's level at startat is
			// used. Its format decides which earlier items count.
			if (definition != null && startat < definition.Count && listLevel == null)
				listLevel = definition[startat];
			if (listLevel != null)
				format = listLevel.NumberFormat;
		}
		List<int> target = new List<int>(startat + 1);
		RtfNode c = this;
		int i;
		// Start with 0 for the outer levels and 1 for this level, e.g. level 2 gives [0,0,1].
		for (i = 0; i < startat + 1; ++i)
			target.Add((i >= startat) ? 1 : 0);

		// we access to the parent
		Paragraph2 paragraph = c.ContainingRow;
		if (paragraph != null)
		{
			// The enclosing IRtfContent is enumerated; only Paragraph2 entries are searched, and
			// once this item is met no further paragraphs are scanned.
			c = paragraph.FindAncestor(typeof(C1.C1Word.Objects.IRtfContent));
			if (c != null)
			{
				bool first = true;
				foreach (object items in ((C1.C1Word.Objects.IRtfContent)c))
				{
					if (first && items is Paragraph2)
					{
						foreach (object item in ((Paragraph2)items).Contents)
						{
							ListItem tag = item as ListItem;
							if (tag != null)
							{
								if (tag == this)
								{
									first = false;
									break;
								}
								ListDefinition lv = table != null ? table.FindById(tag.ListDefinitionId) : null;
								if (lv != null && Math.Max(0, tag.Level) < lv.Count)
								{
									// tag.Level is clamped below at 0. An item at a level that lv
									// does not define has no label and is passed over.
									ListLevel lvl = lv[Math.Max(0, tag.Level)];
									// An earlier item counts when it is at or above this level, or
									// when its level's format equals this one's.
									if (tag.Level <= startat ||
										lvl.NumberFormat == format)
									{
										int fs = tag.Level;
										// Same list and format: bump that level's counter and
										// reset the deeper ones. E.g. with every level Decimal, a
										// level-1 item after items at levels 0, 1, 1 goes [0,1] →
										// [1,1] → [1,2] → [1,3].
										if (tag.ListDefinitionId == this.ListDefinitionId && lvl.NumberFormat == format && fs < target.Count)
										{
											// we are restarting in this gap.
											target[fs]++;
											// reset their starts.
											for (int jl = fs + 1; jl < target.Count; ++jl)
												target[jl] = (jl >= startat) ? 1 : 0;
										}
										else if (lvl.NumberFormat < format)
										{
											// we have restarted from a level above
											// restart the numbering on our side.
											for (int jl = fs; jl < target.Count; ++jl)
												target[jl] = 1;
										}
									}
								}
							}
						}
					}
				}
			}
		}
		// Every outer level still at 0 is raised to 1, so an item with no earlier parent item
		// numbers its parents as 1; the last entry keeps its count.
		for (i = 0; i < target.Count - 1; ++i)
		{
			if (target[i] == 0)
				target[i]++;
		}
		return target.ToArray();
	}
	/// <summary>
	/// Searches by list id and then by level index; returns null when either is not found. Uses the
	/// given context's list table, or the item's own document when none is given.
	/// </summary>
	internal ListLevel FindLevelDefinition(DocumentContext context = null)
	{
		if (context == null)
			context = Document;
		ListTable table = context.Content.Lists;
		if (table != null)
		{
			foreach (ListDefinition definition in table)
			{
				if (this.ListDefinitionId == definition.ListIdValue)
				{
					int index = 0;
					foreach (ListLevel lv in definition)
					{
						if (this.Level == index)
							return lv;
						index++;
					}
				}
			}
		}
		return null;
	}
	/// <summary>
	/// Replaces the item's contents with a run holding its formatted label, followed by a space or
	/// tab run when the level's Follow asks for one. For each level above this one whose StartAt
	/// exceeds 1, that level's counter is replaced by StartAt. E.g. counters [2,3] at level 1, with
	/// level 0 starting at 5, give [5,3].
	/// </summary>
	internal void Renumber(DocumentContext context = null, bool force = false)
	{
		if (context == null)
			context = Document;
		ListTable table = context.Content.Lists;
		int[] target = ComputeCounters(table, null);
		if (table != null)
		{
			foreach (ListDefinition definition in table)
			{
				if (this.ListDefinitionId != definition.ListIdValue)
					continue;

				int index = 0;
				List<int> starts = new List<int>();
				// starts holds the counters of the outer levels only; this level's counter is left
				// for FormatText, which adds StartAt to the last placeholder.
				for (int i = 0; i < target.Length - 1; ++i)
					starts.Add(target[i]);

				foreach (ListLevel lv in definition)
				{
					if (this.Level == index)
					{
						Contents.Clear();
						for (int i = 0; i < starts.Count; ++i)
							target[i] = starts[i];
						TextRun run = new TextRun(this);
						run.Text = FormatText(lv, target);
						Contents.Add(run);
						switch (lv.Follow)
						{
							case FollowCharacter.Space:
								Contents.Add(new TextRun(" "));
								break;
							case FollowCharacter.Tab:
								Contents.Add(new TextRun("\t"));
								break;
						}
						break;
					}
					if (starts.Count > index && lv.StartAt > 1)
						starts[index] = lv.StartAt;
					index++;
				}
			}
		}
	}
	#region Xml and Ole conversion
	/// <summary>
	/// Writes a {\listtext ...} group with the label run and then a tab run in the same formatting,
	/// followed by \ls with the list id and \ilvl with the level when the id is positive. Without a
	/// label, the paragraph's own content is written inside the group instead.
	/// </summary>
	internal override void WriteRtf(RtfWriter writer)
	{
		writer.StartScope();
		writer.WriteKeyword("listtext");
		// we always write a tab after text.

		TextRun st = BuildLabel();
		if (st != null)
		{
			st.WriteRtf(writer);
			// force a tab, regardless of the follow character of the level
			st.Text = "\t";
			st.WriteRtf(writer);
		}
		else
		{
			base.WriteRtf(writer);
		}
		writer.EndScope();
		if (this.ListDefinitionId > 0)
		{
			if (_list >= 0)
				writer.WriteProperty("ls", _list);
			// A negative level is not written.
			if (_level >= 0)
				writer.WriteProperty("ilvl", _level);
		}
	}
	internal override void ReadXml(System.Xml.XmlReader r)
	{
	}
	internal override void WriteXml(System.Xml.XmlWriter w)
	{
		string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
		w.WriteStartElement("aml", "annotation", ns);
		w.WriteEndElement();
	}
	internal override void ReadText(System.IO.TextReader r)
	{
	}
	/// <summary>
	/// Plain-text form: the label, then a tab; without a label, the cached text field and a line
	/// break.
	/// </summary>
	internal override void WriteText(System.IO.TextWriter w)
	{
		TextRun st = BuildLabel();
		if (st != null)
		{
			st.WriteText(w);
			// force a tab, regardless of the follow character of the level
			st.Text = "\t";
			st.WriteText(w);
		}
		else
			w.WriteLine(this.text);
	}
	/// <summary>
	/// Clones the level's run formatting and fills it with the formatted label, or returns null
	/// when no definition or level matches. Inside a row, a font equal to the document default and
	/// a black fore color are replaced by the row's font and color.
	/// </summary>
	public TextRun BuildLabel()
	{
		ListTable table = Document.Content.Lists;
		ListDefinition definition = table != null ? table.FindById(this.ListDefinitionId) : null;
		if (definition != null && this.Level >= 0 && this.Level < definition.Count)
		{
			System.Drawing.Font refFnt = Document.DefaultFont;
			ListLevel l = definition[this.Level];
			TextRun iT = l.RunProperties.Clone() as TextRun;

			if (ContainingRow != null)
			{
				if (refFnt.Equals(iT.Font))
					iT.Font = ContainingRow.Font;
				if (ThemeColor.IsBlack(iT.ForeColor))
					iT.ForeColor = ContainingRow.ForeColor;
			}
			iT.Text = FormatText(l, ComputeCounters(table, l));
			return iT;
		}
		return null;
	}
	#endregion Xml and Ole conversion

	/// <summary>
	/// Roman numerals for 1..3999, built by taking off the largest value that fits and recursing,
	/// e.g. 1994 → M + CM + XC + IV = "MCMXCIV"; 0, negatives and values from 4000 up give an empty
	/// string.
	/// </summary>
	static string DigitToChar(int t)
	{
		if (t > 0 && t < 4000)
		{
			if (t >= 1000)
				return "M" + DigitToChar(t - 1000);
			if (t >= 900)
				return "CM" + DigitToChar(t - 900);
			if (t >= 500)
				return "D" + DigitToChar(t - 500);
			if (t >= 400)
				return "CD" + DigitToChar(t - 400);
			if (t >= 100)
				return "C" + DigitToChar(t - 100);
			if (t >= 90)
				return "XC" + DigitToChar(t - 90);
			if (t >= 50)
				return "L" + DigitToChar(t - 50);
			if (t >= 40)
				return "XL" + DigitToChar(t - 40);
			if (t >= 10)
				return "X" + DigitToChar(t - 10);
			if (t >= 9)
				return "IX" + DigitToChar(t - 9);
			if (t >= 5)
				return "V" + DigitToChar(t - 5);
			if (t >= 4)
				return "IV" + DigitToChar(t - 4);
			if (t >= 1)
				return "I" + DigitToChar(t - 1);
		}
		return string.Empty;
	}
	internal static string FormatText(ListLevel l, int[] replacements)
	{
		// Copies the level text, replacing each %n with the n-th counter (1-based) in the level's
		// number format; an n with no counter uses 1, and a '%' with no digits is copied.
		System.Text.StringBuilder sb = new System.Text.StringBuilder();
		string s = l.LevelText;
		// stops counts every '%', so only the placeholder whose number equals that count, normally
		// the last, is shifted by StartAt.
		int stops = s.Split('%').Length - 1;

		for (int i = 0; i < s.Length; ++i)
		{
			char c = s[i];
			if (c == '%')
			{
				System.Text.StringBuilder sc = new System.Text.StringBuilder();
				while (i + 1 < s.Length && char.IsDigit(s, i + 1))
				{
					i++;
					sc.Append(s[i]);
				}

				if (sc.Length == 0)
					sb.Append(c);
				else
				{
					int lv = int.Parse(sc.ToString());
					string tl = string.Empty;
					int ser = lv > 0 && replacements.Length >= lv ? replacements[lv - 1] : 1;
					// E.g. level text "%1.%2", counters [1,3] and StartAt 5: %1 gives 1 + 1 - 1 =
					// 1 and %2 gives 5 + 3 - 1 = 7, so the label is "1.7". A StartAt of 0 counts
					// as 1.
					ser = Math.Max(1, (stops == lv) ? l.StartAt : 1) + ser - 1;
					switch (l.NumberFormat)
					{
						#region switch Format
						case NumberFormat2.Decimal:
							tl = ser.ToString();
							break;
						case NumberFormat2.Bullet:
							tl = "·";
							break;
						// CardinalText uses capitalized words; OrdinalText uses the same words in
						// lower case, with no ordinal ending.
						case NumberFormat2.CardinalText:
							tl = ToWords(ser, true);
							break;
						case NumberFormat2.LowerLetter:
							// Letters are taken by offset from 'a', so 1 gives "a" and 3 gives
							// "c".
							tl = new string((char)('a' + ser - 1), 1);
							break;
						case NumberFormat2.LowerRoman:
							tl = DigitToChar(ser).ToLower();
							break;
						case NumberFormat2.Ordinal:
							tl = ser.ToString();
							break;
						case NumberFormat2.OrdinalText:
							tl = ToWords(ser, false);
							break;
						case NumberFormat2.UpperLetter:
							tl = new string((char)('A' + ser - 1), 1);
							break;
						case NumberFormat2.UpperRoman:
							tl = DigitToChar(ser);
							break;
						case NumberFormat2.DecimalZero3:
							// D3 pads with zeros to three digits, e.g. 7 → "007"; DecimalZero uses
							// D2, giving "07".
							tl = ser.ToString("D3");
							break;
						case NumberFormat2.DecimalZero4:
							tl = ser.ToString("D4");
							break;
						case NumberFormat2.DecimalZero5:
							tl = ser.ToString("D5");
							break;
						case NumberFormat2.DecimalZero:
							tl = ser.ToString("D2");
							break;
						// No text is produced, so the placeholder is dropped from the label.
						case NumberFormat2.None:
						default:
							break;
						#endregion
					}
					sb.AppendFormat("{0}", tl);
				}
			}
			else
				sb.Append(c);
		}
		return sb.ToString();
	}
	/// <summary>
	/// Converts a number to its string representation in English words
	/// </summary>
	/// <param name="number">int number</param>
	/// <returns>String - number in literals</returns>
	/// <example>20 -> twenty</example>
	public static string ToWords(int number, bool Capitalize = false)
	{

		// Zero is returned only at the top level; the recursive calls below only receive positive
		// parts.
		if (number == 0)
		{
			return "zero";
		}

		if (number < 0)
		{
			return "minus " + ToWords(Math.Abs(number), Capitalize);
		}
		string s = string.Empty;

		// Groups are peeled off largest first and each prefix is converted recursively, e.g. 1234
		// → "one thousand " + "two hundred " + "and thirty-four".
		if ((number / 1000000) > 0)
		{
			s += ToWords(number / 1000000, Capitalize) + " million ";
			number %= 1000000;
		}
		if ((number / 1000) > 0)
		{
			s += ToWords(number / 1000, Capitalize) + " thousand ";
			number = number % 1000;
		}
		if ((number / 100) > 0)
		{
			s += ToWords(number / 100, Capitalize) + " hundred ";
			number = number % 100;
		}
		if (number > 0)
		{
			// "and" is added only when a higher group was written before the remainder.
			if (s != "")
			{
				s += "and ";
			}
			string[] unitsMap = { "zero", "one", "two", "three", "four", "five", "six", "seven", "eight", "nine", "ten", "eleven", "twelve", "thirteen", "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen" };
			string[] tensMap = { "zero", "ten", "twenty", "thirty", "forty", "fifty", "sixty", "seventy", "eighty", "ninety" };

			// Below 20 a direct lookup; otherwise the tens word plus a hyphenated unit, e.g. 47 →
			// "forty-seven".
			if (number < 20)
			{
				s += unitsMap[number];
			}
			else
			{
				s += tensMap[number / 10];
				if ((number % 10) > 0)
				{
					s += "-" + unitsMap[number % 10];
				}
			}

			// Only the first letter of this call's result is raised, and recursive calls
			// capitalize their own parts, so 1234 becomes "One thousand Two hundred and
			// thirty-four". An exact multiple such as 2000 skips this block and keeps its trailing
			// space.
			if (Capitalize)
			{
				s = s.Substring(0, 1).ToUpper() + s.Substring(1);
			}
		}
		return s;
	}
}
