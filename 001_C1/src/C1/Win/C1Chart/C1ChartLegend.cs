/*
 * Builds the chart legend's entry list and draws a small image for each entry that mimics how its
 * chart group draws. LegendEntryList walks every chart group and lists its data series, trend
 * lines, point styles and functions in a fixed order; SetSeriesRect later stores each entry's
 * drawn bounds so mouse positions can be mapped back to a group and an index. When the base legend
 * asks for an image or a label, the entry is found again by its label text, which may carry a NUL
 * and the element's hash code. DrawDataSeries and DrawLegendEntry events let the host replace
 * pens, brushes and label colors. The Reversed flag decides group order when a new entry list is
 * built.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;
using C1.Util.Styles;
using System.ComponentModel;


#region ** chart legend
/// <summary>
/// Provides a customizable LegendPosition key and layout area for the <see cref="C1.Win.C1Chart.C1Chart"/> control.
/// </summary>
[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
internal class SeriesLegend : baseChartLegend
{
	#region ** constructor
	/// <summary>
	/// SeriesLegend constructor.
	/// </summary>
	public SeriesLegend(baseChartStyle style, C1.Win.C1Chart.C1Chart c1chart)
	: base(style, c1chart)
	{}
	#endregion end of ** constructor

	#region ** series info
	/// <summary>
	/// Falls back to building a new LegendEntryList from the owner's chart groups whenever the base
	/// returns null. It passes m_reverse, so the group order follows Reversed.
	/// </summary>
	protected override IChartSeriesInfo GetSeriesInfo()
	{
		IChartSeriesInfo si = base.GetSeriesInfo();
		if (si == null)
		{
            si = new LegendEntryList(((C1.Win.C1Chart.C1Chart)m_owner).ChartGroups.ChartGroupsCollection, m_reverse);
        }
        return si;
	}

    /// <summary>
    /// The cast assumes the series info is a LegendEntryList; any other implementation returned by
    /// the base throws InvalidCastException here.
    /// </summary>
    LegendEntryList GetLegendSeriesInfo()
    {
        return (LegendEntryList)GetSeriesInfo();
    }

    /// <summary>
    /// Returns a legend element for the specified label.
    /// </summary>
    /// <param name="label">Label of the element to find.</param>
    /// <returns>The element with the specified label.</returns>
    ChartElement SeriesByLabel(string label)
    {
        LegendEntryList li = GetLegendSeriesInfo();
        // Labels can arrive in the form built by GetLabelsUnique. For example, "Sales\0" followed
        // by a hash string splits into the text "Sales" and that hash. A plain label gives a
        // one-element array.
        string[] split = label.Split('\0');
        foreach (LegendEntryList.LegendEntry si in li)
        {
            if (si.Item.Label == split[0])
            {
                // With no hash part, the first entry in list order whose label matches is
                // returned, so duplicate labels all resolve to the earliest entry. With a hash
                // part, the element's hash code must match as well.
                if (split.Length != 1)
                {
                    if (split.Length <= 1)
                        continue;
                    if (split[1] != si.Item.GetHashCode().ToString())
                        continue;
                }
                return si.Item;
            }
        }
        // Null when nothing matches. DrawLegendImage hands null on to DrawNonDataLegendImage,
        // where none of the type checks succeed, so nothing is drawn.
        return null;
    }

    /// <summary>
    /// Returns a legend element for the specified label w/ group and series indexes.
    /// </summary>
    /// <param name="label">Label of the element to find.</param>
    /// <param name="group">Group index of the element.</param>
    /// <param name="series">Series index of the element.</param>
    /// <returns>The element with the specified label, group and series indexes.</returns>
    ChartElement SeriesByLabel(string label, ref int group, ref int series)
    {
        LegendEntryList li = GetLegendSeriesInfo();
        string[] split = label.Split('\0');
        foreach (LegendEntryList.LegendEntry si in li)
        {
            if (si.Item.Label == split[0])
            {
                if (split.Length != 1)
                {
                    if (split.Length <= 1)
                        continue;
                    if (split[1] != si.Item.GetHashCode().ToString())
                        continue;
                }
                // These indexes come straight from the entry. For trend line, point style and
                // function entries, the "series" value is the element's index within its own
                // collection, not a data series index.
                group = si.groupIndex;
                series = si.seriesIndex;
                return si.Item;
            }
        }
        return null;
    }

    /// <summary>
    /// Determines whether a point is in legend series label bounds.
    /// </summary>
    /// <param name="x">X-coordinate of checked point.</param>
    /// <param name="y">Y-coordinate of checked point.</param>
    /// <param name="group">Group index of series.</param>
    /// <param name="series">Series index of series.</param>
    /// <returns>True if a point is in series label bounds, false otherwise.</returns>
    public bool TryGetDataSeriesAt(int x, int y, ref int group, ref int series)
    {
        bool found = false;
        // Both outputs are reset to -1 first, so on a miss callers get -1 along with false.
        group = series = -1;
        // Returns the first entry, in list order, whose bounds contain the point and whose item is
        // a data series. Bounds start as Rectangle.Empty, which contains no point, so nothing is
        // hit until SetSeriesRect has assigned bounds.
        foreach (LegendEntryList.LegendEntry si in GetLegendSeriesInfo())
            if (si.Bounds.Contains(x, y) && si.Item is ChartDataSeries)
            {
                group = si.groupIndex;
                series = si.seriesIndex;
                found = true;
                break;
            }
        return found;
    }

    /// <summary>
    /// Determines whether a point is in legend trend label bounds.
    /// </summary>
    /// <param name="x">X-coordinate of checked point.</param>
    /// <param name="y">Y-coordinate of checked point.</param>
    /// <param name="group">Group index of trend.</param>
    /// <param name="series">Series index of trend.</param>
    /// <returns>True if a point is in trend label bounds, false otherwise.</returns>
    public bool TryGetTrendLineAt(int x, int y, ref int group, ref int series)
    {
        bool found = false;
        group = series = -1;
        foreach (LegendEntryList.LegendEntry si in GetLegendSeriesInfo())
           if (si.Bounds.Contains(x, y) && si.Item is TrendLine)
            {
                TrendLine tl = si.Item as TrendLine;
                group = si.groupIndex;
                // Here the index is looked up again in the trend line's owner collection rather
                // than taken from the stored seriesIndex.
                series = tl.OwnerCollection.IndexOf(tl);
                found = true;
                break;
            }
        return found;
    }

    /// <summary>
    /// Determines whether a point is in legend function label bounds.
    /// </summary>
    /// <param name="x">X-coordinate of checked point.</param>
    /// <param name="y">Y-coordinate of checked point.</param>
    /// <param name="group">Group index of function.</param>
    /// <param name="series">Index of function.</param>
    /// <returns>True if a point is in function label bounds, false otherwise.</returns>
    public bool TryGetFunctionAt(int x, int y, ref int group, ref int series)
    {
        bool found = false;
        group = series = -1;
        foreach (LegendEntryList.LegendEntry si in GetLegendSeriesInfo())
            if (si.Bounds.Contains(x, y) && si.Item is FunctionBase)
            {
                FunctionBase fb = si.Item as FunctionBase;
                group = si.groupIndex;
                // The function's index is looked up in its Functions collection, not taken from
                // the entry's seriesIndex.
                series = fb.Functions.IndexOf(fb);
                found = true;
                break;
            }
        return found;
    }

    /// <summary>
    /// Returns bounds of a series.
    /// </summary>
    /// <param name="group">Group index of series.</param>
    /// <param name="series">Series index of series.</param>
    /// <returns>Bounds of the series legend entry, or an empty rectangle.</returns>
    public Rectangle GetSeriesRect(int group, int series)
    {
        // Matching uses only the two indexes. Trend line, point style and function entries store
        // their own collection index there, so the first entry in list order with those numbers is
        // returned, whatever its kind. With no match the result stays Rectangle.Empty.
        Rectangle result = Rectangle.Empty;
        foreach (LegendEntryList.LegendEntry si in GetLegendSeriesInfo())
            if (group == si.groupIndex && series == si.seriesIndex)
            {
                result = si.Bounds;
                break;
            }
        return result;
    }
    #endregion

    #region ** drawing functions
    /// <summary>
    /// Resolves the label to a legend element and draws an image for it. Data series get an image
    /// chosen by their group's chart type; every other element goes to DrawNonDataLegendImage.
    /// </summary>
    public override void DrawLegendImage(System.Drawing.Graphics g, Rectangle bounds, string label, int nSeriesIndex)
    {
        int group = 0, series = 0;
        ChartElement s = SeriesByLabel(label, ref group, ref series);
        ChartDataSeries sr = s as ChartDataSeries;
        if (sr == null)
        {
            DrawNonDataLegendImage(g, bounds, s);
            return;
        }
        // Records the legend image bounds on the series itself.
        sr.BoundsValue = bounds;
        SmartPainterCore painter = sr.OwnerGroup.Chart.SmartPainter;
        bool scrambledColors = false;
        string groupID = null;
        // SmartPainter drawing is used when an enabled preset named after the group exists; for
        // group 2 the id is "Group2". Without such a preset it is used only when PathOutliner is
        // set. With no painter, plain GDI+ drawing is used.
        if (painter != null)
        {
            string id = "Group" + group.ToString();
            ChartItem item = painter.GetPreset(id);
            if (item != null && item.Enabled)
                groupID = id;
            scrambledColors = (groupID != null) ? true : painter.PathOutliner;
        }

        Chart2DTypeEnum chartType = sr.OwnerGroup.ChartType;
        // Captured before the chart type is remapped. Later it makes area-style images of line
        // series fill with the line color rather than the fill style.
        bool isLineType = (chartType == Chart2DTypeEnum.XYPlot || chartType == Chart2DTypeEnum.Step);
            
        // Remaps the type to the image style: a filled radar and a histogram draw as areas. A 3D
        // XYPlot or Step chart with an automatic Y minimum also draws as an area and stops being
        // treated as a line type.
        switch (chartType)
        {
            case Chart2DTypeEnum.Radar:
            {
                if (sr.OwnerGroup.Radar.Filled)
                    chartType = Chart2DTypeEnum.Area;
                break;
            }
            case Chart2DTypeEnum.XYPlot:
            case Chart2DTypeEnum.Step:
            {
                if (sr.OwnerGroup.Is3DView && sr.OwnerGroup.Chart.ChartArea.AxisY.AutoMin)
                {
                    chartType = Chart2DTypeEnum.Area;
                    isLineType = false;
                }
                break;
            }
            case Chart2DTypeEnum.Histogram:
            {
                chartType = Chart2DTypeEnum.Area;
                break;
            }
        }

        // Declared outside the switch so that a brush supplied by an event handler can be disposed
        // once, after the switch ends.
        DrawDataSeriesEventArgs e = null;
        switch (chartType)
        {
            case Chart2DTypeEnum.XYPlot:
            case Chart2DTypeEnum.Polar:
            case Chart2DTypeEnum.Radar:
            case Chart2DTypeEnum.Bubble:
            case Chart2DTypeEnum.Step:
            {
                // Raises DrawDataSeries with the image bounds so a handler can supply its own Pen
                // or Brush before anything is drawn.
                e = new DrawDataSeriesEventArgs(group, series, new RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height), true);
                sr.OwnerGroup.Chart.OnDrawDataSeries(sr, e);

                const int lineOffset = 3;
                Pen pen = null;
                PointStyle p = sr.OwnerGroup.ChartData.PointStylesList.FindSelectedPointStyle(series);

                // The pen is chosen in priority order: the event's pen, then a pen built from the
                // event's brush at the series' line thickness, then the selected point style's
                // line style, then the series line style.
                if (e.Pen != null)
                    pen = e.Pen;
				else if (e.Brush != null)
					pen = new Pen(e.Brush, sr.LineStyle.Thickness);
                else if (pen == null)
                {
                    if (p != null)
                        pen = p.LineStyle.CreatePen();
                    else
                        pen = sr.LineStyle.CreatePen();

                    // A thin created pen is widened to 3 only when every listed data series has
                    // the same thickness (min equals max). Thicknesses of 1 for all series become
                    // 3, while a mix of 1 and 2 stays as-is so the difference remains visible.
                    if (pen != null && pen.Width < 3 && e.Pen == null)
                    {
                        LegendEntryList li = GetLegendSeriesInfo();
                        if (li.minThickness == li.maxThickness)
                            pen.Width = 3;
                    }
                }

                if (pen != null)
                {
                    Point p1 = new Point(), p2 = new Point();
                    // The line runs horizontally when VerticalText differs from rotateMatches;
                    // with Rotate0 and VerticalText false, it is horizontal. The width is capped
                    // to the cross size minus 2, so a 10-pixel-high image allows at most 8.
                    bool rotateMatches = (ChartStyle.Rotation == C1.Util.Styles.RotationEnum.Rotate0 || ChartStyle.Rotation == C1.Util.Styles.RotationEnum.Rotate180);
                    if (ChartStyle.VerticalText != rotateMatches)
                    {
                        p1 = new Point(bounds.X + lineOffset, bounds.Y + bounds.Height / 2);
                        p2 = new Point(bounds.X + bounds.Width - lineOffset, bounds.Y + bounds.Height / 2);
                        if (pen.Width > bounds.Height - 2)
                            pen.Width = bounds.Height - 2;
                    }
                    else
                    {
                        p1 = new Point(bounds.X + bounds.Width / 2, bounds.Y + lineOffset);
                        p2 = new Point(bounds.X + bounds.Width / 2, bounds.Y + bounds.Height - lineOffset);
                        if (pen.Width > bounds.Width - 2)
                            pen.Width = bounds.Width - 2;
                    }
                    if (scrambledColors)
                    {
                        // The painter path draws a band instead of a line. It is at least 3 pixels
                        // thick, centred vertically, and inset by lineOffset on both sides.
                        float w = pen.Width; if (w < 3) w = 3;
                        RectangleF r = new RectangleF(bounds.X + lineOffset, bounds.Y + 0.5f * bounds.Height - w * 0.5f, bounds.Width - 2 * lineOffset, w);
                        if (groupID != null)
                            painter.DrawWithPreset(g, pen.Color, r, groupID);
                        else
                            painter.DrawRectangleCore(g, pen.Color, r, 0.0F, 0.1F, false);
                    }
                    else
                        g.DrawLine(pen, p1, p2);
                }

                // Symbol size is 60% of the legend font height, converted by ToPixelDouble; a
                // 15-pixel font gives about 9.
                int symbolSize = ToPixelDouble(ChartStyle.Font.GetHeight() * 0.6);
                ChartSymbolStyle ss = (p != null) ? p.SymbolStyle : sr.SymbolStyle;
                PointMarker marker = new PointMarker((SymbolShape)ss.Shape, ss.Color, symbolSize);
                // The outline width is scaled by the same factor as the symbol, symbolSize /
                // ss.Size. An outline of 2 on a size-6 symbol drawn at 9 becomes 3. A non-positive
                // Size falls back to width 1.
                if (!ss.OutlineColor.IsEmpty)
                {
                    marker.OutlineColor = ss.OutlineColor;
                    if (ss.Size > 0)
                        marker.OutlineWidth = ss.OutlineWidth * symbolSize / ss.Size;
                    else
                        marker.OutlineWidth = 1;
                }
                if (scrambledColors)
                {
                    SymbolPainter sct = new SymbolPainter(ss.Color, new PointF(bounds.X + 0.5F * bounds.Width, bounds.Y + 0.5F * bounds.Height), ss.Shape, symbolSize);
                    if (sct.gpath != null)
                    {
                        if (groupID != null)
                            painter.DrawPathWithPreset(g, sct.brushcolor, sct.gpath, groupID);
                        else
                            painter.FillPathWithEdge(g, sct.brushcolor, sct.gpath, 0.1F, false);
                    }
                }
                else
                    marker.DrawMarker(g, new PointF(bounds.X + bounds.Width / 2, bounds.Y + bounds.Height / 2));
                marker.ReleaseResources();
                // Disposes pens created here, including one built from an event brush. An event
                // pen is disposed only when the handler set DisposePen.
                if (pen != null)
                {
                    if (e.Pen == null || (e.Pen != null && e.DisposePen))
                        pen.Dispose();
                }
                break;
            }
            case Chart2DTypeEnum.Pie:
            case Chart2DTypeEnum.Bar:
            case Chart2DTypeEnum.Area:
            case Chart2DTypeEnum.Gantt:
            case Chart2DTypeEnum.Histogram:
			{
				// Shrinks the box by a fifth of its size on every side. A 20x10 image becomes
				// 12x6, offset by 4 and 2.
				bounds.Inflate(-bounds.Width / 5, -bounds.Height / 5);
                RectangleF rf = new RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height);
                e = new DrawDataSeriesEventArgs(group, series, rf, true);
                sr.OwnerGroup.Chart.OnDrawDataSeries(sr, e);
                // This branch never draws with the event pen, so a pen the handler asked to be
                // disposed is released at once.
                if (e.Pen != null && e.DisposePen)
                {
                    e.Pen.Dispose();
                    e.Pen = null;
                }
                if (scrambledColors)
                {
                    PointStyle p = sr.OwnerGroup.ChartData.PointStylesList.FindSelectedPointStyle(series);
                    // The painter path ignores event brushes and uses the first fill color of the
                    // point style, or of the series when there is none.
                    Color color = (p != null) ? p.FillStyle.Color1 : sr.FillStyle.Color1;
                    if (groupID != null)
                        painter.DrawWithPreset(g, color, rf, groupID);
                    else
                        painter.DrawRectangleCore(g, color, rf, 1F, 1F, false);
                }
                else 
                {
                    Brush b = null;
                    FillStyle fillStyle = null;
                    // An event brush always fills the box. Clearing isLineType keeps the brush
                    // from being disposed below; the check at the end disposes it only if
                    // DisposeBrush is set.
                    if (e.Brush != null)
                    {
                        b = e.Brush;
                        isLineType = false;
                    }
                    else 
                    {
                        PointStyle p = sr.OwnerGroup.ChartData.PointStylesList.FindSelectedPointStyle(series);
                        // Line-type series shown as area images use a solid brush in the line
                        // color. Otherwise the brush comes from the fill style and the box
                        // rectangle.
                        if (isLineType == true)
                            b = new SolidBrush(p != null ? p.LineStyle.Color : sr.LineStyle.Color);
                        else
                        {
                            if (p != null)
                                fillStyle = p.FillStyle;
                            else
                                fillStyle = sr.FillStyle;
                            b = fillStyle.GetFillBrush(rf);
                        }
                    }

                    Pen title = null;
                    // When the group shows outlines, the outline color falls back to the Y axis
                    // fore color if it is empty. The resulting pen is capped at width 1 to suit
                    // the small box.
                    if (sr.OwnerGroup.ShowOutline)
                    {
                        Color outlineColor = sr.OwnerGroup.OutlineColor;
						if (outlineColor.IsEmpty)
							outlineColor = sr.OwnerGroup.Chart.ChartObject.AxisY.ChartStyle.ForeColor;
                        ChartRendererBase.CreateUnselectedPen(ref title, fillStyle, outlineColor);
                        if (title != null)
                        {
                            if (title.Width > 1)
                                title.Width = 1;
                        }
                    }
                    // Without a group outline pen, the border uses the legend's fore color.
                    if (title == null)
                        title = new Pen(m_ChartStyle.ForeColor);
                    if (b != null)
                        g.FillRectangle(b, bounds);
                    g.DrawRectangle(title, bounds);
                    // Only the solid brush created for line-type series is disposed here.
                    if (isLineType)
                        b.Dispose();
                    title.Dispose();
                }
                break;
            }
            case Chart2DTypeEnum.HiLo:
            case Chart2DTypeEnum.HiLoOpenClose:
            {
				// Same one-fifth shrink as the area case before the event is raised with the
				// smaller bounds.
				bounds.Inflate(-bounds.Width / 5, -bounds.Height / 5);
                e = new DrawDataSeriesEventArgs(group, series, new RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height), true);
                sr.OwnerGroup.Chart.OnDrawDataSeries(sr, e);
                Brush brush = null;
                Brush disposeBrush = null;
                PointStyle p = sr.OwnerGroup.ChartData.PointStylesList.FindSelectedPointStyle(series);
                
                if (scrambledColors)
                {
                    Color color = (p != null) ? p.FillStyle.Color1 : sr.FillStyle.Color1;
                    if (groupID != null)    
                        painter.DrawWithPreset(g, color, bounds, groupID);
                    else
                        painter.DrawRectangleCore(g, color, bounds, 1F, 1F, false);
                }
                else
                {
                    // disposeBrush marks a brush created here, so only that one is disposed. An
                    // event brush is left to the check at the end of the method.
                    if (e.Brush != null)
                        brush = e.Brush;
                    else
                    {
                        if (p != null)
                            disposeBrush = new SolidBrush(p.LineStyle.Color);
                        else
                            disposeBrush = new SolidBrush(sr.LineStyle.Color);
                        brush = disposeBrush;
                    }
                    Pen pen = null;
                    if (e.Pen != null)
                        pen = e.Pen;
                    else
                        pen = new Pen(m_ChartStyle.ForeColor);

                    if (brush != null)
                        g.FillRectangle(brush, bounds);
                    g.DrawRectangle(pen, bounds);
                    if (e.Pen == null || (e.Pen != null && e.DisposePen))
                        pen.Dispose();
                    if (disposeBrush != null)
                        brush.Dispose();
                }
                break;
            }
            // A candle image is a 3-pixel horizontal wick with a box on top. The box's left and
            // right halves are filled with two colors.
            case Chart2DTypeEnum.Candle:
            {
                e = new DrawDataSeriesEventArgs(group, series, new RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height), true);
                sr.OwnerGroup.Chart.OnDrawDataSeries(sr, e);
                
                const int lineOffset = 3;
                Pen pen = null;
                PointStyle p = sr.OwnerGroup.ChartData.PointStylesList.FindSelectedPointStyle(series);
                // An event brush replaces any event pen with a new 3-pixel pen built from that
                // brush. Otherwise the event pen is used as-is, or a 3-pixel pen in the line color
                // is created.
                if (e.Pen != null)
                    pen = e.Pen;
                if (e.Brush != null)
                    pen = new Pen(e.Brush, lineOffset);
			    else if (pen == null)
                {
                    if (p != null)
                        pen = new Pen(p.LineStyle.Color, lineOffset);
                    else
                        pen = new Pen(sr.LineStyle.Color, lineOffset);
                }

				Point pt1 = new Point(bounds.X + lineOffset, bounds.Y + bounds.Height / 2);
				Point pt2 = new Point(bounds.X + bounds.Width - lineOffset, bounds.Y + bounds.Height / 2);
                if (!scrambledColors)
                    g.DrawLine(pen, pt1, pt2);

                Color col1;
                // The first color is the plot area back color for transparent fills, otherwise the
                // symbol color. A selected point style's symbol color is then assigned to col1 in
                // every case.
                if (sr.OwnerGroup.HiLoData.FillTransparent)
                    col1 = sr.OwnerGroup.Chart.ChartArea.PlotArea.core.ChartStyle.BackColor;
                else
                {
                    if (p != null)
                        col1 = p.SymbolStyle.Color;
                    else
					    col1 = sr.SymbolStyle.Color;
                }

				Color col2 = sr.LineStyle.Color;
                if (p != null)
                    col1 = p.SymbolStyle.Color;
                // Without FillFalling the colors swap, so the left half takes the line color and
                // the right half takes col1.
                if (!sr.OwnerGroup.HiLoData.FillFalling)
                {
                    Color c = col1;
                    col1 = col2;
                    col2 = c;
                }

                // Shrinks by a quarter on every side, then halves. A 20x12 image becomes 10x6 at
                // offsets 5 and 3. The right half then starts 5 pixels further right and is 5
                // wide.
                bounds.Inflate(-bounds.Width / 4, -bounds.Height / 4);
                Brush brush = null;
                SolidBrush cb = new SolidBrush(col1);
                brush = cb;
                if (scrambledColors)
                {
                    // The painter path draws the wick as a band of lineOffset height, the whole
                    // box in col1, then the right half over it in col2.
                    RectangleF r = new RectangleF(pt1.X, pt1.Y - 0.5F * lineOffset, pt2.X - pt1.X, lineOffset);
                    Rectangle r1 = bounds;
                    bounds.X += bounds.Width / 2;
                    bounds.Width /= 2;
                    if (groupID != null)
                    {
                        painter.DrawWithPreset(g, col2, r, groupID);
                        painter.DrawWithPreset(g, col1, r1, groupID);
                        painter.DrawWithPreset(g, col2, bounds, groupID);
                    }
                    else
                    {
                        painter.DrawRectangleCore(g, col2, r, 0.0F, 1F, false);
                        painter.DrawRectangleCore(g, col1, r1, 0.0F, 1F, false);
                        painter.DrawRectangleCore(g, col2, bounds, 0.0F, 1F, false);
                    }
                }
                else
                {
                    g.FillRectangle(brush, bounds);
                    g.DrawRectangle(pen, bounds);
                    bounds.X += bounds.Width / 2;
                    bounds.Width /= 2;
                    // The same brush is reused for the right half by changing its color.
                    cb.Color = col2;
                    g.FillRectangle(brush, bounds);
                    g.DrawRectangle(pen, bounds);
                }
                cb.Dispose();
                if (e.Pen == null || (e.Pen != null && e.DisposePen))
                    pen.Dispose();
                break;
            }
        }
        // A brush supplied by the event is disposed here only when the handler set DisposeBrush.
        // Every chart-type branch reaches this point.
        if (e != null && e.Brush != null && e.DisposeBrush)
            e.Brush.Dispose();
    }

    /// <summary>
    /// Read only when a new LegendEntryList is built.
    /// </summary>
    private bool m_reverse;
	/// <summary>
    /// Determines whether widget has a reversed order of labels in legend.
    /// </summary>
	public bool Reversed
	{
		get
		{
			return m_reverse;
		}
		set
		{
			m_reverse = value;
			// Setting the flag notifies the owner of the change so the legend can be rebuilt.
			NotifyChanges();
		}
	}

    /// <summary>
    /// Copies the base legend state first, then the reverse flag.
    /// </summary>
    internal void CopyFrom(SeriesLegend legend)
	{
		base.CopyFrom(legend);
		m_reverse = legend.m_reverse;
	}

    /// <summary>
    /// Trend lines and functions get a plain horizontal line. Point styles are drawn the way their
    /// owning group's chart type draws. Any other element, or null, draws nothing.
    /// </summary>
    private void DrawNonDataLegendImage(System.Drawing.Graphics g, Rectangle bounds, ChartElement ce)
    {
        const int lineOffset = 3;
        Pen pen = null;
        if (ce is TrendLine)
        {
            pen = ((TrendLine)ce).LineStyle.CreatePen();
        }
        else if (ce is FunctionBase)
        {
            pen = ((FunctionBase)ce).LineStyle.CreatePen();
        }
        else if (ce is PointStyle)
        {
            PointStyle ps = (PointStyle)ce;
            DrawNonDataLegendImage(g, bounds, ps.OwnerCollection.OwnerChartData.Group, ps.LineStyle, ps.SymbolStyle);
            return;
        }
        if (pen != null)
        {
            Point p1 = new Point(bounds.X + lineOffset, bounds.Y + bounds.Height / 2);
            Point p2 = new Point(bounds.X + bounds.Width - lineOffset, bounds.Y + bounds.Height / 2);
            g.DrawLine(pen, p1, p2);
            pen.Dispose();
        }
    }

    /// <summary>
    /// Draws a legend image.
    /// </summary>
    /// <param name="g">Current <see cref="System.Drawing.Graphics"/> object.</param>
    /// <param name="bounds">Bounds of the legend image.</param>
    /// <param name="group">Chart group whose chart type determines the image.</param>
    /// <param name="ls">Line style of the image.</param>
    /// <param name="ss">Symbol style of the image.</param>
    private void DrawNonDataLegendImage(System.Drawing.Graphics g, Rectangle bounds, ChartGroup group, ChartLineStyle ls, ChartSymbolStyle ss)
    {
        // Only filled radar charts and 3D XYPlot charts with an automatic Y minimum are remapped
        // here. Step and Histogram keep their own types, which the cases below already cover.
        Chart2DTypeEnum chartType = group.ChartType;

        switch (chartType)
        {
            case Chart2DTypeEnum.Radar:
            {
                if (group.Radar.Filled)
                    chartType = Chart2DTypeEnum.Area;
                break;
            }
            case Chart2DTypeEnum.XYPlot:
            {
                if (group.Is3DView && group.Chart.ChartArea.AxisY.AutoMin)
                    chartType = Chart2DTypeEnum.Area;
                break;
            }
        }

        switch (chartType)
        {
            case Chart2DTypeEnum.XYPlot:
            case Chart2DTypeEnum.Polar:
            case Chart2DTypeEnum.Radar:
            case Chart2DTypeEnum.Bubble:
            case Chart2DTypeEnum.Step:
            {
                const int lineOffset = 3;
                Pen pen = ls.CreatePen();
                if (pen != null)
                {
                    Point p1 = new Point(bounds.X + lineOffset, bounds.Y + bounds.Height / 2);
                    Point p2 = new Point(bounds.X + bounds.Width - lineOffset, bounds.Y + bounds.Height / 2);
                    g.DrawLine(pen, p1, p2);
                }

                int symbolSize = ToPixelDouble(ChartStyle.Font.GetHeight() * 0.6);
                PointMarker marker = new PointMarker((SymbolShape)ss.Shape, ss.Color, symbolSize);
                if (!ss.OutlineColor.IsEmpty)
                {
                    marker.OutlineColor = ss.OutlineColor;
                    if (ss.Size > 0)
                        marker.OutlineWidth = ss.OutlineWidth * symbolSize / ss.Size;
                    else
                        marker.OutlineWidth = 1;
                }
                marker.DrawMarker(g, new PointF(bounds.X + bounds.Width / 2, bounds.Y + bounds.Height / 2));
                marker.ReleaseResources();
                if (pen != null)
                    pen.Dispose();
                break;
            }
            case Chart2DTypeEnum.Pie:
            case Chart2DTypeEnum.Bar:
            case Chart2DTypeEnum.Area:
			case Chart2DTypeEnum.HiLo:
            case Chart2DTypeEnum.HiLoOpenClose:
            case Chart2DTypeEnum.Gantt:
		    case Chart2DTypeEnum.Histogram:
			{
				// Area-like types, including HiLo, draw a box shrunk by a fifth. It is filled with
				// the line color and bordered in the legend fore color.
				bounds.Inflate(-bounds.Width / 5, -bounds.Height / 5);
                Brush b = new SolidBrush(ls.Color);
                Pen title = new Pen(m_ChartStyle.ForeColor);
                g.FillRectangle(b, bounds);
                g.DrawRectangle(title, bounds);
                title.Dispose();
                b.Dispose();
                break;
            }
            // Same candle layout as for data series, using only the given line and symbol styles
            // and the group's HiLo settings.
            case Chart2DTypeEnum.Candle:
            {
                const int lineOffset = 3;
                Pen pen = new Pen(ls.Color, lineOffset);

				Point pt1 = new Point(bounds.X + lineOffset, bounds.Y + bounds.Height / 2);
				Point pt2 = new Point(bounds.X + bounds.Width - lineOffset, bounds.Y + bounds.Height / 2);
                g.DrawLine(pen, pt1, pt2);

                Color col1;
                if (group.HiLoData.FillTransparent)
                    col1 = group.Chart.ChartArea.PlotArea.core.ChartStyle.BackColor;
                else
                    col1 = ss.Color;

				Color col2 = ls.Color;
                if (!group.HiLoData.FillFalling)
                {
                    Color c = col1;
                    col1 = col2;
                    col2 = c;
                }

                bounds.Inflate(-bounds.Width / 4, -bounds.Height / 4);
                SolidBrush cb = new SolidBrush(col1);
                Brush brush = cb;
                g.FillRectangle(brush, bounds);
                g.DrawRectangle(pen, bounds);
                bounds.X += bounds.Width / 2;
                bounds.Width /= 2;
                cb.Color = col2;
                g.FillRectangle(brush, bounds);
                g.DrawRectangle(pen, bounds);
                cb.Dispose();
                pen.Dispose();
                break;
            }
        }
    }

    /// <summary>
    /// Draws an entry label.
    /// </summary>
    /// <param name="g"><see cref="Graphics"/> object to draw in.</param>
    /// <param name="bounds">Bounds of legend entry.</param>
    /// <param name="label">Legend entry label.</param>
    /// <param name="args">Label of data object which is the legend entry.</param>
    protected override void DrawEntryLabel(Graphics g, Rectangle bounds, string label, string args)
    {
        // When legend entry styles are enabled, DrawLegendEntry is raised with the element found
        // from args and the current fore color. The handler's TextColor is applied only while the
        // base draws this label, then RestoreForeColor puts the style back.
        C1.Win.C1Chart.C1Chart c1chart = m_owner as C1.Win.C1Chart.C1Chart;
        if (c1chart != null && c1chart.ShowLegendEntryStyles)
        {
            Color color = m_ChartStyle.ForeColor;
            DrawLegendEntryEventArgs e = new DrawLegendEntryEventArgs(SeriesByLabel(args), color);
            c1chart.OnDrawLegendEntry(this, e);
            m_ChartStyle.ForeColor = e.TextColor;
            base.DrawEntryLabel(g, bounds, label, args);
            m_ChartStyle.RestoreForeColor();
        }
        else
            base.DrawEntryLabel(g, bounds, label, args);
    }

    /// <summary>
    /// An ArrayList of LegendEntry objects whose order is the legend order; hit tests and label
    /// lookups scan it front to back.
    /// </summary>
    internal class LegendEntryList : ArrayList, IChartSeriesInfo
    {
        /// <summary>
        /// Track the range of line thickness over data series entries only. With no data series
        /// they keep their initial extremes, which are unequal.
        /// </summary>
        internal int minThickness = int.MaxValue;
        internal int maxThickness = int.MinValue;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="groups">Collection of chart groups to which belong series.</param>
        /// <param name="reverse">Whether the groups are listed in reversed order.</param>
        public LegendEntryList(ChartGroupsCollection groups, bool reverse)
        {
            // For each group (last first when reverse is set) and each series (last first when the
            // group's legend is reversed), a series is added if it is not excluded and wants a
            // legend entry. Its visible trend lines and point styles follow it. With 2 groups and
            // reverse set, group 1 is listed before group 0.
            for (int i = 0, count1 = groups.Count; i < count1; i++)
            {
                int group = i;
                if (reverse)
                    group = count1 - i - 1;

                ChartDataSeriesCollection sc = groups[group].ChartData.SeriesList;
                PointStylesCollection ps = groups[group].ChartData.PointStylesList;

                int count = sc.Count;
                for (int j = 0; j < count; j++)
                {
                    int series = j;
                    if (groups[group].LegendReversed)
                        series = count - j - 1;

                    ChartDataSeries s = sc[series];
                    if (s.Display != SeriesDisplayEnum.Exclude && s.LegendEntry == true)
                    {
                        LegendEntry si = new LegendEntry(group, series, s);
                        Add(si);
                        int thickness = s.LineStyle.Thickness;
                        if (thickness > maxThickness)
                            maxThickness = thickness;
                        if (thickness < minThickness)
                            minThickness = thickness;
                    }
                    // Trend lines and point styles tied to this series index are listed even when
                    // the series itself was skipped.
                    TrendLinesCollection tls = groups[group].ChartData.TrendsList;
                    for (int k = 0; k < tls.Count; k++)
                    {
                        if (tls[k].LegendEntry == true && tls[k].Visible == true && tls[k].SeriesIndex == series)
                        {
                            LegendEntry si = new LegendEntry(group, k, tls[k]);
                            Add(si);
                        }
                    }
                    for (int k = 0; k < ps.Count; k++)
                    {
                        if (ps[k].LegendEntry == true && ps[k].SeriesIndex == series)
                        {
                            LegendEntry si = new LegendEntry(group, k, ps[k]);
                            Add(si);
                        }
                    }
                }

                // Visible functions with legend entries follow all the series of their group.
                FunctionsCollection funcs = groups[group].ChartData.FunctionsList;
                for (int k = 0; k < funcs.Count; k++)
                {
                    if (funcs[k].LegendEntry == true && funcs[k].Visible == true)
                    {
                        LegendEntry si = new LegendEntry(group, k, funcs[k]);
                        Add(si);
                    }
                }

                ps = groups[group].ChartData.PointStylesList;
                for (int j = 0; j < ps.Count; j++)
                {
                    if (ps[j].LegendEntry == true)
                    {
                        // Point styles whose series index is outside 0..count-1, for example -1,
                        // are not tied to any listed series. They come last in the group, after
                        // the functions.
                        if (ps[j].SeriesIndex < 0 || ps[j].SeriesIndex >= count)
                        {
                            LegendEntry si = new LegendEntry(group, j, ps[j]);
                            Add(si);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets labels for all series in the collection.
        /// </summary>
        /// <returns>An array of series labels.</returns>
        public string[] GetLabels()
        {
            // Plain labels in list order; duplicate labels stay indistinguishable.
            int count = this.Count;
            string[] labels = (string[])Array.CreateInstance(typeof(string), count);
            for (int i = 0; i < count; i++)
            {
                ChartElement se = ((LegendEntry)this[i]).Item;
                labels[i] = se.Label;
            }
            return labels;
        }

        /// <summary>
        /// Gets unique labels for all series in the collection. The overall result doesn't have to be unique, but every
        /// label must be unique only against other labels with the same name.
        /// </summary>
        /// <returns>An array of series labels.</returns>
        public string[] GetLabelsUnique()
        {
            int count = this.Count;
            string[] labels = (string[])Array.CreateInstance(typeof(string), count);
            for (int i = 0; i < count; i++)
            {
                ChartElement se = ((LegendEntry)this[i]).Item;
                // Appends a NUL and the element's hash code. SeriesByLabel splits on the NUL, so
                // two entries with the same label can still be told apart as long as their hash
                // codes differ.
                labels[i] = se.Label + '\0' + se.GetHashCode().ToString();
            }
            return labels;
        }

        public void SetSeriesRect(int index, Rectangle r)
        {
            // An index outside the list makes ArrayList throw ArgumentOutOfRangeException.
            LegendEntry si = (LegendEntry)this[index];
            if (si != null)
                si.Bounds = r;
        }

        /// <summary>
        /// Returns the number of elements stored in items.
        /// </summary>
        public override int Count
        {
            get
            {
                return base.Count;
            }
        }

        /// <summary>
        /// Pairs an element with its group index and an index whose meaning depends on the element
        /// kind: a series index for data series, otherwise the index in the element's own
        /// collection.
        /// </summary>
        internal class LegendEntry
        {
            internal int groupIndex;
            internal int seriesIndex;
            internal ChartElement Item;
            /// <summary>
            /// Stays empty until SetSeriesRect assigns drawn bounds, and hit tests miss empty
            /// bounds.
            /// </summary>
            internal Rectangle Bounds = Rectangle.Empty;

            internal LegendEntry(int g, int s, ChartElement se)
            {
                groupIndex = g;
                seriesIndex = s;
                this.Item = se;
            }
        }
    }
	#endregion
}
#endregion

namespace C1.Win.C1Chart
{
	#region ** Events' et al. arguments

    /// <summary>
    /// Provides data for the <see cref="C1Chart.DrawLegendEntry"/> event.
    /// </summary>
    public class DrawLegendEntryEventArgs : EventArgs
	{
		#region ** hidden fields

        /// <summary>
        /// The legend element found from the entry's label. It is null when no entry matched.
        /// </summary>
        private object element;
        private Color legendTextColor;
		#endregion end of ** hidden fields
		 
		#region ** constructor

        /// <summary>
        /// Created by the legend before it draws an entry label, holding the current fore color as
        /// the starting text color.
        /// </summary>
        internal DrawLegendEntryEventArgs(object element, Color textColor)
		{
			this.element = element;
			this.legendTextColor = textColor;
        }

		#endregion end of ** constructor

		#region ** object model
        /// <summary>
        /// Gets object which is the legend entry.
        /// </summary>
        [LocalizedDescription("Gets object which is the legend entry.")]
        public object Entry 
		{
            get { return element; }
		}

        /// <summary>
        /// Gets or sets a color of text for the legend entry.
        /// </summary>
        [LocalizedDescription("Gets or sets a color of text for the legend entry.")]
        public Color TextColor 
		{
            get { return legendTextColor; }
            // The value a handler assigns here is used as the label's fore color for this one
            // entry.
            set { legendTextColor = value; }
		}
		#endregion end of ** object model
	}

	#endregion end of ** Events' et al. arguments

} // end of namespace C1.Win.C1Chart
