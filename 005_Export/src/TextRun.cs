/*
 * Holds one run of formatted text and moves it between RTF, WordprocessingML 2003 XML and plain
 * text. While reading, ReadRtf consumes tokens for the run and feeds formatting words to
 * TryApplyProperty, which stores the pending font number, size and style bits, and ApplyFont then
 * turns those into a Font and pushes it to the reader's context. While writing, WriteRtf picks how
 * much formatting to emit from the containing paragraph's style and delegates to WriteCharFormat,
 * WriteExtraFormat and WriteLanguage. Unset font, culture and fore color resolve through the
 * containing row or the document. Static helpers test character ranges and map typographic
 * punctuation to and from code page 1252.
 */
using System;
using System.Globalization;
using System.Text;
using System.Xml;

using System.Drawing;
using System.IO;

internal class TextRun : RtfNode, ILayoutable, IRtfWritable
{

	#region fields
	/// <summary>
	/// Null means the run inherits its font; the Font getter resolves it.
	/// </summary>
	internal Font RunFont;
	private string text;
	private CultureInfo culture;
	private bool outline;
	private bool subscript;
	private bool superscript;
	private UnderlineStyle underline;
	private float characterSpacing;
	private Color foreColor;
	private Color highlightColor;
	private float borderWidth;
	private Color borderColor;
	/// <summary>
	/// -1 means no font-table index was read; ApplyFont then keeps the family of the font it is
	/// given.
	/// </summary>
	private int fontIndex;
	/// <summary>
	/// Point size, stored from the RTF half-point value divided by two.
	/// </summary>
	private float fontSize;
	private FontStyle fontStyle;
	private BorderStyle borderStyle;
	#endregion

	#region ctor
	public TextRun(string text) : this(null, text, null, UnderlineStyle.None)
	{
	}

	public TextRun(string text, Font font) : this(null, text, font, UnderlineStyle.None)
	{
	}

	public TextRun(string text, Font font, UnderlineStyle underline) : this(null, text, font, underline)
	{
	}

	internal TextRun(RtfNode owner) : this(owner, "", null, UnderlineStyle.None)
	{
	}

	/// <summary>
	/// Initializes a new instance of a text element in a Word document.
	/// </summary>
	/// <param name="owner">The owner of this instance.</param>
	/// <param name="text">The text.</param>
	/// <param name="font">The font used to render the text.</param>
	/// <param name="underline">The underline type.</param>
	private TextRun(RtfNode owner, string text, Font font, UnderlineStyle underline) : base(owner)
	{
		this.SetDefaults();
		this.text = text;
		this.RunFont = font;
		this.underline = underline;
		// A font that is itself underlined promotes an unspecified underline to Single; an
		// explicit underline style passed in is kept.
		if (this.RunFont != null && this.underline == UnderlineStyle.None && this.RunFont.Underline)
		{
			this.underline = UnderlineStyle.Single;
		}
	}

	private void SetDefaults()
	{
		this.borderStyle = BorderStyle.Single;
		this.underline = UnderlineStyle.None;
		this.fontStyle = FontStyle.Regular;
		// Defaults: transparent white highlight, opaque black border, and an all-zero fore color,
		// which the ForeColor getter tests with ThemeColor.IsZero to decide whether to inherit.
		this.highlightColor = System.Drawing.Color.FromArgb(0, 0xff, 0xff, 0xff);
		this.borderColor = System.Drawing.Color.FromArgb(0xff, 0, 0, 0);
		this.foreColor = System.Drawing.Color.FromArgb(0, 0, 0, 0);
		this.borderWidth = 0f;
		this.fontIndex = -1;
		this.fontSize = 12f;
	}
	#endregion

	#region public methods
	public string Text
	{
		get
		{
			// A null text reads as an empty string here, unlike the implicit string conversion,
			// which returns the raw field.
			if (this.text == null)
			{
				return string.Empty;
			}
			return this.text;
		}
		set
		{
			this.text = value;
		}
	}

	public Font Font
	{
		get
		{
			// Resolution order: the run's own font, then the containing row's font, then the
			// document's current font.
			if (this.RunFont == null)
			{
				if (base.ContainingRow == null)
				{
					return this.Document.CurrentFontValue;
				}
				return base.ContainingRow.Font;
			}
			return this.RunFont;
		}
		set
		{
			this.RunFont = value;
		}
	}
	public CultureInfo Culture
	{
		get
		{
			if (this.culture == null)
			{
				return this.Document.CultureValue;
			}
			return this.culture;
		}
		set
		{
			this.culture = value;
		}
	}

	public UnderlineStyle Underline
	{
		get
		{
			return this.underline;
		}
		set
		{
			this.underline = value;
		}
	}

	public bool EastAsianHint { get; set; }

	public bool Outline
	{
		get
		{
			return this.outline;
		}
		set
		{
			this.outline = value;
		}
	}

	public bool ContainingSection
	{
		get
		{
			// True only for the Hidden underline style; setting false resets the underline to None
			// even when another style was set.
			return this.underline == UnderlineStyle.Hidden;
		}
		set
		{
			if (value)
			{
				this.underline = UnderlineStyle.Hidden;
				return;
			}
			this.underline = UnderlineStyle.None;
		}
	}

	public float CharacterSpacing
	{
		get
		{
			return this.characterSpacing;
		}
		set
		{
			this.characterSpacing = value;
		}
	}
	public bool Superscript
	{
		get
		{
			return this.superscript;
		}
		set
		{
			this.superscript = value;
		}
	}

	public bool Subscript
	{
		get
		{
			return this.subscript;
		}
		set
		{
			this.subscript = value;
		}
	}

	public Color ForeColor
	{
		get
		{
			// When the stored color is treated as unset, the run takes the containing row's fore
			// color, or opaque black if it has no row.
			if (ThemeColor.IsZero(this.foreColor))
			{
				Paragraph2 paragraph = base.ContainingRow;
				if (paragraph != null)
				{
					return paragraph.ForeColor;
				}
				return System.Drawing.Color.FromArgb(0xff, 0, 0, 0);
			}
			return this.foreColor;
		}
		set
		{
			this.foreColor = value;
		}
	}

	public Color HighlightColor
	{
		get
		{
			return this.highlightColor;
		}
		set
		{
			this.highlightColor = value;
		}
	}

	public float BorderWidth
	{
		get
		{
			return this.borderWidth;
		}
		set
		{
			this.borderWidth = value;
		}
	}
	public Color BorderColor
	{
		get
		{
			return this.borderColor;
		}
		set
		{
			this.borderColor = value;
		}
	}

	public BorderStyle BorderStyle
	{
		get
		{
			return this.borderStyle;
		}
		set
		{
			this.borderStyle = value;
		}
	}

	public bool HasSameStyle(TextRun prOld)
	{
		// All listed formatting fields must match before the text itself is considered.
		if (this.RunFont != prOld.RunFont)
		{
			return false;
		}
		if (this.underline != prOld.underline)
		{
			return false;
		}
		if (this.foreColor != prOld.foreColor)
		{
			return false;
		}
		if (this.highlightColor != prOld.highlightColor)
		{
			return false;
		}
		if (this.superscript != prOld.superscript)
		{
			return false;
		}
		if (this.subscript != prOld.subscript)
		{
			return false;
		}
		if (this.outline != prOld.outline)
		{
			return false;
		}
		if (this.characterSpacing != prOld.characterSpacing)
		{
			return false;
		}
		if (this.borderWidth != prOld.borderWidth)
		{
			return false;
		}
		if (this.borderColor != prOld.borderColor)
		{
			return false;
		}
		if (this.borderStyle != prOld.borderStyle)
		{
			return false;
		}
		// Runs whose text passes HasRightToLeftChars only match another run that also passes it or
		// holds nothing but punctuation and whitespace, so such text is not merged with ordinary
		// text. An empty string counts as punctuation-only.
		bool containsHebrewChars_this = TextRun.HasRightToLeftChars(this.text);
		bool containsArabicChars_this = TextRun.IsPunctuationOnly(this.text);
		bool containsHebrewChars_prOld = TextRun.HasRightToLeftChars(prOld.text);
		bool containsArabicChars_prOld = TextRun.IsPunctuationOnly(prOld.text);
		if (containsHebrewChars_this)
		{
			if (!containsHebrewChars_prOld && !containsArabicChars_prOld)
			{
				return false;
			}
		}
		if (containsHebrewChars_prOld)
		{
			if (!containsHebrewChars_this && !containsArabicChars_this)
			{
				return false;
			}
		}
		return true;
	}

	internal void ApplyText(string a)
	{
	}
	internal void ApplyFont(RtfReader ctxt, Font f0)
	{
		// The display name of the given font is the family used unless a font-table index was
		// read.
		string familyName = RtfFont.GetDisplayName(f0);

		if (this.fontIndex != -1)
		{
			RtfFont style = ctxt.Context.Content.Fonts.FindByIndex(this.fontIndex);
			familyName = style.StoredName;
			f0 = style.SourceFont;
		}
		// A new Font is built only when size or style actually differs, keeping the unit,
		// character set and vertical flag of the base font.
		if (this.fontSize > 0f)
		{
			if (f0.Size != this.fontSize || f0.Style != this.fontStyle)
			{
				f0 = new Font(familyName, this.fontSize, this.fontStyle, f0.Unit, f0.GdiCharSet, f0.GdiVerticalFont);
			}
		}
		// The context and reader are updated only on change, and RunFont is replaced by the
		// resolved font. The reader's text color is set on every call.
		if (f0 != ctxt.Context.CurrentFontValue)
		{
			ctxt.Context.SetFont(f0, false);
			ctxt.Font = this.RunFont = f0;
		}
		ctxt.TextColor = this.ForeColor;
	}
	/// <summary>
	/// Returns true when the current token is a character-formatting control word this run
	/// understands, even if it changes nothing, so the caller then reapplies the font. Any other
	/// word returns false.
	/// </summary>
	internal bool TryApplyProperty(RtfReader dsc)
	{
		RtfNumberedControlWord numbered = dsc.Current as RtfNumberedControlWord;
		CultureInfo c;
		if (numbered != null)
		{
			switch (dsc.CurrentText)
			{
				case "f":
					this.fontIndex = numbered.Value;
					return true;
				case "fs":
					// RTF sizes are in half-points: fs24 gives 12.
					this.fontSize = (float)numbered.Value / 2f;
					return true;
				case "b":
					// A numeric value of 0 turns the style off (b0); any other value turns it on.
					if (numbered.Value == 0)
					{
						this.fontStyle &= ~FontStyle.Bold;
					}
					else
					{
						this.fontStyle |= FontStyle.Bold;
					}
					return true;
				case "i":
					if (numbered.Value == 0)
					{
						this.fontStyle &= ~FontStyle.Italic;
					}
					else
					{
						this.fontStyle |= FontStyle.Italic;
					}
					return true;
				case "strike":
					if (numbered.Value == 0)
					{
						this.fontStyle &= ~FontStyle.Strikeout;
					}
					else
					{
						this.fontStyle |= FontStyle.Strikeout;
					}
					return true;
				case "up":
					this.superscript = numbered.Value != 0;
					return true;
				case "dn":
					this.subscript = numbered.Value != 0;
					return true;
				case "lang":
					c = DocumentContext.GetCultureByLcid(numbered.Value);
					// The culture is stored on both the run and the reader's context, and the
					// reader then refreshes its text encoding for it.
					dsc.Context.Culture = this.culture = c;
					dsc.UpdateEncoding();
					return true;
				case "langfe":
				case "langnp":
				case "langfenp":
					return true;
				case "cf":
					// Color-table references are shifted down by one (cf1 reads color 0). cf0
					// leaves the current color unchanged.
					if (numbered.Value > 0)
					{
						this.foreColor = this.Document.GetColor(numbered.Value - 1);
					}
					return true;
				case "highlight":
					if (numbered.Value > 0)
					{
						this.highlightColor = this.Document.GetColor(numbered.Value - 1);
					}
					return true;
				case "expnd":
					return true;
				case "expndtw":
					// expndtw is in twips: 40 gives 2 points.
					this.characterSpacing = (float)numbered.Value / 20f;
					return true;
				case "insrsid":
					return true;
			}
		}
		else if (dsc.Current is RtfControlWord)
		{
			// Bare words without a number switch a style on; only ulnone clears one.
			switch (dsc.CurrentText)
			{
				case "b":
					this.fontStyle |= FontStyle.Bold;
					return true;
				case "i":
					this.fontStyle |= FontStyle.Italic;
					return true;
				case "strike":
					this.fontStyle |= FontStyle.Strikeout;
					return true;
				case "ul":
					this.underline = UnderlineStyle.Single;
					// Every underline variant also sets the Underline bit of the font style.
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulw":
					this.underline = UnderlineStyle.Word;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "v":
					this.underline = UnderlineStyle.Hidden;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulth":
					this.underline = UnderlineStyle.ThickSingle;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "uld":
					this.underline = UnderlineStyle.Dotted;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulthd":
					this.underline = UnderlineStyle.DotHeavy;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "uldb":
					this.underline = UnderlineStyle.Double;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "uldash":
					this.underline = UnderlineStyle.Dash;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulthdash":
					this.underline = UnderlineStyle.DashHeavy;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulldash":
					this.underline = UnderlineStyle.DashLong;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulthldash":
					this.underline = UnderlineStyle.DashLongHeavy;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "uldashd":
					this.underline = UnderlineStyle.DotDash;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulthdashd":
					this.underline = UnderlineStyle.DotDashHeavy;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "uldashdd":
					this.underline = UnderlineStyle.DotDotDash;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulthdashdd":
					this.underline = UnderlineStyle.DotDotDashHeavy;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulwave":
					this.underline = UnderlineStyle.Wave;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulhwave":
					this.underline = UnderlineStyle.WaveHeavy;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ululdbwave":
					this.underline = UnderlineStyle.WaveDouble;
					this.fontStyle |= FontStyle.Underline;
					return true;
				case "ulnone":
					this.underline = UnderlineStyle.None;
					this.fontStyle &= ~FontStyle.Underline;
					return true;
				case "outl":
					this.outline = true;
					return true;
				case "super":
					this.superscript = true;
					return true;
				case "sub":
					this.subscript = true;
					return true;
				case "hich":
				case "cgrid":
					return true;
			}
		}
		return false;
	}

	internal override void ReadRtf(RtfReader dsc)
	{
		// The starting depth marks the group that owns this run; a closing group below it ends the
		// run.
		int ownerGroupStartPos = dsc.Depth;
		this.Reset();
		// Formatting is reset and then seeded from the current font and the reader's text color,
		// so words inside the run change only what they name.
		this.culture = this.Document.Culture;
		if (this.RunFont == null)
		{
			this.RunFont = this.Font;
		}
		this.fontStyle = this.RunFont.Style;
		this.fontSize = this.RunFont.Size;
		this.fontIndex = -1;
		this.foreColor = dsc.TextColor;
		int textLength = base.Parent is ContentCollection ? ((ContentCollection)base.Parent).TotalTextLength : 0;
		bool startLoop = true;
		while (startLoop)
		{
			switch (dsc.CurrentKind)
			{
				case TokenKind.Text:
					string chunk = dsc.CurrentValue;
					if (chunk.Length > 0)
					{
						for (int i = 0; i < chunk.Length; i++)
						{
							// Only a space at index 0 of each text chunk is dropped; later spaces
							// are kept.
							if (i != 0 || chunk[i] != ' ')
							{
								this.text += chunk[i].ToString();
							}
						}
						// After text, one token is peeked: more text is appended by the continue,
						// which skips the Read at the bottom of the loop; a separator appends ";"
						// and ends the run; anything else is pushed back and ends the run.
						if (dsc.Read(false, false))
						{
							if (dsc.CurrentKind == TokenKind.Text)
							{
								continue;
							}
							if (dsc.CurrentKind == TokenKind.Separator)
							{
								this.text += ";";
								return;
							}
							else
							{
								dsc.PushBack();
							}
						}
						return;
					}
					break;
				case TokenKind.ControlWord:
					string word = dsc.CurrentText;
					switch (word)
					{
						case "chbrdr":
							// The border style word is the token after chbrdr; a failed read is
							// reported through ThrowIfNotRtf.
							DocumentContext.ThrowIfNotRtf(dsc.Read(false, false));
							this.borderStyle = DocumentContext.ParseBorderStyle(dsc.CurrentText);
							break;
						case "par":
						case "shpgrp":
						case "pict":
						case "line":
						case "column":
						case "cell":
						case "bkmkend":
						case "field":
						case "page":
						case "bkmkstart":
						case "shppict":
						case "listtext":
							// These words start structures outside a run, so the token is pushed
							// back for the parent and the run ends.
							dsc.PushBack();
							return;
						case "ql":
						case "qc":
						case "qr":
						case "qj":
							dsc.PushBack();
							// Alignment words go to the containing row's ReadProperty; without a
							// ContentCollection parent the run ends.
							if (base.Parent is ContentCollection)
							{
								if (!((ContentCollection)base.Parent).ContainingRow.ReadProperty(dsc))
								{
									break;
								}
								dsc.Read(false, false);
							}
							else
								return;
							break;
						default:
							if (this.TryApplyProperty(dsc))
							{
								// ApplyFont runs after each accepted property so the reader's
								// current font follows the run's formatting.
								this.ApplyFont(dsc, this.RunFont);
							}
							break;
					}
					break;
				case TokenKind.Group:
				case TokenKind.IgnorableGroup:
					RtfGroup group = (RtfGroup)dsc.Current;
					if (ownerGroupStartPos > dsc.Depth && group.IsClosing)
					{
						return;
					}
					// Any group that opens or closes must stay at or below the owner's depth,
					// otherwise ThrowIfNotRtf is called with false.
					DocumentContext.ThrowIfNotRtf(ownerGroupStartPos <= dsc.Depth);
					break;
				case TokenKind.Integer:
					RtfNumberedControlWord numbered = (RtfNumberedControlWord)dsc.Current;
					word = dsc.CurrentText;
					switch (word)
					{
						case "brdrw":
							// Border width arrives in twips: brdrw20 gives 1 point.
							this.borderWidth = (float)numbered.Value / 20f;
							break;
						case "brdrcf":
							this.borderColor = this.Document.GetColor(numbered.Value - 1);
							break;
						default:
							if (this.TryApplyProperty(dsc))
							{
								this.ApplyFont(dsc, this.RunFont);
							}
							break;
					}
					break;
				case TokenKind.LineBreak:
				case TokenKind.Separator:
					WordDocument.SkipUnknown(dsc);
					break;
				default:
					WordDocument.SkipUnknown(dsc);
					break;
			}
			// The loop stops when the reader has no more tokens.
			startLoop = dsc.Read(false, (textLength > 0));
		}
	}

	internal override void WriteRtf(RtfWriter dsw)
	{
		dsw.WriteGroupStart();
		string text = this.text != null ? this.text : string.Empty;
		Paragraph2 oOwner = base.ContainingRow;
		// For a list item, the style is taken from the paragraph that contains the item.
		ListItem oListItem = oOwner as ListItem;
		if (oListItem != null)
		{
			oOwner = oListItem.ContainingRow;
		}
		ParagraphStyle oStyleContainer = oOwner != null ? oOwner.Style : null;
		// Without a named style, all run formatting is written, including language.
		if (string.IsNullOrEmpty(oStyleContainer?.Name))
		{
			this.WriteCharFormat(dsw);
			if (this.outline)
			{
				dsw.WriteControlWord("outl");
			}
			this.WriteExtraFormat(dsw, false);
			this.WriteLanguage(dsw);
		}
		else if (oListItem != null)
		{
			ListLevel level = oListItem.FindLevelDefinition(this.Document);
			if (level != null)
			{
				level.RunProperties.WriteCharFormat(dsw);
				level.RunProperties.WriteExtraFormat(dsw, false);
				StringBuilder sb = new StringBuilder(text);
				for (int i = 0; i < sb.Length; i++)
				{
					int ch = sb[i];
					// Characters in (61440, 61695] keep only their low byte, so 0xF0B7 becomes
					// 0xB7.
					if (ch > 61440 && ch <= 61695)
					{
						sb[i] = (char)(ch & 0xff);
					}
				}
				text = sb.ToString();
			}
		}
		else if (oStyleContainer.ChildStyles != null)
		{
			// Under a named style only what differs from its child styles is written.
			if (!this.Font.Equals(oStyleContainer.ChildStyles.Font))
			{
				this.WriteCharFormat(dsw);
			}
			if (!ThemeColor.IsZero(this.foreColor) && !ThemeColor.IsBlack(this.foreColor) && this.foreColor != oStyleContainer.ChildStyles.ForeColor)
			{
				this.WriteExtraFormat(dsw, false);
			}
			else if (this.HighlightColor != oStyleContainer.ChildStyles.ak || this.characterSpacing > 0f)
			{
				this.WriteExtraFormat(dsw, false);
			}
		}
		// A border is written only with a positive width and a style other than None; black border
		// color writes no brdrcf word.
		if (this.borderWidth > 0f && this.borderStyle != BorderStyle.None)
		{
			dsw.WriteControlWord("");
			dsw.WriteControlWord(DocumentContext.FormatBorderStyle(this.borderStyle));
			dsw.WriteTwips("brdrw", this.borderWidth);
			if (!ThemeColor.IsBlack(this.borderColor))
			{
				// Color references are written one above the index from AddColor, matching the
				// minus one applied when reading.
				dsw.WriteControlWord("brdrcf", 1 + this.Document.AddColor(this.borderColor));
			}
		}
		if (text.Length > 0)
		{
			bool symbolFont = this.Font.Name.StartsWith("Symbol") || this.Font.Name.Equals("Wingdings") || this.Font.Name.Equals("Trebuchet MS");
			// The writer level is set to the font's GDI character set before the text is written.
			dsw.Level = this.Font.GdiCharSet;
			dsw.WriteText(text, true, symbolFont);
		}
		else
		{
			// An empty run writes a paragraph mark instead of text.
			dsw.WriteControlWord("par");
		}
		dsw.WriteGroupEnd();
	}
	internal void WriteCharFormat(RtfWriter dsw)
	{
		// Writes the run's resolved font, which may be inherited, with this run's underline style.
		WriteFontFormat(dsw, this.Document, this.Font, this.Underline);
	}
	/// <summary>
	/// Bold, italic and strikeout come from the font's own flags, while the underline word comes
	/// from underlineType, so an underlined font with the default None writes no underline.
	/// </summary>
	internal static void WriteFontFormat(RtfWriter sw, DocumentContext doc, Font font, UnderlineStyle underlineType = UnderlineStyle.None)
	{
		if (font.Bold)
		{
			sw.WriteControlWord("b");
		}
		if (font.Italic)
		{
			sw.WriteControlWord("i");
		}
		if (font.Strikeout)
		{
			sw.WriteControlWord("strike");
		}
		switch (underlineType)
		{
			case UnderlineStyle.Single:
				sw.WriteControlWord("ul");
				break;
			case UnderlineStyle.Word:
				sw.WriteControlWord("ulw");
				break;
			case UnderlineStyle.Hidden:
				sw.WriteControlWord("v");
				break;
			case UnderlineStyle.ThickSingle:
				sw.WriteControlWord("ulth");
				break;
			case UnderlineStyle.Dotted:
				sw.WriteControlWord("uld");
				break;
			case UnderlineStyle.DotHeavy:
				sw.WriteControlWord("ulthd");
				break;
			case UnderlineStyle.Double:
				sw.WriteControlWord("uldb");
				break;
			case UnderlineStyle.Dash:
				sw.WriteControlWord("uldash");
				break;
			case UnderlineStyle.DashHeavy:
				sw.WriteControlWord("ulthdash");
				break;
			case UnderlineStyle.DashLong:
				sw.WriteControlWord("ulldash");
				break;
			case UnderlineStyle.DashLongHeavy:
				sw.WriteControlWord("");
				break;
			case UnderlineStyle.DotDash:
				sw.WriteControlWord("uldashd");
				break;
			case UnderlineStyle.DotDashHeavy:
				sw.WriteControlWord("ulthdashd");
				break;
			case UnderlineStyle.DotDotDash:
				sw.WriteControlWord("uldashdd");
				break;
			case UnderlineStyle.DotDotDashHeavy:
				sw.WriteControlWord("ulthdashdd");
				break;
			case UnderlineStyle.Wave:
				sw.WriteControlWord("ulwave");
				break;
			case UnderlineStyle.WaveHeavy:
				sw.WriteControlWord("ulhwave");
				break;
			case UnderlineStyle.WaveDouble:
				sw.WriteControlWord("ululdbwave");
				break;
		}
		sw.WriteControlWord("f", doc.Content.Fonts.GetFontIndex(font));
		// Size is written in half-points and truncated: 10.3 points gives 20.
		sw.WriteControlWord("fs", (int)(font.Size * 2f));
	}
	internal void WriteExtraFormat(RtfWriter sw, bool omitBlack = false)
	{
		Paragraph2 oOwner = base.ContainingRow;
		if (TextRun.HasRightToLeftChars(this.text))
		{
			sw.WriteControlWord("");
		}
		if (this.superscript)
		{
			sw.WriteControlWord("super");
		}
		if (this.subscript)
		{
			sw.WriteControlWord("sub");
		}
		Color color = this.ForeColor;
		// The color is written unless it is transparent, or black while omitBlack is set. A
		// transparent color that is not treated as unset writes v instead.
		if ((!omitBlack || !ThemeColor.IsBlack(color)) && !ThemeColor.IsTransparent(color))
		{
			sw.WriteControlWord("cf", 1 + this.Document.AddColor(color));
		}
		else
		{
			if (!ThemeColor.IsZero(color) && ThemeColor.IsTransparent(color))
			{
				sw.WriteControlWord("v");
			}
		}
		// Highlight is written only when it differs from the owning paragraph's value or there is
		// no owner, and is not transparent.
		if (oOwner == null || !ThemeColor.IsSameAs(oOwner.ak, this.highlightColor))
		{
			if (!ThemeColor.IsTransparent(this.highlightColor))
			{
				sw.WriteControlWord("highlight", 1 + this.Document.AddColor(this.highlightColor));
			}
		}
		// Spacing is skipped for text with characters in the ranges tested by HasEastAsianChars.
		if (this.characterSpacing != 0f && !TextRun.HasEastAsianChars(this.text))
		{
			// expnd is in quarter points clamped to [-7, 56]: 2 gives 8, 20 gives 56, -3 gives -7.
			// expndtw carries the exact value in twips.
			sw.WriteControlWord("expnd", Math.Max(Math.Min((int)(4f * this.characterSpacing), 56), -7));
			sw.WriteTwips("expndtw", this.characterSpacing);
		}
	}
	internal void WriteLanguage(RtfWriter sw)
	{
		// The same LCID is written for both lang and langfe.
		int lcid = this.Culture.TextInfo.LCID;
		sw.WriteControlWord("lang", lcid);
		sw.WriteControlWord("langfe", lcid);
	}
	internal override void ReadXml(XmlReader xdr)
	{
	}
	internal override void WriteXml(XmlWriter xdw)
	{
		string xmlns = "http://schemas.microsoft.com/office/word/2003/wordml";
		xdw.WriteStartElement("w", "r", xmlns);
		// The run's properties are written from a one-element array, so every property is shared
		// by definition.
		TextRun.WriteRunProperties(xdw, this.Document, new TextRun[] { this });
		xdw.WriteStartElement("w", "t", xmlns);
		xdw.WriteString(this.Text);
		xdw.WriteEndElement();
		xdw.WriteEndElement();
	}
	/// <summary>
	/// Writes only the properties shared by every run in prs. The first run's value is the
	/// candidate and any mismatch drops it. prs must hold at least one run.
	/// </summary>
	internal static void WriteRunProperties(XmlWriter xdw, DocumentContext doc, TextRun[] prs)
	{
		string xmlns = "http://schemas.microsoft.com/office/word/2003/wordml";
		xdw.WriteStartElement("w", "rPr", xmlns);
		Font font = prs[0].Font;
		foreach (var pr in prs)
		{
			if (!pr.Font.Name.Equals(font.Name))
			{
				font = null;
				break;
			}
		}
		if (font != null)
		{
			xdw.WriteStartElement("w", "rFonts", xmlns);
			xdw.WriteAttributeString("w", "ascii", xmlns, font.Name);
			xdw.WriteAttributeString("w", "h-ansi", xmlns, font.Name);
			xdw.WriteEndElement();
			string xmlns2 = "http://schemas.microsoft.com/office/word/2003/auxHint";
			xdw.WriteStartElement("wx", "font", xmlns2);
			xdw.WriteAttributeString("wx", "val", xmlns2, font.Name);
			xdw.WriteEndElement();
		}
		bool isBold = true;
		foreach (var pr in prs)
		{
			if (!pr.Font.Bold)
			{
				isBold = false;
				break;
			}
		}
		if (isBold)
		{
			xdw.WriteStartElement("w", "b", xmlns);
			xdw.WriteEndElement();
		}
		bool isItalic = true;
		foreach (var pr in prs)
		{
			if (!pr.Font.Italic)
			{
				isItalic = false;
				break;
			}
		}
		if (isItalic)
		{
			xdw.WriteStartElement("w", "i", xmlns);
			xdw.WriteEndElement();
		}
		bool isStrikeout = true;
		foreach (var pr in prs)
		{
			if (!pr.Font.Strikeout)
			{
				isStrikeout = false;
				break;
			}
		}
		if (isStrikeout)
		{
			xdw.WriteStartElement("w", "strike", xmlns);
			xdw.WriteEndElement();
		}
		UnderlineStyle underlineType = prs[0].Underline;
		foreach (var pr in prs)
		{
			// An underline is written only when every run's font is underlined and all runs use
			// the same style; only five styles produce an element here.
			if (!pr.Font.Underline || pr.Underline != underlineType)
			{
				underlineType = UnderlineStyle.None;
				break;
			}
		}
		switch (underlineType)
		{
			case UnderlineStyle.Single:
				xdw.WriteStartElement("w", "sibgle", xmlns);
				xdw.WriteEndElement();
				break;
			case UnderlineStyle.Word:
				xdw.WriteStartElement("w", "byword", xmlns);
				xdw.WriteEndElement();
				break;
			case UnderlineStyle.Hidden:
				xdw.WriteStartElement("w", "hidden", xmlns);
				xdw.WriteEndElement();
				break;
			case UnderlineStyle.Dotted:
				xdw.WriteStartElement("w", "dotted", xmlns);
				xdw.WriteEndElement();
				break;
			case UnderlineStyle.Double:
				xdw.WriteStartElement("w", "double", xmlns);
				xdw.WriteEndElement();
				break;
			default:
				break;
		}
		Color color = prs[0].ForeColor;
		foreach (var pr in prs)
		{
			// The color is dropped when runs differ or it equals the document's ShapeLineColor.
			if (color != pr.ForeColor || color == doc.ShapeLineColor)
			{
				color = System.Drawing.Color.FromArgb(0, 0, 0, 0);
				break;
			}
		}
		if (!ThemeColor.IsZero(color))
		{
			string rgb = DocumentContext.ColorToName(color, false);
			xdw.WriteStartElement("w", "color", xmlns);
			xdw.WriteAttributeString("w", "val", xmlns, rgb);
			xdw.WriteEndElement();
		}
		Color highlight = prs[0].HighlightColor;
		foreach (var pr in prs)
		{
			if (highlight != pr.HighlightColor || highlight == doc.ShapeLineColor)
			{
				highlight = System.Drawing.Color.FromArgb(0, 0, 0, 0);
				break;
			}
		}
		if (!ThemeColor.IsZero(highlight))
		{
			string rgb;
			// Named colors use their lowercase name; others drop the alpha byte from the hex ARGB:
			// FF336699 gives 336699.
			if (highlight.IsNamedColor)
			{
				rgb = highlight.Name.ToLower();
			}
			else
			{
				int argb = highlight.ToArgb();
				rgb = argb.ToString("X8").Substring(2, 6);
			}
			xdw.WriteStartElement("w", "highlight", xmlns);
			xdw.WriteAttributeString("w", "val", xmlns, rgb);
			xdw.WriteEndElement();
		}
		// Size is written only when every run shares the font name, and it uses the first run's
		// size in half-points.
		if (font != null)
		{
			int size = (int)(font.Size * 2f);
			string sSize = size.ToString();
			xdw.WriteStartElement("w", "sz", xmlns);
			xdw.WriteAttributeString("w", "val", xmlns, sSize);
			xdw.WriteEndElement();
			xdw.WriteStartElement("w", "sz-cs", xmlns);
			xdw.WriteAttributeString("w", "val", xmlns, sSize);
			xdw.WriteEndElement();
		}
		CultureInfo culture = prs[0].Culture;
		foreach (var pr in prs)
		{
			if (culture != pr.Culture)
			{
				culture = null;
				break;
			}
		}
		if (culture != null)
		{
			xdw.WriteStartElement("w", "lang", xmlns);
			// Culture names are uppercased: en-US becomes EN-US.
			xdw.WriteAttributeString("w", "val", xmlns, culture.Name.ToUpper());
			xdw.WriteEndElement();
		}
		xdw.WriteEndElement();
	}
	internal override void ReadText(TextReader dtr)
	{
	}
	internal override void WriteText(TextWriter dtw)
	{
		dtw.Write(this.Text);
	}
	internal override void Reset()
	{
		base.Reset();
		this.SetDefaults();
	}
	internal override void RegisterColors(DocumentContext doc)
	{
		// Passes the run's font and colors to the document; the fore color and highlight are
		// skipped when transparent, the border color is always added.
		if (this.RunFont != null)
		{
			doc.SetFont(this.RunFont, true);
		}
		Color color = this.ForeColor;
		if (!ThemeColor.IsTransparent(color))
		{
			doc.AddColor(color);
		}
		if (!ThemeColor.IsTransparent(this.highlightColor))
		{
			doc.AddColor(this.highlightColor);
		}
		doc.AddColor(this.borderColor);
	}
	public static bool HasHighChars(string ch)
	{
		for (int i = 0; i < ch.Length; i++)
		{
			// True for any character above 0xFF.
			if (ch[i] > 0xff)
			{
				return true;
			}
		}
		return false;
	}
	public static bool HasEastAsianChars(string ch)
	{
		for (int i = 0; i < ch.Length; i++)
		{
			char c = ch[i];
			// Three code point ranges count: 0x2E80-0xD7AF, 0xF900-0xFAFF and 0xFE30-0xFE4F.
			if (c >= 0x2e80 && c <= 0xd7af)
			{
				return true;
			}
			if (c >= 0xf900 && c <= 0xfaff)
			{
				return true;
			}
			if (c >= 0xfe30 && c <= 0xfe4f)
			{
				return true;
			}
		}
		return false;
	}
	public static bool HasRightToLeftChars(string ch)
	{
		// Null or empty text returns false.
		if (ch == null || ch.Length == 0)
		{
			return false;
		}
		// True only when two characters in a row fall in 0x0590-0x05FF, or two in a row fall in
		// the other three ranges. Any character outside all ranges resets both counts, and
		// switching between the two groups does not reset them.
		int iRight = 0;
		int iLeft = 0;
		foreach (char c in ch)
		{
			if (c >= 0x0590 && c <= 0x05ff)
			{
				iLeft++;
				if (iLeft > 1)
				{
					return true;
				}
			}
			else if (c >= 0x0600 && c <= 0x06ff || c >= 0xfb50 && c <= 0xfdff || c >= 0xfe70 && c <= 0xfefe)
			{
				iRight++;
				if (iRight > 1)
				{
					return true;
				}

			}
			else
			{
				iRight = iLeft = 0;
			}
		}
		return false;
	}
	public static bool IsPunctuationOnly(string ch)
	{
		// Empty text counts as punctuation-only and returns true.
		for (int i = 0; i < ch.Length; i++)
		{
			if (!(char.IsPunctuation(ch, i) || char.IsWhiteSpace(ch, i)))
			{
				return false;

			}
		}
		return true;
	}
	public static implicit operator string(TextRun str)
	{
		return str.text;
	}
	/// <summary>
	/// Maps curly quotes, bullet, en dash and em dash to their code page 1252 positions 0x91-0x97.
	/// A space at index 0 is dropped unless el is set.
	/// </summary>
	internal static string ToCp1252(string s, bool el = false)
	{
		var sb = new StringBuilder(s.Length);
		for (int i = 0; i < s.Length; i++)
		{
			char c = s[i];
			switch (c)
			{
				case ' ':
					if (i <= 0 && !el)
					{
						continue;
					}
					sb.Append(c);
					break;
				case '‘':
					sb.Append('\x91');
					break;
				case '’':
					sb.Append('\x92');
					break;
				case '“':
					sb.Append('\x93');
					break;
				case '”':
					sb.Append('\x94');
					break;
				case '•':
					sb.Append('\x95');
					break;
				case '–':
					sb.Append('\x96');
					break;
				case '—':
					sb.Append('\x97');
					break;
				default:
					sb.Append(c);
					break;
			}
		}
		return sb.ToString();
	}
	/// <summary>
	/// Reverses ToCp1252 for 0x91-0x97 and replaces every control character below space with a
	/// pilcrow.
	/// </summary>
	internal static string FromCp1252(string s)
	{
		var sb = new StringBuilder(s.Length);
		for (int i = 0; i < s.Length; i++)
		{
			char c = s[i];
			if (c < ' ')
			{
				sb.Append('¶');
			}
			else if (c == (char)0x91)
			{
				sb.Append('‘');
			}
			else if (c == (char)0x92)
			{
				sb.Append('’');
			}
			else if (c == (char)0x93)
			{
				sb.Append('“');
			}
			else if (c == (char)0x94)
			{
				sb.Append('”');
			}
			else if (c == (char)0x95)
			{
				sb.Append('•');
			}
			else if (c == (char)0x96)
			{
				sb.Append('–');
			}
			else if (c == (char)0x97)
			{
				sb.Append('—');
			}
			else
			{
				sb.Append(c);
			}
		}
		return sb.ToString();
	}
	#endregion
}
