/*
 * Provides finiteness checks and clips a polyline to a rectangle. ClipPolyline clips each segment
 * on its own, then joins pieces that meet end to start into continuous runs.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;


internal partial class ChartMath
{
	public static bool IsFinite(double x)
	{
		return !double.IsNaN(x) && !double.IsNegativeInfinity(x) && !double.IsPositiveInfinity(x);
	}
	private static bool IsValidPointF(PointF point)
	{
		return !float.IsNaN(point.X) && !float.IsNaN(point.Y) &&
			!float.IsNegativeInfinity(point.X) && !float.IsNegativeInfinity(point.Y) &&
			!float.IsPositiveInfinity(point.X) && !float.IsPositiveInfinity(point.Y);
	}
	public static Array ClipPolyline(RectangleF rect, PointF[] points)
	{
		// Fewer than two points form no segment, so the result is null.
		if (points.Length <= 1)
		{
			return null;
		}
		ArrayList run = new ArrayList();
		for (int i = 0; i < points.Length - 1; i++)
		{
			PointF p = points[i];
			// Only the start point is checked here; a segment with an invalid start is dropped
			// entirely.
			if (ChartMath.IsValidPointF(p))
			{
				PointF p2 = points[i + 1];
				PointF[] segment = ChartMath.ClipLineSegment(rect, new PointF[]
				{
					p,
					p2
				});
				if (segment != null)
				{
					run.AddRange(segment);
				}
			}
		}
		PointF[] clipped = (PointF[])run.ToArray(typeof(PointF));
		run.Clear();
		ArrayList runs = new ArrayList();
		// Clipped points come in start/end pairs, so step by two; e.g. pairs (a,b),(b,c),(d,e)
		// give runs [a,b,c] and [d,e].
		for (int j = 0; j < clipped.Length; j += 2)
		{
			if (run.Count > 0)
			{
				if (clipped[j - 1].Equals(clipped[j]))
				{
					run.Add(clipped[j + 1]);
					continue;
				}
				else
				{
					runs.Add(run.ToArray(typeof(PointF)));
					run.Clear();
				}
			}
			run.Add(clipped[j]);
			run.Add(clipped[j + 1]);
		}
		if (run.Count > 0)
		{
			runs.Add(run.ToArray(typeof(PointF)));
		}
		if (runs.Count > 0)
		{
			return (PointF[][])runs.ToArray(typeof(PointF[]));
		}
		return null;
	}
	public static bool IsSpanTooLarge(double minX, double minY, double maxX, double maxY, ChartAxis xAxis, ChartAxis yAxis)
	{
		// Returns true when either data span exceeds the matching axis range by more than 10000
		// times, e.g. a span of 20000 over an axis range of 1.
		return (maxX - minX) / (xAxis.Maximum - xAxis.Minimum) > 10000.0 || (maxY - minY) / (yAxis.Maximum - yAxis.Minimum) > 10000.0;
	}
}
