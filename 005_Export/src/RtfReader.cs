using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;

/// <summary>
/// Reads RTF as a stream of tokens: groups ("{", "{\*", "}"), control words with or without a
/// number, text, the ';' separator and line breaks. A token carries the group depth it stands
/// at; a brace carries the depth outside its group. Tokens are kept once read, so the reader can
/// step back (PushBack: the next read gives the current token again) or seek to a position.
/// A ';' that ends a text is a separator token of its own.
/// Text joins plain characters, \'hh bytes (in the current code page), \uN characters (their
/// fallback characters skipped), escaped symbols and \binN data (as hex digits).
/// The reader also keeps the character formatting in force, per group: the font, the colour and
/// the language that the text runs set while they are read.
/// </summary>
internal class RtfReader : RtfReaderBase
{
	// Character formatting words: a token among these starts a text run.
	private static readonly HashSet<string> runWords = new HashSet<string>(new string[] {
		"b", "i", "f", "fs", "cf", "highlight", "strike", "up", "dn", "super", "sub", "outl", "v",
		"lang", "langfe", "langnp", "langfenp", "expnd", "expndtw", "chbrdr",
		"ul", "ulw", "uld", "ulth", "ulthd", "uldb", "uldash", "ulthdash", "ulldash", "ulthldash",
		"uldashd", "ulthdashd", "uldashdd", "ulthdashdd", "ulwave", "ulhwave", "ululdbwave", "ulnone" });

	private readonly byte[] data;
	private int offset;
	private int depth;
	private readonly List<bool> ignorableGroups = new List<bool>();
	private bool delimiterPending;
	private int unicodeSkip = 1;
	private Encoding encoding;

	private readonly List<RtfNode2> tokens = new List<RtfNode2>();
	private readonly List<bool> ignorable = new List<bool>();
	private int cursor = -1;
	private int applied = -1;

	private Font font;
	private Color color;
	private readonly List<Font> groupFonts = new List<Font>();
	private readonly List<Color> groupColors = new List<Color>();
	private readonly List<CultureInfo> groupCultures = new List<CultureInfo>();

	public RtfReader(DocumentContext context, Stream stream) : base(context)
	{
		MemoryStream memory = new MemoryStream();
		stream.CopyTo(memory);
		data = memory.ToArray();
		encoding = GetCodePage(1252);
		ResetProperties();
	}

	public override void Dispose()
	{
	}

	#region reading
	/// <summary>
	/// Moves to the next token. skipLineBreaks passes over line breaks; keepDelimiter keeps the
	/// space that ends a control word at the head of the text that follows it.
	/// </summary>
	public bool Read(bool skipLineBreaks, bool keepDelimiter)
	{
		while (true)
		{
			if (cursor + 1 >= tokens.Count && !Produce(keepDelimiter))
				return false;
			cursor++;
			RtfNode2 token = tokens[cursor];
			if (cursor > applied)
			{
				applied = cursor;
				Apply(token);
			}
			stateStack.Clear();
			stateStack.Push(token);
			if (skipLineBreaks && token.Kind == TokenKind.LineBreak)
				continue;
			return true;
		}
	}

	public bool Read() { return Read(false, false); }
	public bool ReadToken(bool skipLineBreaks, bool keepDelimiter) { return Read(skipLineBreaks, keepDelimiter); }
	public bool ReadRtfToken(bool skipLineBreaks, bool keepDelimiter) { return Read(skipLineBreaks, keepDelimiter); }

	/// <summary>The next read gives the current token again.</summary>
	public void PushBack()
	{
		if (cursor >= 0)
			cursor--;
	}
	public void Unread() { PushBack(); }
	public void ReadToken() { PushBack(); }

	/// <summary>Index of the current token; Seek goes back to it.</summary>
	public int Position
	{
		get { return cursor; }
	}
	public int Group
	{
		get { return cursor; }
	}

	public void Seek(int position)
	{
		cursor = Math.Max(-1, Math.Min(position, tokens.Count - 1));
		stateStack.Clear();
		if (cursor >= 0)
			stateStack.Push(tokens[cursor]);
	}

	public bool ReadToken(int position)
	{
		Seek(position);
		return cursor >= 0;
	}

	/// <summary>Skips the rest of the group the current token stands in (a group start: that
	/// group). On a closing brace there is nothing left to skip.</summary>
	public void Skip()
	{
		RtfGroup group = Current as RtfGroup;
		if (Current == null || (group != null && group.IsClosing))
			return;
		int level = group != null ? Depth + 1 : Depth;
		while (Read())
		{
			group = Current as RtfGroup;
			if (group != null && group.IsClosing && Depth < level)
				return;
		}
	}

	public bool EndOfStream
	{
		get { return cursor + 1 >= tokens.Count && offset >= data.Length; }
	}
	#endregion

	#region the current token
	public bool IsText
	{
		get { return Current is RtfTextNode; }
	}

	/// <summary>True on text and on a character formatting word: where a text run starts.</summary>
	public bool IsRunStart
	{
		get
		{
			RtfControlWord word = Current as RtfControlWord;
			return IsText || (word != null && runWords.Contains(word.Value));
		}
	}

	public bool IsGroupStart
	{
		get
		{
			RtfGroup group = Current as RtfGroup;
			return group != null && !group.IsClosing && !(group is RtfIgnorableGroup);
		}
	}
	public bool IsIgnorableGroupStart
	{
		get
		{
			RtfGroup group = Current as RtfGroup;
			return group != null && !group.IsClosing && group is RtfIgnorableGroup;
		}
	}
	/// <summary>True inside an ignorable destination ("{\*...}"), its braces included.</summary>
	public bool IsIgnorable
	{
		get { return cursor >= 0 && cursor < ignorable.Count && ignorable[cursor]; }
	}

	public bool IsAtSeparator
	{
		get { return CurrentKind == TokenKind.Separator; }
	}
	#endregion

	#region character formatting
	public Font Font
	{
		get { return font; }
		set { font = value; }
	}

	public Color TextColor
	{
		get { return color; }
		set { color = value; }
	}

	/// <summary>The font in force at the given group depth.</summary>
	public Font FontAt(int level)
	{
		return level >= 0 && level < Depth && level < groupFonts.Count ? groupFonts[level] : font;
	}

	/// <summary>The language in force at the given group depth.</summary>
	public CultureInfo CultureAt(int level)
	{
		return level >= 0 && level < Depth && level < groupCultures.Count ? groupCultures[level] : context.Culture;
	}

	/// <summary>Makes the font the one in force from the given group depth on.</summary>
	public void Write(Font value, int level)
	{
		font = value;
		for (int n = Math.Max(0, level); n < groupFonts.Count; n++)
			groupFonts[n] = value;
	}

	/// <summary>Keeps the formatting in force for the group just entered.</summary>
	public void EnterGroup()
	{
		Keep(Depth - 1);
	}

	public void ResetProperties()
	{
		font = context.DefaultFont;
		color = context.ShapeLineColor;
	}

	/// <summary>Takes the code page of the document's culture for \'hh bytes.</summary>
	public void UpdateEncoding()
	{
		encoding = GetCodePage(context.Culture.TextInfo.ANSICodePage);
	}

	private void Keep(int level)
	{
		if (level < 0)
			return;
		while (groupFonts.Count <= level)
		{
			groupFonts.Add(font);
			groupColors.Add(color);
			groupCultures.Add(context.Culture);
		}
		groupFonts[level] = font;
		groupColors[level] = color;
		groupCultures[level] = context.Culture;
	}

	// A group start keeps the formatting of the depth outside it; its end brings it back.
	private void Apply(RtfNode2 token)
	{
		RtfGroup group = token as RtfGroup;
		if (group == null)
			return;
		if (!group.IsClosing)
			Keep(token.Index);
		else if (token.Index < groupFonts.Count)
		{
			font = groupFonts[token.Index];
			color = groupColors[token.Index];
		}
	}

	private static Encoding GetCodePage(int codePage)
	{
		try
		{
			return Encoding.GetEncoding(codePage);
		}
		catch (Exception)
		{
			return Encoding.GetEncoding("iso-8859-1");
		}
	}
	#endregion

	#region tokenizer
	private void Add(RtfNode2 token, int level)
	{
		Add(token, level, ignorableGroups.Contains(true));
	}

	private void Add(RtfNode2 token, int level, bool inIgnorable)
	{
		token.Index = level;
		tokens.Add(token);
		ignorable.Add(inIgnorable);
	}

	// Reads the next token from the data; false at the end of the data.
	private bool Produce(bool keepDelimiter)
	{
		if (delimiterPending)
		{
			delimiterPending = false;
			if (!keepDelimiter && offset < data.Length && data[offset] == ' ')
				offset++;
		}
		while (offset < data.Length)
		{
			char ch = (char)data[offset];
			switch (ch)
			{
				case '{':
					offset++;
					bool star = offset + 1 < data.Length && data[offset] == '\\' && data[offset + 1] == '*';
					if (star)
						offset += 2;
					RtfGroup open = star ? new RtfIgnorableGroup(tokens.Count) : new RtfGroup(tokens.Count);
					ignorableGroups.Add(star);
					Add(open, depth);
					depth++;
					return true;
				case '}':
					offset++;
					bool wasIgnorable = ignorableGroups.Contains(true);
					if (ignorableGroups.Count > 0)
						ignorableGroups.RemoveAt(ignorableGroups.Count - 1);
					depth = Math.Max(0, depth - 1);
					RtfGroup close = new RtfGroup(tokens.Count);
					close.IsClosing = true;
					Add(close, depth, wasIgnorable);
					return true;
				case ';':
					if (!IsSeparator(offset))
						goto default;
					offset++;
					Add(new RtfSeparator(), depth);
					return true;
				case '\r':
				case '\n':
					while (offset < data.Length && (data[offset] == '\r' || data[offset] == '\n'))
						offset++;
					Add(new RtfLineBreak(), depth);
					return true;
				case '\\':
					if (IsTextSymbol())
					{
						Add(new RtfTextNode(ReadText()), depth);
						return true;
					}
					if (offset + 1 < data.Length && IsLetter(data[offset + 1]))
					{
						RtfNode2 word = ReadControlWord();
						if (word != null)
						{
							Add(word, depth);
							return true;
						}
						continue;
					}
					// Any other control symbol ("\*", "\|", "\:") stands as a control word of its own.
					offset += 2;
					if (offset - 1 < data.Length)
					{
						Add(new RtfControlWord(((char)data[offset - 1]).ToString()), depth);
						return true;
					}
					return false;
				default:
					Add(new RtfTextNode(ReadText()), depth);
					return true;
			}
		}
		return false;
	}

	// A ';' that ends a text (before a brace, a control word, a line break or the end) separates
	// entries; one inside running text is text.
	private bool IsSeparator(int position)
	{
		if (position + 1 >= data.Length)
			return true;
		byte next = data[position + 1];
		return next == '{' || next == '}' || next == '\\' || next == '\r' || next == '\n';
	}

	private static bool IsLetter(byte b)
	{
		return (b >= 'a' && b <= 'z') || (b >= 'A' && b <= 'Z');
	}

	private static bool IsDigit(byte b)
	{
		return b >= '0' && b <= '9';
	}

	// A control word and its number. "\uN" and "\binN" give text; "\ucN" sets the count of
	// fallback characters and gives no token (null).
	private RtfNode2 ReadControlWord()
	{
		int start = ++offset;
		while (offset < data.Length && IsLetter(data[offset]))
			offset++;
		string name = Encoding.ASCII.GetString(data, start, offset - start);
		bool hasNumber = false;
		int number = 0;
		if (offset < data.Length && (IsDigit(data[offset]) || (data[offset] == '-' && offset + 1 < data.Length && IsDigit(data[offset + 1]))))
		{
			int numberStart = offset++;
			while (offset < data.Length && IsDigit(data[offset]))
				offset++;
			hasNumber = int.TryParse(Encoding.ASCII.GetString(data, numberStart, offset - numberStart), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out number);
		}
		if (hasNumber && name == "bin")
		{
			if (offset < data.Length && data[offset] == ' ')
				offset++;
			int count = Math.Max(0, Math.Min(number, data.Length - offset));
			StringBuilder hex = new StringBuilder(count * 2);
			for (int n = 0; n < count; n++)
				hex.Append(data[offset + n].ToString("x2"));
			offset += count;
			return new RtfTextNode(hex.ToString());
		}
		if (offset < data.Length && data[offset] == ' ')
			delimiterPending = true;
		if (hasNumber && name == "uc")
		{
			unicodeSkip = Math.Max(0, number);
			return null;
		}
		if (hasNumber && name == "ansicpg")
			encoding = GetCodePage(number);
		return hasNumber ? new RtfNumberedControlWord(name, number) : new RtfControlWord(name);
	}

	// "\\", "\{", "\}", "\~", "\-", "\_", "\'hh" and "\uN" are text.
	private bool IsTextSymbol()
	{
		if (offset + 1 >= data.Length)
			return false;
		char next = (char)data[offset + 1];
		if (next == 'u' && offset + 2 < data.Length)
			return IsDigit(data[offset + 2]) || data[offset + 2] == '-';
		return next == '\\' || next == '{' || next == '}' || next == '~' || next == '-' || next == '_' || next == '\'';
	}

	private string ReadText()
	{
		StringBuilder text = new StringBuilder();
		List<byte> bytes = new List<byte>();
		int skip = 0;
		while (offset < data.Length)
		{
			byte b = data[offset];
			if (b == '{' || b == '}' || (b == ';' && IsSeparator(offset)))
				break;
			if (b == '\r' || b == '\n')
			{
				offset++;
				continue;
			}
			if (b != '\\')
			{
				offset++;
				if (skip > 0) { skip--; continue; }
				bytes.Add(b);
				continue;
			}
			if (offset + 1 >= data.Length)
			{
				offset++;
				break;
			}
			char next = (char)data[offset + 1];
			if (next == '\'' && offset + 2 < data.Length)
			{
				string hex = Encoding.ASCII.GetString(data, offset + 2, Math.Min(2, data.Length - offset - 2));
				offset += 2 + hex.Length;
				int value;
				if (skip > 0) { skip--; continue; }
				if (int.TryParse(hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out value))
					bytes.Add((byte)value);
				continue;
			}
			if (next == 'u' && offset + 2 < data.Length && (IsDigit(data[offset + 2]) || data[offset + 2] == '-'))
			{
				int start = offset + 2;
				int end = start + 1;
				while (end < data.Length && IsDigit(data[end]))
					end++;
				int value;
				if (!int.TryParse(Encoding.ASCII.GetString(data, start, end - start), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out value))
					break;
				offset = end;
				if (offset < data.Length && data[offset] == ' ')
					offset++;
				Flush(text, bytes);
				text.Append((char)(ushort)(short)value);
				skip = unicodeSkip;
				continue;
			}
			if (next == '\\' || next == '{' || next == '}')
			{
				offset += 2;
				if (skip > 0) { skip--; continue; }
				bytes.Add((byte)next);
				continue;
			}
			if (next == '~' || next == '-' || next == '_')
			{
				offset += 2;
				Flush(text, bytes);
				text.Append(next == '~' ? '\u00A0' : next == '-' ? '\u00AD' : '\u2011');
				continue;
			}
			break;
		}
		Flush(text, bytes);
		return text.ToString();
	}

	private void Flush(StringBuilder text, List<byte> bytes)
	{
		if (bytes.Count == 0)
			return;
		text.Append(encoding.GetString(bytes.ToArray()));
		bytes.Clear();
	}
	#endregion
}
