/*
 * An RtfShape that reports ShapeKind.NotPrimitive and also stores a two-dimensional int grid and
 * an int array. Its Content and HasFill share names with RtfShape members. Code that holds it as
 * an RtfShape therefore reaches the base paragraph content and fill check instead of these arrays.
 */
using System.Drawing;

internal class TableShape : RtfShape
{
  private int[,] cells;
  private int[] sizes;

  /// <summary>
  /// All four corners at -1 give a zero-size box at (-1, -1), unlike the 1 by 1 default of the
  /// other shapes.
  /// </summary>
  public TableShape()
    : this((Canvas2) null, -1, -1, -1, -1)
  {
  }

  public TableShape(Point first, Point second)
    : this((Canvas2) null, first.X, first.Y, second.X, second.Y)
  {
  }

  public TableShape(int left, int top, int right, int bottom)
    : this((Canvas2) null, left, top, right, bottom)
  {
  }

  public TableShape(Canvas2 owner, int left, int top, int right, int bottom)
    : base(owner)
  {
    this.StartPoint = new Point(left, top);
    this.EndPoint = new Point(right, bottom);
  }

  public int[,] Content
  {
    get
    {
      return this.cells;
    }
    set
    {
      this.cells = value;
    }
  }

  public int[] HasFill
  {
    get
    {
      return this.sizes;
    }
    set
    {
      this.sizes = value;
    }
  }

  internal override ShapeKind Kind
  {
    get
    {
      return ShapeKind.NotPrimitive;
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
