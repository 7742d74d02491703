/*
 * An RtfShape that reports ShapeKind.cf and ElementCategory.Default2. Every constructor ends in
 * the owner overload, which stores the start corner and then the end corner.
 */
using System.Drawing;

internal class NoteShape : RtfShape
{
  public NoteShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public NoteShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public NoteShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  /// <summary>
  /// With a null owner the corner setters leave any drawing alone. A WordShape owner with a drawing
  /// gets that drawing's box widened.
  /// </summary>
  public NoteShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.cf;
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
