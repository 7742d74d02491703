/*
 * Builds hit-test primitives for chart shapes and finds which series and point lies nearest a
 * position. A PieSlice turns one pie wedge, given its angles, bounds and depth, into up to eight
 * HitShape pieces. These are polygon end walls and ArcSurface side strips, each tagged with the
 * series and point index in AnchorX and AnchorY and given a SortDepth taken from the sine of its
 * angle. Shapes compare by SortDepth, so sorting a list orders them by depth. HitShapeList can
 * drop back-facing pieces, then asks every shape for DistanceTo and keeps the closest one under a
 * threshold. PieSlice also keeps the slice's starting colors, so SetColors can recolor its brush
 * and RestoreColors can put them back.
 */
using System;
using System.Collections;
using System.Drawing;

using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

/// <summary>
/// This is the base class for hit test primitives: 
/// </summary>
internal abstract class HitShape : IComparable
{
    /// <summary>
    /// Hold the series index (AnchorX) and point index (AnchorY) a hit reports; -1 in both means
    /// the shape is not tied to a data point.
    /// </summary>
    internal int AnchorX = -1;
    internal int AnchorY = -1;

    /// <summary>
    /// Set by PieSlice on end walls that face away from the viewer; HitShapeList.RemoveHidden drops
    /// such shapes.
    /// </summary>
    internal bool IsBackFacing;
    /// <summary>
    /// The only key used by CompareTo; PieSlice fills it from sines, so values lie roughly in
    /// -1..1.
    /// </summary>
    internal double SortDepth = 0.0d;

    internal Pen OutlinePen;
    internal Brush FillBrush;

    public Point GetAnchorPoint()
    {
        // Both -1 maps to Point.Empty, which is (0,0), so by this result alone an unanchored shape
        // looks like one anchored at series 0, point 0.
        if (AnchorX == -1 && AnchorY == -1)
            return Point.Empty;
        else
            return new Point(AnchorX, AnchorY);
    }
    #region implementation of IComparable

    public int CompareTo(Object hitTestObj)
    {
        // The argument must be a HitShape: any other type throws InvalidCastException and null
        // throws when SortDepth is read.
        HitShape obj = (HitShape)hitTestObj;
        // Ascending order, so a shape with SortDepth -0.5 sorts before one with 0.8.
        if (SortDepth > obj.SortDepth)
            return (1);

        if (SortDepth < obj.SortDepth)
            return (-1);

        return (0);
    }
    #endregion
    #region polymorphic methods

    public virtual void Draw(Graphics gr)
    {
    }

    public virtual double DistanceTo(float X, float Y)
    {
        // With no geometry the distance is MaxValue, which never passes the strict d1 < dist test
        // in FindNearest when dist starts at MaxValue.
        return double.MaxValue;
    }

    public virtual PointF[] GetOutlinePoints()
    {
        return null;
    }

    public virtual GraphicsPath GetPath()
    {
        return null;
    }
    #endregion
}
/// <summary>
/// For odd shapes sent here by the adapter
/// </summary>
internal class PathShape : PolygonShape
{
    private GraphicsPath _path;

    /// <summary>
    /// The base gets no points; they are read from the path instead, and stay null when the path is
    /// null, so DistanceTo then returns MaxValue.
    /// </summary>
    public PathShape(GraphicsPath p)
        : base((PointF[])null)
    {
        _path = p;
        if (_path != null)
            Points = _path.PathPoints;
    }

    public override GraphicsPath GetPath()
    {
        return _path;
    }

    public new void GetAnchorPoint()
    {
        if (_path != null)
        {
            _path.Dispose();
            _path = null;
        }
    }

    public override double DistanceTo(float X, float Y)
    {
        if (Points == null)
            return double.MaxValue;

        // Any point inside the outline counts as a direct hit at distance 0.
        if (ChartMath.IsPointInPolygon(Points.Length, Points, X, Y))
            return 0.0;

        double nearest = double.MaxValue;
        int length = Points.Length;

        // Pairs each point with the one before it, wrapping at i == 0, so the ring is closed: with
        // three points the edges are (2,0), (0,1) and (1,2).
        for (int i = 0; i < length; ++i)
        {
            PointF pf1 = Points[i];
            PointF pf2 = (i == 0 ? Points[length - 1] : Points[i - 1]);

            double edgeDistance = ChartMath.DistanceToSegment(pf2.X, pf2.Y, pf1.X, pf1.Y, X, Y);

            if (edgeDistance < nearest)
                nearest = edgeDistance;
        }
        return (nearest);
    }
}
/// <summary>
/// Describes hit test arc
/// </summary>
internal class ArcSurface : HitShape
{
    /// <summary>
    /// The ellipse is boundingRect, and zOffset is the vertical thickness between the top arc and
    /// the same arc lowered.
    /// </summary>
    internal ArcSurface(int seriesIndex, int pointIndex,
        RectangleF boundingRect,
        float startAngle, float sweepAngle, float zOffset)
    {
        AnchorX = seriesIndex;
        AnchorY = pointIndex;

        this.Bounds = boundingRect;
        this._startAngle = startAngle;
        this._sweepAngle = sweepAngle;
        this._depth = zOffset;
    }
    internal RectangleF Bounds;
    private float _startAngle;
    private float _sweepAngle;
    private float _depth;

    /// <summary>
    /// True for strips on the inner (shrunken) ellipse; DistanceTo then measures against the inner
    /// band rather than the outer rim.
    /// </summary>
    internal bool IsInnerSide;
    #region polymorphic methods

    public override void Draw(Graphics gr)
    {
        // Builds a closed band. Reversing the first arc makes it end at the start angle, so the
        // line to the lowered arc joins the start ends, and CloseFigure joins the far ends without
        // crossing.
        GraphicsPath gp = new GraphicsPath();
        RectangleF rect = Bounds;

        gp.AddArc(rect, _startAngle, _sweepAngle);
        rect.Offset(0, _depth);
        gp.Reverse();
        gp.AddArc(rect, _startAngle, _sweepAngle);
        gp.CloseFigure();

        if (FillBrush != null)
            gr.FillPath(FillBrush, gp);

        if (OutlinePen != null)
            gr.DrawPath(OutlinePen, gp);

        // The path is local to this call. GetPath builds a fresh one on each call, which the
        // caller must dispose.
        gp.Dispose();
    }

    public override GraphicsPath GetPath()
    {
        GraphicsPath gp = new GraphicsPath();
        RectangleF rect = Bounds;

        gp.AddArc(rect, _startAngle, _sweepAngle);
        rect.Offset(0, _depth);
        gp.Reverse();
        gp.AddArc(rect, _startAngle, _sweepAngle);
        gp.CloseFigure();

        return gp;
    }

    public override double DistanceTo(float X, float Y)
    {
        double dis = double.MaxValue;
        PointF ptStart = PieSlice.GetPointOnEllipse(Bounds, _startAngle);
        // The end angle is folded back under 360 so GetPointOnEllipse gets the angle of the end
        // point on the rim.
        float angleEnd = _startAngle + _sweepAngle;

        if (angleEnd > 360)
            angleEnd -= 360;

        PointF ptEnd = PieSlice.GetPointOnEllipse(Bounds, angleEnd);

        // For an outer strip, a point left of the end point or right of the start point is
        // measured to that end's vertical edge; otherwise the band itself is used.
        if (X < ptEnd.X && !IsInnerSide)
            dis = ChartMath.DistanceToSegment(ptEnd.X, ptEnd.Y, ptEnd.X, ptEnd.Y + _depth, X, Y);
        else if (X > ptStart.X && !IsInnerSide)
            dis = ChartMath.DistanceToSegment(ptStart.X, ptStart.Y, ptStart.X, ptStart.Y + _depth, X, Y);
        else
        {
            float ax = Bounds.Width * 0.5f;
            float ay = Bounds.Height * 0.5f;
            float originX = Bounds.X + ax;
            float originY = Bounds.Y + ay;

            float dx = X - originX;

            if (IsInnerSide)
            {
                // Measured from the centre of the lowered ellipse, so the angle is that of the
                // point around the bottom arc.
                float dy = Y - (originY + _depth);

                double angle = Math.Atan2(dy, dx) * 180.0 / Math.PI;
                if (angle < 0)
                {
                    // A negative Atan2 result means dy < 0, a point above the centre; adding 360
                    // puts it in 180..360 to match the slice angles.
                    angle += 360;

                    if (_startAngle <= angle && angle <= _startAngle + _sweepAngle)
                    {
                        RectangleF tr = new RectangleF(Bounds.X, Bounds.Y + _depth, Bounds.Width, Bounds.Height);
                        PointF pt = PieSlice.GetPointOnEllipse(tr, (float)angle);

                        PointF ptHit = pt;
                        // Below the lowered rim point, the distance is just the straight line to
                        // that point.
                        if (Y > pt.Y)
                        {
                            dx = pt.X - X;
                            dy = pt.Y - Y;
                            dx = dx * dx + dy * dy;
                            if (dx < dis * dis)
                                dis = Math.Sqrt(dx);
                        }
                        else
                        {
                            // A point straight above or below the centre gives a vertical line,
                            // which has no slope, so the hit point is the rim point moved up by
                            // the depth.
                            if (ptHit.X == originX)
                                ptHit.Y -= _depth;
                            else
                            {
                                // Intersects the line through the rim point and (X,Y) with the
                                // upper ellipse. Putting y = k1*x + b1 into ay²(x-ox)² +
                                // ax²(y-oy)² = ax²ay² gives A x² + B x + C = 0. The sign of dx,
                                // still X minus the centre here, picks the root on the point's
                                // side.
                                double k1 = (pt.Y - Y) / (pt.X - X);
                                double b1 = pt.Y - k1 * pt.X;

                                double A = k1 * k1 * ax * ax + ay * ay;
                                double B = 2 * k1 * (b1 - originY) * ax * ax - 2 * originX * ay * ay;
                                double C = (b1 * b1 - 2 * originY * b1 + originY * originY) * ax * ax + originX * originX * ay * ay - ax * ax * ay * ay;
                                double D = Math.Sqrt(B * B - 4 * A * C);
                                ptHit.X = (float)((-B + (dx < 0 ? -D : D)) / (2 * A));
                                ptHit.Y = (float)(k1 * ptHit.X + b1);
                            }

                            // Above the upper crossing the distance goes to that crossing; between
                            // the two rims the point is on the band, so it counts as a hit.
                            if (Y < ptHit.Y)
                            {
                                dx = ptHit.X - X;
                                dy = ptHit.Y - Y;
                                dx = dx * dx + dy * dy;
                                if (dx < dis * dis)
                                    dis = Math.Sqrt(dx);
                            }
                            else
                                dis = 0.0;
                        }
                    }
                }

                // A point not already on the band is also checked against the two vertical end
                // edges, and the shortest distance wins.
                if (dis > 0.0)
                {
                    double dtemp = ChartMath.DistanceToSegment(ptEnd.X, ptEnd.Y, ptEnd.X, ptEnd.Y + _depth, X, Y);
                    if (dtemp < dis)
                        dis = dtemp;
                    dtemp = ChartMath.DistanceToSegment(ptStart.X, ptStart.Y, ptStart.X, ptStart.Y + _depth, X, Y);
                    if (dtemp < dis)
                        dis = dtemp;
                }
            }
            else
            {
                // Y of the lower half of the outer ellipse at this x: with ax = 50 and dx = 30,
                // sqrt(1 - 0.36) = 0.8, so cy = originY + 0.8 * ay.
                float cy = (float)(originY + ay * Math.Sqrt(1 - (dx * dx) / (ax * ax)));

                // Above the rim the gap is cy - Y, below the lowered rim it is Y - cy - depth, and
                // inside the band thickness it is zero.
                if (Y < cy)
                    dis = (float)(cy - Y);
                else if (Y > (cy + _depth))
                    dis = (float)(Y - cy - _depth);
                else
                    dis = 0.0;
            }
        }

        return (dis);
    }

    public override PointF[] GetOutlinePoints()
    {
        // Centre, radii and angles are rounded to whole pixels before the arc points are produced.
        int rcx = ChartMath.FloatToInt(Bounds.X + Bounds.Width * 0.5f);
        int rcy = ChartMath.FloatToInt(Bounds.Y + Bounds.Height * 0.5f);

        int rayX = ChartMath.FloatToInt(Bounds.Width * 0.5f);
        int rayY = ChartMath.FloatToInt(Bounds.Height * 0.5f);

        int startAngle = ChartMath.FloatToInt(_startAngle);
        int endAngle = ChartMath.FloatToInt(_startAngle + _sweepAngle);
        Point[] ptTest = ChartMath.GetEllipseArcPoints(new Point(rcx, rcy), startAngle, endAngle, rayX, rayY);

        // Holds the arc points without the first one, once along the top and once along the
        // bottom, so n arc points give 2n - 2 entries.
        PointF[] ptArr = new PointF[2 * ptTest.Length - 2];

        for (int i = 1; i < ptTest.Length; i++)
        {
            ptArr[i - 1].X = ptTest[i].X;
            ptArr[i - 1].Y = ptTest[i].Y;
        }

        // Fills from the end backwards, so the outline runs along the top arc and returns along
        // the lowered arc. With n = 4, entries 0..2 are top points 1..3 and entries 5, 4, 3 are
        // bottom points 1, 2, 3.
        for (int i = 1; i < ptTest.Length; i++)
        {
            ptArr[ptArr.Length - i].X = ptTest[i].X;
            ptArr[ptArr.Length - i].Y = ptTest[i].Y + _depth;
        }
        return ptArr;
    }
    #endregion
}

/// <summary>
/// Method for hit testing an arc or a wedge
/// </summary>
internal class PieSlice
{
    /// <summary>
    /// Kept in normal form by the constructor: sweep is non-negative and start is at least 0.
    /// </summary>
    internal float StartAngle;
    internal float SweepAngle;
    internal Rectangle Bounds;
    internal RectangleF BoundsF;
    internal Pen OutlinePen;
    internal Brush FillBrush;

    /// <summary>
    /// Keeps the hatch brush given at construction so RestoreColors can bring it back after
    /// SetColors has swapped FillBrush for a recolored copy.
    /// </summary>
    private Brush hatchBrush;		//hatch
    /// <summary>
    /// Non-null only when the brush given at construction was a SolidBrush; SetSolidColor does
    /// nothing otherwise.
    /// </summary>
    private SolidBrush solidBrush;	//solid

    /// <summary>
    /// Starting colors for hatch (foreground, background), linear gradient (its LinearColors) and
    /// path gradient (centre first, then the surround colors); null for a solid brush.
    /// </summary>
    internal Color[] colors;

    /// <summary>
    /// Treated as a percentage in CreateSegments: 0.01 * Depth scales the inner ellipse and the
    /// inner ends of the walls.
    /// </summary>
    internal int Depth;
    /// <summary>
    /// Hold the series and point index from the constructor; every segment made by CreateSegments
    /// copies them into its anchors.
    /// </summary>
    internal int CenterX;
    internal int CenterY;

    /// <summary>
    /// True when any starting color has alpha below 255; CreateSegments then emits both end walls,
    /// even those facing away.
    /// </summary>
    internal bool HasTransparency;

    // 22262 - determines whether the chart should draw z-offset (a shading area between the lower half and the upper half)
    private double midSine;

    // 22262 - angles where the Sine is either 0 or +-1
    // we can use them to determine whether the chart should add z-offset for these points
    // the end value is the end of the pie slice (StartAngle + SweepAngle)
    private double startSine, endSine;

    internal Color BaseColor = Color.Empty;

    internal void SetSolidColor(Color color)
    {
        if (solidBrush != null)
            solidBrush.Color = color;
    }

    /// <summary>
    /// Colors are matched by brush kind and count: one color or a solid brush goes to
    /// SetSolidColor, a hatch brush needs two, a linear gradient needs its own count, and a path
    /// gradient needs its surround count plus one. Any other count is ignored.
    /// </summary>
    internal void SetColors(Color[] colors)
    {
        if (colors == null)
            return;
        if (colors.Length == 1 || FillBrush is SolidBrush)
        {
            SetSolidColor(colors[0]);
            return;
        }
        if (FillBrush is HatchBrush)
        {
            if (colors.Length == 2)
            {
                HatchBrush hbrush = (HatchBrush)FillBrush;
                // Brush colors are set when the brush is built, so a new brush with the same style
                // replaces FillBrush. The original stays in hatchBrush for RestoreColors.
                FillBrush = new HatchBrush(hbrush.HatchStyle, colors[0], colors[1]);
            }
        }
        else if (FillBrush is LinearGradientBrush)
        {
            LinearGradientBrush brush = (LinearGradientBrush)FillBrush;
            if (colors.Length == brush.LinearColors.Length)
                brush.LinearColors = colors;
        }
        else if (FillBrush is PathGradientBrush)
        {
            // colors[0] becomes the centre color and the rest fill the surround colors in order.
            PathGradientBrush brush = (PathGradientBrush)FillBrush;
            if (colors.Length == brush.SurroundColors.Length + 1)
            {
                brush.CenterColor = colors[0];
                Color[] surround = brush.SurroundColors;
                // The edited array is written back through the setter so the brush picks up the
                // change.
                Array.Copy(colors, 1, surround, 0, colors.Length - 1);
                brush.SurroundColors = surround;
            }
        }
    }

    /// <summary>
    /// Returns a separate copy, so a caller can shade it and hand it to SetColors without changing
    /// the stored starting colors; a solid slice yields just its BaseColor.
    /// </summary>
    internal Color[] GetColors()
    {
        Color[] result = null;
        if (colors == null)
            result = new Color[] { BaseColor };
        else
        {
            result = new Color[colors.Length];
            Array.Copy(colors, result, colors.Length);
        }
        return result;
    }

    /// <summary>
    /// Undoes SetColors by brush kind: a solid brush gets BaseColor back, and a replaced hatch
    /// brush is disposed and the original reinstated. Gradients get the stored colors again when
    /// the counts still match.
    /// </summary>
    internal void RestoreColors()
    {
        if (solidBrush != null)
        {
            solidBrush.Color = BaseColor;
        }
        else if (FillBrush is HatchBrush && colors != null)
        {
            HatchBrush hbrush = (HatchBrush)FillBrush;
            // An identity check: when FillBrush is still the original hatch brush, there is
            // nothing to replace.
            if (hatchBrush != null && !FillBrush.Equals(hatchBrush))
            {
                FillBrush.Dispose();
                FillBrush = this.hatchBrush;
            }
        }
        else if (FillBrush is LinearGradientBrush && colors != null)
        {
            LinearGradientBrush brush = (LinearGradientBrush)FillBrush;
            if (brush.LinearColors.Length == colors.Length)
                brush.LinearColors = colors;
        }
        else if (FillBrush is PathGradientBrush && colors != null)
        {
            PathGradientBrush brush = (PathGradientBrush)FillBrush;
            if (brush.SurroundColors.Length + 1 == colors.Length)
            {
                brush.CenterColor = colors[0];
                Color[] surround = brush.SurroundColors;
                Array.Copy(colors, 1, surround, 0, colors.Length - 1);
                brush.SurroundColors = surround;
            }
        }
    }

    /// <summary>
    /// Records the brush, its starting colors and transparency, then puts the angles in normal form
    /// and works out the sines that CreateSegments uses as sort depths.
    /// </summary>
    internal PieSlice(int seriesIndex, int pointIndex,
        Pen pen, Brush brush, Rectangle boundingRect,
        float startAngle, float sweepAngle, int zOffsetRatio)
    {
        CenterX = seriesIndex;
        CenterY = pointIndex;

        OutlinePen = pen;
        FillBrush = brush;

        solidBrush = null;
        if (FillBrush is SolidBrush)
        {
            solidBrush = (SolidBrush)FillBrush;
            BaseColor = solidBrush.Color;
            HasTransparency = BaseColor.A < 255;
        }
        else if (FillBrush is HatchBrush)
        {
            HatchBrush hb = (HatchBrush)FillBrush;
            hatchBrush = hb;
            HasTransparency = hb.BackgroundColor.A < 255 || hb.ForegroundColor.A < 255;
            colors = new Color[] { hb.ForegroundColor, hb.BackgroundColor };
        }
        else if (FillBrush is LinearGradientBrush)
        {
            LinearGradientBrush lgb = (LinearGradientBrush)FillBrush;
            // Only the two end colors of the gradient are checked for transparency.
            HasTransparency = lgb.LinearColors[0].A < 255 || lgb.LinearColors[1].A < 255;
            colors = lgb.LinearColors;
        }
        else if (FillBrush is PathGradientBrush)
        {
            PathGradientBrush pgb = (PathGradientBrush)FillBrush;
            colors = new Color[pgb.SurroundColors.Length + 1];
            colors[0] = pgb.CenterColor;
            Array.Copy(pgb.SurroundColors, 0, colors, 1, pgb.SurroundColors.Length);

            // The flag starts false and any color with alpha below 255 turns it on.
            HasTransparency = false;
            foreach (Color c in colors)
            {
                HasTransparency |= c.A < 255;
            }
        }


        this.StartAngle = startAngle;
        this.SweepAngle = sweepAngle;

        Bounds = boundingRect;

        Depth = zOffsetRatio;

        // 22262 - checks to see if arc angle is 270 or 90
        // these angles produce a sin of 0 or 1, 
        // we cannot use sin() < 0 because sin(270), due to floating point
        // conversion, actually gives us -2.83895937399162E-16
        midSine = 0;

        // A negative sweep is turned around to start at the other end: start 30 with sweep -60
        // becomes start -30 with sweep 60, and the loop below makes that 330, ending at 390.
        if (this.SweepAngle < 0)
        {
            this.StartAngle += this.SweepAngle;
            this.SweepAngle = -this.SweepAngle;
        }

        while (this.StartAngle < 0)
            this.StartAngle += 360;
        float endAngle = this.StartAngle + this.SweepAngle;

        if (this.StartAngle <= 270 && endAngle >= 270)
            midSine = -1;
        if (this.StartAngle <= 630 && endAngle >= 630)	//up to 360 + 270
            midSine = -1;

        // The 90 and 450 checks run after the 270 checks, so a slice spanning both, such as 60 to
        // 300, ends with midSine = 1.
        if (this.StartAngle <= 90 && endAngle >= 90)
            midSine = 1;
        if (this.StartAngle <= 450 && endAngle >= 450)
            midSine = 1;

        if (midSine == 0)
        {
            // doesn't pass a control angle, we check the middle of the pie
            double half = this.StartAngle + this.SweepAngle / 2;
            midSine = (float)Math.Sin(half * ChartMath.DegreesToRadians);
        }

        // Used as SortDepth for the start and end walls. Y grows downward, so the sine is positive
        // on the lower half of the ellipse.
        startSine = (float)Math.Sin(this.StartAngle * ChartMath.DegreesToRadians);
        endSine = (float)Math.Sin(endAngle * ChartMath.DegreesToRadians);
    }

    // Get the point on an ellipse boundary given the elllipse RECTANGLE and arbitrary 
    // angle value around the ellipse.
    //
    public static PointF GetPointOnEllipse(RectangleF r, float angle)
    {
        // Turns the angle of a ray from the centre into the ellipse's parameter angle using tan B
        // = (rayX / rayY) * tan A; for a circle B equals A.
        float rayX = (float)r.Width / 2;
        float rayY = (float)r.Height / 2;

        float A = (float)(angle * ChartMath.DegreesToRadians);
        double B = Math.Atan(rayX / rayY * Math.Tan(A));

        // Atan only returns -90..90 degrees, so for rays between 90 and 270 degrees π is added to
        // land in the left half.
        if (A > Math.PI / 2 && A <= 3 * Math.PI / 2)
            B += Math.PI;

        PointF rc = new PointF((float)r.X + rayX, (float)r.Y + rayY);
        return new PointF(rc.X + rayX * (float)Math.Cos(B), rc.Y + rayY * (float)Math.Sin(B));
    }

    public HitShape[] CreateSegments(RectangleF boundingRect,
        float startAngle, float sweepAngle, float zOffsetRatio)
    {
        // Eight slots, which is more than any path below fills; unused slots stay null, and
        // HitShapeList.AddRange skips them.
        HitShape[] ht = new HitShape[8];
        int j = 0;

        if (sweepAngle < 0)
        {
            startAngle += sweepAngle;
            sweepAngle = -sweepAngle;
        }

        while (startAngle < 0)
            startAngle += 360;
        float endAngle = startAngle + sweepAngle;

        float rayX = (float)boundingRect.Width * 0.5f;
        float rayY = (float)boundingRect.Height * 0.5f;

        float rs = (float)(startAngle * ChartMath.DegreesToRadians);
        float re = (float)(endAngle * ChartMath.DegreesToRadians);
        float toRad = rayX / rayY;

        double v1 = Math.Atan(toRad * Math.Tan(rs));
        // Angles may run past 360 here, so the left-half range is checked once more at 450..630
        // degrees (5π/2..7π/2).
        if (rs > Math.PI / 2 && rs <= 3 * Math.PI / 2 ||
            rs > 5 * Math.PI / 2 && rs <= 7 * Math.PI / 2)
            v1 += Math.PI;
        double v2 = Math.Atan(toRad * Math.Tan(re));
        if (re > Math.PI / 2 && re <= 3 * Math.PI / 2 ||
            re > 5 * Math.PI / 2 && re <= 7 * Math.PI / 2)
            v2 += Math.PI;

        PointF rc = new PointF((float)boundingRect.X + rayX, (float)boundingRect.Y + rayY);
        PointF p1 = new PointF(rc.X + rayX * (float)Math.Cos(v1), rc.Y + rayY * (float)Math.Sin(v1));
        PointF p2 = new PointF(rc.X + rayX * (float)Math.Cos(v2), rc.Y + rayY * (float)Math.Sin(v2));

        PointF pStartOffset = rc, pEndOffset = rc;
        RectangleF innerRect = boundingRect;
        // t = Depth / 100 moves the inner ends of the walls from the centre toward the rim.
        // Inflate by (t - 1) * radius shrinks the ellipse to t of its size: with Depth 40 and rayX
        // 100, the width goes from 200 to 80.
        if (Depth > 0)
        {
            float t = 0.01f * Depth;
            pStartOffset = new PointF((p1.X - rc.X) * t + rc.X, (p1.Y - rc.Y) * t + rc.Y);
            pEndOffset = new PointF((p2.X - rc.X) * t + rc.X, (p2.Y - rc.Y) * t + rc.Y);
            t--;
            innerRect.Inflate(t * rayX, t * rayY);
        }

        PointF[] p1Arr;
        PointF[] p2Arr;

        // A closed quad, with the first point repeated at the end: inner top, inner bottom, rim
        // bottom, rim top. zOffsetRatio is the wall height.
        p1Arr = new PointF[5];
        p1Arr[0] = pStartOffset;
        p1Arr[1] = new PointF(pStartOffset.X, pStartOffset.Y + zOffsetRatio);
        p1Arr[2] = new PointF(p1.X, p1.Y + zOffsetRatio);
        p1Arr[3] = p1;
        p1Arr[4] = pStartOffset;

        p2Arr = new PointF[5];
        p2Arr[0] = pEndOffset;
        p2Arr[1] = new PointF(pEndOffset.X, pEndOffset.Y + zOffsetRatio);
        p2Arr[2] = new PointF(p2.X, p2.Y + zOffsetRatio);
        p2Arr[3] = p2;
        p2Arr[4] = pEndOffset;

        // The start wall is seen only when the start lies in the left half (90..270). With
        // transparency it is still emitted but marked back-facing and left unfilled, so it only
        // gets an outline.
        if (HasTransparency || startAngle > 90 && startAngle < 270)
        {
            PolygonShape pla = new PolygonShape(CenterX, CenterY, p1Arr);
            pla.IsBackFacing = !(startAngle > 90 && startAngle < 270);
            pla.SortDepth = startSine;
            pla.OutlinePen = this.OutlinePen;
            pla.FillBrush = pla.IsBackFacing ? null : this.FillBrush;

            ht[j] = pla;
            j++;
        }

        // The end wall is seen when the end lies in the right half, which can show up as below 90,
        // 270..450 or above 630 because end angles run past 360.
        if (HasTransparency || endAngle > 270 && endAngle < 450 ||
            endAngle < 90 || endAngle > 630)
        {
            PolygonShape pla = new PolygonShape(CenterX, CenterY, p2Arr);
            pla.IsBackFacing = !(endAngle > 270 && endAngle < 450 ||
                endAngle < 90 || endAngle > 630);
            pla.SortDepth = endSine;
            pla.OutlinePen = this.OutlinePen;
            pla.FillBrush = pla.IsBackFacing ? null : this.FillBrush;

            ht[j] = pla;
            j++;
        }

        // With depth, the part of the slice in the upper half (180..360) needs an inner strip.
        // Example: start 150, sweep 100 gives a strip from 180 to 250.
        if (Depth > 0)
        {
            float a = startAngle;
            if (a < 180f) a = 180f;

            float b = (startAngle + sweepAngle);
            if (b > 360) b = 360;
            if (b > a)
            {
                ArcSurface pla = new ArcSurface(CenterX, CenterY, innerRect, a, b - a, zOffsetRatio);
                // Scaling by Depth * 0.01 keeps inner strips closer to zero than outer pieces, so
                // they sort between the back and front pieces.
                pla.SortDepth = (float)Math.Sin((a + (b - a) * 0.5f) * ChartMath.DegreesToRadians) * Depth * 0.01;
                pla.OutlinePen = this.OutlinePen;
                pla.FillBrush = this.FillBrush;
                pla.IsInnerSide = true;

                ht[j] = pla;
                j++;
            }

            // A slice ending past 540 wraps into the upper half again. Start 300 with sweep 260
            // ends at 560 and adds an inner strip from 180 to 200.
            if (startAngle + sweepAngle > (180 + 360))
            {
                a = 180;
                b = (startAngle + sweepAngle - 360);
                {
                    ArcSurface pla = new ArcSurface(CenterX, CenterY, innerRect, a, b - a, zOffsetRatio);
                    pla.SortDepth = (float)Math.Sin((a + (b - a) * 0.5f) * ChartMath.DegreesToRadians) * Depth * 0.01;
                    pla.OutlinePen = this.OutlinePen;
                    pla.FillBrush = this.FillBrush;
                    pla.IsInnerSide = true;

                    ht[j] = pla;
                    j++;
                }
            }
        }
        // Outer side strips exist only on the lower half (0..180); this case is a slice lying
        // wholly inside it.
        if (startAngle + sweepAngle <= 180)
        {
            ArcSurface pla = new ArcSurface(CenterX, CenterY, boundingRect, startAngle, sweepAngle, zOffsetRatio);
            pla.SortDepth = midSine;
            pla.OutlinePen = this.OutlinePen;
            pla.FillBrush = this.FillBrush;

            ht[j] = pla;
            j++;

            if (Depth > 0)
            {
                ArcSurface pla1 = new ArcSurface(CenterX, CenterY, innerRect, startAngle, sweepAngle, zOffsetRatio);
                pla1.SortDepth = midSine * Depth * 0.01;
                pla1.OutlinePen = this.OutlinePen;
                pla1.FillBrush = this.FillBrush;
                pla1.IsInnerSide = true;

                ht[j] = pla1;
                j++;
            }
        }
        else if (startAngle > 180 && startAngle + sweepAngle > 360 + 180)
        {
            ArcSurface pla = new ArcSurface(CenterX, CenterY, boundingRect, 0, 180, zOffsetRatio);
            pla.SortDepth = midSine;
            pla.OutlinePen = this.OutlinePen;
            pla.FillBrush = this.FillBrush;

            ht[j] = pla;
            j++;

            if (Depth > 0)
            {
                ArcSurface pla1 = new ArcSurface(CenterX, CenterY, innerRect, 0, 180, zOffsetRatio);
                pla1.SortDepth = midSine * Depth * 0.01;
                pla1.OutlinePen = this.OutlinePen;
                pla1.FillBrush = this.FillBrush;
                pla1.IsInnerSide = true;

                ht[j] = pla1;
                j++;
            }
        }
        else
        {
            // Otherwise the lower-half part is split. Start 120 with sweep 120 gives a strip from
            // 120 to 180, sorted at sin(150°) = 0.5 because the start is past 90.
            if (startAngle < 180 && startAngle + sweepAngle > 180)
            {
                ArcSurface pla = new ArcSurface(CenterX, CenterY, boundingRect, startAngle, 180 - startAngle, zOffsetRatio);
                if (startAngle > 90)
                    pla.SortDepth = (float)Math.Sin((startAngle + (180 - startAngle) * 0.5f) * ChartMath.DegreesToRadians);
                else
                    pla.SortDepth = midSine;
                pla.OutlinePen = this.OutlinePen;
                pla.FillBrush = this.FillBrush;

                ht[j] = pla;
                j++;

                if (Depth > 0)
                {
                    ArcSurface pla1 = new ArcSurface(CenterX, CenterY, innerRect, startAngle, 180 - startAngle, zOffsetRatio);
                    pla1.SortDepth = (pla.SortDepth * Depth * 0.01);
                    pla1.OutlinePen = this.OutlinePen;
                    pla1.FillBrush = this.FillBrush;
                    pla1.IsInnerSide = true;

                    ht[j] = pla1;
                    j++;
                }
            }
            // A slice that wraps past 360 also covers 0 onward: start 300 with sweep 100 gives a
            // strip from 0 to 40, sorted at sin(20°) because the end is under 450.
            if (startAngle + sweepAngle > 360)
            {
                ArcSurface pla = new ArcSurface(CenterX, CenterY, boundingRect, 0, startAngle + sweepAngle - 360, zOffsetRatio);
                if (startAngle + sweepAngle < 450)
                {
                    pla.SortDepth = (float)Math.Sin((startAngle + sweepAngle - 360) * 0.5f * ChartMath.DegreesToRadians);
                }
                else
                    pla.SortDepth = midSine;
                pla.OutlinePen = this.OutlinePen;
                pla.FillBrush = this.FillBrush;

                ht[j] = pla;
                j++;

                if (Depth > 0)
                {
                    ArcSurface pla1 = new ArcSurface(CenterX, CenterY, innerRect, 0, startAngle + sweepAngle - 360, zOffsetRatio);
                    pla1.SortDepth = (pla.SortDepth * Depth * 0.01);
                    pla1.OutlinePen = this.OutlinePen;
                    pla1.FillBrush = this.FillBrush;
                    pla1.IsInnerSide = true;

                    ht[j] = pla1;
                    j++;
                }
            }
        }
        return (ht);
    }
}

/// <summary>
/// Array to hold hit test primitives
/// </summary>
internal class HitShapeList : ArrayList
{
    /// <summary>
    /// Hides ArrayList's indexer and casts, so a stored item that is not a HitShape throws; there
    /// is no typed setter.
    /// </summary>
    public new HitShape this[int index]
    {
        get { return ((HitShape)base[index]); }
    }

    /// <summary>
    /// Null entries are skipped, which allows CreateSegments' array, with its unused slots, to be
    /// passed in directly.
    /// </summary>
    public void AddRange(HitShape[] shapes)
    {
        foreach (HitShape shape in shapes)
        {
            if (shape != null)
            {
                Add(shape);
            }
        }
        return;
    }

    /// <summary>
    /// dist is the starting threshold and shrinks to each closer hit, so only shapes strictly
    /// nearer than the best so far replace it. On a tie the earlier shape in the list wins. With no
    /// hit the outputs stay -1.
    /// </summary>
    public bool FindNearest(
        double x,
        double y,
        double dist,
        out int seriesIndex, out int pointIndex,
        out double perpendicular)
    {
        bool found = false;

        seriesIndex = -1;
        pointIndex = -1;
        perpendicular = -1;

        foreach (HitShape ht in this)
        {
            double d1 = ht.DistanceTo((float)x, (float)y);
            if (d1 < dist)
            {
                found = true;

                dist = d1;
                perpendicular = ChartMath.DoubleToInt(d1);
                seriesIndex = ht.AnchorX;
                pointIndex = ht.AnchorY;

                // Once a shape's distance converts to 0, the search stops there, and later shapes
                // are not checked.
                if (perpendicular == 0)
                    return found;
            }
        }
        return found;
    }

    public void RemoveHidden()
    {
        // Walks backwards so RemoveAt does not shift items that have not been visited yet.
        for (int i = Count - 1; i >= 0; i--)
        {
            if (this[i].IsBackFacing)
                RemoveAt(i);
        }
        return;
    }
}

/// <summary>
/// An ArrayList of PieSlice objects, read through a casting indexer.
/// </summary>
internal class PieSliceList : ArrayList
{
    public new PieSlice this[int index]
    {
        get { return ((PieSlice)base[index]); }
    }
}

/// <summary>
/// Array to hold polygon hit test primitives
/// </summary>
internal class PolygonShapeList : ArrayList
{
    public PolygonShapeList()
    {
    }

    public PolygonShapeList(int capacity)
        : base(capacity)
    {
    }

    public new PolygonShape this[int index]
    {
        get { return ((PolygonShape)base[index]); }
    }

    public void AddRange(PolygonShape[] shapes)
    {
        // Unlike HitShapeList.AddRange, null entries are added as they are.
        base.AddRange((ICollection)shapes);
    }

    /// <summary>
    /// seriesIndex goes in as a filter and comes out as the series of the hit; it stays unchanged
    /// when nothing is found.
    /// </summary>
    public bool FindNearestInGroup(
        int x,
        int y,
        double dist,
        ref int seriesIndex, out int pointIndex,
        out int perpendicular)
    {
        bool found = false;

        pointIndex = -1;
        perpendicular = -1;

        // a non-negative series index limits the search to that series
        bool inGroup = seriesIndex >= 0;

        foreach (PolygonShape ht in this)
        {
            double d1 = ht.DistanceTo(x, y);
            // A shape is taken only when it is strictly closer than the best so far and, in group
            // mode, belongs to the requested series.
            if (d1 < dist && (!inGroup || ht.AnchorX == seriesIndex))
            {
                found = true;

                dist = d1;
                perpendicular = ChartMath.DoubleToInt(d1);
                seriesIndex = ht.AnchorX;
                pointIndex = ht.AnchorY;

                if (perpendicular == 0)
                    return found;
            }
        }
        return found;
    }
}

/// this is the replacement of GDI Region object
internal class InteriorPolygonShape : PolygonShape
{
    internal InteriorPolygonShape(PointF[] points)
        : base(points)
    {
    }

    /// <summary>
    /// Counts any point inside the outline as a hit at distance 0 before falling back to the base
    /// edge distance, so the shape acts as a filled area.
    /// </summary>
    public override double DistanceTo(float X, float Y)
    {
        if (Points != null && ChartMath.IsPointInPolygon(Points.Length, Points, X, Y))
            return 0.0;

        return base.DistanceTo(X, Y);
    }
}
