using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

/// <summary>
/// Variant placed by two points that reports ShapeKind.af; built through the owner-only base constructor,
/// so its insets start at zero.
/// </summary>
internal class TextVariantEight : TextElement
{
    public TextVariantEight()
        : this(null, 0, 0, -1, -1)
    {
    }
    public TextVariantEight(Point p1, Point p2)
        : this(null, p1.X, p1.Y, p2.X, p2.Y)
    {
    }
    public TextVariantEight(int x1, int y1, int x2, int y2)
        : this(null, x1, y1, x2, y2)
    {
    }
    public TextVariantEight(Canvas2 owner, int x1, int y1, int x2, int y2)
        : base(owner)
    {
        StartPoint = new Point(x1, y1);
        EndPoint = new Point(x2, y2);
    }
    internal override ShapeKind Kind
    {
        get
        {
            return ShapeKind.af;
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
