/*
 * An RtfShape that reports ShapeKind.au and ElementCategory.Default2. The three shorter
 * constructors pass a null owner to the fourth, which stores both corners.
 */
using System.Drawing;

internal class ConnectorShape : RtfShape
{
  public ConnectorShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public ConnectorShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public ConnectorShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  /// <summary>
  /// With a null owner the corner setters skip the drawing update. A WordShape owner that has a
  /// drawing gets its box widened to fit.
  /// </summary>
  public ConnectorShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.au;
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
