/*
 * Holds the shadow values for one element: mode, opacity, offset, extent, color and distance, plus
 * an optional nested shadow. Element2 creates it through HasShadow, and Clone rebinds it to the
 * copy through CloneFor.
 */
using System;
using System.Drawing;

internal class ShadowEffect
{
  private Element2 owner;
  private LinkMode mode;
  private float opacity;
  private Point offset;
  private Size extent;
  private Color color;
  private int distance;
  private ShadowEffect innerShadow;

  internal ShadowEffect(Element2 owner)
  {
    // The defaults are transparent white at half opacity.
    this.color = Color.FromArgb(0, (int) byte.MaxValue, (int) byte.MaxValue, (int) byte.MaxValue);
    this.opacity = 0.5f;
    this.owner = owner;
  }

  public LinkMode Mode
  {
    get
    {
      return this.mode;
    }
    set
    {
      this.mode = value;
    }
  }

  public float Opacity
  {
    get
    {
      return this.opacity;
    }
    set
    {
      if (value < 0f || value > 1f)
        new ArgumentOutOfRangeException();
      this.opacity = value;
    }
  }

  public Point Offset
  {
    get
    {
      return this.offset;
    }
    set
    {
      this.offset = value;
    }
  }

  public Size Extent
  {
    get
    {
      return this.extent;
    }
    set
    {
      this.extent = value;
    }
  }

  public Color ShadowColor
  {
    get
    {
      return this.color;
    }
    set
    {
      this.color = value;
    }
  }

  public int Distance
  {
    get
    {
      return this.distance;
    }
    set
    {
      this.distance = value;
    }
  }

  public ShadowEffect Shadow
  {
    get
    {
      // Only LinkMode.b exposes a nested shadow. It is created on first read with the same owner
      // and kept, so switching the mode away and back returns the same object.
      if (this.mode != LinkMode.b)
        return (ShadowEffect) null;
      if (this.innerShadow == null)
        this.innerShadow = new ShadowEffect(this.Owner);
      return this.innerShadow;
    }
  }

  internal Element2 Owner
  {
    get
    {
      return this.owner;
    }
  }

  internal ShadowEffect CloneFor(Element2 newOwner)
  {
    // This is a shallow copy: a nested shadow that was already created is shared by both copies
    // and keeps the old owner.
    ShadowEffect copy = (ShadowEffect) this.MemberwiseClone();
    copy.owner = newOwner;
    return copy;
  }

  internal void ApplyHitTest(RtfReader reader)
  {
  }

  internal void ApplyOutput(RtfWriter writer)
  {
  }
}
