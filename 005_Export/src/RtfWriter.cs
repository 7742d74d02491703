using System;
using System.Globalization;
using System.IO;
using System.Text;

/// <summary>
/// Writes RTF to a stream, straight through, as ASCII. Control words are written as they are
/// given; a blank word (or one with a blank name and a parameter) writes nothing. Text is
/// escaped: '\', '{' and '}' get a backslash, characters below 32 are written as \'hh and
/// characters above 127 as \uN with a '?' fallback (for a symbol font, characters of the private
/// range F000-F0FF are written as the byte \'hh). A float parameter is a value in points and is
/// written in twips. Text that follows a control word is set off from it by one space.
/// </summary>
internal class RtfWriter : RtfReaderBase
{
	private readonly Stream stream;
	private bool afterWord;
	private bool afterText;

	public RtfWriter(DocumentContext context, Stream stream) : this(context, stream, false)
	{
	}

	public RtfWriter(DocumentContext context, Stream stream, bool allowLinksToExternalFiles) : base(context)
	{
		this.stream = stream;
	}

	/// <summary>Flushes the stream; the stream stays open, it belongs to the caller.</summary>
	public override void Dispose()
	{
		stream.Flush();
	}

	private void Put(string s)
	{
		byte[] bytes = Encoding.ASCII.GetBytes(s);
		stream.Write(bytes, 0, bytes.Length);
	}

	private void Put(string s, bool isWord)
	{
		Put(s);
		afterWord = isWord;
		afterText = false;
	}

	#region groups
	public void WriteGroupStart() { Put("{", false); }
	public void Begin() { WriteGroupStart(); }
	public void BeginGroup() { WriteGroupStart(); }
	public void OpenGroup() { WriteGroupStart(); }
	public void WriteStartF() { WriteGroupStart(); }
	public void StartScope() { WriteGroupStart(); }

	public void WriteIgnorableGroupStart() { Put("{\\*", false); }
	public void BeginIgnorable() { WriteIgnorableGroupStart(); }
	public void BeginIgnorableGroup() { WriteIgnorableGroupStart(); }
	public void OpenIgnorableGroup() { WriteIgnorableGroupStart(); }
	public void OpenDestination() { WriteIgnorableGroupStart(); }

	public void WriteGroupEnd() { Put("}", false); }
	public void End() { WriteGroupEnd(); }
	public void EndGroup() { WriteGroupEnd(); }
	public void CloseGroup() { WriteGroupEnd(); }
	public void WriteEndF() { WriteGroupEnd(); }
	public void EndScope() { WriteGroupEnd(); }
	#endregion

	#region control words
	public void WriteControlWord(string word)
	{
		if (!string.IsNullOrEmpty(word))
			Put("\\" + word, true);
	}
	public void WriteKeyword(string word) { WriteControlWord(word); }
	public void WriteControl(string word) { WriteControlWord(word); }

	public void WriteControlWord(string word, int value)
	{
		if (!string.IsNullOrEmpty(word))
			Put("\\" + word + value.ToString(CultureInfo.InvariantCulture), true);
	}
	public void WriteControl(string word, int value) { WriteControlWord(word, value); }
	public void WriteProperty(string word, int value) { WriteControlWord(word, value); }
	public void WriteKeywordI(string word, int value) { WriteControlWord(word, value); }
	public void WriteIntParameter(string word, int value) { WriteControlWord(word, value); }
	public void WriteNumberedControlWord(string word, int value) { WriteControlWord(word, value); }
	public void WriteParameter(string word, int value) { WriteControlWord(word, value); }
	public void WriteByteParameter(string word, byte value) { WriteControlWord(word, value); }
	public void WriteValue(string word, int value) { WriteControlWord(word, value); }

	/// <summary>A value in points, written in twips (twentieths of a point).</summary>
	public void WriteTwips(string word, float points)
	{
		WriteControlWord(word, (int)Math.Round(points * 20f));
	}
	public void WriteControl(string word, float points) { WriteTwips(word, points); }
	public void WriteProperty(string word, float points) { WriteTwips(word, points); }
	public void WriteKeywordT(string word, float points) { WriteTwips(word, points); }
	public void WriteFloatParameter(string word, float points) { WriteTwips(word, points); }
	#endregion

	#region text
	public void WriteText(string text, bool escape, bool symbolFont)
	{
		if (string.IsNullOrEmpty(text))
			return;
		StringBuilder sb = new StringBuilder(text.Length + 8);
		if (afterWord)
			sb.Append(' ');
		foreach (char ch in text)
		{
			if (escape && (ch == '\\' || ch == '{' || ch == '}'))
				sb.Append('\\').Append(ch);
			else if (symbolFont && ch >= 0xF000 && ch <= 0xF0FF)
				sb.Append("\\'").Append(((int)ch & 0xFF).ToString("x2"));
			else if (ch < 32)
				sb.Append("\\'").Append(((int)ch).ToString("x2"));
			else if (ch > 127)
				sb.Append("\\u").Append(((short)ch).ToString(CultureInfo.InvariantCulture)).Append('?');
			else
				sb.Append(ch);
		}
		Put(sb.ToString());
		afterWord = false;
		afterText = true;
	}

	/// <summary>Binary data, written as hex digits.</summary>
	public void WriteHex(byte[] data)
	{
		StringBuilder sb = new StringBuilder(data.Length * 2);
		foreach (byte value in data)
			sb.Append(value.ToString("x2"));
		WriteText(sb.ToString(), false, false);
	}
	#endregion

	#region delimiters
	/// <summary>Ends what was written last: a text with ';', a control word with a space.</summary>
	public void WriteDelimiter()
	{
		if (afterText)
			Put(";", false);
		else if (afterWord)
			Put(" ", false);
	}

	/// <summary>Ends a control word with a space, if one was written last.</summary>
	public void WriteEnd()
	{
		if (afterWord)
			Put(" ", false);
	}

	/// <summary>Ends a table entry or a text destination with ';'.</summary>
	public void EndText() { Put(";", false); }
	public void WriteSkip() { EndText(); }
	public void WriteLine() { Put(";\r\n", false); }

	/// <summary>A line break between parts of the RTF; readers skip it.</summary>
	public void WriteSeparator() { Put("\r\n", false); }
	public void EndParagraph() { WriteSeparator(); }
	public void BeginContent() { WriteSeparator(); }
	public void WriteProperty() { WriteSeparator(); }
	#endregion
}
