/*
 * An RtfShape that reports ShapeKind.ba and ElementCategory.Default2. Every constructor ends in
 * the owner overload, which stores both corners through the base setters.
 */
using System.Drawing;

internal class TriangleShape : RtfShape
{
  /// <summary>
  /// The default corners (0,0) and (-1,-1) give Left -1 and Top -1, with a 1 by 1 box from min and
  /// abs.
  /// </summary>
  public TriangleShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public TriangleShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public TriangleShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public TriangleShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.ba;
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
