using System.Drawing;

/// <summary>
/// Freehand figure. Only its bounding corners are stored here.
/// </summary>
internal class FreehandShape : RtfShape
{
  /// <summary>
  /// The default corners give Width = |0 - (-1)| = 1 and Height 1.
  /// </summary>
  public FreehandShape()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public FreehandShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public FreehandShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public FreehandShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    // Start is set before end through the setters, so an owner container includes both.
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.aq;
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
