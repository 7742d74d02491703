/*
 * Holds the fill options for one element: a color, an optional image and its name, a scale, a fill
 * mode and a tile switch. RtfShape creates it on demand, and its HasFill reads the color's alpha
 * and the image.
 */
using C1.C1Word.Canvas;
using System.Drawing;

internal class FillSettings
{
  private Element2 owner;
  private string imageName;
  private Image image;
  private Color fillColor;
  private int scale;
  private FillType fillMode;
  private bool tile;

  internal FillSettings(Element2 owner)
  {
    // Alpha 0 makes the default fill transparent, so RtfShape.HasFill stays false until a color
    // with some alpha or an image is set. The scale starts at its upper limit.
    this.fillColor = Color.FromArgb(0, 255, 255, 255);
    this.scale = 65536;
    this.owner = owner;
  }

  public string ImageName
  {
    get
    {
      if (this.imageName == null)
        return string.Empty;
      return this.imageName;
    }
    set
    {
      this.imageName = value;
    }
  }

  public Image Image
  {
    get
    {
      return this.image;
    }
    set
    {
      this.image = value;
    }
  }

  public FillType FillMode
  {
    get
    {
      return this.fillMode;
    }
    set
    {
      this.fillMode = value;
    }
  }

  public Color FillColor
  {
    get
    {
      return this.fillColor;
    }
    set
    {
      this.fillColor = value;
    }
  }

  public int Scale
  {
    get
    {
      return this.scale;
    }
    set
    {
      // The value is clamped to 0 through 65536: 70000 stores 65536 and -5 stores 0.
      this.scale = System.Math.Max(0, System.Math.Min(value, 65536));
    }
  }

  public bool Tile
  {
    get
    {
      return this.tile;
    }
    set
    {
      this.tile = value;
    }
  }

  internal Element2 Owner
  {
    get
    {
      return this.owner;
    }
  }

  internal FillSettings CloneFor(Element2 newOwner)
  {
    // This is a shallow copy, so the Image object is shared with the original.
    FillSettings copy = (FillSettings) this.MemberwiseClone();
    copy.owner = newOwner;
    return copy;
  }
}
