/*
 * A plain holder for glow values bound to one element: two points, a scale, a step count and a
 * repeat count. Element2 creates it when HasGlow is set to true and drops it when it is set to
 * false. Clone calls CloneFor so that the copy points at the new element.
 */
using System.Drawing;

internal class GlowEffect
{
  private Element2 owner;
  private Point startPoint;
  private Point endPoint;
  private float scale;
  private int steps;
  private int repeat;

  internal GlowEffect(Element2 owner)
  {
    this.owner = owner;
  }

  public Point StartPoint
  {
    get
    {
      return this.startPoint;
    }
    set
    {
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
      this.endPoint = value;
    }
  }

  public float Scale
  {
    get
    {
      return this.scale;
    }
    set
    {
      this.scale = value;
    }
  }

  public int Steps
  {
    get
    {
      return this.steps;
    }
    set
    {
      this.steps = value;
    }
  }

  public int Repeat
  {
    get
    {
      return this.repeat;
    }
    set
    {
      this.repeat = value;
    }
  }

  internal Element2 Owner
  {
    get
    {
      return this.owner;
    }
  }

  internal GlowEffect CloneFor(Element2 newOwner)
  {
    // Only the owner changes, and every value is copied as it is.
    GlowEffect copy = (GlowEffect) this.MemberwiseClone();
    copy.owner = newOwner;
    return copy;
  }
}
