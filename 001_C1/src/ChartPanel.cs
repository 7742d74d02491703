/*
 * Lays out, paints and hit-tests the plot area of a chart, then renders each chart group through a
 * renderer chosen by the group's chart type. DrawTextContent paints the background layer, raises
 * the plot-area paint event, runs the group overlays and draws the background normal curves. Draw
 * renders the groups themselves and then the foreground normal curves. Both methods save the
 * Graphics smoothing mode, switch to antialiasing when useSmoothing is set and restore the saved
 * mode at the end. Draw and GetDrawOrderIndex share one group order and one way of counting
 * 3D-view groups.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

/// <summary>
/// Plot-area rectangle owned by a C1Chart; a value of -1 in m_locationDefault or m_sizeDefault
/// marks a coordinate or size that was never set.
/// </summary>
[TypeConverter(typeof(c1ChartTypeConverter))]
internal class ChartPanel : baseChartRect
{
    /// <summary>
    /// Owning chart; ChartGroups, ChartLabels and ChartObject are read from it while drawing.
    /// </summary>
    protected C1Chart chart;
    /// <summary>
    /// Its AxisX and AxisY decide circular hit testing, ellipse clipping and the extent of the
    /// shadow frame.
    /// </summary>
    protected ChartAreaCore chartLayout = null;
    /// <summary>
    /// Supplies the 3D offsets and the shaded face colours used by the shadow frame.
    /// </summary>
    internal View3D view3D;
    internal bool useSmoothing = false;
    private AlarmZonesCollection alarmZones = null;
    /// <summary>
    /// Reset to zero at the start of each Draw and raised for every group whose Is3DView is set,
    /// whether or not that group was rendered.
    /// </summary>
    internal int drawnGroupCount;

    public ChartPanel(baseChartStyle style, ChartAreaCore layout, C1Chart owner) : 
        base(style, layout)
    {
        m_visible = true;
        chart = owner;
        chartLayout = layout;
        // Value that HitTest returns when a point lands inside the panel.
        HitValue = 9;
        view3D = new View3D(this);
    }


    internal ChartAreaCore Layout
    {
        get
        {
            return chartLayout;
        }
    }


    internal C1Chart Chart
    {
        get
        {
            return chart;
        }
    }


    internal bool HasCustomBounds
    {
        get
        {
            // A component still at -1 is unset, so any other value counts as a custom bound.
            return m_locationDefault.X != -1 || 
                   m_locationDefault.Y != -1 || 
                   m_sizeDefault.Width != -1 || 
                   m_sizeDefault.Height != -1;
        }
    }


    /// <summary>
    /// Zeroes only the location and size components whose default is still -1; components with an
    /// explicit default keep their current value.
    /// </summary>
    internal void ClearUnsetDefaults()
    {
        if (m_locationDefault.X == -1)
        {
            m_location.X = 0;
        }
        if (m_locationDefault.Y == -1)
        {
            m_location.Y = 0;
        }
        if (m_sizeDefault.Width == -1)
        {
            m_size.Width = 0;
        }
        if (m_sizeDefault.Height == -1)
        {
            m_size.Height = 0;
        }
    }

    /// <summary>
    /// Starts from the given bounds and moves the origin to an explicit default only when that
    /// default lies at or past the bounds edge, shrinking the size by the gap. Explicit default
    /// sizes then replace the derived ones outright, and the result is not clamped to bounds. For
    /// bounds (10,20,300,200) and default X 40, left becomes 40 and width becomes 270. An unset X
    /// of -1 is skipped as long as the bounds start at 0 or more.
    /// </summary>
    public override void AutoPosition(
        Graphics g, 
        Rectangle bounds)
    {
        int width = bounds.Width;
        int height = bounds.Height;
        int left = bounds.Left;
        int top = bounds.Top;
        if (m_locationDefault.X >= left)
        {
            width -= (m_locationDefault.X - left);
            left = m_locationDefault.X;
        }
        if (m_locationDefault.Y >= top)
        {
            height -= (m_locationDefault.Y - top);
            top = m_locationDefault.Y;
        }
        if (m_sizeDefault.Width != -1)
        {
            width = m_sizeDefault.Width;
        }
        if (m_sizeDefault.Height != -1)
        {
            height = m_sizeDefault.Height;
        }
        m_location.X = left;
        m_location.Y = top;
        m_size.Width = width;
        m_size.Height = height;
    }


    /// <summary>
    /// Returns HitValue or 0, and returns 0 whenever the panel is invisible. With a circular X
    /// axis, only points inside the axis rectangle are tested, and they are measured against the
    /// axis center point; otherwise the base rectangle test decides.
    /// </summary>
    internal override int HitTest(
        int x, 
        int y)
    {
        int hit = 0;
        if (Visible)
        {
            if (chartLayout.AxisX.IsCircular)
            {
                ChartAxis axis = chartLayout.AxisX;
                Rectangle axisRect = axis.AxisRectangle;
                if (axisRect.Contains(x, y))
                {
                    Point dp = axis.CenterPoint;
                    double dx = dp.X - x;
                    double dy = dp.Y - y;
                    // Squared distance from the axis center. dy is then reused to hold the
                    // threshold that ToPixelPair returns for the squared axis width plus one and
                    // 4; a point at or beyond that threshold is not a hit.
                    double d2 = dx * dx + dy * dy;
                    dy = ToPixelPair((axisRect.Width + 1) * (axisRect.Width + 1), 4);
                    if (d2 < dy)
                    {
                        hit = HitValue;
                    }
                }
            }
            else
            {
                hit = base.HitTest(x, y);
            }
        }
        return hit;
    }


    internal void SetVisible(
        bool visible)
    {
        m_visible = visible;
    }


    public AlarmZonesCollection AlarmZones
    {
        get
        {
            if (alarmZones == null)
            {
                alarmZones = new AlarmZonesCollection(this);
            }
            return alarmZones;
        }
    }


    /// <summary>
    /// Returns null for a null or hidden group, for a group with neither series nor functions, or
    /// for a chart type not listed here. Callers dispose the result through using, which accepts
    /// null. Several types share one renderer class; for example XYPlot, Bubble and Step all use
    /// SeriesRenderer2D.
    /// </summary>
    private ChartRendererBase CreateRenderer(
        ChartGroup group)
    {
        ChartRendererBase renderer = null;
        if (group != null && group.Visible)
        {
            if (group.ChartData.SeriesList.Count > 0 || 
                group.ChartData.FunctionsList.Count > 0)
            {
                switch (group.ChartType)
                {
                    case Chart2DTypeEnum.XYPlot:
                    case Chart2DTypeEnum.Bubble:
                    case Chart2DTypeEnum.Step:
                    {
                        renderer = new SeriesRenderer2D(this, group);
                        break;
                    }
                    case Chart2DTypeEnum.Area:
                    case Chart2DTypeEnum.Histogram:
                    {
                        renderer = new Chart2DPainter(this, group);
                        break;
                    }
                    case Chart2DTypeEnum.Pie:
                    {
                        renderer = new PieChartRenderer(this, group);
                        break;
                    }
                    case Chart2DTypeEnum.Bar:
                    {
                        renderer = new BarRenderer(this, group);
                        break;
                    }
                    case Chart2DTypeEnum.HiLo:
                    case Chart2DTypeEnum.HiLoOpenClose:
                    case Chart2DTypeEnum.Candle:
                    {
                        renderer = new HiLoRenderer(this, group);
                        break;
                    }
                    case Chart2DTypeEnum.Polar:
                    {
                        renderer = new PolarRenderer(this, group);
                        break;
                    }
                    case Chart2DTypeEnum.Radar:
                    {
                        renderer = new RadarRenderer(this, group);
                        break;
                    }
                    case Chart2DTypeEnum.Gantt:
                    {
                        renderer = new GanttChartRenderer(this, group);
                        break;
                    }
                    default:
                    {
                        renderer = null;
                        break;
                    }
                }
            }
        }
        return renderer;
    }


    /// <summary>
    /// Runs PostRender for group 1 first and group 0 last, so group 0's overlays paint on top. Both
    /// indexes are read unconditionally, so at least two groups must exist. Each renderer is built
    /// fresh and disposed right after use.
    /// </summary>
    private void RenderGroupOverlays(
        Graphics g, 
        Rectangle bounds)
    {
        ChartGroup group = Chart.ChartGroups[1];
        using (ChartRendererBase renderer = CreateRenderer(group))
        {
            if (renderer != null)
            {
                renderer.PostRender(g, bounds);
            }
        }
        group = Chart.ChartGroups[0];
        using (ChartRendererBase renderer = CreateRenderer(group))
        {
            if (renderer != null)
            {
                renderer.PostRender(g, bounds);
            }
        }
    }


    /// <summary>
    /// Fills and outlines two faces that meet at (x, y): one runs height along Y and one runs width
    /// along X, each shifted back by the offsets. Points 0 and 4 repeat (x, y) to close the
    /// polygon, and point 3 is shared by both faces, so only points 1 and 2 change for the second
    /// face. Callers pick the corner through the signs of width and height. The brush colour is
    /// restored at the end.
    /// </summary>
    private void DrawShadowSides(
        Graphics g, 
        int x, 
        int y, 
        int offsetX, 
        int offsetY, 
        int width, 
        int height, 
        SolidBrush brush, 
        Pen pen)
    {
        Point[] corners = (Point[])Array.CreateInstance(typeof(Point), 5);
        corners[0].X = x;
        corners[0].Y = y;
        corners[4].X = x;
        corners[4].Y = y;
        // Example: x 100, y 50, height 40 and offsets 10, 10 give a first face of (100,50),
        // (100,10), (90,0), (90,40).
        corners[1].X = x;
        corners[1].Y = y - height;
        corners[2].X = x - offsetX;
        corners[2].Y = y - height - offsetY;
        corners[3].X = x - offsetX;
        corners[3].Y = y - offsetY;
        Color color = brush.Color;
        brush.Color = view3D.GetShadedColor(color, ColorSlot.Vertical2);
        g.FillPolygon(brush, corners);
        g.DrawPolygon(pen, corners);
        corners[1].X = x + width;
        corners[1].Y = y;
        corners[2].X = x + width - offsetX;
        corners[2].Y = y - offsetY;
        brush.Color = view3D.GetShadedColor(color, ColorSlot.Horizontal2);
        g.FillPolygon(brush, corners);
        g.DrawPolygon(pen, corners);
        brush.Color = color;
    }


    /// <summary>
    /// Returns bounds unchanged when HasShadow is false. Otherwise it widens bounds to take in both
    /// axis rectangles and derives a smaller front rectangle from the 3D offsets. It then draws the
    /// two shadow faces and returns the front rectangle for the caller to paint into.
    /// </summary>
    private Rectangle DrawShadowFrame(
        Graphics g, 
        Rectangle bounds)
    {
        if (!HasShadow)
        {
            return bounds;
        }
        int left = bounds.Left;
        int right = bounds.Right;
        int top = bounds.Top;
        int bottom = bounds.Bottom;
        baseChartRect axis;
        // Layout.IsInverted swaps which axis sets the horizontal extent and which sets the
        // vertical one, so the frame spans both axis areas either way.
        if (Layout.IsInverted)
        {
            axis = Layout.AxisY;
            left = Math.Min(left, axis.Bounds.Left);
            right = Math.Max(right, axis.Bounds.Right);
            axis = Layout.AxisX;
            top = Math.Min(top, axis.Bounds.Top);
            bottom = Math.Max(bottom, axis.Bounds.Bottom);
        }
        else
        {
            axis = Layout.AxisX;
            left = Math.Min(left, axis.Bounds.Left);
            right = Math.Max(right, axis.Bounds.Right);
            axis = Layout.AxisY;
            top = Math.Min(top, axis.Bounds.Top);
            bottom = Math.Max(bottom, axis.Bounds.Bottom);
        }
        bounds = new Rectangle(left, top, right - left, bottom - top);
        Rectangle front = Rectangle.Empty;
        int offsetX = (int)view3D.OffsetX;
        int offsetY = (int)view3D.OffsetY;
        // The front face is the widened bounds minus the absolute offsets. A positive X offset
        // pushes it right, and a non-negative Y offset pushes it down.
        front.Size = 
            new Size(bounds.Size.Width - Math.Abs(offsetX), 
                     bounds.Size.Height - Math.Abs(offsetY));
        int frontX;
        if (offsetX > 0)
        {
            frontX = offsetX + bounds.Location.X;
        }
        else
        {
            frontX = bounds.Location.X;
        }
        int frontY;
        if (offsetY < 0)
        {
            frontY = bounds.Location.Y;
        }
        else
        {
            frontY = offsetY + bounds.Location.Y;
        }
        front.Location = new Point(frontX, frontY);
        SolidBrush brush = new SolidBrush(ChartStyle.BackColor);
        Pen pen = new Pen(ChartStyle.ForeColor);
        // At least one X edge and one Y edge of the front always coincide with bounds, so one of
        // these branches always runs. For bounds (0,0,200,100) and offsets (8,-6), the front is
        // (8,0,192,94). Its right and top edges match, so the faces are drawn from (8,94) with
        // positive width and height.
        if (bounds.Left == front.Left && bounds.Top == front.Top)
        {
            DrawShadowSides(g, front.Right, front.Bottom, offsetX, offsetY, -front.Width, front.Height, brush, pen);
        }
        else if (bounds.Right == front.Right && bounds.Top == front.Top)
        {
            DrawShadowSides(g, front.Left, front.Bottom, offsetX, offsetY, front.Width, front.Height, brush, pen);
        }
        else if (bounds.Right == front.Right && bounds.Bottom == front.Bottom)
        {
            DrawShadowSides(g, front.Left, front.Top, offsetX, offsetY, front.Width, -front.Height, brush, pen);
        }
        else if (bounds.Left == front.Left && bounds.Bottom == front.Bottom)
        {
            DrawShadowSides(g, front.Right, front.Top, offsetX, offsetY, -front.Width, -front.Height, brush, pen);
        }
        if (brush != null)
        {
            brush.Dispose();
        }
        if (pen != null)
        {
            pen.Dispose();
        }
        return front;
    }


    /// <summary>
    /// Paints the plot background only when the panel is visible. With a circular X axis, drawing
    /// is clipped to the ellipse of the axis rectangle and the previous clip is restored
    /// afterwards. A border or a shadow routes drawing through DrawShadowFrame and the chart style
    /// instead. base.Draw calls baseChartRect's drawing, not this class's Draw override, so no
    /// groups are rendered here.
    /// </summary>
    public virtual void DrawTextContent(
        Graphics g, 
        Rectangle bounds)
    {
        if (Visible)
        {
            // Starts as the panel's own rectangle. In the border and shadow cases it becomes the
            // front face returned by DrawShadowFrame, and that rectangle is what the plot-area
            // paint event receives.
            Rectangle rect = new Rectangle(
                m_location, m_size);
            SmoothingMode smoothing = g.SmoothingMode;
            if (useSmoothing)
            {
                g.SmoothingMode = SmoothingMode.AntiAlias;
            } 
            if (chartLayout.AxisX.IsCircular)
            {
                Region clip = g.Clip;
                GraphicsPath path = new GraphicsPath();
                path.AddEllipse(chartLayout.AxisX.AxisRectangle);
                g.SetClip(path);
                base.Draw(g, bounds);
                g.SetClip(clip, CombineMode.Replace);
                path.Dispose();
            }
            else if (m_ChartStyle.Border.BorderStyle != 
                C1.Win.C1ChartBase.BorderStyleEnum.None)
            {
                rect.Inflate(1, 1);
                rect = DrawShadowFrame(g, rect);
                m_ChartStyle.Border.Color = ChartStyle.ForeColor;
                m_ChartStyle.Draw(g, rect, m_text, null);
            }
            else if (HasShadow)
            {
                rect = DrawShadowFrame(g, rect);
                m_ChartStyle.Draw(g, rect, m_text, null);
            }
            else
            {
                base.Draw(g, bounds);
            } 
            if (chart.isHandlePaintPlotArea)
            {
                chart.OnPaintPlotArea(chart.ChartArea.PlotArea, 
                     new PaintEventArgs(g, rect));
            }
            // Group overlays, and then the normal curves whose ForegroundDisplay is false, paint
            // over the background and over anything the paint-event handler drew.
            RenderGroupOverlays(g, bounds);
            DrawNormalCurves(g, bounds, false);
            if (g.SmoothingMode != smoothing)
            {
                g.SmoothingMode = smoothing;
            }
        }
    }


    /// <summary>
    /// Draws the normal curve of each histogram group whose curve is visible and whose
    /// ForegroundDisplay equals foreground. DrawTextContent passes false and Draw passes true, so
    /// each curve is drawn by exactly one of them.
    /// </summary>
    private void DrawNormalCurves(
        Graphics g, 
        Rectangle bounds, 
        bool foreground)
    {
        ChartGroups groups = Chart.ChartGroups;
        int index = 0;
        foreach (ChartGroup group in groups.ChartGroupsCollection)
        {
            if (group.IsHistogram)
            {
                NormalCurve curve = group.Histogram.NormalDisplay;
                if (curve != null && curve.Visible)
                {
                    if (curve.ForegroundDisplay.Equals(foreground))
                    {
                        Pen pen = curve.LineStyle.CreatePen();
                        Brush fill = null;
                        if (!curve.FillStyle.Color1.Equals(Color.Empty))
                        {
                            if (!curve.FillStyle.Color1.Equals(
                                    Color.Transparent))
                            {
                                fill = curve.FillStyle.GetFillBrush(bounds);
                            }
                        }
                        int flags = Chart.ChartObject.IsInverted ? 1 : 0;
                        // The bit values passed to DrawDensity are 1 when the chart is inverted and 2
                        // when the group's axis is reversed; the axis is taken by position from
                        // index 1 upward.
                        if (group.IsHistogram && Chart.ChartObject.Axes[1 + index].Reversed)
                        {
                            flags = flags + 2;
                        }
                        HistogramBins.DrawDensity(pen, fill, g, bounds, curve.UseAntiAlias, flags);
                    }
                }
            }
            // index advances for every group, histogram or not, so it stays equal to the group's
            // position for the axis lookup.
            index++;
        }
    }


    /// <summary>
    /// Renders the groups, then the foreground normal curves. By default groups run from the last
    /// index down to 0, so group 0 paints last and on top; ReversedDraw runs from 0 upward instead.
    /// remaining makes each group visited exactly once in either direction.
    /// </summary>
    public override void Draw(
        Graphics g, 
        Rectangle bounds)
    {
        if (Visible)
        {
            ChartGroups groups = Chart.ChartGroups;
            drawnGroupCount = 0;
            Chart2DTypeEnum firstType = groups[0].ChartType;
            ArrayList labelItems = Chart.ChartLabels.extraItems;
            ArrayList labelRects = Chart.ChartLabels.extraRects;
            SmoothingMode smoothing = g.SmoothingMode;
            if (useSmoothing)
            {
                g.SmoothingMode = SmoothingMode.AntiAlias;
            } 
            int start = groups.Count - 1;
            int step = -1;
            int remaining = groups.Count;
            if (groups.ReversedDraw)
            {
                start = 0;
                step = 1;
            }
            int index = start;
            while (remaining > 0)
            {
                remaining--;
                using (ChartRendererBase renderer = CreateRenderer(groups[index]))
                {
                    // Group 0 always passes, so every other group is judged against group 0's
                    // type. For example, a Radar group beside a Bar group 0 is skipped.
                    bool compatible = index == 0 || AreTypesCompatible(firstType, groups[index].ChartType);                        
                    if (renderer != null & compatible)
                    {
                        renderer.Render(g, bounds);
                    }
                    // Counted even when the group was skipped or had no renderer.
                    if (groups[index].Is3DView)
                    {
                        drawnGroupCount++;
                    }
                    // Data labels are laid out for every series of every visited group, whether
                    // rendered or not. They go into the chart labels' shared extraItems and
                    // extraRects lists.
                    ChartDataSeriesCollection seriesList = 
                        groups[index].ChartData.SeriesList;
                    Rectangle chartBounds = Chart.ChartObject.Bounds;
                    for (int seriesIndex = 0; seriesIndex < seriesList.Count; seriesIndex++)
                    {
                        seriesList[seriesIndex].LayoutDataLabels(g, chartBounds, index, seriesIndex, labelItems, labelRects);
                    }
                }
                index += step;
            }
            // Foreground normal curves draw once, over the data of all groups.
            DrawNormalCurves(g, bounds, true);
            if (g.SmoothingMode != smoothing)
            {
                g.SmoothingMode = smoothing;
            }
        }
    }


    /// <summary>
    /// Types plotted on X and Y axes; Pie, Polar, Radar and Gantt are not listed.
    /// </summary>
    internal bool IsCartesianType(
        Chart2DTypeEnum type)
    {
        return type == Chart2DTypeEnum.XYPlot || 
               type == Chart2DTypeEnum.Bar || 
               type == Chart2DTypeEnum.Bubble || 
               type == Chart2DTypeEnum.Candle || 
               type == Chart2DTypeEnum.HiLo || 
               type == Chart2DTypeEnum.HiLoOpenClose || 
               type == Chart2DTypeEnum.Area || 
               type == Chart2DTypeEnum.Step || 
               type == Chart2DTypeEnum.Histogram;
    }


    internal bool IsPolarType(
        Chart2DTypeEnum type)
    {
        return type == Chart2DTypeEnum.Polar || 
               type == Chart2DTypeEnum.Radar;
    }


    /// <summary>
    /// Two Cartesian types, two polar types, or any pair that includes Pie are compatible. Gantt is
    /// in neither list, so it is compatible only with Pie.
    /// </summary>
    internal bool AreTypesCompatible(
        Chart2DTypeEnum first, 
        Chart2DTypeEnum second)
    {
        if (IsCartesianType(first) && IsCartesianType(second))
        {
            return true;
        }
        if (first == Chart2DTypeEnum.Pie || second == Chart2DTypeEnum.Pie)
        {
            return true;
        }
        if (IsPolarType(first) && IsPolarType(second))
        {
            return true;
        }
        return false;
    }


    /// <summary>
    /// Reads groups 0 and 1, so at least two groups must exist.
    /// </summary>
    internal bool AreFirstTwoGroupsCompatible()
    {
        ChartGroups groups = Chart.ChartGroups;
        return AreTypesCompatible(groups[0].ChartType, groups[1].ChartType);
    }


    /// <summary>
    /// Requires both 3D depth in the view and 3D use by the chart groups.
    /// </summary>
    internal bool HasShadow
    {
        get
        {
            return view3D.Has3DDepth && chart.ChartGroups.Uses3D;
        }
    }


    /// <summary>
    /// With three groups that all use a 3D view, group 2 gets 0, group 1 gets 1 and group 0 gets 2.
    /// A group that is not 3D itself still gets the count of 3D groups walked before it.
    /// ReversedDraw is not consulted.
    /// </summary>
    internal int GetDrawOrderIndex(
        ChartGroup group)
    {
        ChartGroups groups = Chart.ChartGroups;
        int count = 0;
        // Counts only 3D-view groups, walking in the default draw order; a group not found
        // yields 0.
        for (int i = groups.Count - 1; i >= 0; i--)
        {
            if (groups[i].Equals(group))
            {
                return count;
            }
            if (groups[i].Is3DView)
            {
                count++;
            }
        }
        return 0;
    }
}
