using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// Element set by two points that reports ShapeKind.dd; the default constructor passes -1
/// for the second point's coordinates.
/// </summary>
internal class PointPairGamma : RtfShape
{
    public PointPairGamma()
        : this(null, 0, 0, -1, -1)
    {
    }
    public PointPairGamma(Point p1, Point p2)
        : this(null, p1.X, p1.Y, p2.X, p2.Y)
    {
    }
    public PointPairGamma(int x1, int y1, int x2, int y2)
        : this(null, x1, y1, x2, y2)
    {
    }
    public PointPairGamma(Canvas2 owner, int x1, int y1, int x2, int y2)
        : base(owner)
    {
        StartPoint = new Point(x1, y1);
        EndPoint = new Point(x2, y2);
    }
    internal override ShapeKind Kind
    {
        get
        {
            return ShapeKind.dd;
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
