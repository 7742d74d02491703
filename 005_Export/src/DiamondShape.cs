/*
 * An RtfShape that reports ShapeKind.bj and ElementCategory.Default2. Every constructor ends in
 * the owner overload, which sets both corners through the base setters.
 */
using System.Drawing;

internal class DiamondShape : RtfShape
{
  public DiamondShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public DiamondShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public DiamondShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  /// <summary>
  /// With a null owner the corner setters skip the drawing update. An owner that is a WordShape
  /// with a drawing has that drawing's box widened.
  /// </summary>
  public DiamondShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.bj;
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
