using System.Drawing;

/// <summary>
/// Ellipse figure. Its box comes from two corner points, in either order, because Left and Top use
/// Math.Min.
/// </summary>
internal class EllipseShape2 : RtfShape
{
  /// <summary>
  /// The defaults (0,0) and (-1,-1) make Width = |0 - (-1)| = 1 and Height = 1.
  /// </summary>
  public EllipseShape2()
    : this((Canvas2) null, 0, 0, -1, -1)
  {
  }

  public EllipseShape2(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public EllipseShape2(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public EllipseShape2(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    // The corners are assigned via the setters rather than the fields, so a WordShape owner sees
    // them.
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.da;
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
