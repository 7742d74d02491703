/*
 * An RtfShape that reports ShapeKind.ce and ElementCategory.Default2. The three shorter
 * constructors pass a null owner to the fourth, which sets both corners.
 */
using System.Drawing;

internal class WedgeShape : RtfShape
{
  public WedgeShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  /// <summary>
  /// The points are kept as given, first as start and second as end, so reversed corners still give
  /// a positive width and height.
  /// </summary>
  public WedgeShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public WedgeShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public WedgeShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.ce;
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
