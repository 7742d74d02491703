/*
 * Maps chart data points to pixel positions and finds the point nearest to a pixel, for three
 * kinds of chart group. HiLoGroup works from each point's raw value array: the center is the
 * midpoint of the values at indexes 1 and 2, and the symbol is a bar spanning them. BarGroup takes
 * bar rectangles from a prebuilt XValueIndex in BarLayout, and ShapeBarGroup takes them from a
 * HitTestRegistry in ShapeLayout. If the layout field is still null, the bounds are empty. In both
 * bar classes, TryFindFocus scans the rectangles for the smallest pixel distance, then asks
 * pointList.FindNearestInGroup whenever that scan gave no exact hit.
 */
using System;
using System.Runtime.Versioning;
using System.Drawing;
using C1.Win.C1Chart;
#nullable enable

/// <summary>
/// Treats each point's values at indexes 0, 1 and 2 as an x value and the two ends of a range. A
/// fourth value, when present, widens the drawn symbol.
/// </summary>
internal class HiLoGroup : CoordinateMapper
{
    internal HiLoGroup(ChartPanel panel, ChartGroup cg) : base(panel, cg) {}

    /// <summary>
    /// Returns EmptyValue when the series is hidden or any of the first three values is a hole.
    /// Otherwise Y is the midpoint of the range: values {2, 10, 4} give X = 2, Y = 7.
    /// </summary>
    public override DataPoint GetValueAt(int seriesI, int pointI)
    {
        DataPoint value = this.EmptyValue;
        ChartDataSeries series = this.GetSeries(seriesI);
        if (IsDisplayed(series))
        {
            double[] da = series.GetValueArray(pointI);

            if (!series.IsHole(da[0]) && !series.IsHole(da[1]) && !series.IsHole(da[2]))
            {
                value.X = da[0];
                value.Y = 0.5 * (da[1] + da[2]);
            }
        }
        return value;
    }

    public override RectangleF GetSymbolBounds(int seriesI, int pointI)
    {
        // The integer Rectangle.Empty converts to an empty RectangleF, which is what callers get
        // for hidden or hole points.
        RectangleF bounds = Rectangle.Empty;
        ChartDataSeries series = this.GetSeries(seriesI);
        if (IsDisplayed(series))
        {
            double[] da = series.GetValueArray(pointI);

            if (!series.IsHole(da[0]) && !series.IsHole(da[1]) && !series.IsHole(da[2]))
            {
                // With only three values the width is the line thickness. With more, it depends on
                // the chart type: thickness 1 and symbol size 3 give 1 + 6 = 7 for HiLoOpenClose,
                // and 3 for any other type.
                int count = da.Length;

                int lineWidth = series.LineStyle.Thickness;

                if (count > 3)
                {
                    if (ChartGroup.ChartType.Equals(Chart2DTypeEnum.HiLoOpenClose))
                    {
                        lineWidth = lineWidth + series.SymbolStyle.Size * 2;
                    }
                    else
                    {
                        lineWidth = series.SymbolStyle.Size;
                    }
                }

                double xCenter, yCenter, w, h;

                // With swapped axes the x value is placed with the Y scale and the range runs
                // across the X scale. The bar then lies horizontally, so width and height trade
                // roles.
                if (IsSwapped)
                {
                    h = lineWidth;
                    w = Math.Round(Math.Abs((da[1] - da[2]) * ScaleX));
                    yCenter = da[0] * ScaleY + OffsetY;
                    xCenter = 0.5 * (da[1] + da[2]) * ScaleX + OffsetX;
                }
                else
                {
                    // Math.Abs keeps the size positive whatever the sign of the scale or the order
                    // of the range ends. For {2, 10, 4} with ScaleY -5 and OffsetY 100: h = 30 and
                    // yCenter = 7 * -5 + 100 = 65, so the top edge is at 50.
                    h = Math.Round(Math.Abs((da[1] - da[2]) * ScaleY));
                    w = lineWidth;
                    xCenter = da[0] * ScaleX + OffsetX;
                    yCenter = 0.5 * (da[1] + da[2]) * ScaleY + OffsetY;
                }

                // Converts the center and size into a top-left corner.
                bounds = new RectangleF((float)(xCenter - w / 2),
                                         (float)(yCenter - h / 2),
                                         (float)w,
                                         (float)h);
            }
        }
        return bounds;
    }

    /// <summary>
    /// Finds the displayed point nearest the pixel. For XandYCoord the distance is measured in
    /// pixels to the range segment. For XCoord and YCoord it is measured in data units and
    /// converted to pixels at the end.
    /// </summary>
    public override bool TryFindFocus(int nPixX, int nPixY,
                                  CoordinateFocusEnum focusCoord,
                                  ref int seriesI, out int pointI, out int distance)
    {
        bool found = false;
        pointI = -1;
        distance = -1;

        DataPoint cv;
        // The data value under the pixel is needed only for the single-axis modes. XandYCoord
        // compares pixels directly.
        if (focusCoord != CoordinateFocusEnum.XandYCoord)
        {
            cv = GetDataValue(nPixX, nPixY);
        }
        else
        {
            cv = DataPoint.Empty;
        }

        double minDistance = Double.MaxValue;
        double dist = 0;

        int n = SeriesCollection.Count;
        int start = 0;

        // A valid incoming seriesI limits the search to that one series. Otherwise every series is
        // scanned, and seriesI is changed only when a point is found.
        if (seriesI >= 0 && seriesI < n)
        {
            start = seriesI;
            n = seriesI + 1;
        }

        for (; start < n; start++)
        {
            ChartDataSeries series = SeriesCollection[start];
            if (IsDisplayed(series))
            {

                for (int j = 0; j < series.DataStore.Count; j++)
                {
                    double[] da = series.GetValueArray(j);
                    // A point is considered only if it has at least three values, none of them a
                    // hole, and IntersectsSegment accepts it.
                    if (da.Length > 2 && !series.IsHole(da[0]) && !series.IsHole(da[1]) && !series.IsHole(da[2]) && IntersectsSegment(da[0], da[1], da[2]))
                    {
                        switch (focusCoord)
                        {
                            case CoordinateFocusEnum.XandYCoord:

                                // For logarithmic axes, values are passed through ScaleXValue or
                                // ScaleYValue before the linear pixel mapping. Values that are
                                // zero or negative are set to 0 instead. The entries of da are
                                // overwritten with pixel coordinates from here on.
                                if (xIsLogarithmic)
                                {
                                    da[0] = da[0] > 0 ? ScaleXValue(da[0]) : 0;
                                }
                                if (yIsLogarithmic)
                                {
                                    da[1] = da[1] > 0 ? ScaleYValue(da[1]) : 0;
                                    da[2] = da[2] > 0 ? ScaleYValue(da[2]) : 0;
                                }

                                if (IsSwapped)
                                {
                                    da[0] = da[0] * ScaleY + OffsetY;
                                    da[1] = da[1] * ScaleX + OffsetX;
                                    da[2] = da[2] * ScaleX + OffsetX;
                                    // When swapped, the segment is horizontal: from (da[1], da[0])
                                    // to (da[2], da[0]) in pixels.
                                    dist = ComputeSegment(da[1], da[0], da[2], da[0], nPixX, nPixY);
                                }
                                else
                                {
                                    da[0] = da[0] * ScaleX + OffsetX;
                                    da[1] = da[1] * ScaleY + OffsetY;
                                    da[2] = da[2] * ScaleY + OffsetY;
                                    dist = ComputeSegment(da[0], da[1], da[0], da[2], nPixX, nPixY);
                                }

                                break;
                            case CoordinateFocusEnum.XCoord:
                                dist = Math.Abs(da[0] - cv.X);
                                break;
                            case CoordinateFocusEnum.YCoord:
                                // The distance is zero when cv.Y lies inside the range, whichever
                                // end is larger. Otherwise it is the distance to the nearer end:
                                // range 4 to 10 with cv.Y = 12 gives min(2, 8) = 2.
                                if ((da[2] <= cv.Y && cv.Y <= da[1]) ||
                                    (da[1] <= cv.Y && cv.Y <= da[2]))
                                {
                                    dist = 0;
                                }
                                else
                                {
                                    double d0 = Math.Abs(da[1] - cv.Y);
                                    dist = Math.Abs(da[2] - cv.Y);
                                    if (d0 < dist)
                                    {
                                        dist = d0;
                                    }
                                }
                                break;
                        }
                        // Strict less-than keeps the first point found when distances tie.
                        if (dist < minDistance)
                        {
                            seriesI = start;
                            pointI = j;
                            minDistance = dist;
                            found = true;
                        }
                    }
                }
            }
        }
        if (found)
        {
            // Converts a data-unit distance to pixels with the scale of the screen axis that the
            // data axis maps to. XCoord uses ScaleY when swapped. A distance of 0.5 with ScaleX 40
            // gives 20 pixels.
            switch (focusCoord)
            {
                case CoordinateFocusEnum.XCoord:
                    if (IsSwapped)
                    {
                        minDistance = Math.Abs(ScaleY * minDistance);
                    }
                    else
                    {
                        minDistance = Math.Abs(ScaleX * minDistance);
                    }
                    break;
                case CoordinateFocusEnum.YCoord:
                    if (IsSwapped)
                    {
                        minDistance = Math.Abs(ScaleX * minDistance);
                    }
                    else
                    {
                        minDistance = Math.Abs(ScaleY * minDistance);
                    }
                    break;
                case CoordinateFocusEnum.XandYCoord:
                    break;
            }
            // Rounds to whole pixels. The distance stays -1 when nothing was found.
            distance = (int)Math.Round(minDistance);
        }
        return found;
    }
}

/// <summary>
/// Bar bounds come from the shared BarLayout index, not from the point's own values.
/// </summary>
internal class BarGroup : CoordinateMapper
{
    /// <summary>
    /// Groups bars by x value and then by series. While null, GetSymbolBounds returns empty bounds,
    /// and so no bar can be hit by the rectangle scan.
    /// </summary>
    internal XValueIndex? BarLayout;

    internal BarGroup(ChartPanel panel, ChartGroup cg) : base(panel, cg) {}

    /// <summary>
    /// True when the Y axis is reversed. It decides which bar edge GetScreenPoint uses.
    /// </summary>
    private bool HTL { get { return this.Context.Layout.AxisY.Reversed; } }

    /// <summary>
    /// Returns OriginPoint unless the bar has positive width and height. Otherwise the point is
    /// centered across the bar and placed on the top or right edge, or on the opposite edge when
    /// the Y axis is reversed. The +1 rounds the half up: a height of 5 gives an offset of 3.
    /// </summary>
    public override Point GetScreenPoint(int seriesI, int pointI)
    {
        Point pt = OriginPoint;
        RectangleF rc = this.GetSymbolBounds(seriesI, pointI);
        Rectangle pixRect = Rectangle.Round(rc);

        if (rc.Width > 0 && rc.Height > 0)
        {
            pt = pixRect.Location;
            if (IsSwapped)
            {
                pt.Y += (pixRect.Height + 1) / 2;
                if (!this.HTL)
                {
                    pt.X += pixRect.Width;
                }
            }
            else
            {
                pt.X += (pixRect.Width + 1) / 2;
                if (this.HTL)
                {
                    pt.Y += pixRect.Height;
                }
            }
        }
        return pt;
    }

    public override RectangleF GetSymbolBounds(int seriesI, int pointI)
    {
        RectangleF bounds = RectangleF.Empty;

        // Calls base.GetValueAt directly, so the point's x value comes from the base mapper.
        DataPoint currPoint = base.GetValueAt(seriesI, pointI);
        if (!IsValidPoint(currPoint))
        {
            return bounds;
        }

        if (this.BarLayout == null) return bounds;

        double values_x = currPoint.X;
        // For single-typed x data the key is rounded to float precision before lookup, so it has
        // the same precision as the series' values.
        if (GetSeries(seriesI).X.DataType == typeof(System.Single))
            values_x = C1ChartDataConverter.RoundToFloat(values_x);

        // The lookup uses only the x value and the series index. Points of one series that share
        // an x value therefore get the same bounds.
        XValueIndex.XValueGroup? currXV = BarLayout.FindGroup(values_x);
        if (currXV != null)
        {
            XValueIndex.GroupPoint? currSS = currXV.FindPointBySeries(seriesI);
            if (currSS != null)
            {
                bounds = currSS.Bounds;
            }
        }

        return bounds;
    }

    /// <summary>
    /// Measures the pixel distance from a point to a bar rectangle. Empty bounds give
    /// Double.MaxValue, which never beats the starting minimum in TryFindFocus.
    /// </summary>
    private double GetPointPixelDist(int seriesI, int pointI, CoordinateFocusEnum focusCoord, int nPixX, int nPixY)
    {
        double dist = Double.MaxValue; // pixel distance from (nPixX, nPixY)

        RectangleF rect = this.GetSymbolBounds(seriesI, pointI);

        if (rect.IsEmpty)
            return dist;

        double dx = 0, dy = 0;
        switch (focusCoord)
        {
            // Euclidean distance to the nearest point of the rectangle, or 0 inside it. For left
            // 10, top 20, bottom 40 and pixel (4, 50): dx = 6, dy = 10, distance about 11.66.
            case CoordinateFocusEnum.XandYCoord:
                {
                    if (nPixX < rect.Left)
                    {
                        dx = rect.Left - nPixX;
                        if (nPixY < rect.Top)
                        {
                            dy = rect.Top - nPixY;
                            dist = Math.Sqrt(dx * dx + dy * dy);
                        }
                        else if (nPixY > rect.Bottom)
                        {
                            dy = nPixY - rect.Bottom;
                            dist = Math.Sqrt(dx * dx + dy * dy);
                        }
                        else
                        {
                            dist = dx;
                        }
                    }
                    else if (nPixX > rect.Right)
                    {
                        dx = nPixX - rect.Right;
                        if (nPixY < rect.Top)
                        {
                            dy = rect.Top - nPixY;
                            dist = Math.Sqrt(dx * dx + dy * dy);
                        }
                        else if (nPixY > rect.Bottom)
                        {
                            dy = nPixY - rect.Bottom;
                            dist = Math.Sqrt(dx * dx + dy * dy);
                        }
                        else
                        {
                            dist = dx;
                        }
                    }
                    else if (nPixY < rect.Top)
                    {
                        dist = rect.Top - nPixY;
                    }
                    else if (nPixY > rect.Bottom)
                    {
                        dist = nPixY - rect.Bottom;
                    }
                    else
                    {
                        dist = 0;
                    }
                }
                break;
            // Only the coordinate along the x data direction counts: horizontal normally, vertical
            // when swapped. It is 0 within the bar's span, else the distance to the nearer edge.
            // Left 10, right 30 and x = 35 give min(25, 5) = 5.
            case CoordinateFocusEnum.XCoord:
                {
                    if (IsSwapped)
                    {
                        if (nPixY >= rect.Top && nPixY <= rect.Bottom)
                        {
                            dx = 0;
                            dy = 0;
                        }
                        else
                        {
                            dx = Math.Abs(nPixY - rect.Top);
                            dy = Math.Abs(nPixY - rect.Bottom);
                        }
                    }
                    else
                    {
                        if (nPixX >= rect.Left && nPixX <= rect.Right)
                        {
                            dx = 0;
                            dy = 0;
                        }
                        else
                        {
                            dx = Math.Abs(nPixX - rect.Left);
                            dy = Math.Abs(nPixX - rect.Right);
                        }
                    }
                    if (dx < dy)
                    {
                        dist = dx;
                    }
                    else
                    {
                        dist = dy;
                    }
                }
                break;
            // The same rule as for XCoord, applied to the other screen direction.
            case CoordinateFocusEnum.YCoord:
                {
                    if (IsSwapped)
                    {
                        if (nPixX >= rect.Left && nPixX <= rect.Right)
                        {
                            dx = 0;
                            dy = 0;
                        }
                        else
                        {
                            dx = Math.Abs(nPixX - rect.Left);
                            dy = Math.Abs(nPixX - rect.Right);
                        }
                    }
                    else
                    {
                        if (nPixY >= rect.Top && nPixY <= rect.Bottom)
                        {
                            dx = 0;
                            dy = 0;
                        }
                        else
                        {
                            dx = Math.Abs(nPixY - rect.Top);
                            dy = Math.Abs(nPixY - rect.Bottom);
                        }
                    }
                    if (dx < dy)
                    {
                        dist = dx;
                    }
                    else
                    {
                        dist = dy;
                    }
                }
                break;
        }
        return dist;
    }

    /// <summary>
    /// hitSeriesI stays -1 when the caller asked for all series. It is passed on as the series
    /// filter for the secondary search.
    /// </summary>
    public override bool TryFindFocus(int nPixX, int nPixY,
                                  CoordinateFocusEnum focusCoord,
                                  ref int seriesI, out int pointI, out int distance)
    {
        bool found = false;
        pointI = -1;
        distance = -1;

        double minDist = Double.MaxValue;
        double currDist;

        int nSeries = SeriesCollection.Count;
        int startSeriesI = 0;
        int hitSeriesI = -1;

        if (seriesI >= 0 && seriesI < nSeries)
        {
            hitSeriesI = startSeriesI = seriesI;
            nSeries = seriesI + 1;
        }

        // The rectangle scan is skipped for path shapes, multi-row bars that are not stacked, and
        // cone or pyramid appearance. In those cases only the pointList search below can find a
        // point.
        bool shaped = pointList != null && pointList.Count > 0 && pointList[0] is PathShape;
        bool multiRow = pointList != null && pointList.Count > 0 && ChartGroup.Bar.MultiRow && !ChartGroup.Stacked;
        bool cone = (ChartGroup.Bar.Appearance == BarAppearanceEnum.Cone) || (ChartGroup.Bar.Appearance == BarAppearanceEnum.Pyramid);

        if (!shaped && !multiRow && !cone)
        {
            for (int j = startSeriesI; j < nSeries; j++)
            {
                ChartDataSeries currSeries = SeriesCollection[j];
                var pd = currSeries.PointData.GetPoints();
                var nPoints = pd.Length;

                for (int i = 0; i < nPoints; i++)
                {
                    var currPointValue = pd[i];
                    // Points whose X or Y is a hole are skipped, since they have no bar.
                    if (currSeries.IsHole(currPointValue.X) || currSeries.IsHole(currPointValue.Y))
                        continue;

                    currDist = GetPointPixelDist(j, i, focusCoord, nPixX, nPixY);

                    if (currDist < minDist)
                    {
                        seriesI = j; // seriesI is a [ref]. The returned value is the index of the target series.
                        pointI = i;
                        minDist = currDist;
                        found = true;
                    }

                }
            }

            if (found)
            {
                distance = (int)Math.Round(minDist);
            }
        }

        // The pointList search runs when the scan found no exact hit: distance is -1 if nothing
        // was found or the scan was skipped. It receives minDist, which is Double.MaxValue in
        // those cases. When it succeeds, its series, point and distance replace the scan's result.
        if (pointList != null && distance != 0)
        {
            int innerSeriesI = hitSeriesI;
            int innerPointI;
            int innerDist;
            if (pointList.FindNearestInGroup(nPixX, nPixY, minDist, ref innerSeriesI, out innerPointI, out innerDist))
            {
                seriesI = innerSeriesI;
                pointI = innerPointI;
                distance = innerDist;
                found = true;
            }
        }

        return found;
    }
}

/// <summary>
/// Bar bounds come from a hit-test registry keyed by series and point, not from the x-value layout.
/// </summary>
internal class ShapeBarGroup : BarGroup
{
    /// <summary>
    /// While null, GetSymbolBounds returns empty bounds.
    /// </summary>
    internal HitTestRegistry? ShapeLayout;

    internal ShapeBarGroup(ChartPanel panel, ChartGroup cg) : base(panel, cg) {}

    public override RectangleF GetSymbolBounds(int seriesI, int pointI)
    {
        RectangleF bounds = Rectangle.Empty;
        if (this.ShapeLayout != null)
        {
            return this.ShapeLayout.GetBounds(seriesI, pointI);
        }
        return bounds;
    }

    /// <summary>
    /// Uses the same distance rules as the BarGroup version. Here, though, only the all-zero
    /// rectangle counts as missing: a zero-size rectangle away from the origin is still measured.
    /// </summary>
    private double GetPointPixelDist(int seriesI, int pointI, CoordinateFocusEnum focusCoord, int nPixX, int nPixY)
    {
        double dist = Double.MaxValue; // pixel distance from (nPixX, nPixY)

        RectangleF rect = this.GetSymbolBounds(seriesI, pointI);

        if (rect == RectangleF.Empty)
            return dist;

        double dx = 0, dy = 0;
        switch (focusCoord)
        {
            case CoordinateFocusEnum.XandYCoord:
                {
                    if (nPixX < rect.Left)
                    {
                        dx = rect.Left - nPixX;
                        if (nPixY < rect.Top)
                        {
                            dy = rect.Top - nPixY;
                            dist = Math.Sqrt(dx * dx + dy * dy);
                        }
                        else if (nPixY > rect.Bottom)
                        {
                            dy = nPixY - rect.Bottom;
                            dist = Math.Sqrt(dx * dx + dy * dy);
                        }
                        else
                        {
                            dist = dx;
                        }
                    }
                    else if (nPixX > rect.Right)
                    {
                        dx = nPixX - rect.Right;
                        if (nPixY < rect.Top)
                        {
                            dy = rect.Top - nPixY;
                            dist = Math.Sqrt(dx * dx + dy * dy);
                        }
                        else if (nPixY > rect.Bottom)
                        {
                            dy = nPixY - rect.Bottom;
                            dist = Math.Sqrt(dx * dx + dy * dy);
                        }
                        else
                        {
                            dist = dx;
                        }
                    }
                    else if (nPixY < rect.Top)
                    {
                        dist = rect.Top - nPixY;
                    }
                    else if (nPixY > rect.Bottom)
                    {
                        dist = nPixY - rect.Bottom;
                    }
                    else
                    {
                        dist = 0;
                    }
                }
                break;
            case CoordinateFocusEnum.XCoord:
                {
                    if (IsSwapped)
                    {
                        if (nPixY >= rect.Top && nPixY <= rect.Bottom)
                        {
                            dx = 0;
                            dy = 0;
                        }
                        else
                        {
                            dx = Math.Abs(nPixY - rect.Top);
                            dy = Math.Abs(nPixY - rect.Bottom);
                        }
                    }
                    else
                    {
                        if (nPixX >= rect.Left && nPixX <= rect.Right)
                        {
                            dx = 0;
                            dy = 0;
                        }
                        else
                        {
                            dx = Math.Abs(nPixX - rect.Left);
                            dy = Math.Abs(nPixX - rect.Right);
                        }
                    }
                    if (dx < dy)
                    {
                        dist = dx;
                    }
                    else
                    {
                        dist = dy;
                    }
                }
                break;
            case CoordinateFocusEnum.YCoord:
                {
                    if (IsSwapped)
                    {
                        if (nPixX >= rect.Left && nPixX <= rect.Right)
                        {
                            dx = 0;
                            dy = 0;
                        }
                        else
                        {
                            dx = Math.Abs(nPixX - rect.Left);
                            dy = Math.Abs(nPixX - rect.Right);
                        }
                    }
                    else
                    {
                        if (nPixY >= rect.Top && nPixY <= rect.Bottom)
                        {
                            dx = 0;
                            dy = 0;
                        }
                        else
                        {
                            dx = Math.Abs(nPixY - rect.Top);
                            dy = Math.Abs(nPixY - rect.Bottom);
                        }
                    }
                    if (dx < dy)
                    {
                        dist = dx;
                    }
                    else
                    {
                        dist = dy;
                    }
                }
                break;
        }
        return dist;
    }

    /// <summary>
    /// Every point index of the chosen series is measured against the registry bounds, with no hole
    /// check and no appearance-based skip. The pointList search then runs under the same condition
    /// as in BarGroup.
    /// </summary>
    public override bool TryFindFocus(int nPixX, int nPixY,
                                  CoordinateFocusEnum focusCoord,
                                  ref int seriesI, out int pointI, out int distance)
    {
        bool found = false;
        pointI = -1;
        distance = -1;

        double minDist = Double.MaxValue;
        double currDist;

        int nSeries = SeriesCollection.Count;
        int startSeriesI = 0;
        int hitSeriesI = -1;

        if (seriesI >= 0 && seriesI < nSeries)
        {
            hitSeriesI = startSeriesI = seriesI;
            nSeries = seriesI + 1;
        }

        for (int j = startSeriesI; j < nSeries; j++)
        {
            var nPoints = SeriesCollection[j].PointData.GetPoints().Length;

            for (int i = 0; i < nPoints; i++)
            {
                currDist = GetPointPixelDist(j, i, focusCoord, nPixX, nPixY);

                if (currDist < minDist)
                {
                    seriesI = j; // seriesI is a [ref]. The returned value is the index of the target series.
                    pointI = i;
                    minDist = currDist;
                    found = true;
                }

            }
        }

        if (found)
        {
            distance = (int)Math.Round(minDist);
        }

        if (pointList != null && distance != 0)
        {
            int innerSeriesI = hitSeriesI;
            int innerPointI;
            int innerDist;
            if (pointList.FindNearestInGroup(nPixX, nPixY, minDist, ref innerSeriesI, out innerPointI, out innerDist))
            {
                seriesI = innerSeriesI;
                pointI = innerPointI;
                distance = innerDist;
                found = true;
            }
        }

        return found;
    }
}
