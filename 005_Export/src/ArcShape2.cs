/*
 * An RtfShape that reports ShapeKind.db and ElementCategory.Default2. Every constructor ends in
 * the owner overload, which sets the start corner first and then the end corner.
 */
using System.Drawing;

internal class ArcShape2 : RtfShape
{
  public ArcShape2()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public ArcShape2(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public ArcShape2(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  /// <summary>
  /// With a null owner the corner setters skip the drawing update. An owner that is a WordShape
  /// with a drawing has that drawing's box widened.
  /// </summary>
  public ArcShape2(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.db;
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
