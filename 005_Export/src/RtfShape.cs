/*
 * The base for shapes that carry paragraph content. It wraps a ParagraphCollection and exposes it
 * through IRtfContent and IEnumerable, adds fill settings that are created on demand, and maps
 * three flag bits to Hidden, Disabled and Reversed. The content is parented to the owner when the
 * owner is an RtfNode, either at construction or on the first read of Content.
 */
using C1.C1Word.Objects;
using System.Collections;
using System.Drawing;

internal abstract class RtfShape : Element2, IRtfContent, System.Collections.IEnumerable
{
  private ParagraphCollection content;
  private Color backColor;
  private FillSettings fill;

  internal RtfShape()
    : this((Canvas2) null)
  {
  }

  internal RtfShape(Canvas2 owner)
    : base(owner)
  {
    // The as cast gives null for a null or non-RtfNode owner, so the collection can start without
    // a parent.
    this.content = new ParagraphCollection((object) owner as RtfNode);
    this.backColor = Color.FromArgb(0, (int) byte.MaxValue, (int) byte.MaxValue, (int) byte.MaxValue);
  }

  RtfNode IRtfContent.Current
  {
    get
    {
      return this.content.Current;
    }
  }

  int IRtfContent.Count
  {
    get
    {
      return this.content.Count;
    }
  }

  void IRtfContent.Add(RtfNode node)
  {
    this.content.Add(node);
  }

  IEnumerator System.Collections.IEnumerable.GetEnumerator()
  {
    return this.content.GetEnumerator();
  }

  public ParagraphCollection Content
  {
    get
    {
      // Attaches the parent late, for shapes built without an owner that gain one later. A parent
      // that is already set is kept.
      if (((RtfNode) this.content).Parent == null && (object) this.Owner is RtfNode)
        ((RtfNode) this.content).Parent = (RtfNode) (object) this.Owner;
      return this.content;
    }
    internal set
    {
      this.content = value;
    }
  }

  public bool HasFill
  {
    get
    {
      // Reading this never creates settings. It is true only when settings exist and either the
      // color's alpha is above 0 or an image is set.
      if (this.fill != null)
        return this.fill.FillColor.A > 0 || this.fill.Image != null;
      return false;
    }
  }

  public FillSettings Fill2
  {
    get
    {
      // Created on first read, so the getter never returns null.
      if (this.fill == null)
        this.fill = new FillSettings(this);
      return this.fill;
    }
    internal set
    {
      this.fill = value;
    }
  }

  public bool Hidden
  {
    get
    {
      return (this.Flags & StyleFlags.d) != 0;
    }
    set
    {
      // Each of these three setters changes only its own bit in Flags and leaves the other flags
      // alone.
      if (value)
        this.Flags |= StyleFlags.d;
      else
        this.Flags &= ~StyleFlags.d;
    }
  }

  public bool Disabled
  {
    get
    {
      return (this.Flags & StyleFlags.c) != 0;
    }
    set
    {
      if (value)
        this.Flags |= StyleFlags.c;
      else
        this.Flags &= ~StyleFlags.c;
    }
  }

  public bool Reversed
  {
    get
    {
      return (this.Flags & StyleFlags.g) != 0;
    }
    set
    {
      if (value)
        this.Flags |= StyleFlags.g;
      else
        this.Flags &= ~StyleFlags.g;
    }
  }
}
