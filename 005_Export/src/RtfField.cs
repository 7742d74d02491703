/*
 * Defines the field types a document can hold: date, time, file name, page reference, table of
 * contents and hyperlink. The first five supply a field code, an argument string and a typed Data
 * value to FieldWithCode or ParagraphFieldBase, which do the RTF reading and writing; their own
 * XML and text methods are empty. PageRefField and TocField share TocField.ParseSwitches and
 * BuildSwitches to turn split field instructions into a switch dictionary and back. HyperlinkField
 * writes its own field group, with the target in the instruction part and its child content as the
 * result, and styles that content when colors are registered.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Text;
using C1.C1Word.Objects;

/// <summary>
/// Represents the RTF date structures.
/// </summary>
internal class DateField : FieldWithCode
{
  /// <summary>
  /// Starts at the current time and is set back to it by Reset, so a new field holds the moment of
  /// creation until Argument or DateTime changes it.
  /// </summary>
  private System.DateTime _dateTime;

  #region ** constructors
  public DateField()
  {
    _dateTime = DateTime.Now;
  }

  internal DateField(RtfNode owner)
    : base(owner)
  {
    _dateTime = DateTime.Now;
  }
  #endregion

  #region ** Internal

  /// <summary>
  /// Format and culture independent Date time for current field.
  /// </summary>
  internal DateTime DateTime
  {
    get { return _dateTime; }
    set { _dateTime = value; }
  }
  #endregion

  #region ** Serialization and deserialization
  internal override void ReadRtf(RtfReader reader)
  {
    base.ReadRtf(reader);
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    base.WriteRtf(writer);
  }

  internal override void ReadXml(System.Xml.XmlReader reader)
  {
  }

  internal override void WriteXml(System.Xml.XmlWriter writer)
  {
  }

  internal override void ReadText(System.IO.TextReader reader)
  {
  }

  internal override void WriteText(System.IO.TextWriter writer)
  {
  }
  #endregion

  internal override void Reset()
  {
    base.Reset();
    _dateTime = DateTime.Now;
  }
  #region ** Overrides
  public override string FieldCode
  {
    get
    {
      return "DATE";
    }
  }
  public override string Argument
  {
    get
    {
      // Formats with the invariant culture, so only the pattern decides the output and the slashes
      // of the default d/M/yyyy stay slashes whatever the current culture is.
      return DateTime.ToString(Result, DateTimeFormatInfo.InvariantInfo);
    }
    set
    {
      // Parsing tries the field's own pattern first, then the current culture's short date
      // pattern, and falls back to now when both throw; a bad string therefore never raises and
      // becomes the current date and time.
      try
      {
        this.DateTime = DateTime.ParseExact(value, Result, DateTimeFormatInfo.InvariantInfo);
      }
      catch
      {
        try
        {
          this.DateTime = DateTime.ParseExact(value, System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, DateTimeFormatInfo.CurrentInfo);
        }
        catch
        {
          this.DateTime = DateTime.Now;
        }
      }
    }
  }
  /// <summary>
  /// Only the date part is exposed, with the time of day set to midnight.
  /// </summary>
  public override object Data => _dateTime.Date;

  internal override string Result
  {
    get
    {
      // An empty stored pattern means no \@ switch was given; this getter still supplies d/M/yyyy
      // for formatting, while Switches reads base.Result directly and stays empty.
      if(base.Result == "") return "d/M/yyyy";
      return base.Result;
    }
    set
    {
      base.Result = value;
    }
  }

  internal override string Switches
  {
    get
    {
      // For a stored pattern dd.MM.yyyy this yields a space, then \@ and the pattern in double
      // quotes.
      if(base.Result == string.Empty) return string.Empty;
      StringBuilder result = new StringBuilder();
      result.Append(" \\@ ").Append('"').Append(base.Result).Append('"');
      return result.ToString();
    }
  }
  #endregion
}
/// <summary>
/// Represents the RTF time structures.
/// </summary>
internal class TimeField : FieldWithCode
{
  /// <summary>
  /// Same life cycle as the date field: the current time on creation and again on Reset.
  /// </summary>
  private System.DateTime _dateTime;

  #region ** constructors
  public TimeField()
  {
    _dateTime = DateTime.Now;
  }

  internal TimeField(RtfNode owner)
    : base(owner)
  {
    _dateTime = DateTime.Now;
  }
  #endregion

  #region ** Internal

  /// <summary>
  /// Format and culture independent Date time for current field.
  /// </summary>
  internal DateTime DateTime
  {
    get { return _dateTime; }
    set { _dateTime = value; }
  }
  #endregion

  #region ** Serialization and deserialization
  internal override void ReadRtf(RtfReader reader)
  {
    base.ReadRtf(reader);
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    base.WriteRtf(writer);
  }

  internal override void ReadXml(System.Xml.XmlReader reader)
  {
  }

  internal override void WriteXml(System.Xml.XmlWriter writer)
  {
  }

  internal override void ReadText(System.IO.TextReader reader)
  {
  }

  internal override void WriteText(System.IO.TextWriter writer)
  {
  }
  #endregion
  internal override void Reset()
  {
    base.Reset();
    _dateTime = DateTime.Now;
  }

  #region ** Overrides
  public override string FieldCode
  {
    get
    {
      return "TIME";
    }
  }

  public override string Argument
  {
    get
    {
      // With the default pattern HH:mm a value of 14:05 formats as 14:05; the invariant culture
      // keeps the colon fixed.
      return DateTime.ToString(Result, DateTimeFormatInfo.InvariantInfo);
    }
    set
    {
      try
      {
        // Same three-step parse as DateField, with the current culture's short time pattern as the
        // second try; unparseable text becomes the current time rather than an error.
        this.DateTime = DateTime.ParseExact(value, Result, DateTimeFormatInfo.InvariantInfo);
      }
      catch
      {
        try
        {
          this.DateTime = DateTime.ParseExact(value, System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern, DateTimeFormatInfo.CurrentInfo);
        }
        catch
        {
          this.DateTime = DateTime.Now;
        }
      }
    }
  }

  /// <summary>
  /// Unlike DateField, the full date and time value is exposed.
  /// </summary>
  public override object Data => _dateTime;

  internal override string Result
  {
    get
    {
      // HH:mm is a fallback for formatting only; Switches still sees the empty stored pattern and
      // emits nothing.
      if(base.Result == "") return "HH:mm";
      return base.Result;
    }
    set
    {
      base.Result = value;
    }
  }

  internal override string Switches
  {
    get
    {
      if(base.Result == "") return "";
      StringBuilder result = new StringBuilder();
      result.Append(" \\@ ").Append('"').Append(base.Result).Append('"');
      return result.ToString();
    }
  }
  #endregion
}

/// <summary>
/// Represents the RTF filename structures.
/// </summary>
internal class FileNameField : FieldWithCode
{
  /// <summary>
  /// Plain text that Argument reads and writes unchanged; it starts empty and Reset empties it
  /// again.
  /// </summary>
  private string _fileName;

  #region ** constructors
  public FileNameField()
  {
    _fileName = string.Empty;
  }

  internal FileNameField(RtfNode owner)
    : base(owner)
  {
    _fileName = string.Empty;
  }
  #endregion

  #region ** Internal
  /// <summary>
  /// File name shown by the field.
  /// </summary>
  internal string FileName
  {
    get { return _fileName; }
    set { _fileName = value; }
  }
  #endregion

  #region ** Serialization and deserialization
  internal override void ReadRtf(RtfReader reader)
  {
    base.ReadRtf(reader);
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    base.WriteRtf(writer);
  }

  internal override void ReadXml(System.Xml.XmlReader reader)
  {
  }

  internal override void WriteXml(System.Xml.XmlWriter writer)
  {
  }

  internal override void ReadText(System.IO.TextReader reader)
  {
  }

  internal override void WriteText(System.IO.TextWriter writer)
  {
  }
  #endregion
  internal override void Reset()
  {
    base.Reset();
    _fileName = string.Empty;
  }

  #region ** Overrides
  public override string FieldCode
  {
    get
    {
      return "FILENAME";
    }
  }

  public override string Argument
  {
    get
    {
      return FileName;
    }
    set
    {
      _fileName = value;
    }
  }

  public override object Data => _fileName;

  #endregion
}

/// <summary>
/// Represents the RTF PAGEREF structures.
/// </summary>
internal class PageRefField : FieldWithCode, ArgumentedField
{
  /// <summary>
  /// Raw page number; PageNumber, Argument and Data report negative values as 1 while the stored
  /// value is kept.
  /// </summary>
  private int _page;
  private string _bookmarkName;
  /// <summary>
  /// Switch letters mapped to their unquoted values, with an empty string for switches that carry
  /// no value.
  /// </summary>
  private Dictionary<string, string> _switches;

  #region ** constructors
  public PageRefField()
  {
    Init();
  }

  internal PageRefField(RtfNode owner)
    : base(owner)
  {
    Init();
  }
  private void Init()
  {
    TofSwitches = new Dictionary<string, string>();
    _page = 1;
  }
  #endregion

  void ArgumentedField.Read(string[] split)
  {
    // The dictionary is cleared and refilled from the tokens after the field name. The tokens
    // PAGEREF, _Ref12 and \h give switch h with an empty value (the plain _Ref12 is skipped there
    // because no switch is open) and bookmark _Ref12, since index 1 does not start with a slash.
    TocField.ParseSwitches(split, TofSwitches);
    if(split.Length > 1 && !split[1].StartsWith("/"))
    {
      BookmarkName = split[1];
    }
  }

  void ArgumentedField.Write(out string fieldCommand)
  {
    // Only the switches go into the command; for the dictionary above it yields a space followed
    // by PAGEREF \h.
    fieldCommand = TocField.BuildSwitches("PAGEREF", TofSwitches);
  }

  #region ** Internal
  /// <summary>
  /// The page number of the PAGEREF destination; negative values are reported as page 1.
  /// </summary>
  internal int PageNumber
  {
    // A stored -3 reads as 1; zero and positive values pass through.
    get { return _page < 0 ? 1 : _page; }
    set { _page = value; }
  }

  /// <summary>
  /// The bookmark reference in the PAGEREF.
  /// </summary>
  internal string BookmarkName
  {
    get { return _bookmarkName; }
    set { _bookmarkName = value; }
  }

  /// <summary>
  /// Internal switches dictionary.
  /// </summary>
  internal Dictionary<string, string> TofSwitches
  {
    get { return _switches; }
    set { _switches = value; }
  }
  #endregion

  #region ** Serialization and deserialization
  internal override void ReadRtf(RtfReader reader)
  {
    base.ReadRtf(reader);
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    base.WriteRtf(writer);
  }

  internal override void ReadXml(System.Xml.XmlReader reader)
  {
  }

  internal override void WriteXml(System.Xml.XmlWriter writer)
  {
  }

  internal override void ReadText(System.IO.TextReader reader)
  {
  }

  internal override void WriteText(System.IO.TextWriter writer)
  {
  }
  #endregion

  internal override void Reset()
  {
    base.Reset();
    _page = 1;
  }

  #region ** Overrides
  public override string FieldCode
  {
    get
    {
      // Builds a leading space, the field name, the bookmark when set, then each switch in
      // dictionary enumeration order with its value quoted after outer quotes and spaces are
      // trimmed: bookmark B with switch h empty and p set to x gives PAGEREF B \h \p "x".
      StringBuilder result = new StringBuilder(" PAGEREF");
      if(!string.IsNullOrEmpty(this.BookmarkName)) result.Append(' ').Append(this.BookmarkName);
      foreach(string key in TofSwitches.Keys)
      {
        string val = TofSwitches[key];
        result.Append(' ').Append('\\').Append(key);
        if(!string.IsNullOrWhiteSpace(val))
        {
          result.Append(' ').Append('"').Append(val.Trim(new char[] { '"', ' ' })).Append('"');
        }
      }
      return result.ToString();
    }
  }

  public override string Argument
  {
    get
    {
      return PageNumber.ToString();
    }
    set
    {
      // Convert.ToInt32 throws FormatException on non-numeric text and returns 0 for null; no
      // fallback is applied here.
      _page = Convert.ToInt32(value);
    }
  }

  public override object Data => PageNumber;

  #endregion
}

/// <summary>
/// Represents the RTF TOC structures.
/// </summary>
internal class TocField : ParagraphFieldBase, ArgumentedField
{
  /// <summary>
  /// Same switch dictionary shape as PageRefField, but this field carries no bookmark, no argument
  /// and no data value.
  /// </summary>
  private Dictionary<string, string> _switches;

  #region ** constructors
  public TocField()
  {
    Init();
  }

  internal TocField(RtfNode owner)
    : base(owner)
  {
    Init();
  }
  private void Init()
  {
    Entries = new Dictionary<string, string>();
  }
  #endregion

  void ArgumentedField.Read(string[] split)
  {
    ParseSwitches(split, Entries);
  }

  void ArgumentedField.Write(out string fieldCommand)
  {
    fieldCommand = BuildSwitches("TOC", Entries);
  }

  #region ** Internal
  /// <summary>
  /// Internal switches dictionary.
  /// </summary>
  internal Dictionary<string, string> Entries
  {
    get { return this._switches; }
    set { this._switches = value; }
  }
  #endregion

  #region ** Serialization and deserialization
  internal override void ReadRtf(RtfReader reader)
  {
    base.ReadRtf(reader);
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    base.WriteRtf(writer);
  }

  internal override void ReadXml(System.Xml.XmlReader reader)
  {
  }

  internal override void WriteXml(System.Xml.XmlWriter writer)
  {
  }

  internal override void ReadText(System.IO.TextReader reader)
  {
  }

  internal override void WriteText(System.IO.TextWriter writer)
  {
  }
  #endregion

  internal override void Reset()
  {
    base.Reset();
    // Reset clears the entries but keeps the same dictionary instance.
    Entries.Clear();
  }
  #region ** Overrides
  public override string FieldCode
  {
    get
    {
      StringBuilder result = new StringBuilder(" TOC");
      foreach(string key in Entries.Keys)
      {
        string val = Entries[key];
        result.Append(' ').Append('\\').Append(key);
        if(!string.IsNullOrWhiteSpace(val))
        {
          result.Append(' ').Append('"').Append(val.Trim(new char[] { '"', ' ' })).Append('"');
        }
      }
      return result.ToString();
    }
  }

  public override string Argument
  {
    get
    {
      return string.Empty;
    }
    set
    {
    }
  }

  /// <summary>
  /// Returns null; Argument likewise reads as empty and ignores assignments.
  /// </summary>
  public override object Data => null;

  #endregion

  #region ** Switches

  internal static void ParseSwitches(string[] split, Dictionary<string, string> _switches)
  {
    // Walks the tokens after the first one, the field name: a token starting with a backslash
    // opens a switch, the next plain token becomes its value with quotes and spaces trimmed, and a
    // switch followed by another switch or by the end gets an empty value. The tokens TOC, \o,
    // "1-3", \h give o mapped to 1-3 and h mapped to empty. A plain token with no open switch is
    // dropped, and a repeated switch makes Dictionary.Add throw ArgumentException.
    _switches.Clear();
    string currentSwitch = string.Empty;
    for(int i = 1; i < split.Length; i++)
    {
      if(split[i].StartsWith("\\"))
      {
        if(!string.IsNullOrEmpty(currentSwitch)) { _switches.Add(currentSwitch, string.Empty); }
        currentSwitch = split[i].Substring(1);
      }
      else if(!string.IsNullOrEmpty(currentSwitch))
      {
        _switches.Add(currentSwitch, split[i].Trim(new char[] { '"', ' ' }));
        currentSwitch = string.Empty;
      }
    }
    if(!string.IsNullOrEmpty(currentSwitch)) { _switches.Add(currentSwitch, string.Empty); }
  }

  internal static string BuildSwitches(string header, Dictionary<string, string> _switches)
  {
    StringBuilder result = new StringBuilder();
    // Inverse of ParseSwitches: o mapped to 1-3 and h mapped to empty become a space followed by
    // TOC \o "1-3" \h, with switches in dictionary enumeration order and blank values writing the
    // switch alone.
    result.Append(' ').Append(header);
    foreach(string key in _switches.Keys)
    {
      string val = _switches[key];
      result.Append(' ').Append('\\').Append(key);
      if(!string.IsNullOrWhiteSpace(val))
      {
        result.Append(' ').Append('"').Append(val.Trim(new char[] { '"', ' ' })).Append('"');
      }
    }
    return result.ToString();
  }
  #endregion
}

/// <summary>
/// Represents the RTF HYPERLINK structures.
/// </summary>
internal class HyperlinkField : FieldBase, IFieldHost, IRtfContent, IEnumerable, GroupNode, IRtfWritable, ILayoutable
{
  private bool _isProcessed;
  private bool _isRelative;
  private string _target;
  private Color _foreColor;
  private Color _backColor;
  private ContentCollection _content;
  private UnderlineStyle _underline;

  #region ** constructors
  /// <summary>
  /// Defaults to opaque blue text with a single underline.
  /// </summary>
  public HyperlinkField(string target)
    : this(target, Color.FromArgb(255, 0, 0, 255), UnderlineStyle.Single)
  {
  }

  public HyperlinkField(string target, Color foreColor, UnderlineStyle underline)
  {
    // Null or empty targets are rejected up front, so IsEmpty is false for a field right after
    // this constructor.
    if(target == null || target.Length == 0)
    {
      throw new ArgumentNullException("Mast be not empty target object.");
    }
    _content = new ContentCollection(this);
    Init();
    _underline = underline;
    _target = target;
    _foreColor = foreColor;
  }

  internal HyperlinkField(RtfNode owner)
    : base(owner)
  {
    _content = new ContentCollection(this);
    Init();
  }
  private void Init()
  {
    _underline = UnderlineStyle.Single;
    // The background starts with alpha 0 and the foreground opaque blue; Init also runs on Reset,
    // which restores these defaults and clears the content but leaves the target as it is.
    _backColor = Color.FromArgb(0, 255, 255, 255);
    _foreColor = Color.FromArgb(255, 0, 0, 255);
  }
  #endregion

  IEnumerator IEnumerable.GetEnumerator()
  {
    return _content.GetEnumerator();
  }

  #region ** Internal
  /// <summary>
  /// Target of the hyperlink.
  /// </summary>
  public string Target
  {
    get { return _target == null ? "" : _target; }
    internal set { _target = value; }
  }

  public RtfNode Current
  {
    get { return _content.Current; }
  }

  public int Count
  {
    get { return _content.Count; }
  }

  public Color ForeColor
  {
    get { return _foreColor; }
    set { _foreColor = value; }
  }

  public Color BackColor
  {
    get { return _backColor; }
    set { _backColor = value; }
  }

  public UnderlineStyle Underline
  {
    get { return _underline; }
    set { _underline = value; }
  }

  public ContentCollection Content
  {
    get { return _content; }
  }

  internal bool IsProcessed
  {
    get { return _isProcessed; }
    set { _isProcessed = value; }
  }

  /// <summary>
  /// Indicates whether <see cref="Target"/> is a bookmark inside the document.
  /// </summary>
  internal bool IsRelative
  {
    get { return _isRelative; }
    set { _isRelative = value; }
  }
  #endregion

  public void Add(RtfNode node)
  {
    _content.Add(node);
  }

  bool IFieldHost.TryReadContent(RtfReader reader)
  {
    return false;
  }

  internal void ParseBody(RtfReader reader)
  {
    if(!RtfContentBlock.ReadContent(reader, this))
    {
      WordDocument.SkipUnknown(reader);
    }
  }

  #region ** Serialization and deserialization
  internal override void ReadRtf(RtfReader reader)
  {
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    // Writes {\field{\*\fldinst{...}}{\fldrslt{...}}}: the instruction group sets language,
    // revision id and font controls before the HYPERLINK text, and the result group holds the
    // child content that is displayed.
    writer.WriteGroupStart();
    writer.WriteControl("field");
    writer.WriteIgnorableGroupStart();
    writer.WriteControl("fldinst");
    writer.WriteGroupStart();
    writer.WriteControl("lang", this.Document.Culture.TextInfo.LCID);
    writer.WriteControl("langfe", this.Document.Culture.TextInfo.LCID);
    writer.WriteControl("insrsid", base.RevisionId);
    writer.WriteText("", true, false);
    writer.WriteControl("hich");
    writer.WriteControl("af", 0);
    writer.WriteControl("dbch");
    writer.WriteControl("af", 13);
    writer.WriteControl("f", 0);

    // A relative target adds the \l switch before the quoted bookmark name; otherwise the trimmed
    // target is quoted right after HYPERLINK.
    if(IsRelative)
    {
      writer.WriteText(string.Format("HYPERLINK  \\l \"{0}\"", _target.Trim()), true, false);
    }
    else
    {
      writer.WriteText(string.Format("HYPERLINK \"{0}\"", _target.Trim()), true, false);
    }
    writer.WriteGroupEnd();
    writer.WriteGroupEnd();
    writer.WriteGroupStart();
    writer.WriteControl("fldrslt");
    writer.WriteGroupStart();
    // The content is written inside its own group within the result, so formatting it sets stays
    // local to the displayed text.
    _content.WriteRtf(writer);
    writer.WriteGroupEnd();
    writer.WriteGroupEnd();
    writer.WriteGroupEnd();
  }

  internal override void ReadXml(System.Xml.XmlReader reader)
  {
  }

  internal override void WriteXml(System.Xml.XmlWriter writer)
  {
  }

  internal override void ReadText(System.IO.TextReader reader)
  {
  }

  internal override void WriteText(System.IO.TextWriter writer)
  {
    _content.WriteText(writer);
  }
  /// <summary>
  /// Indicates whether control is empty (<see cref="Target"/> is also taken into a count).
  /// </summary>
  public override bool IsEmpty
  {
    // Only the target counts: a field with content but no target is empty, and one with a target
    // but no content is not.
    get { return _target == null || _target.Length == 0; }
  }
  internal override void Reset()
  {
    base.Reset();
    _content.Clear();
    Init();
  }

  internal override void RegisterColors(DocumentContext context)
  {
    // Besides registering the non-transparent colors, this pass stamps the link style onto the
    // content; the styling happens here and not in WriteRtf, so runs keep their own formatting
    // until this method has run.
    if(!ThemeColor.IsTransparent(_foreColor)) context.AddColor(_foreColor);
    if(!ThemeColor.IsTransparent(_backColor)) context.AddColor(_backColor);

    foreach(RtfNode c in _content)
      ApplyLinkStyle(c);
  }

  private void ApplyLinkStyle(RtfNode node)
  {
    // A run gets the underline unless it is None, and the fore color and the back color as
    // highlight unless each is transparent; a None underline leaves the run's own underline
    // untouched.
    if(node is TextRun)
    {
      TextRun run = (TextRun)node;
      if(_underline != UnderlineStyle.None)
        run.Underline = _underline;
      if(!ThemeColor.IsTransparent(_foreColor))
        run.ForeColor = _foreColor;
      if(!ThemeColor.IsTransparent(_backColor))
        run.HighlightColor = _backColor;
      return;
    }
    // Paragraphs and nested collections are walked recursively so runs at any depth are styled;
    // other node kinds are left alone.
    if(node is Paragraph2)
    {
      foreach(RtfNode c in ((Paragraph2)node).Contents)
        ApplyLinkStyle(c);
    }
    if(node is RtfObjectCollection)
    {
      foreach(RtfNode c in (RtfObjectCollection)node)
        ApplyLinkStyle(c);
    }
  }

  #endregion

  #region ** static methods n constants
  internal static bool IsFilePath(string str)
  {
    // True for anything IsWebAddress accepts, for a drive prefix such as C:\ or C:/, and for a
    // parent prefix such as ..\ or ../; report.doc returns false.
    if(IsWebAddress(str)) return true;
    if(str.Length >= 3)
    {
      if(char.IsLetter(str, 0) && str[1] == ':') { if(str[2] == '\\' || str[2] == '/') return true; }
      if(str[0] == '.' && str[1] == '.') { if(str[2] == '\\' || str[2] == '/') return true; }
    }
    return false;
  }

  /// <summary>Returns values indicates whether the given string is a web link.</summary>
  /// <returns>True if <paramref name="str"/> looks like a web link.</returns>
  internal static bool IsWebAddress(string str)
  {
    if(str != null && str.Length > 0)
    {
      // Checks a scheme prefix first, then a page-like suffix, both case-sensitive: HTTPS:x fails
      // the prefix test, and docs/ passes through its trailing slash.
      if(str.StartsWith("http:") || str.StartsWith("https:") || str.StartsWith("mailto:") || str.StartsWith("ftp:") || str.StartsWith("file:")) return true;
      if(str.EndsWith("/") || str.EndsWith(".htm") || str.EndsWith(".html") || str.EndsWith(".asp") || str.EndsWith(".aspx")) return true;
    }
    return false;
  }
  #endregion
}
