/*
 * An RtfShape that reports ShapeKind.cd and ElementCategory.Default2. The three shorter
 * constructors pass a null owner to the fourth, which stores both corners through the base
 * setters.
 */
using System.Drawing;

internal class ArcRingShape : RtfShape
{
  /// <summary>
  /// The default corners (0,0) and (-1,-1) give Left -1 and Top -1, with a 1 by 1 box from the base
  /// min and abs rules.
  /// </summary>
  public ArcRingShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public ArcRingShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public ArcRingShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public ArcRingShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.cd;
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
