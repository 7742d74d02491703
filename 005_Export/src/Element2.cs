/*
 * Holds the state that every canvas element shares: two corner points from which the box is
 * derived, line width and color, text, flags, and optional glow and shadow objects that point back
 * at their element. Subclasses supply Kind and Category. When the owner is a WordShape with an
 * OwnerDrawing, the corner setters also widen that drawing, and writing the fields directly skips
 * this. Clone copies shallowly, except that glow and shadow are rebound to the copy.
 */
using System;
using System.Drawing;

internal abstract class Element2
{
  private Canvas2 owner;
  /// <summary>
  /// Starts at -1. ElementCollection keys elements by this value.
  /// </summary>
  private int index;
  private Point startPoint;
  private Point endPoint;
  private float thickness;
  private int lineWidth;
  private Color lineColor;
  private string text;
  private WrapType2 fill;
  private DashStyle3 dashStyle;
  private StyleFlags flags;
  private CompoundBorderType pattern;
  private DashStyle2 gradient;
  private GlowEffect glow;
  private ShadowEffect shadow;
  private bool locked;
  private object tag;

  internal abstract ShapeKind Kind { get; }

  internal abstract ElementCategory Category { get; }

  /// <summary>
  /// The line color starts as opaque black and the Index as -1.
  /// </summary>
  internal Element2()
  {
    this.lineColor = Color.FromArgb(byte.MaxValue, 0, 0, 0);
    this.index = -1;
  }

  internal Element2(Canvas2 owner)
    : this()
  {
    this.owner = owner;
  }

  public int Index
  {
    get
    {
      return this.index;
    }
    internal set
    {
      this.index = value;
    }
  }

  public Canvas2 Owner
  {
    get
    {
      return this.owner;
    }
    internal set
    {
      this.owner = value;
    }
  }

  public Point StartPoint
  {
    get
    {
      return this.startPoint;
    }
    set
    {
      // This runs only for a WordShape owner with a drawing. The drawing's Left and Top are
      // lowered to this point divided by 20 and never raised: X 1440 gives 72, so a Left of 100
      // becomes 72. Only Left and Top change here, whichever corner the point really is.
      if ((object) this.owner is WordShape && ((WordShape) (object) this.owner).OwnerDrawing != null)
      {
        DrawingNode drawing = ((WordShape) (object) this.owner).OwnerDrawing;
        drawing.Left = Math.Min(drawing.Left, value.X / 20f);
        drawing.Top = Math.Min(drawing.Top, value.Y / 20f);
      }
      this.startPoint = value;
    }
  }

  public Point EndPoint
  {
    get
    {
      return this.endPoint;
    }
    set
    {
      // This mirrors StartPoint, except that Right and Bottom can only grow. An end of (2000, 400)
      // raises Right to at least 100 and Bottom to at least 20.
      if ((object) this.owner is WordShape && ((WordShape) (object) this.owner).OwnerDrawing != null)
      {
        DrawingNode drawing = ((WordShape) (object) this.owner).OwnerDrawing;
        drawing.Bottom = Math.Max(drawing.Bottom, value.Y / 20f);
        drawing.Right = Math.Max(drawing.Right, value.X / 20f);
      }
      this.endPoint = value;
    }
  }

  public Rectangle Bounds
  {
    get
    {
      return new Rectangle(this.Left, this.Top, this.Width, this.Height);
    }
    set
    {
      // Equal bounds skip both setters, so the owning drawing is not touched. Otherwise the
      // corners are stored in normalized order: Rectangle(10, 20, 30, 40) gives start (10, 20) and
      // end (40, 60).
      if (value == this.Bounds)
        return;
      this.StartPoint = new Point(value.Left, value.Top);
      this.EndPoint = new Point(value.Right, value.Bottom);
    }
  }

  /// <summary>
  /// Min and max make the box independent of corner order: start (50, 10) and end (20, 30) give
  /// Left 20, Right 50, Top 10 and Bottom 30.
  /// </summary>
  public int Left
  {
    get
    {
      return Math.Min(this.startPoint.X, this.endPoint.X);
    }
  }

  public int Right
  {
    get
    {
      return Math.Max(this.startPoint.X, this.endPoint.X);
    }
  }

  public int Top
  {
    get
    {
      return Math.Min(this.startPoint.Y, this.endPoint.Y);
    }
  }

  public int Bottom
  {
    get
    {
      return Math.Max(this.startPoint.Y, this.endPoint.Y);
    }
  }

  /// <summary>
  /// Abs keeps the width and height non-negative. The default corners (0,0) and (-1,-1) give 1 by
  /// 1.
  /// </summary>
  public int Width
  {
    get
    {
      return Math.Abs(this.startPoint.X - this.endPoint.X);
    }
  }

  public int Height
  {
    get
    {
      return Math.Abs(this.startPoint.Y - this.endPoint.Y);
    }
  }

  public float Thickness
  {
    get
    {
      return this.thickness;
    }
    set
    {
      this.thickness = value;
    }
  }

  public DashStyle3 DashStyle
  {
    get
    {
      return this.dashStyle;
    }
    set
    {
      this.dashStyle = value;
    }
  }

  public bool HasShadow
  {
    get
    {
      return this.shadow != null;
    }
    set
    {
      // Setting the current value does nothing, so setting true again keeps the existing shadow's
      // settings. Setting false discards the effect and all its values.
      if (value == this.HasShadow)
        return;
      this.shadow = value ? new ShadowEffect(this) : (ShadowEffect) null;
    }
  }

  public bool Locked
  {
    get
    {
      return this.locked;
    }
    set
    {
      this.locked = value;
    }
  }

  public ShadowEffect Shadow
  {
    get
    {
      return this.shadow;
    }
    internal set
    {
      this.shadow = value;
    }
  }

  public bool HasGlow
  {
    get
    {
      return this.glow != null;
    }
    set
    {
      // This works like HasShadow: a repeated true keeps the current glow, and false drops it.
      if (value == this.HasGlow)
        return;
      this.glow = value ? new GlowEffect(this) : (GlowEffect) null;
    }
  }

  public GlowEffect Glow
  {
    get
    {
      return this.glow;
    }
    internal set
    {
      this.glow = value;
    }
  }

  public int LineWidth
  {
    get
    {
      return this.lineWidth;
    }
    set
    {
      this.lineWidth = value;
    }
  }

  public Color LineColor
  {
    get
    {
      return this.lineColor;
    }
    set
    {
      this.lineColor = value;
    }
  }

  public CompoundBorderType Pattern
  {
    get
    {
      return this.pattern;
    }
    set
    {
      this.pattern = value;
    }
  }

  public DashStyle2 Gradient
  {
    get
    {
      return this.gradient;
    }
    set
    {
      this.gradient = value;
    }
  }

  public string Text
  {
    get
    {
      // Never returns null, because an unset or null text reads as empty.
      if (this.text == null)
        return string.Empty;
      return this.text;
    }
    set
    {
      this.text = value;
    }
  }

  public WrapType2 Fill
  {
    get
    {
      return this.fill;
    }
    set
    {
      this.fill = value;
    }
  }

  internal object Tag
  {
    get
    {
      return this.tag;
    }
    set
    {
      this.tag = value;
    }
  }

  internal StyleFlags Flags
  {
    get
    {
      return this.flags;
    }
    set
    {
      this.flags = value;
    }
  }

  /// <summary>
  /// Builds a new dictionary holding only non-default values: lineColor when ThemeColor.IsBlack
  /// reports false, and lineWidth when it is not 9525. An element with default line settings gets
  /// an empty dictionary.
  /// </summary>
  internal virtual System.Collections.Generic.Dictionary<string, object> Properties
  {
    get
    {
      System.Collections.Generic.Dictionary<string, object> dictionary = new System.Collections.Generic.Dictionary<string, object>();
      if (!ThemeColor.IsBlack(this.LineColor))
        dictionary["lineColor"] = (object) this.LineColor;
      if (this.LineWidth != 9525)
        dictionary["lineWidth"] = (object) this.LineWidth;
      return dictionary;
    }
    set
    {
    }
  }

  public Element2 Clone()
  {
    // MemberwiseClone shares the owner, the tag and every other reference field, including fields
    // of subclasses, and it copies the Index as well. Only glow and shadow are copied again, so
    // that their Owner is the clone.
    Element2 clone = (Element2) this.MemberwiseClone();
    if (this.HasGlow)
      clone.glow = this.glow.CloneFor(clone);
    if (this.HasShadow)
      clone.shadow = this.shadow.CloneFor(clone);
    return clone;
  }
}
