/*
 * An RtfShape that reports ShapeKind.aw and ElementCategory.Default2. The three shorter
 * constructors pass a null owner to the fourth, which stores both corners.
 */
using System.Drawing;

internal class ArrowShape : RtfShape
{
  public ArrowShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  /// <summary>
  /// The points are kept in the order given, first as start and second as end. Left, Top, Width and
  /// Height are derived later by min, max and abs.
  /// </summary>
  public ArrowShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public ArrowShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public ArrowShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.aw;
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
