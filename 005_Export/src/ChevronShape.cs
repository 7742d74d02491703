/*
 * An RtfShape that reports ShapeKind.cc and ElementCategory.Default2. The three shorter
 * constructors pass a null owner to the fourth, which stores both corners.
 */
using System.Drawing;

internal class ChevronShape : RtfShape
{
  public ChevronShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  /// <summary>
  /// The points are kept as given, first as start and second as end, so reversed corners still
  /// yield a positive width and height.
  /// </summary>
  public ChevronShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public ChevronShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public ChevronShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.cc;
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
