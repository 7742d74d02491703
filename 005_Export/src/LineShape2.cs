/*
 * An RtfShape that reports ShapeKind.cy and ElementCategory.Default2. The three shorter
 * constructors pass a null owner to the fourth, which sets both corners.
 */
using System.Drawing;

internal class LineShape2 : RtfShape
{
  public LineShape2()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  /// <summary>
  /// The points are kept in the order given, first as start and second as end. The box is derived
  /// later by min, max and abs.
  /// </summary>
  public LineShape2(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public LineShape2(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public LineShape2(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.cy;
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
