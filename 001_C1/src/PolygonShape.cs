/*
 * Hit-test shape for a polygon or polyline given as a PointF array, with optional series and point
 * anchors. DistanceTo returns 0 when ContainsPoint reports the point, and otherwise the shortest
 * distance to consecutive segments. Draw and GetPath render the same points.
 */
using System.Drawing;

using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Drawing.Drawing2D;

using System.Windows.Forms;

/// <summary>
/// The class for lines between points
/// </summary>
internal class PolygonShape : HitShape
{
    internal PointF[] Points;

    internal PolygonShape(int seriesIndex, int pointIndex, PointF[] points)
    {
        AnchorX = seriesIndex;
        AnchorY = pointIndex;

        this.Points = points;
    }

    internal PolygonShape(PointF[] points)
    {
        this.Points = points;
    }

    internal bool ContainsPoint(float X, float Y)
    {
        // Null points mean no containment; otherwise the test is left to
        // ChartMath.IsConvexPolygon.
        return Points != null &&
            ChartMath.IsConvexPolygon(Points.Length, Points, X, Y);
    }

    #region polymorphic methods

    public override double DistanceTo(float X, float Y)
    {
        if (this.ContainsPoint(X, Y))
            return 0.0;

        double num = double.MaxValue;
        // Only edges from i to i + 1 are measured, with no edge from the last point back to the
        // first. PieSlice walls repeat their first point at the end to close the ring.
        for (int i = 0; i < Points.Length - 1; i++)
        {
            double num2 = ChartMath.DistanceToSegment(Points[i].X, Points[i].Y, Points[i + 1].X, Points[i + 1].Y, X, Y);
            if (num2 < num)
                num = num2;
        }
        return (num);
    }

    public override void Draw(Graphics gr)
    {
        if (FillBrush != null)
            gr.FillPolygon(FillBrush, Points);

        if (OutlinePen != null)
            gr.DrawPolygon(OutlinePen, Points);
    }

    public override PointF[] GetOutlinePoints()
    {
        return (Points);
    }
    public override GraphicsPath GetPath()
    {
        // Each call returns a new path, which the caller must dispose.
        GraphicsPath gp = new GraphicsPath();
        gp.AddPolygon(Points);
        return (gp);
    }
    #endregion
}
