/*
 * An RtfShape that reports ShapeKind.bl and ElementCategory.Default2. The three shorter
 * constructors pass a null owner to the fourth, which stores both corners through the base
 * setters.
 */
using System.Drawing;

internal class CylinderShape : RtfShape
{
  public CylinderShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  /// <summary>
  /// The points are kept in the order given, first as start and second as end. The box is derived
  /// later by min, max and abs.
  /// </summary>
  public CylinderShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public CylinderShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public CylinderShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.bl;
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
