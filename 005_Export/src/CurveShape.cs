/*
 * An RtfShape that reports ShapeKind.ap and ElementCategory.Default2. Every constructor ends in
 * the owner overload, which sets the start corner and then the end corner.
 */
using System.Drawing;

internal class CurveShape : RtfShape
{
  /// <summary>
  /// The default corners (0,0) and (-1,-1) give Left -1 and Top -1, with a 1 by 1 box from min and
  /// abs.
  /// </summary>
  public CurveShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public CurveShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public CurveShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public CurveShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.ap;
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
