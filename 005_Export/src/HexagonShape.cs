/*
 * An RtfShape that reports ShapeKind.bk and ElementCategory.Default2. Every constructor ends in
 * the owner overload, which sets the start corner and then the end corner.
 */
using System.Drawing;

internal class HexagonShape : RtfShape
{
  public HexagonShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  /// <summary>
  /// The points are kept as given, first as start and second as end, so reversed corners still give
  /// a positive width and height.
  /// </summary>
  public HexagonShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public HexagonShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public HexagonShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.bk;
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
