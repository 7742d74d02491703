/*
 * Decides whether a pixel position hits a data point, a series or a series line of a ChartGroup.
 * Each test asks the group for the nearest series or point and its distance dy, then compares dy
 * with a tolerance chosen by chart type. Area and histogram charts, and some 3D plots, are instead
 * tested against polygons kept by the group's CoordinateMapper. A chart type missing from a switch
 * yields false.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;

internal class ChartHitTest
{
    public static bool HitTestDataPoint(ChartGroup chartGroup, int x, int y, ref int seriesIndex, ref int pointIndex)
    {
        int dy = -1;

        // dy is the distance the group reports from (x, y) to the nearest point. Pie, Bar and
        // Gantt count only a dy of zero as a hit.
        if (chartGroup.CoordToDataIndex(x, y, CoordinateFocusEnum.XandYCoord, ref seriesIndex, ref pointIndex, ref dy))
        {
            SmartPainterCore r = chartGroup.Chart.SmartPainter;

            ChartDataSeries cds = null;

            switch (chartGroup.ChartType)
            {
                case Chart2DTypeEnum.XYPlot:
                case Chart2DTypeEnum.Polar:
                case Chart2DTypeEnum.Radar:
                case Chart2DTypeEnum.Step:
                    cds = chartGroup.ChartData[seriesIndex];
                    // Line-type charts accept a hit within the symbol size, scaled like the drawn
                    // symbol.
                    return dy <= r.ScaleIfEnabled(cds.SymbolStyle.Size);

                case Chart2DTypeEnum.Pie:
                case Chart2DTypeEnum.Bar:
                case Chart2DTypeEnum.Gantt:
                    return dy == 0;

                case Chart2DTypeEnum.Bubble:
                    // Bubbles are tested against their drawn rectangle; an empty rectangle falls
                    // back to the exact-hit rule.
                    Rectangle rc = chartGroup.DataIndexToRect(seriesIndex, pointIndex);
                    if (rc.IsEmpty)
                        return (dy == 0);
                    return rc.Contains(x, y);

                case Chart2DTypeEnum.Candle:
                    cds = chartGroup.ChartData[seriesIndex];
                    // Integer division: a symbol size of 7 gives a tolerance of 3. This size is
                    // not scaled.
                    return dy <= (cds.SymbolStyle.Size / 2);

                case Chart2DTypeEnum.HiLo:
                case Chart2DTypeEnum.HiLoOpenClose:
                    cds = chartGroup.ChartData[seriesIndex];
                    // The tolerance is half the line thickness, also unscaled.
                    return dy <= (cds.LineStyle.Thickness / 2);
            }
        }
        return false;
    }

    /// <summary>
    /// Finds the series by point-in-polygon tests on stored shapes rather than by distance.
    /// </summary>
    private static bool CheckUsingPlotData(ChartGroup chartGroup, int x, int y, ref int seriesIndex)
    {
        bool found = false;
        CoordinateMapper cr = chartGroup.Mapper as CoordinateMapper;

        if (cr == null)
            return false;

        if (cr.ExtraItems != null && cr.ExtraItems.Count > 0)
        {
            if (chartGroup.ChartType == Chart2DTypeEnum.Area ||
                chartGroup.ChartType == Chart2DTypeEnum.Histogram)
            {
                // Scanned from the end, so where polygons overlap, the one stored last wins.
                for (int i = cr.ExtraItems.Count - 1; i >= 0; i--)
                {
                    GroupRenderer.PointSet ra = cr.ExtraItems[i] as GroupRenderer.PointSet;
                    if (ra != null)
                    {
                        if (ChartMath.IsPointInPolygon(ra.Points.Length, ra.Points, x, y))
                        {
                            seriesIndex = ra.SeriesIndex;
                            found = true;
                            break;
                        }
                    }
                }
            }
        }
        if (chartGroup.Is3DView && cr.pointList != null)
        {
            // An empty point list keeps whatever result the polygons above produced.
            if (cr.pointList.Count == 0)
                return found;

            for (int i = 0; i < cr.pointList.Count; i++)
            {
                PolygonShape ai = cr.pointList[i];
                if (ChartMath.IsPointInPolygon(ai.Points.Length, ai.Points, x, y))
                {
                    // A containing 3D polygon sets the series if none was found yet; otherwise it
                    // replaces the earlier result only when its AnchorX is higher. Example: the
                    // area polygons gave series 1 and a 3D polygon with AnchorX 3 contains the
                    // point, so the result becomes 3; one with AnchorX 0 is skipped and the scan
                    // goes on.
                    if (!found)
                    {
                        seriesIndex = ai.AnchorX;
                        found = true;
                        break;
                    }
                    else if (seriesIndex >= 0)
                    {
                        if (seriesIndex < ai.AnchorX)
                        {
                            seriesIndex = ai.AnchorX;
                            found = true;
                            break;
                        }
                    }
                }
            }
        }
        return found;
    }

	public static bool HitTestSeries(ChartGroup chartGroup, int x, int y, ref int seriesIndex)
	{
		int dy = -1;

        // && binds tighter than ||, so this reads as three alternatives: any Area chart, a 3D
        // XYPlot with a point list, or a Histogram whose mapper has ExtraSeries or a point list.
        if (chartGroup.ChartType == Chart2DTypeEnum.Area
            || chartGroup.ChartType == Chart2DTypeEnum.XYPlot && chartGroup.Is3DView && (chartGroup.Mapper != null && ((CoordinateMapper)chartGroup.Mapper).pointList != null)
            || chartGroup.ChartType == Chart2DTypeEnum.Histogram && chartGroup.Mapper != null && (((CoordinateMapper)chartGroup.Mapper).ExtraSeries != null || ((CoordinateMapper)chartGroup.Mapper).pointList != null)
            )
        {
            return CheckUsingPlotData(chartGroup, x, y, ref seriesIndex);
        }
		else if (chartGroup.CoordToSeriesIndex(x, y, PlotElementEnum.Series, ref seriesIndex, ref dy))
		{
			SmartPainterCore r = chartGroup.Chart.SmartPainter;

			switch (chartGroup.ChartType)
			{
				case Chart2DTypeEnum.XYPlot:
                case Chart2DTypeEnum.Polar:
                case Chart2DTypeEnum.Radar:
                case Chart2DTypeEnum.Step:
					ChartDataSeries cds = chartGroup.ChartData[seriesIndex];
					// Lines get two pixels of slack on top of their scaled thickness. For example,
					// thickness 1 with no scaling accepts dy up to 3.
					return dy <= (r.ScaleIfEnabled(cds.LineStyle.Thickness) + 2f);
				
				case Chart2DTypeEnum.Pie:
				case Chart2DTypeEnum.Bar:
				case Chart2DTypeEnum.Bubble:
                case Chart2DTypeEnum.HiLo:
                case Chart2DTypeEnum.HiLoOpenClose:
				case Chart2DTypeEnum.Candle:
                case Chart2DTypeEnum.Gantt:
					return dy == 0;
			}
		}
		return false;
	}
	


	public static bool HitTestLine(ChartGroup chartGroup, int x, int y, int dotsTolerance, ref int seriesIndex)
	{
		int dy = -1;

        // Line-like charts search by series, the others by points.
        PlotElementEnum _pe = PlotElementEnum.Points;
        if (chartGroup.ChartType == Chart2DTypeEnum.XYPlot || chartGroup.ChartType == Chart2DTypeEnum.Step || 
            chartGroup.ChartType == Chart2DTypeEnum.Polar || chartGroup.ChartType == Chart2DTypeEnum.Radar ||
            chartGroup.ChartType == Chart2DTypeEnum.Histogram)
        {
            _pe = PlotElementEnum.Series;
        }

		if (chartGroup.CoordToSeriesIndex(x, y, _pe, ref seriesIndex, ref dy))
		{
			switch (chartGroup.ChartType)
			{
				case Chart2DTypeEnum.XYPlot:
                case Chart2DTypeEnum.Polar:
                case Chart2DTypeEnum.Radar:
                case Chart2DTypeEnum.Step:
                case Chart2DTypeEnum.Histogram:
					ChartDataSeries cds = chartGroup.ChartData[seriesIndex];
					// The caller's dotsTolerance is added to the unscaled line thickness.
					return dy <= (cds.LineStyle.Thickness + dotsTolerance);
				
				case Chart2DTypeEnum.Pie:
				case Chart2DTypeEnum.Bar:
                case Chart2DTypeEnum.Gantt:
					return dy == 0;

				case Chart2DTypeEnum.Area:
				case Chart2DTypeEnum.Bubble:
				case Chart2DTypeEnum.HiLo:
				case Chart2DTypeEnum.HiLoOpenClose:
				case Chart2DTypeEnum.Candle:
					// Shapes without a line width use dotsTolerance alone.
					return dy <= dotsTolerance;
			}
		}
		return false;
	}


}
