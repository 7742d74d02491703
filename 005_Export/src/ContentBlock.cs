/*
 * Holds an ordered list of paragraphs and serializes it as RTF; the header and footer subclasses
 * wrap the shared paragraph output in a group opened by their own control word, giving {\header
 * ...} or {\footer ...}. Reading hands the reader to RtfContentBlock.ReadContent and falls back to
 * WordDocument.SkipUnknown when that returns false. The XML and text methods here and in both
 * subclasses do nothing.
 */
using System.Collections;
using C1.C1Word.Objects;

/// <summary>
/// Block of paragraphs, the base of header and footer sections.
/// </summary>
internal abstract class ContentBlock : RtfNode, IFieldHost, IRtfContent, IEnumerable, GroupNode, IRtfWritable
{
  private ParagraphCollection _paragraphs;

  internal ContentBlock(RtfNode owner)
    : base(owner)
  {
    // Created once per block and never replaced, so Reset only clears it and the Paragraphs
    // property always returns the same instance.
    _paragraphs = new ParagraphCollection(this);
  }

  public IEnumerator GetEnumerator()
  {
    return _paragraphs.GetEnumerator();
  }

  public RtfNode Current
  {
    get { return _paragraphs.Current; }
  }

  public int Count
  {
    get { return _paragraphs.Count; }
  }

  internal ParagraphCollection Paragraphs
  {
    get { return _paragraphs; }
  }

  public void Add(RtfNode node)
  {
    _paragraphs.Add(node);
  }

  bool IFieldHost.TryReadContent(RtfReader reader)
  {
    return false;
  }

  internal override void ReadRtf(RtfReader reader)
  {
    // When ReadContent returns false, the reader is passed to WordDocument.SkipUnknown instead of
    // being parsed further.
    if(!RtfContentBlock.ReadContent(reader, this))
    {
      WordDocument.SkipUnknown(reader);
    }
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    // BeginContent comes before the paragraphs; the subclasses call this base method after opening
    // their group, so the paragraphs are written inside it.
    writer.BeginContent();
    _paragraphs.WriteRtf(writer);
  }

  internal override void ReadXml(System.Xml.XmlReader reader)
  {
  }

  internal override void WriteXml(System.Xml.XmlWriter writer)
  {
  }

  internal override void Reset()
  {
    base.Reset();
    _paragraphs.Clear();
  }

  internal override void RegisterColors(DocumentContext context)
  {
    _paragraphs.RegisterColors(context);
  }
}

/// <summary>
/// Page header of the document.
/// </summary>
internal class HeaderSection : ContentBlock
{
  internal HeaderSection(RtfNode owner)
    : base(owner)
  {
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    // The order is group start, control word, content, group end; any other order would put the
    // paragraphs outside the header group.
    writer.WriteGroupStart();
    writer.WriteControl("header");
    base.WriteRtf(writer);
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
  }
}

/// <summary>
/// Page footer of the document.
/// </summary>
internal class FooterSection : ContentBlock
{
  internal FooterSection(RtfNode owner)
    : base(owner)
  {
  }

  internal override void WriteRtf(RtfWriter writer)
  {
    writer.WriteGroupStart();
    writer.WriteControl("footer");
    base.WriteRtf(writer);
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
  }
}
