/*
 * Parses and writes the document's font table and its entries. FontTable reads one RtfFont per
 * nested group, maps Font objects to table positions by name, appending an entry on a miss, and
 * raises indexes on write so they strictly increase. Each RtfFont keeps a name, index, charset,
 * family word and panose hex string; missing family, panose and charset are derived in
 * ResolveFontInfo from a font subset lookup or, when that throws or finds nothing, from a built-in
 * font index. Entries can also write themselves as XML font elements.
 */
using System;
using System.Drawing;
using System.Text;
using C1.Util;

/// <summary>
/// Font table of the RTF document.
/// </summary>
internal class FontTable : RtfObjectCollection
{
  internal FontTable(WordDocument owner)
    : base(owner)
  {
  }

  internal override void ReadRtf(RtfReader reader)
  {
    // Each nested group becomes one RtfFont that reads itself up to its closing brace; the table's
    // own closing group ends the loop, and other token kinds are ignored.
    while(reader.ReadToken(true, false))
    {
      switch(reader.CurrentKind)
      {
        case TokenKind.Group:
          if(((RtfGroup)reader.Current).IsClosing) return;
          RtfFont font = new RtfFont();
          font.ReadRtf(reader);
          Add(font);
          break;
      }
    }
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    writer.WriteGroupStart();
    writer.WriteControl("");
    // next is the smallest index the following font may keep, and a lower index is raised to it.
    // Indexes 0, 0, 5, 2 are written as 0, 1, 5, 6, so no two entries share an index and the order
    // follows the list.
    int next = 0;
    foreach(RtfFont font in this)
    {
      if(font.Index < next)
      {
        font.Index = next;
      }
      else
      {
        next = font.Index;
      }
      font.WriteRtf(writer);
      next++;
    }
    writer.WriteGroupEnd();
  }

  internal override void ReadXml(System.Xml.XmlReader reader)
  {
    while(reader.Read())
    {
    }
  }

  internal override void WriteXml(System.Xml.XmlWriter writer)
  {
    string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
    writer.WriteStartElement("w", "fonts", ns);
    foreach(object font in this)
    {
      ((RtfFont)font).WriteXml(writer);
    }
    writer.WriteEndElement();
  }

  internal override void ReadText(System.IO.TextReader reader)
  {
  }

  internal override void WriteText(System.IO.TextWriter writer)
  {
  }

  public new RtfFont this[int index]
  {
    get { return (RtfFont)base[index]; }
    set { base[index] = value; }
  }

  public RtfFont FindByIndex(int index)
  {
    // Lookup is by stored RTF index, not list position; when none matches, the document's current
    // font is returned, added to the table first if no entry has its name.
    foreach(RtfFont font in Items)
    {
      if(font.Index == index) return font;
    }
    int position = this.GetOrAddFont(this.Document.CurrentFontValue);
    if(position != -1) return this[position];
    return null;
  }

  public int GetFontIndex(Font font)
  {
    // Returns the entry's own RTF index unless it is -1; an index of -1 is replaced by the list
    // position, which is then returned.
    int position = this.GetOrAddFont(font);
    if(position != -1)
    {
      int index = this[position].Index;
      if(index != -1) return index;
      this[position].Index = position;
    }
    return position;
  }

  public bool ContainsFont(Font font)
  {
    foreach(RtfNode node in Items)
    {
      if(((RtfFont)node).Matches(font)) return true;
    }
    return false;
  }

  public int GetOrAddFont(Font font)
  {
    RtfFont rtfFont;
    // Matching is by name only and the first hit wins, so bold and regular fonts of one name share
    // an entry; a miss appends a new RtfFont and returns its position, the old count.
    int count = Items.Count;
    for(int i = 0; i < count; i++)
    {
      rtfFont = (RtfFont)Items[i];
      if(rtfFont.Matches(font)) return i;
    }
    rtfFont = new RtfFont(font);
    Add(rtfFont);
    return count;
  }

  public override RtfObjectCollection Clone(RtfNode owner)
  {
    if(!(owner is WordDocument))
    {
      throw new FormatException("The owner is RTF document main section only.");
    }
    // The target document's existing table is cleared and refilled with clones rather than
    // replaced, so references to that table stay valid; any other owner type throws
    // FormatException.
    FontTable result = ((WordDocument)owner).Fonts;
    result.Clear();
    for(int i = 0; i < Count; i++)
    {
      RtfFont font = (RtfFont)this[i].Clone();
      result.Add(font);
    }
    return result;
  }

  internal override bool ValidateItem(RtfNode item)
  {
    if(!(item is RtfFont))
    {
      throw new ArgumentException("Collection for only RtfFont objects.");
    }
    return base.ValidateItem(item);
  }
}

/// <summary>
/// Font entry of the RTF font table.
/// </summary>
internal class RtfFont : RtfNode
{
  /// <summary>
  /// Backing font; Name prefers its name over the stored one, and SourceFont creates a 12 pt
  /// regular font on demand when it is null.
  /// </summary>
  private Font _font;
  private int _index;
  private string _name;
  /// <summary>
  /// Stored as a byte; the CharSet setter casts ints, so 256 becomes 0.
  /// </summary>
  private byte _charSet;
  private string _panose;
  private string _family;
  private bool _isFixedPitch;
  private string _altName;
  private FontSubSet _subSet;

  public RtfFont(Font font)
  {
    Init(font);
  }

  internal RtfFont()
  {
  }

  internal RtfFont(Font font, FontSubSet subSet)
  {
    _subSet = subSet;
    Init(font);
  }

  private void Init(Font font)
  {
    _name = font.Name;
    // The original font name, when set, wins over Name, the same rule Matches applies; the font is
    // then kept and its info resolved without forcing.
    if(!string.IsNullOrEmpty(font.OriginalFontName))
    {
      _name = font.OriginalFontName;
    }
    _font = font;
    ResolveFontInfo(font.Style, false);
  }

  public int Index
  {
    get { return _index; }
    internal set { _index = value; }
  }

  public int CharSet
  {
    get { return _charSet; }
    internal set { _charSet = (byte)value; }
  }

  internal string Name
  {
    get { return _font == null ? _name : _font.Name; }
    set { _name = value; }
  }

  internal string StoredName
  {
    get { return _name; }
  }

  internal Font SourceFont
  {
    get
    {
      if(_font == null)
      {
        FontStyle style = FontStyle.Regular;
        _font = CreateFont(12f, style);
        ResolveFontInfo(style, false);
      }
      return _font;
    }
    private set { _font = value; }
  }

  public Font CreateFont(float size, FontStyle style)
  {
    return new Font(Name, size, style, GraphicsUnit.Point, _charSet);
  }

  internal void Assign(Font font)
  {
    // Throws ArgumentException for a font with a different name; otherwise family, panose and
    // charset are recomputed with force before SourceFont is replaced.
    if(!Matches(font))
    {
      throw new ArgumentException();
    }
    ResolveFontInfo(font.Style, true);
    SourceFont = font;
  }

  internal bool Matches(Font font)
  {
    string name = font.Name;
    if(!string.IsNullOrEmpty(font.OriginalFontName))
    {
      name = font.OriginalFontName;
    }
    // Ordinal, case-sensitive comparison: Arial and arial count as different entries.
    return _name.Equals(name);
  }

  internal override void ReadRtf(RtfReader reader)
  {
    _name = "";
    _family = "nil";
    // depth is the level of the font's own group; control words at exactly that level are family
    // tags, while deeper ones belong to nested destinations such as panose, falt or fname, whose
    // next token holds the value.
    int depth = reader.Depth + 1;
    while(reader.ReadToken(true, false))
    {
      switch(reader.CurrentKind)
      {
        case TokenKind.ControlWord:
          RtfControlWord word = (RtfControlWord)reader.Current;
          if(depth == reader.Depth)
          {
            switch(word.Value)
            {
              case "ftech":
              case "froman":
              case "fswiss":
              case "fdecor":
              case "fmodern":
              case "fnil":
                // Dropping the leading f stores froman as roman, which WriteRtf turns back into
                // froman.
                _family = word.Value.Substring(1);
                break;
            }
            continue;
          }
          switch(word.Value)
          {
            case "panose":
              if(!reader.ReadToken(false, false)) return;
              _panose = reader.CurrentValue;
              break;
            case "falt":
              if(!reader.ReadToken(false, false)) return;
              _altName = reader.CurrentValue;
              break;
            case "fname":
              if(!reader.ReadToken(false, false)) return;
              _name = reader.CurrentValue;
              break;
          }
          continue;
        case TokenKind.Text:
          RtfTextNode text = (RtfTextNode)reader.Current;
          // Only the first text at the font's own level names the font, with spaces and semicolons
          // trimmed, so Times New Roman; becomes Times New Roman.
          if(depth != reader.Depth || _name != "") continue;
          _name = text.Value.Trim(new char[] { ' ', ';' });
          continue;
        case TokenKind.Integer:
          RtfNumberedControlWord number = (RtfNumberedControlWord)reader.Current;
          switch(reader.CurrentText)
          {
            case "f":
              _index = number.Value;
              break;
            case "fcharset":
              reader.Level = CharSet = (byte)number.Value;
              break;
          }
          continue;
        case TokenKind.Group:
          RtfGroup group = (RtfGroup)reader.Current;
          // Closing this font's group, or one above it, builds a 12 pt regular font from the name,
          // or from the family word when no name was read, resolves its info and ends the entry.
          if(depth - 1 >= reader.Depth && group.IsClosing)
          {
            string name = string.IsNullOrEmpty(_name) ? _family : _name;
            SourceFont = new Font(name, 12f, FontStyle.Regular, GraphicsUnit.Point, _charSet);
            ResolveFontInfo(SourceFont.Style, false);
            return;
          }
          DocumentContext.ThrowIfNotRtf(depth >= reader.Depth);
          continue;
        case TokenKind.IgnorableGroup:
        case TokenKind.LineBreak:
        case TokenKind.Separator:
          continue;
      }
      WordDocument.SkipUnknown(reader);
    }
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    writer.WriteGroupStart();
    writer.WriteControl("f", _index);
    writer.WriteControl("f" + Family);
    // Charsets 0 and 1 are both written as fcharset 0; others go through WriteParameter.
    if(_charSet <= 1)
    {
      writer.WriteControl("fcharset", 0);
    }
    else
    {
      writer.WriteParameter("fcharset", _charSet);
    }
    if(_panose != null)
    {
      writer.WriteIgnorableGroupStart();
      writer.WriteControl("panose");
      writer.WriteText(Panose, true, false);
      writer.WriteGroupEnd();
    }
    writer.WriteText(_name, true, false);
    if(_altName != null)
    {
      writer.WriteIgnorableGroupStart();
      writer.WriteControl("falt");
      writer.WriteText(_altName, true, false);
      writer.WriteGroupEnd();
    }
    writer.WriteGroupEnd();
  }

  internal override void ReadXml(System.Xml.XmlReader reader)
  {
  }

  internal override void WriteXml(System.Xml.XmlWriter writer)
  {
    string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
    writer.WriteStartElement("w", "font", ns);
    writer.WriteAttributeString("w", "name", ns, Name);
    string originalName = SourceFont.OriginalFontName;
    // An altNames element appears only when the source font's original name differs from Name;
    // family and pitch are always written with fixed values.
    if(!originalName.Equals(Name))
    {
      writer.WriteStartElement("w", "altNames", ns);
      writer.WriteAttributeString("w", "val", ns, originalName);
      writer.WriteEndElement();
    }
    writer.WriteStartElement("w", "panose-1", ns);
    writer.WriteAttributeString("w", "val", ns, Panose);
    writer.WriteEndElement();
    writer.WriteStartElement("w", "charset", ns);
    writer.WriteAttributeString("w", "val", ns, SourceFont.GdiCharSet.ToString("X2"));
    writer.WriteEndElement();
    writer.WriteStartElement("w", "family", ns);
    writer.WriteAttributeString("w", "val", ns, "Auto");
    writer.WriteEndElement();
    writer.WriteStartElement("w", "pitch", ns);
    writer.WriteAttributeString("w", "val", ns, "variable");
    writer.WriteEndElement();
    writer.WriteEndElement();
  }

  internal override void ReadText(System.IO.TextReader reader)
  {
  }

  internal override void WriteText(System.IO.TextWriter writer)
  {
  }

  private void ResolveFontInfo(FontStyle style, bool force = false)
  {
    byte[] panose = null;
    bool isSymbol = false;
    int familyClass = 0;
    _isFixedPitch = false;
    // The subset lookup runs while _subSet is null, and any exception it throws is swallowed,
    // leaving _subSet null so the built-in index is used instead.
    if(_subSet == null)
    {
      try
      {
        _subSet = LookupSubset(_font);
      }
      catch(Exception)
      {
      }
    }
    if(_subSet != null)
    {
      _isFixedPitch = _subSet.IsFixedPitch;
      familyClass = _subSet.FamilyClass;
      isSymbol = _subSet.IsFontSpecific;
      panose = _subSet.Panose;
    }
    else
    {
      // Built-in index ranges pick a panose table: 0 to 3 also mark fixed pitch and 12 also marks
      // a symbol font; an index outside 0 to 13 leaves panose null.
      int builtIn = FontSubSet.GetBuiltInIndex(_font.Name, _font.Bold, _font.Italic, false, false, false);
      if(builtIn == 13)
      {
        panose = DingbatsPanose;
      }
      else if(builtIn == 12)
      {
        panose = SymbolPanose;
        isSymbol = true;
      }
      else if(builtIn >= 8 && builtIn < 12)
      {
        panose = TimesPanose;
      }
      else if(builtIn >= 4 && builtIn < 8)
      {
        panose = HelveticaPanose;
      }
      else if(builtIn >= 0 && builtIn < 4)
      {
        panose = CourierPanose;
        _isFixedPitch = true;
      }
    }
    // Family is set only when empty or when forced, so a family read from RTF survives. Without
    // panose, fixed pitch gives modern, family class 0 gives tech for symbol fonts and roman
    // otherwise, and any other class gives swiss.
    if(force || string.IsNullOrEmpty(_family))
    {
      if(panose == null)
      {
        if(_isFixedPitch)
        {
          _family = "modern";
        }
        else if(familyClass == 0)
        {
          _family = isSymbol ? "tech" : "roman";
        }
        else
        {
          _family = "swiss";
        }
      }
      else
      {
        // With panose the first byte decides: 3 script, 4 or 5 decor, 2 splits further, anything
        // else nil. HelveticaPanose starts 2, 11, so a font that is not fixed pitch gets swiss.
        switch(panose[0])
        {
          case 3:
            _family = "script";
            break;
          case 4:
          case 5:
            _family = "decor";
            break;
          case 2:
            if(_isFixedPitch)
            {
              _family = "modern";
            }
            else if(panose[1] >= 11 && panose[1] <= 13)
            {
              _family = "swiss";
            }
            else
            {
              _family = isSymbol ? "tech" : "roman";
            }
            break;
          default:
            _family = "nil";
            break;
        }
      }
    }
    if(force || string.IsNullOrEmpty(_panose))
    {
      StringBuilder sb = new StringBuilder();
      // Each byte becomes two uppercase hex digits, so a ten-byte table gives a 20-character
      // string; with no panose the field keeps its old value.
      if(panose != null)
      {
        for(int i = 0; i < panose.Length; i++)
        {
          sb.Append(panose[i].ToString("X2"));
        }
        _panose = sb.ToString();
      }
    }
    // A charset of 0 or 1 counts as unset and is replaced by the font's GDI charset.
    if(force || _charSet <= 1)
    {
      CharSet = _font.GdiCharSet;
    }
  }

  internal bool IsFixedPitch
  {
    get { return _isFixedPitch; }
  }

  internal string Family
  {
    get
    {
      if(string.IsNullOrEmpty(_family))
      {
        ResolveFontInfo(FontStyle.Regular, false);
      }
      return _family;
    }
    set { _family = value; }
  }

  internal string Panose
  {
    get
    {
      if(string.IsNullOrEmpty(_panose))
      {
        ResolveFontInfo(FontStyle.Regular, false);
      }
      return _panose;
    }
    set { _panose = value; }
  }

  internal static FontSubSet LookupSubset(Font font)
  {
    return FontSubSet.GetFontSubSet(new FontKey(font.Name, font.Bold, font.Italic));
  }

  internal static string GetDisplayName(Font font)
  {
    string name = font.OriginalFontName;
    if(!string.IsNullOrWhiteSpace(name))
    {
      return name;
    }
    return font.Name;
  }

  /// <summary>
  /// Converting to Font goes through SourceFont, so an entry without a backing font gets a 12 pt
  /// regular one.
  /// </summary>
  public static implicit operator Font(RtfFont rtfFont)
  {
    return rtfFont.SourceFont;
  }

  private static byte[] TimesPanose = new byte[] { 2, 2, 6, 3, 5, 4, 5, 2, 3, 4 };
  private static byte[] HelveticaPanose = new byte[] { 2, 11, 6, 4, 2, 2, 2, 2, 2, 4 };
  private static byte[] DingbatsPanose = new byte[] { 5, 3, 1, 2, 1, 5, 9, 6, 7, 3 };
  private static byte[] SymbolPanose = new byte[] { 5, 5, 1, 2, 1, 7, 6, 2, 5, 7 };
  private static byte[] CourierPanose = new byte[] { 2, 7, 3, 9, 2, 2, 5, 2, 4, 4 };
}
