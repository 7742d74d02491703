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
/// The plot area: it lays itself out inside the chart, draws every chart group, the 3D shadow and
/// normal curves, and hit-tests a round plot by its circle.
/// </summary>
[TypeConverter(typeof(c1ChartTypeConverter))]
internal class ChartPanel : baseChartRect
{
    protected C1Chart chart;
    protected ChartAreaCore chartLayout = null;
    internal View3D view3D;
    internal bool useSmoothing = false;
    private AlarmZonesCollection alarmZones = null;
    internal int drawnGroupCount;

    public ChartPanel(baseChartStyle a, ChartAreaCore b, C1Chart c) : 
        base(a, b)
    {
        m_visible = true;
        chart = c;
        chartLayout = b;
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
            // A value of -1 in a default means unset; any other value fixes that side.
            return m_locationDefault.X != -1 || 
                   m_locationDefault.Y != -1 || 
                   m_sizeDefault.Width != -1 || 
                   m_sizeDefault.Height != -1;
        }
    }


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

    public override void AutoPosition(
        Graphics a, 
        Rectangle b)
    {
        int i = b.Width;
        int j = b.Height;
        int k = b.Left;
        int l = b.Top;
        // An explicit origin inside the offered rectangle shrinks the size by the shift, so the
        // right and bottom edges stay put.
        if (m_locationDefault.X >= k)
        {
            i -= (m_locationDefault.X - k);
            k = m_locationDefault.X;
        }
        if (m_locationDefault.Y >= l)
        {
            j -= (m_locationDefault.Y - l);
            l = m_locationDefault.Y;
        }
        if (m_sizeDefault.Width != -1)
        {
            i = m_sizeDefault.Width;
        }
        if (m_sizeDefault.Height != -1)
        {
            j = m_sizeDefault.Height;
        }
        m_location.X = k;
        m_location.Y = l;
        m_size.Width = i;
        m_size.Height = j;
    }


    internal override int HitTest(
        int a, 
        int b)
    {
        int i = 0;
        if (Visible)
        {
            if (chartLayout.AxisX.IsCircular)
            {
                ChartAxis f = chartLayout.AxisX;
                Rectangle g = f.AxisRectangle;
                if (g.Contains(a, b))
                {
                    Point dp = f.CenterPoint;
                    double dx = dp.X - a;
                    double dy = dp.Y - b;
                    double d2 = dx * dx + dy * dy;
                    // The hit radius is compared squared; (Width+1)^2 over 4 is the squared
                    // half-width, so a 101-pixel-wide axis accepts points closer than 51 pixels to
                    // the center.
                    dy = ToPixelPair((g.Width + 1) * (g.Width + 1), 4);
                    if (d2 < dy)
                    {
                        i = HitValue;
                    }
                }
            }
            else
            {
                i = base.HitTest(a, b);
            }
        }
        return i;
    }


    internal void SetVisible(
        bool a)
    {
        m_visible = a;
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


    private ChartRendererBase CreateRenderer(
        ChartGroup a)
    {
        ChartRendererBase c = null;
        if (a != null && a.Visible)
        {
            if (a.ChartData.SeriesList.Count > 0 || 
                a.ChartData.FunctionsList.Count > 0)
            {
                switch (a.ChartType)
                {
                    case Chart2DTypeEnum.XYPlot:
                    case Chart2DTypeEnum.Bubble:
                    case Chart2DTypeEnum.Step:
                    {
                        c = new SeriesRenderer2D(this, a);
                        break;
                    }
                    case Chart2DTypeEnum.Area:
                    case Chart2DTypeEnum.Histogram:
                    {
                        c = new Chart2DPainter(this, a);
                        break;
                    }
                    case Chart2DTypeEnum.Pie:
                    {
                        c = new PieChartRenderer(this, a);
                        break;
                    }
                    case Chart2DTypeEnum.Bar:
                    {
                        c = new BarRenderer(this, a);
                        break;
                    }
                    case Chart2DTypeEnum.HiLo:
                    case Chart2DTypeEnum.HiLoOpenClose:
                    case Chart2DTypeEnum.Candle:
                    {
                        c = new HiLoRenderer(this, a);
                        break;
                    }
                    case Chart2DTypeEnum.Polar:
                    {
                        c = new PolarRenderer(this, a);
                        break;
                    }
                    case Chart2DTypeEnum.Radar:
                    {
                        c = new RadarRenderer(this, a);
                        break;
                    }
                    case Chart2DTypeEnum.Gantt:
                    {
                        c = new GanttChartRenderer(this, a);
                        break;
                    }
                    default:
                    {
                        c = null;
                        break;
                    }
                }
            }
        }
        return c;
    }


    private void RenderGroupOverlays(
        Graphics a, 
        Rectangle b)
    {
        // The second group is drawn before the first, so the first group's overlay ends on top.
        ChartGroup f = Chart.ChartGroups[1];
        using (ChartRendererBase c = CreateRenderer(f))
        {
            if (c != null)
            {
                c.PostRender(a, b);
            }
        }
        f = Chart.ChartGroups[0];
        using (ChartRendererBase e = CreateRenderer(f))
        {
            if (e != null)
            {
                e.PostRender(a, b);
            }
        }
    }


    private void DrawShadowSides(
        Graphics a, 
        int b, 
        int c, 
        int d, 
        int e, 
        int f, 
        int g, 
        SolidBrush h, 
        Pen i)
    {
        // The point at index 4 repeats index 0 to close the polygon. The first pass fills the side
        // face and the second reuses the same corners for the top face, each with its own shading.
        Point[] k = (Point[])Array.CreateInstance(typeof(Point), 5);
        k[0].X = b;
        k[0].Y = c;
        k[4].X = b;
        k[4].Y = c;
        k[1].X = b;
        k[1].Y = c - g;
        k[2].X = b - d;
        k[2].Y = c - g - e;
        k[3].X = b - d;
        k[3].Y = c - e;
        Color l = h.Color;
        h.Color = view3D.GetShadedColor(l, ColorSlot.Vertical2);
        a.FillPolygon(h, k);
        a.DrawPolygon(i, k);
        k[1].X = b + f;
        k[1].Y = c;
        k[2].X = b + f - d;
        k[2].Y = c - e;
        h.Color = view3D.GetShadedColor(l, ColorSlot.Horizontal2);
        a.FillPolygon(h, k);
        a.DrawPolygon(i, k);
        // The caller's brush color is restored so the shared brush can be used again.
        h.Color = l;
    }


    private Rectangle DrawShadowFrame(
        Graphics a, 
        Rectangle b)
    {
        if (!HasShadow)
        {
            return b;
        }
        int i = b.Left;
        int l = b.Right;
        int j = b.Top;
        int k = b.Bottom;
        baseChartRect f;
        // Layout.o swaps which axis sets the horizontal extent and which sets the vertical one, so
        // the frame spans both axis areas either way.
        if (Layout.IsInverted)
        {
            f = (baseChartRect) Layout.AxisY;
            i = Math.Min(i, f.Bounds.Left);
            l = Math.Max(l, f.Bounds.Right);
            f = (baseChartRect) Layout.AxisX;
            j = Math.Min(j, f.Bounds.Top);
            k = Math.Max(k, f.Bounds.Bottom);
        }
        else
        {
            f = (baseChartRect) Layout.AxisX;
            i = Math.Min(i, f.Bounds.Left);
            l = Math.Max(l, f.Bounds.Right);
            f = (baseChartRect) Layout.AxisY;
            j = Math.Min(j, f.Bounds.Top);
            k = Math.Max(k, f.Bounds.Bottom);
        }
        b = new Rectangle(i, j, l - i, k - j);
        Rectangle g = Rectangle.Empty;
        // The front face shrinks by the depth offset and moves away from the side the depth
        // extends toward; the corner that still matches the outer box decides which sides the
        // shadow draws.
        int o = (int)view3D.OffsetX;
        int n = (int)view3D.OffsetY;
        g.Size = 
            new Size(b.Size.Width - Math.Abs(o), 
                     b.Size.Height - Math.Abs(n));
        int x;
        if (o > 0)
        {
            x = o + b.Location.X;
        }
        else
        {
            x = b.Location.X;
        }
        int q;
        if (n < 0)
        {
            q = b.Location.Y;
        }
        else
        {
            q = n + b.Location.Y;
        }
        g.Location = new Point(x, q);
        SolidBrush p = new SolidBrush(ChartStyle.BackColor);
        Pen m = new Pen(ChartStyle.ForeColor);
        if (b.Left == g.Left && b.Top == g.Top)
        {
            DrawShadowSides(a, g.Right, g.Bottom, o, n, -g.Width, g.Height, p, m);
        }
        else if (b.Right == g.Right && b.Top == g.Top)
        {
            DrawShadowSides(a, g.Left, g.Bottom, o, n, g.Width, g.Height, p, m);
        }
        else if (b.Right == g.Right && b.Bottom == g.Bottom)
        {
            DrawShadowSides(a, g.Left, g.Top, o, n, g.Width, -g.Height, p, m);
        }
        else if (b.Left == g.Left && b.Bottom == g.Bottom)
        {
            DrawShadowSides(a, g.Right, g.Top, o, n, -g.Width, -g.Height, p, m);
        }
        if (p != null)
        {
            p.Dispose();
        }
        if (m != null)
        {
            m.Dispose();
        }
        return g;
    }


    public virtual void DrawTextContent(
        Graphics a, 
        Rectangle b)
    {
        if (Visible)
        {
            Rectangle c = new Rectangle(
                m_location, m_size);
            SmoothingMode d = a.SmoothingMode;
            if (useSmoothing)
            {
                a.SmoothingMode = SmoothingMode.AntiAlias;
            } 
            if (chartLayout.AxisX.IsCircular)
            {
                // The clip is saved and restored so the ellipse limits only the background of a
                // round plot.
                Region e = a.Clip;
                GraphicsPath f = new GraphicsPath();
                f.AddEllipse(chartLayout.AxisX.AxisRectangle);
                a.SetClip(f);
                base.Draw(a, b);
                a.SetClip(e, CombineMode.Replace);
                f.Dispose();
            }
            else if (m_ChartStyle.Border.BorderStyle != 
                C1.Win.C1ChartBase.BorderStyleEnum.None)
            {
                // Grown by one pixel so the border lies just outside the plot rectangle.
                c.Inflate(1, 1);
                c = DrawShadowFrame(a, c);
                m_ChartStyle.Border.Color = ChartStyle.ForeColor;
                m_ChartStyle.Draw(a, c, m_text, null);
            }
            else if (HasShadow)
            {
                c = DrawShadowFrame(a, c);
                m_ChartStyle.Draw(a, c, m_text, null);
            }
            else
            {
                base.Draw(a, b);
            } 
            if (chart.isHandlePaintPlotArea)
            {
                chart.OnPaintPlotArea(chart.ChartArea.PlotArea, 
                     new PaintEventArgs(a, c));
            }
            // Overlays and foreground normal curves come after the background so they are drawn
            // over it.
            RenderGroupOverlays(a, b);
            DrawNormalCurves(a, b, false);
            if (a.SmoothingMode != d)
            {
                a.SmoothingMode = d;
            }
        }
    }


    private void DrawNormalCurves(
        Graphics a, 
        Rectangle b, 
        bool c)
    {
        ChartGroups e = Chart.ChartGroups;
        int i = 0;
        foreach (ChartGroup g in e.ChartGroupsCollection)
        {
            if (g.IsHistogram)
            {
                NormalCurve f = g.Histogram.NormalDisplay;
                if (f != null && f.Visible)
                {
                    if (f.ForegroundDisplay.Equals(c))
                    {
                        Pen l = f.LineStyle.CreatePen();
                        Brush m = null;
                        if (!f.FillStyle.Color1.Equals(Color.Empty))
                        {
                            if (!f.FillStyle.Color1.Equals(
                                    Color.Transparent))
                            {
                                m = f.FillStyle.GetFillBrush(b);
                            }
                        }
                        int h = Chart.ChartObject.IsInverted ? 1 : 0;
                        // The bit values passed to DrawDensity are 1 when Layout.o is set and 2
                        // when the group's axis is reversed; the axis is taken by position from
                        // index 1 upward.
                        if (g.IsHistogram && Chart.ChartObject.Axes[1 + i].Reversed)
                        {
                            h = h + 2;
                        }
                        HistogramBins.DrawDensity(l, m, a, b, f.UseAntiAlias, h);
                    }
                }
            }
            i++;
        }
    }


    public override void Draw(
        Graphics a, 
        Rectangle b)
    {
        if (Visible)
        {
            ChartGroups c = Chart.ChartGroups;
            drawnGroupCount = 0;
            Chart2DTypeEnum d = c[0].ChartType;
            ArrayList e = Chart.ChartLabels.extraItems;
            ArrayList f = Chart.ChartLabels.extraRects;
            SmoothingMode s = a.SmoothingMode;
            if (useSmoothing)
            {
                a.SmoothingMode = SmoothingMode.AntiAlias;
            } 
            int g = c.Count - 1;
            int h = -1;
            int i = c.Count;
            // Groups draw from last to first by default, so group 0 ends on top; ReversedDraw
            // turns this order around.
            if (c.ReversedDraw)
            {
                g = 0;
                h = 1;
            }
            int j = g;
            while (i > 0)
            {
                i--;
                using (ChartRendererBase k = CreateRenderer(c[j]))
                {
                    // A group whose type clashes with the first group is skipped, but its normal
                    // curves and series extras still draw.
                    bool l = j == 0 || AreTypesCompatible(d, c[j].ChartType);                        
                    if (k != null & l)
                    {
                        k.Render(a, b);
                    }
                    // Background normal curves draw once for each group pass, not once for all
                    // groups.
                    DrawNormalCurves(a, b, true);
                    if (c[j].Is3DView)
                    {
                        drawnGroupCount++;
                    }
                    ChartDataSeriesCollection m = 
                        c[j].ChartData.SeriesList;
                    Rectangle n = Chart.ChartObject.Bounds;
                    for (int o = 0; o < m.Count; o++)
                    {
                        m[o].LayoutDataLabels(a, n, j, o, e, f);
                    }
                }
                j += h;
            }
            if (a.SmoothingMode != s)
            {
                a.SmoothingMode = s;
            }
        }
    }


    internal bool IsCartesianType(
        Chart2DTypeEnum a)
    {
        return a == Chart2DTypeEnum.XYPlot || 
               a == Chart2DTypeEnum.Bar || 
               a == Chart2DTypeEnum.Bubble || 
               a == Chart2DTypeEnum.Candle || 
               a == Chart2DTypeEnum.HiLo || 
               a == Chart2DTypeEnum.HiLoOpenClose || 
               a == Chart2DTypeEnum.Area || 
               a == Chart2DTypeEnum.Step || 
               a == Chart2DTypeEnum.Histogram;
    }


    internal bool IsPolarType(
        Chart2DTypeEnum a)
    {
        return a == Chart2DTypeEnum.Polar || 
               a == Chart2DTypeEnum.Radar;
    }


    internal bool AreTypesCompatible(
        Chart2DTypeEnum a, 
        Chart2DTypeEnum b)
    {
        if (IsCartesianType(a) && IsCartesianType(b))
        {
            return true;
        }
        // A pie counts as compatible with any type, including polar types.
        if (a == Chart2DTypeEnum.Pie || b == Chart2DTypeEnum.Pie)
        {
            return true;
        }
        if (IsPolarType(a) && IsPolarType(b))
        {
            return true;
        }
        return false;
    }


    internal bool AreFirstTwoGroupsCompatible()
    {
        ChartGroups a = Chart.ChartGroups;
        return AreTypesCompatible(a[0].ChartType, a[1].ChartType);
    }


    internal bool HasShadow
    {
        get
        {
            return view3D.Has3DDepth && chart.ChartGroups.Uses3D;
        }
    }


    internal int GetDrawOrderIndex(
        ChartGroup a)
    {
        ChartGroups b = Chart.ChartGroups;
        int c = 0;
        // Counts only groups with aa set, walking in the default draw order; a group not found
        // yields 0.
        for (int i = b.Count - 1; i >= 0; i--)
        {
            if (b[i].Equals(a))
            {
                return c;
            }
            if (b[i].Is3DView)
            {
                c++;
            }
        }
        return 0;
    }
}
