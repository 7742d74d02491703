/*
 * An RtfShape that reports ShapeKind.av and ElementCategory.Default2. The three shorter
 * constructors pass a null owner to the fourth, which sets both corners through the base setters.
 */
using System.Drawing;

internal class PictureShape2 : RtfShape
{
  /// <summary>
  /// The default corners (0,0) and (-1,-1) give Left -1 and Top -1, with a 1 by 1 box from min and
  /// abs.
  /// </summary>
  public PictureShape2()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public PictureShape2(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public PictureShape2(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public PictureShape2(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.av;
    }
  }

  internal override ElementCategory Category
  {
    get
    {
      return ElementCategory.Default2;
    }
  }
}
