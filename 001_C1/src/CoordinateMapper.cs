/*
 * Converts between chart data values and screen pixels for one chart group, and answers hit tests
 * against the plotted data. SetScaling stores the per-axis scale and offset and then calls
 * UpdateBounds, which caches the axis limits and log flags. Every later range check and conversion
 * reads these cached fields. Until UpdateBounds runs, the bounds are NaN, so every range check
 * returns false. Hit testing comes in two families: nearest-point searches (TryFindFocus,
 * FindNearestPoint, with histogram bars handled by IsInsideHistogramBar and TryFindNearestBin) and
 * nearest-line searches (TryFindNearest, FindNearestSegment, TryGetSeriesDistance). The line
 * searches measure pixel distance through GetNearestSegmentDistance. Each family uses the Points
 * records when that list is non-null and the series point data otherwise, and in 3D views both
 * shift targets by GetDepthOffset.
 */
using System;
using System.Drawing;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

internal class CoordinateMapper : GroupRenderer
{

	/// <summary>
	/// When true, data X runs along the screen's vertical and data Y along its horizontal; ScaleX
	/// and OffsetX always belong to the screen horizontal, so they act on data Y while swapped.
	/// </summary>
	internal bool IsSwapped;

	/// <summary>
	/// Pixel offsets added after scaling, so a value v lands at v * Scale + Offset on that screen
	/// axis.
	/// </summary>
	internal double OffsetX;

	internal double OffsetY;

	/// <summary>
	/// Per-series, per-point symbol sizes in pixels, read by GetSymbolBounds; a null row, or a size
	/// of zero or less, leaves the base symbol bounds as they are.
	/// </summary>
	private int[][] pointSizes;

	/// <summary>
	/// Shapes behind GetCount, GetPointAt and GetPointsF; while null, these report zero,
	/// Point.Empty and null.
	/// </summary>
	internal PolygonShapeList pointList;

	/// <summary>
	/// Cached by UpdateBounds; when set, values pass through the X or Y log scaling before the
	/// linear scale and offset.
	/// </summary>
	protected bool xIsLogarithmic;

	protected bool yIsLogarithmic;

	/// <summary>
	/// Defaults of one let a mapper that never had SetScaling called map values without stretching
	/// them.
	/// </summary>
	internal double ScaleX = 1d;

	internal double ScaleY = 1d;

	/// <summary>
	/// NaN until UpdateBounds runs; any comparison with NaN is false, so ContainsPoint and
	/// IsInRange reject every point before then.
	/// </summary>
	private double minX = double.NaN;

	private double maxX = double.NaN;

	private double minY = double.NaN;

	private double maxY = double.NaN;

	internal CoordinateMapper(ChartPanel panel, ChartGroup group) : base(panel, group)
	{
	}

	/// <summary>
	/// The first pair applies to data X and the second to data Y; when swapped, the pairs trade
	/// places, so with firstScale 2 and secondScale 3 swapping gives ScaleX 3 and ScaleY 2.
	/// </summary>
	internal void SetScaling(bool swapped, double firstScale, double secondScale, double firstOffset, double secondOffset)
	{
		IsSwapped = swapped;
		if (swapped)
		{
			ScaleX = secondScale;
			ScaleY = firstScale;
			OffsetX = secondOffset;
			OffsetY = firstOffset;
		}
		else
		{
			ScaleX = firstScale;
			ScaleY = secondScale;
			OffsetX = firstOffset;
			OffsetY = secondOffset;
		}
		// Refreshes the cached axis limits and log flags on every scale change, so range checks
		// never use limits from an earlier layout.
		UpdateBounds();
	}

	/// <summary>
	/// The array is kept by reference, so later changes the caller makes to it show up in
	/// GetSymbolBounds.
	/// </summary>
	internal void SetPointSizes(int[][] sizes)
	{
		pointSizes = sizes;
	}

	internal void UpdateBounds()
	{
		// X limits and the X log flag always come from AxisX, whatever the group.
		minX = Context.Layout.AxisX.Minimum;
		maxX = Context.Layout.AxisX.Maximum;
		xIsLogarithmic = Context.Layout.AxisX.LogScale;
		// When the data source's Group is Group1 of its ChartGroups, the Y bounds and log flag
		// come from Layout.AxisY2 instead of Layout.AxisY.
		if (ChartDataSource.Group.Equals(ChartDataSource.ChartControl.ChartGroups.Group1))
		{
			minY = Context.Layout.AxisY2.Minimum;
			maxY = Context.Layout.AxisY2.Maximum;
			yIsLogarithmic = Context.Layout.AxisY2.LogScale;
			return;
		}
		minY = Context.Layout.AxisY.Minimum;
		maxY = Context.Layout.AxisY.Maximum;
		yIsLogarithmic = Context.Layout.AxisY.LogScale;
	}

	/// <summary>
	/// Both ends are inclusive: with X limits 0 to 10, x = 10 is in range and 10.0001 is not; the
	/// values are in axis units, not in log space.
	/// </summary>
	public override bool IsInRange(double x, double y)
	{
		if (x >= minX && x <= maxX && y >= minY)
		{
			return y <= maxY;
		}
		return false;
	}

	/// <summary>
	/// Same inclusive test as IsInRange, for callers inside this class.
	/// </summary>
	internal bool ContainsPoint(double x, double y)
	{
		if (x >= minX && x <= maxX && y >= minY)
		{
			return y <= maxY;
		}
		return false;
	}

	/// <summary>
	/// Takes coordinates that may already be in log space and unscales each log axis back to axis
	/// units before the inclusive range check.
	/// </summary>
	private bool ContainsRawPoint(double x, double y)
	{
		if (xIsLogarithmic)
		{
			x = base.UnscaleX(x);
		}
		if (yIsLogarithmic)
		{
			y = UnscaleY(y);
		}
		return ContainsPoint(x, y);
	}

	/// <summary>
	/// Tests a vertical span at x from y1 to y2 for overlap with the Y limits. With limits 0 to 10,
	/// the span y1 = -5, y2 = 15 passes through the else branch because y2 &gt;= 0, while y1 = 12,
	/// y2 = 14 fails because neither end is at or below 10.
	/// </summary>
	internal bool IntersectsSegment(double x, double y1, double y2)
	{
		bool intersects = false;
		if (x >= minX && x <= maxX)
		{
			if (y1 >= minY)
			{
				intersects = y1 <= maxY || y2 <= maxY;
			}
			else
			{
				intersects = y2 >= minY;
			}
		}
		return intersects;
	}

	/// <summary>
	/// Works in this order: log scaling, then the swap, then scale and offset. A value of zero or
	/// less on a log axis has no logarithm, so it becomes 0 and skips the scale-and-offset step for
	/// that slot. Example, unswapped and linear: x = 5, ScaleX = 2, OffsetX = 40 gives a screen x
	/// of 50.
	/// </summary>
	protected DataPoint ToScreenPointD(double x, double y)
	{
		bool xValid = true;
		bool yValid = true;
		if (xIsLogarithmic)
		{
			if (x > 0.0)
			{
				x = ScaleXValue(x);
			}
			else
			{
				x = 0.0;
				xValid = false;
			}
		}
		if (yIsLogarithmic)
		{
			if (y > 0.0)
			{
				y = ScaleYValue(y);
			}
			else
			{
				y = 0.0;
				yValid = false;
			}
		}
		// The swap comes before scaling because ScaleX and OffsetX describe the screen horizontal,
		// not data X.
		if (IsSwapped)
		{
			double temp = x;
			x = y;
			y = temp;
		}
		if (xValid)
		{
			x = x * ScaleX + OffsetX;
		}
		if (yValid)
		{
			y = y * ScaleY + OffsetY;
		}
		return new DataPoint(x, y);
	}

	public PointF ToScreenPointF(double x, double y)
	{
		return ToScreenPointD(x, y).ToPointF();
	}

	public override Point ToScreenPoint(double x, double y)
	{
		return ToScreenPointD(x, y).ToPoint();
	}

	/// <summary>
	/// Inverts ToScreenPointD in reverse order: remove the offset, divide by the scale, undo the
	/// log scaling, then swap back. A pixel x of 50 with OffsetX 40 and ScaleX 2 gives 5.
	/// </summary>
	public override DataPoint GetDataValue(int x, int y)
	{
		double valueX = ((double)x - OffsetX) / ScaleX;
		double valueY = ((double)y - OffsetY) / ScaleY;
		if (xIsLogarithmic)
		{
			valueX = base.UnscaleX(valueX);
		}
		if (yIsLogarithmic)
		{
			valueY = UnscaleY(valueY);
		}
		DataPoint result;
		if (IsSwapped)
		{
			result = new DataPoint(valueY, valueX);
		}
		else
		{
			result = new DataPoint(valueX, valueY);
		}
		return result;
	}

	/// <summary>
	/// Returns OriginPoint for an invalid value, for a value outside the axis limits unless
	/// AllowOutOfRange is set, and for a value that has no matching record when Points exists.
	/// </summary>
	public override Point GetScreenPoint(int seriesIndex, int pointIndex)
	{
		DataPoint value = GetValueAt(seriesIndex, pointIndex);
		if (!IsValidPoint(value))
		{
			return OriginPoint;
		}
		// Points outside the axis bounds map to OriginPoint unless ChartGroup.AllowOutOfRange is set.
		if (!ChartGroup.AllowOutOfRange && !ContainsPoint(value.X, value.Y))
		{
			return OriginPoint;
		}
		// When records exist, the first record of this series with an equal X supplies the Y that
		// is drawn, replacing the series value.
		if (Points != null)
		{
			int count = Points.Count;
			int i;
			for (i = 0; i < count; i++)
			{
				PointRecord record = Points[i];
				if (record.SeriesIndex == seriesIndex && record.X == value.X)
				{
					value.Y = record.Y;
					break;
				}
			}
			// i equals count only when the loop finished without a break, meaning no record
			// matched.
			if (i == count)
			{
				return OriginPoint;
			}
		}
		Point point = ToScreenPoint(value.X, value.Y);
		// In 3D, a group whose draw order index is 0 gets the deepest shift, GroupCount - 1 steps.
		// For Bar, Area, Step and Histogram types, a fraction spreads the series across that step:
		// with 4 visible series and 1 before this one, stacked gives 1/4 and unstacked gives 1 -
		// 2/4 = 0.5. Excluded series are not counted.
		if (Context.view3D.Has3DDepth)
		{
			if (ChartGroup.Is3DView)
			{
				int depthIndex = Context.view3D.GroupCount - Context.GetDrawOrderIndex(ChartGroup) - 1;
				float fraction = 0f;
				if (ChartGroup.ChartType == Chart2DTypeEnum.Bar || ChartGroup.ChartType == Chart2DTypeEnum.Area || ChartGroup.ChartType == Chart2DTypeEnum.Step || ChartGroup.ChartType == Chart2DTypeEnum.Histogram)
				{
					int visibleCount = 0;
					int precedingCount = 0;
					for (int j = 0; j < SeriesCollection.Count; j++)
					{
						if (GetSeries(j).Display != SeriesDisplayEnum.Exclude)
						{
							if (j < seriesIndex)
							{
								precedingCount++;
							}
							visibleCount++;
						}
					}
					if (visibleCount != 0)
					{
						if (ChartGroup.Stacked)
						{
							fraction = (float)precedingCount / (float)visibleCount;
						}
						else
						{
							fraction = 1f - (float)(precedingCount + 1) / (float)visibleCount;
						}
					}
				}
				float shiftX = Context.view3D.StepX * ((float)depthIndex + fraction);
				float shiftY = Context.view3D.StepY * ((float)depthIndex + fraction);
				point.X = (int)((float)point.X + shiftX);
				point.Y = (int)((float)point.Y + shiftY);
			}
			else if (ChartGroup.Chart.ChartGroups.ChartGroupsCollection.IndexOf(ChartGroup) != 0)
			{
				point.X = (int)(point.X + Context.view3D.OffsetX);
				point.Y = (int)(point.Y + Context.view3D.OffsetY);
			}
		}
		return point;
	}

	/// <summary>
	/// Returns the same shift that GetScreenPoint adds, as a float offset instead of applying it;
	/// hit tests use it so targets and segments line up with the drawn 3D positions. Example:
	/// GroupCount 3, draw order 0, StepX 5 and fraction 0.5 give X = 5 * 2.5 = 12.5.
	/// </summary>
	private PointF GetDepthOffset(int seriesIndex)
	{
		PointF result = PointF.Empty;
		if (Context.view3D.Has3DDepth)
		{
			if (ChartGroup.Is3DView)
			{
				int depthIndex = Context.view3D.GroupCount - Context.GetDrawOrderIndex(ChartGroup) - 1;
				float fraction = 0f;
				if (ChartGroup.ChartType == Chart2DTypeEnum.Bar || ChartGroup.ChartType == Chart2DTypeEnum.Area || ChartGroup.ChartType == Chart2DTypeEnum.Step || ChartGroup.ChartType == Chart2DTypeEnum.Histogram)
				{
					int visibleCount = 0;
					int precedingCount = 0;
					for (int i = 0; i < SeriesCollection.Count; i++)
					{
						if (GetSeries(i).Display != SeriesDisplayEnum.Exclude)
						{
							if (i < seriesIndex)
							{
								precedingCount++;
							}
							visibleCount++;
						}
					}
					if (visibleCount != 0)
					{
						if (ChartGroup.Stacked)
						{
							fraction = (float)precedingCount / (float)visibleCount;
						}
						else
						{
							fraction = 1f - (float)(precedingCount + 1) / (float)visibleCount;
						}
					}
				}
				float x = Context.view3D.StepX * ((float)depthIndex + fraction);
				float y = Context.view3D.StepY * ((float)depthIndex + fraction);
				result.X = x;
				result.Y = y;
			}
			else if (ChartGroup.Chart.ChartGroups.ChartGroupsCollection.IndexOf(ChartGroup) != 0)
			{
				result.X = Context.view3D.OffsetX;
				result.Y = Context.view3D.OffsetY;
			}
		}
		return result;
	}

	/// <summary>
	/// Replaces the base bounds with a square of the stored size, centred on the same spot and
	/// clipped to the panel. A 10 by 10 box at (0,0) with size 6 becomes a 6 by 6 box at (2,2). An
	/// out-of-range index throws before anything changes, and the empty catch then returns the base
	/// bounds.
	/// </summary>
	public override RectangleF GetSymbolBounds(int seriesIndex, int pointIndex)
	{
		RectangleF result = base.GetSymbolBounds(seriesIndex, pointIndex);
		if (pointSizes != null && !result.IsEmpty)
		{
			try
			{
				int[] sizes = pointSizes[seriesIndex];
				if (sizes != null)
				{
					int size = 0;
					if (pointSizes[seriesIndex] != null)
					{
						size = sizes[pointIndex];
					}
					if (size > 0)
					{
						result.X += (result.Width - (float)size) / 2f;
						result.Y += (result.Height - (float)size) / 2f;
						result.Width = size;
						result.Height = size;
						result.Intersect(Context.Bounds);
					}
				}
			}
			catch
			{
			}
		}
		return result;
	}

	/// <summary>
	/// Gives the unit direction from the panel centre, taken as the midpoint of its edges, for the
	/// point's value; an invalid value gives EmptyValue.
	/// </summary>
	public override DataPoint GetLocalValue(int seriesIndex, int pointIndex)
	{
		ChartPanel panel = Context;
		DataPoint value = ToDoubleValue(seriesIndex, pointIndex);
		if (!IsValidPoint(value))
		{
			return EmptyValue;
		}
		DataPoint center = new DataPoint((panel.LeftEdge + panel.RightEdge) / 2, (panel.TopEdge + panel.BottomEdge) / 2);
		center = GroupRenderer.GetUnitDirection(value.X, value.Y, center.X, center.Y);
		return center;
	}

	/// <summary>
	/// Returns a unit vector perpendicular to the line from the nearest valid earlier point to the
	/// nearest valid later point, turned toward the side this point lies on. A missing neighbour is
	/// replaced by the point itself. If both neighbours are missing, the result is EmptyValue.
	/// </summary>
	public override DataPoint GetRawValue(int seriesIndex, int pointIndex)
	{
		DataPoint value = ToDoubleValue(seriesIndex, pointIndex);
		if (!IsValidPoint(value))
		{
			return EmptyValue;
		}
		DataPoint previous = EmptyValue;
		int i;
		// The first probe is pointIndex - 1 because the update runs before the next test; the scan
		// stops at index 0 or at the first valid point.
		for (i = pointIndex; i > 0 && !IsValidPoint(previous); i--, previous = ToDoubleValue(seriesIndex, i))
		{
		}
		DataPoint next = EmptyValue;
		// The forward scan mirrors the backward one, probing from pointIndex + 1 up to the last
		// index.
		for (i = pointIndex; i < GetSeries(seriesIndex).PointData.Length - 1 && !IsValidPoint(next); i++, next = ToDoubleValue(seriesIndex, i))
		{
		}
		if (!IsValidPoint(previous) && !IsValidPoint(next))
		{
			return EmptyValue;
		}
		if (!IsValidPoint(previous))
		{
			previous = value;
		}
		else if (!IsValidPoint(next))
		{
			next = value;
		}
		next.X -= previous.X;
		next.Y -= previous.Y;
		// Example: previous (0,0), next (2,0), value (1,1). The chord angle is 0 and the angle to
		// the value is 45 degrees, which is not smaller, so 90 degrees is added and the result is
		// (0,1), pointing toward the bulge.
		double angle = Math.Atan2(next.Y, next.X);
		if (Math.Atan2(value.Y - previous.Y, value.X - previous.X) >= angle)
		{
			angle += Math.PI / 2.0;
		}
		else
		{
			angle -= Math.PI / 2.0;
		}
		value.X = Math.Cos(angle);
		value.Y = Math.Sin(angle);
		return value;
	}

	/// <summary>
	/// Walks the Points records, with a negative seriesIndex meaning any series, and picks the
	/// closest record to the pixel (x,y). Distances are squared pixels for XandYCoord and data
	/// units for single-axis focus, and become rounded pixels at the end. On success, seriesIndex
	/// and pointIndex name the winner.
	/// </summary>
	public virtual bool FindNearestPoint(int x, int y, CoordinateFocusEnum focus, ref int seriesIndex, out int pointIndex, out int distance)
	{
		bool result = false;
		pointIndex = -1;
		distance = -1;
		DataPoint target = GetDataValue(x, y);
		DataPoint delta = EmptyValue;
		double best = double.MaxValue;
		double current = 0.0;
		// Histogram state: 0 means untested, 1 means a bar histogram was handled, and -1 means an
		// ordinary series was seen, which turns off histogram checks for all later records.
		int histogramState = 0;
		int bestIndex = -1;
		int count = Points.Count;
		PointRecord record = null;
		for (int i = 0; i < count; i++)
		{
			record = Points[i];
			if (record.SeriesIndex < 0 || record.SeriesIndex >= SeriesCollection.Count)
			{
				continue;
			}
			if (seriesIndex < 0 || record.SeriesIndex == seriesIndex)
			{
				// For 3D bars, the target is recomputed per record with that series' depth offset
				// removed, so the hit matches the shifted bars.
				if (Context.view3D.Has3DDepth && ChartGroup.Is3DView && ChartGroup.ChartType == Chart2DTypeEnum.Bar)
				{
					PointF depthOffset = GetDepthOffset(record.SeriesIndex);
					target = GetDataValue((int)((float)x - depthOffset.X), (int)((float)y - depthOffset.Y));
				}
				if (histogramState >= 0)
				{
					ChartDataSeries series = SeriesCollection[record.SeriesIndex];
					if (series.HasIntervalBins)
					{
						DisplayTypeEnum displayType = series.Histogram.DisplayType;
						if (!displayType.Equals(DisplayTypeEnum.FrequencyGraph))
						{
							histogramState = 1;
							int groupStart = i;
							int groupEnd = i + 1;
							PointRecord other = null;
							// Collects the run of consecutive records from this series as bin
							// edges; the run ends at the first record of another series.
							for (; groupEnd < count; groupEnd++)
							{
								other = Points[groupEnd];
								if (other.SeriesIndex != record.SeriesIndex)
								{
									break;
								}
							}
							DataPoint[] bins = new DataPoint[groupEnd - i];
							int binIndex = 0;
							while (i < groupEnd)
							{
								other = Points[i];
								bins[binIndex].X = other.X;
								bins[binIndex].Y = other.Y;
								binIndex++;
								i++;
							}
							// The outer loop's i++ then lands exactly on the first record after
							// the run; when the run reaches the end, i stays at count and the loop
							// ends.
							if (i > 0 && i < count)
							{
								i--;
							}
							// A hit inside a bar ends the search at once: the test is rerun
							// against the full series data with X focus, which sets pointIndex and
							// a distance of 0.
							if (IsInsideHistogramBar(target, series, focus, bins, record.SeriesIndex, ref pointIndex, ref distance))
							{
								seriesIndex = record.SeriesIndex;
								bins = series.PointData.GetPoints();
								return IsInsideHistogramBar(target, series, CoordinateFocusEnum.XCoord, bins, seriesIndex, ref pointIndex, ref distance);
							}
							if (!TryFindNearestBin(x, y, series, target, record.SeriesIndex, focus, bins, ref best, ref groupEnd, ref pointIndex, bypassXCheck: true))
							{
								continue;
							}
							// The bin index found within the run is turned into a record index by
							// adding the run's start.
							bestIndex = groupStart + pointIndex;
							result = true;
							continue;
						}
					}
					histogramState = -1;
				}
				// Records are compared in log space: the record is unscaled for the range check,
				// and the target is scaled with ScaleXValue or ScaleYValue to match before
				// subtracting.
				if (ContainsRawPoint(record.X, record.Y))
				{
					switch (focus)
					{
					case CoordinateFocusEnum.XandYCoord:
						if (IsSwapped)
						{
							// While swapped, data Y runs along the screen horizontal, so the Y
							// difference is scaled by ScaleX and the X difference by ScaleY.
							if (xIsLogarithmic)
							{
								delta.X = (record.Y - ScaleXValue(target.Y)) * ScaleX;
							}
							else
							{
								delta.X = (record.Y - target.Y) * ScaleX;
							}
							if (yIsLogarithmic)
							{
								delta.Y = (record.X - ScaleYValue(target.X)) * ScaleY;
							}
							else
							{
								delta.Y = (record.X - target.X) * ScaleY;
							}
						}
						else
						{
							if (xIsLogarithmic)
							{
								delta.X = (record.X - ScaleXValue(target.X)) * ScaleX;
							}
							else
							{
								delta.X = (record.X - target.X) * ScaleX;
							}
							if (yIsLogarithmic)
							{
								delta.Y = (record.Y - ScaleYValue(target.Y)) * ScaleY;
							}
							else
							{
								delta.Y = (record.Y - target.Y) * ScaleY;
							}
						}
						current = delta.X * delta.X + delta.Y * delta.Y;
						break;
					case CoordinateFocusEnum.XCoord:
						if (xIsLogarithmic)
						{
							current = Math.Abs(record.X - ScaleXValue(target.X));
						}
						else
						{
							current = Math.Abs(record.X - target.X);
						}
						break;
					case CoordinateFocusEnum.YCoord:
						if (yIsLogarithmic)
						{
							current = Math.Abs(record.Y - ScaleYValue(target.Y));
						}
						else
						{
							current = Math.Abs(record.Y - target.Y);
						}
						break;
					}
					// A strict comparison keeps the earliest record when distances tie.
					if (current < best)
					{
						bestIndex = i;
						best = current;
						result = true;
					}
				}
			}
		}
		if (result)
		{
			// Squared pixels become pixels through the square root, for example (3,4) gives 25 and
			// then 5. Single-axis data distances are multiplied by the scale of the screen axis
			// they lie on.
			switch (focus)
			{
			case CoordinateFocusEnum.XandYCoord:
				best = Math.Sqrt(best);
				break;
			case CoordinateFocusEnum.XCoord:
				best = ((!IsSwapped) ? Math.Abs(ScaleX * best) : Math.Abs(ScaleY * best));
				break;
			case CoordinateFocusEnum.YCoord:
				best = ((!IsSwapped) ? Math.Abs(ScaleY * best) : Math.Abs(ScaleX * best));
				break;
			}
			distance = (int)Math.Round(best);
		}
		// Turns the winning record into a point index: the series is taken from the record, and
		// its point data is searched by X.
		if (bestIndex < 0 || bestIndex >= Points.Count)
		{
			return result;
		}
		record = Points[bestIndex];
		seriesIndex = record.SeriesIndex;
		ChartDataSeries nearestSeries = SeriesCollection[seriesIndex];
		DataPoint[] points = nearestSeries.PointData.GetPoints();
		if (histogramState > 0)
		{
			if (nearestSeries.Histogram.DisplayType.Equals(DisplayTypeEnum.FrequencyGraph))
			{
				points = Chart2DPainter.BuildStepPoints(points, nearestSeries);
			}
			else
			{
				// For bar histograms, the bin search is rerun against the whole series with X
				// focus and sets pointIndex itself.
				bestIndex = seriesIndex;
				TryFindNearestBin(x, y, nearestSeries, target, seriesIndex, CoordinateFocusEnum.XCoord, points, ref best, ref bestIndex, ref pointIndex, bypassXCheck: false);
				return result;
			}
		}
		int length = points.Length;
		bestIndex = 0;
		while (bestIndex < length)
		{
			// The first point with an equal X wins, so a repeated X resolves to its earliest
			// index; if none matches, pointIndex keeps its earlier value.
			if (points[bestIndex].X == record.X && ContainsPoint(record.X, record.Y))
			{
				pointIndex = bestIndex;
				break;
			}
			bestIndex++;
		}
		return result;
	}

	/// <summary>
	/// Bar i covers the open interval from bins[i].X to bins[i+1].X, with height bins[i].Y; the
	/// last entry is only a right edge. Bins outside the axis limits are skipped. Example: edges at
	/// X 0, 10, 20 with heights 5 and 8, and target (12,3) under XandYCoord, hit bar 1 because 3 is
	/// at most 8. That sets pointIndex to 1 and distance to 0.
	/// </summary>
	private bool IsInsideHistogramBar(DataPoint target, ChartDataSeries series, CoordinateFocusEnum focus, DataPoint[] bins, int seriesIndex, ref int pointIndex, ref int distance)
	{
		double baseline = YScale.Minimum;
		if (bins == null)
		{
			return false;
		}
		if (focus.Equals(CoordinateFocusEnum.YCoord))
		{
			if (target.Y < baseline)
			{
				return false;
			}
		}
		else if (target.X < bins[0].X || target.X > bins[bins.Length - 1].X)
		{
			return false;
		}
		bool inside = false;
		for (int i = 0; i < bins.Length - 1; i++)
		{
			if (!ContainsPoint(bins[i].X, bins[i].Y))
			{
				continue;
			}
			// Under Y focus, X position is ignored, so the first in-range bin whose height reaches
			// the target wins.
			if (focus.Equals(CoordinateFocusEnum.YCoord))
			{
				inside = (target.Y >= 0.0 && target.Y <= bins[i].Y);
			}
			else if (target.X > bins[i].X && target.X < bins[i + 1].X)
			{
				if (focus.Equals(CoordinateFocusEnum.XCoord))
				{
					inside = true;
				}
				else if (focus.Equals(CoordinateFocusEnum.XandYCoord))
				{
					inside = (target.Y >= baseline && target.Y <= bins[i].Y);
				}
			}
			if (inside)
			{
				pointIndex = i;
				distance = 0;
				break;
			}
		}
		return inside;
	}

	/// <summary>
	/// Measures the pixel distance from (x,y) to two polylines: the step outline built from the
	/// bins, and a copy of the bins with every point after the first pinned to the Y minimum. The
	/// closer of the two is converted to the same units the callers keep in best. The best fields
	/// are updated only when that value beats best.
	/// </summary>
	private bool TryFindNearestBin(int x, int y, ChartDataSeries series, DataPoint target, int seriesIndex, CoordinateFocusEnum focus, DataPoint[] bins, ref double best, ref int bestSeries, ref int bestPoint, bool bypassXCheck)
	{
		bool result = false;
		if (bins == null)
		{
			return false;
		}
		double baseline = YScale.Minimum;
		DataPoint[] baselinePoints = (DataPoint[])bins.Clone();
		for (int i = 1; i < baselinePoints.Length; i++)
		{
			baselinePoints[i].Y = baseline;
		}
		bins = Chart2DPainter.BuildStepPoints(bins, series);
		int stepIndex = -1;
		int baseIndex = -1;
		double stepDistance = double.MaxValue;
		double baseDistance = double.MaxValue;
		bool baseFound = GetNearestSegmentDistance(x, y, series, baselinePoints, ref baseDistance, ref baseIndex);
		bool stepFound = GetNearestSegmentDistance(x, y, series, bins, ref stepDistance, ref stepIndex);
		if (!baseFound)
		{
			baseDistance = double.MaxValue;
		}
		if (!stepFound)
		{
			stepDistance = double.MaxValue;
		}
		// Step segment indices map back to bins: an even segment 2k gives bin k, and for an odd
		// one, such as 3, the bin is 2 when target.X <= bins[3].X and 1 otherwise. A baseline win
		// keeps the baseline segment index unmapped.
		if (stepDistance < baseDistance)
		{
			if (!bypassXCheck)
			{
				stepIndex = ((stepIndex % 2 == 0) ? (stepIndex / 2) : ((target.X <= bins[stepIndex].X) ? ((stepIndex + 1) / 2) : (stepIndex / 2)));
			}
		}
		else
		{
			stepDistance = baseDistance;
			stepIndex = baseIndex;
		}
		// XandYCoord is squared to match the squared pixels callers compare against, while
		// single-axis focus is divided into data units; a zero scale gives MaxValue, so that bin
		// never wins.
		switch (focus)
		{
		case CoordinateFocusEnum.XandYCoord:
			stepDistance *= stepDistance;
			break;
		case CoordinateFocusEnum.XCoord:
			stepDistance = (IsSwapped ? ((ScaleY == 0.0) ? double.MaxValue : (stepDistance / ScaleY)) : ((ScaleX == 0.0) ? double.MaxValue : (stepDistance / ScaleX)));
			break;
		case CoordinateFocusEnum.YCoord:
			stepDistance = (IsSwapped ? ((ScaleX == 0.0) ? double.MaxValue : (stepDistance / ScaleX)) : ((ScaleY == 0.0) ? double.MaxValue : (stepDistance / ScaleY)));
			break;
		}
		if (stepDistance < best)
		{
			bestSeries = seriesIndex;
			bestPoint = stepIndex;
			best = stepDistance;
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Delegates to FindNearestPoint when records exist; otherwise it scans each displayed series'
	/// own point data. A seriesIndex within range limits the search to that series, and otherwise
	/// it receives the winning series.
	/// </summary>
	public override bool TryFindFocus(int x, int y, CoordinateFocusEnum focus, ref int seriesIndex, out int pointIndex, out int distance)
	{
		if (Points != null)
		{
			return FindNearestPoint(x, y, focus, ref seriesIndex, out pointIndex, out distance);
		}
		bool result = false;
		pointIndex = -1;
		distance = -1;
		DataPoint delta = EmptyValue;
		double best = double.MaxValue;
		double current = 0.0;
		int end = SeriesCollection.Count;
		// In 3D the target is left empty here because each series recomputes it with its own depth
		// offset inside the loop.
		DataPoint target = ((ChartGroup.Is3DView && Context.view3D.Has3DDepth) ? DataPoint.Empty : GetDataValue(x, y));
		int i = 0;
		if (seriesIndex >= 0 && seriesIndex < end)
		{
			i = seriesIndex;
			end = seriesIndex + 1;
		}
		for (; i < end; i++)
		{
			PointF depthOffset = PointF.Empty;
			if (ChartGroup.Is3DView && Context.view3D.Has3DDepth)
			{
				depthOffset = GetDepthOffset(i);
				target = GetDataValue((int)((float)x - depthOffset.X), (int)((float)y - depthOffset.Y));
			}
			ChartDataSeries series = SeriesCollection[i];
			if (!IsDisplayed(series))
			{
				continue;
			}
			DataPoint[] points = series.PointData.GetPoints();
			if (series.HasIntervalBins)
			{
				DisplayTypeEnum displayType = series.Histogram.DisplayType;
				// Bar histograms and stepped frequency graphs are tested as bars and bins. Other
				// interval-bin display types are turned into step points and then tested as
				// ordinary points.
				if (displayType.Equals(DisplayTypeEnum.Histogram) || displayType.Equals(DisplayTypeEnum.SteppedFrequencyGraph))
				{
					if (IsInsideHistogramBar(target, series, focus, points, i, ref pointIndex, ref distance))
					{
						seriesIndex = i;
						return true;
					}
					if (!TryFindNearestBin(x, y, series, target, i, focus, points, ref best, ref seriesIndex, ref pointIndex, bypassXCheck: false))
					{
						continue;
					}
					result = true;
					continue;
				}
				points = Chart2DPainter.BuildStepPoints(points, series);
			}
			int length = points.Length;
			for (int j = 0; j < length; j++)
			{
				DataPoint point = points[j];
				// Holes in either coordinate, and points outside the axis limits, can never be
				// chosen.
				if (series.IsHole(point.X) || series.IsHole(point.Y) || !ContainsPoint(point.X, point.Y))
				{
					continue;
				}
				switch (focus)
				{
				case CoordinateFocusEnum.XandYCoord:
					if (IsSwapped)
					{
						// On a log axis, the difference is taken as the scaled ratio of point to
						// target, not as a subtraction of raw values.
						if (xIsLogarithmic)
						{
							delta.X = ScaleXValue(point.Y / target.Y) * ScaleX;
						}
						else
						{
							delta.X = (point.Y - target.Y) * ScaleX;
						}
						if (yIsLogarithmic)
						{
							delta.Y = ScaleYValue(point.X / target.X) * ScaleY;
						}
						else
						{
							delta.Y = (point.X - target.X) * ScaleY;
						}
					}
					else
					{
						if (xIsLogarithmic)
						{
							delta.X = ScaleXValue(point.X / target.X) * ScaleX;
						}
						else
						{
							delta.X = (point.X - target.X) * ScaleX;
						}
						if (yIsLogarithmic)
						{
							delta.Y = ScaleYValue(point.Y / target.Y) * ScaleY;
						}
						else
						{
							delta.Y = (point.Y - target.Y) * ScaleY;
						}
					}
					current = delta.X * delta.X + delta.Y * delta.Y;
					break;
				case CoordinateFocusEnum.XCoord:
					if (xIsLogarithmic)
					{
						current = Math.Abs(ScaleXValue(point.X / target.X));
					}
					else
					{
						current = Math.Abs(point.X - target.X);
					}
					break;
				case CoordinateFocusEnum.YCoord:
					if (yIsLogarithmic)
					{
						current = Math.Abs(ScaleYValue(point.Y / target.Y));
					}
					else
					{
						current = Math.Abs(point.Y - target.Y);
					}
					break;
				}
				if (current < best)
				{
					seriesIndex = i;
					pointIndex = j;
					best = current;
					result = true;
				}
			}
		}
		// Same conversion as in FindNearestPoint: the square root for squared pixels, and the
		// screen axis's scale for single-axis data distances.
		if (result)
		{
			switch (focus)
			{
			case CoordinateFocusEnum.XandYCoord:
				best = Math.Sqrt(best);
				break;
			case CoordinateFocusEnum.XCoord:
				best = ((!IsSwapped) ? Math.Abs(ScaleX * best) : Math.Abs(ScaleY * best));
				break;
			case CoordinateFocusEnum.YCoord:
				best = ((!IsSwapped) ? Math.Abs(ScaleY * best) : Math.Abs(ScaleX * best));
				break;
			}
			distance = (int)Math.Round(best);
		}
		return result;
	}

	/// <summary>
	/// The distance argument is a running best: it changes only when this series has a closer
	/// segment, so one variable can be shared across calls. Step charts and interval-bin series are
	/// first expanded into the polyline that is actually drawn.
	/// </summary>
	public bool TryGetSeriesDistance(int x, int y, int seriesIndex, ref double distance)
	{
		bool result = false;
		int segmentIndex = -1;
		ChartDataSeries series = SeriesCollection[seriesIndex];
		if (IsDisplayed(series))
		{
			DataPoint[] points = series.PointData.GetPoints();
			if (ChartGroup.ChartType == Chart2DTypeEnum.Step)
			{
				points = SeriesRenderer2D.ExpandStepPoints(points, series);
			}
			else if (series.HasIntervalBins)
			{
				points = Chart2DPainter.BuildStepPoints(points, series);
			}
			result = GetNearestSegmentDistance(x, y, series, points, ref distance, ref segmentIndex);
		}
		return result;
	}

	/// <summary>
	/// Maps each consecutive pair of points to pixels, using log scaling, the swap, scale and
	/// offset, and this series' 3D depth offset. It then measures the distance from (x,y) to that
	/// segment. Fewer than two points gives false. The caller seeds distance, usually with
	/// MaxValue.
	/// </summary>
	public bool GetNearestSegmentDistance(int x, int y, ChartDataSeries series, DataPoint[] points, ref double distance, ref int segmentIndex)
	{
		bool result = false;
		int upperBound = points.Length;
		PointF offsetVal = GetDepthOffset(SeriesCollection.IndexOf(series));
		for (int i = 0; i < upperBound - 1; i++)
		{
			DataPoint start = points[i];
			DataPoint end = points[i + 1];
			bool startIsHole = series.IsHole(start.X) || series.IsHole(start.Y);
			bool endIsHole = series.IsHole(end.X) || series.IsHole(end.Y);
			// A segment with one hole collapses to its other end, so the measurement becomes a
			// distance to a single point; a segment with two holes is skipped.
			if (startIsHole && !endIsHole)
			{
				start = end;
			}
			else if (!startIsHole && endIsHole)
			{
				end = start;
			}
			if (startIsHole && endIsHole)
			{
				continue;
			}
			if (IsSwapped)
			{
				double startX = start.X;
				double endX = end.X;
				if (yIsLogarithmic)
				{
					start.X = ScaleXValue(start.Y) * ScaleX + OffsetX;
					end.X = ScaleXValue(end.Y) * ScaleX + OffsetX;
				}
				else
				{
					start.X = start.Y * ScaleX + OffsetX;
					end.X = end.Y * ScaleX + OffsetX;
				}
				if (xIsLogarithmic)
				{
					start.Y = ScaleYValue(startX) * ScaleY + OffsetY;
					end.Y = ScaleYValue(endX) * ScaleY + OffsetY;
				}
				else
				{
					start.Y = startX * ScaleY + OffsetY;
					end.Y = endX * ScaleY + OffsetY;
				}
			}
			else
			{
				if (xIsLogarithmic)
				{
					start.X = ScaleXValue(start.X) * ScaleX + OffsetX;
					end.X = ScaleXValue(end.X) * ScaleX + OffsetX;
				}
				else
				{
					start.X = start.X * ScaleX + OffsetX;
					end.X = end.X * ScaleX + OffsetX;
				}
				if (yIsLogarithmic)
				{
					start.Y = ScaleYValue(start.Y) * ScaleY + OffsetY;
					end.Y = ScaleYValue(end.Y) * ScaleY + OffsetY;
				}
				else
				{
					start.Y = start.Y * ScaleY + OffsetY;
					end.Y = end.Y * ScaleY + OffsetY;
				}
			}
			if (!offsetVal.IsEmpty)
			{
				start.X += offsetVal.X;
				start.Y += offsetVal.Y;
				end.X += offsetVal.X;
				end.Y += offsetVal.Y;
			}
			// Example: the pixel segment (0,0) to (10,0) and the query (5,3) give 3.
			double segmentDistance = ChartMath.DistanceToSegment(start.X, start.Y, end.X, end.Y, x, y);
			if (segmentDistance < distance)
			{
				distance = segmentDistance;
				segmentIndex = i;
				result = true;
			}
		}
		return result;
	}

	/// <summary>
	/// Consecutive Points records of one series form segments, and pairs that cross series
	/// boundaries or name an unknown series are skipped. A negative seriesIndex searches all
	/// series. Record values get only the linear scale and offset, with no depth offset. The result
	/// is the nearest series and its rounded pixel distance.
	/// </summary>
	public bool FindNearestSegment(int x, int y, ref int seriesIndex, out int distance)
	{
		bool result = false;
		int requestedSeries = seriesIndex;
		distance = -1;
		double best = double.MaxValue;
		double current = 0.0;
		int count = Points.Count;
		PointRecord record = null;
		PointRecord next = null;
		for (int i = 0; i < count - 1; i++)
		{
			record = Points[i];
			next = Points[i + 1];
			if (record.SeriesIndex != next.SeriesIndex || record.SeriesIndex < 0 || record.SeriesIndex >= SeriesCollection.Count || next.SeriesIndex < 0 || next.SeriesIndex >= SeriesCollection.Count || (requestedSeries >= 0 && record.SeriesIndex != requestedSeries))
			{
				continue;
			}
			ChartDataSeries series = SeriesCollection[record.SeriesIndex];
			if (series.IsHole(record.X) || series.IsHole(record.Y) || series.IsHole(next.X) || series.IsHole(next.Y))
			{
				continue;
			}
			DataPoint start = DataPoint.Empty;
			DataPoint end = DataPoint.Empty;
			if (IsSwapped)
			{
				if (xIsLogarithmic)
				{
					start.X = record.Y * ScaleX + OffsetX;
					end.X = next.Y * ScaleX + OffsetX;
				}
				else
				{
					start.X = record.Y * ScaleX + OffsetX;
					end.X = next.Y * ScaleX + OffsetX;
				}
				if (yIsLogarithmic)
				{
					start.Y = record.X * ScaleY + OffsetY;
					end.Y = next.X * ScaleY + OffsetY;
				}
				else
				{
					start.Y = record.X * ScaleY + OffsetY;
					end.Y = next.X * ScaleY + OffsetY;
				}
			}
			else
			{
				if (xIsLogarithmic)
				{
					start.X = record.X * ScaleX + OffsetX;
					end.X = next.X * ScaleX + OffsetX;
				}
				else
				{
					start.X = record.X * ScaleX + OffsetX;
					end.X = next.X * ScaleX + OffsetX;
				}
				if (yIsLogarithmic)
				{
					start.Y = record.Y * ScaleY + OffsetY;
					end.Y = next.Y * ScaleY + OffsetY;
				}
				else
				{
					start.Y = record.Y * ScaleY + OffsetY;
					end.Y = next.Y * ScaleY + OffsetY;
				}
			}
			current = ChartMath.DistanceToSegment(start.X, start.Y, end.X, end.Y, x, y);
			if (current < best)
			{
				seriesIndex = record.SeriesIndex;
				best = current;
				result = true;
			}
		}
		if (result)
		{
			distance = (int)Math.Round(best);
		}
		return result;
	}

	/// <summary>
	/// Without records, best is shared across every series, so the closest series wins and a tie
	/// keeps the earlier one.
	/// </summary>
	public override bool TryFindNearest(int x, int y, ref int seriesIndex, out int distance)
	{
		if (Points != null)
		{
			return FindNearestSegment(x, y, ref seriesIndex, out distance);
		}
		bool result = false;
		distance = -1;
		double best = double.MaxValue;
		int end = SeriesCollection.Count;
		int i = 0;
		if (seriesIndex >= 0 && seriesIndex < end)
		{
			i = seriesIndex;
			end = seriesIndex + 1;
		}
		for (; i < end; i++)
		{
			if (TryGetSeriesDistance(x, y, i, ref best))
			{
				result = true;
				seriesIndex = i;
			}
		}
		if (result)
		{
			distance = (int)Math.Round(best);
		}
		return result;
	}

	/// <summary>
	/// Shifts by whole depth steps with no per-series fraction. X grows while Y is decreased here,
	/// whereas GetScreenPoint and GetDepthOffset add StepY. Example: GroupCount 2, draw order 0,
	/// StepX 4 and StepY 3 give (+4, -3).
	/// </summary>
	protected DataPoint ApplyDepthOffset(DataPoint point)
	{
		if (ChartGroup.Is3DView)
		{
			int depthIndex = Context.view3D.GroupCount - Context.GetDrawOrderIndex(ChartGroup) - 1;
			float shiftX = Context.view3D.StepX * (float)depthIndex;
			float shiftY = Context.view3D.StepY * (float)depthIndex;
			point.X += shiftX;
			point.Y -= shiftY;
		}
		return point;
	}

	public override int GetCount()
	{
		if (pointList != null)
		{
			return pointList.Count;
		}
		return 0;
	}

	/// <summary>
	/// Unlike GetPointsF, the index is not checked here, so an out-of-range index gets whatever the
	/// list indexer does.
	/// </summary>
	public override Point GetPointAt(int index)
	{
		if (pointList != null)
		{
			return pointList[index].GetAnchorPoint();
		}
		return Point.Empty;
	}

	public override PointF[] GetPointsF(int index)
	{
		if (pointList != null && index >= 0 && index < pointList.Count)
		{
			return pointList[index].GetOutlinePoints();
		}
		return null;
	}

	/// <summary>
	/// Counts the ExtraSeries entries tagged with this series index, giving zero when ExtraSeries
	/// is null.
	/// </summary>
	public override int GetPointCount(int seriesIndex)
	{
		int count = 0;
		if (ExtraSeries != null)
		{
			foreach (object item in ExtraSeries)
			{
				if (((Chart2DPainter.SeriesPointData)item).SeriesIndex == seriesIndex)
				{
					count++;
				}
			}
			return count;
		}
		return count;
	}

	/// <summary>
	/// Linear scan in which the first entry matching both indices wins; null when there is no
	/// ExtraSeries or no match.
	/// </summary>
	private Chart2DPainter.SeriesPointData FindPointData(int seriesIndex, int pointIndex)
	{
		if (ExtraSeries != null)
		{
			foreach (Chart2DPainter.SeriesPointData item in ExtraSeries)
			{
				if (item.SeriesIndex == seriesIndex && item.PointIndex == pointIndex)
				{
					return item;
				}
			}
			return null;
		}
		return null;
	}

	/// <summary>
	/// Returns the matched entry's XValues array itself, or null when there is no entry.
	/// </summary>
	public override double[] GetValues(int seriesIndex, int pointIndex)
	{
		Chart2DPainter.SeriesPointData data = FindPointData(seriesIndex, pointIndex);
		if (data != null)
		{
			return data.XValues;
		}
		return null;
	}

	/// <summary>
	/// Returns the matched entry's YValues, with the same lookup and the same null result as
	/// GetValues.
	/// </summary>
	public override double[] GetHistogramValues(int seriesIndex, int pointIndex)
	{
		Chart2DPainter.SeriesPointData data = FindPointData(seriesIndex, pointIndex);
		if (data != null)
		{
			return data.YValues;
		}
		return null;
	}
}
