/*
 * An RtfShape that reports ShapeKind.bz and ElementCategory.Default2. Every constructor ends in
 * the owner overload, which sets both corners through the base setters.
 */
using System.Drawing;

internal class CloudShape : RtfShape
{
  /// <summary>
  /// The default corners (0,0) and (-1,-1) give Left -1 and Top -1, with a 1 by 1 box.
  /// </summary>
  public CloudShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public CloudShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public CloudShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public CloudShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.bz;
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
