/*
 * An RtfShape that reports ShapeKind.gb and ElementCategory.Default2. Every constructor ends in
 * the owner overload, which stores both corners through the base setters.
 */
using System.Drawing;

internal class PolygonShape2 : RtfShape
{
  public PolygonShape2()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  /// <summary>
  /// The points are kept as given, first as start and second as end, so reversed corners still give
  /// a positive width and height.
  /// </summary>
  public PolygonShape2(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public PolygonShape2(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public PolygonShape2(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.gb;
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
