/*
 * An RtfShape that reports ShapeKind.az and ElementCategory.Default2. The three shorter
 * constructors pass a null owner to the fourth, which sets both corners.
 */
using System.Drawing;

internal class BezierShape : RtfShape
{
  public BezierShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public BezierShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public BezierShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  /// <summary>
  /// With a null owner the corner setters leave any drawing alone. A WordShape owner that has a
  /// drawing gets that drawing widened to fit.
  /// </summary>
  public BezierShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.az;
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
