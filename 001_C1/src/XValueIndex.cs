/*
 * Indexes the points of every non-excluded series by X value, keeping one group per distinct X in
 * ascending order, each listing the points found at that X in series order. The constructor counts
 * visible series and then merges each series in turn through AddSeries, so the index reflects the
 * data as it was at construction. The Accumulate methods rewrite each group's values in place as
 * running sums for stacking, optionally keeping negatives in a separate stack or summing absolute
 * values; calling them twice sums twice.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using C1.Win.C1Chart;

internal class XValueIndex
{
	/// <summary>
	/// One point in a group: its Y value (a running total after accumulation) and the indexes of
	/// its series and of the point within that series. SameAsPrevious is true when the point
	/// repeats the X of the point just before it in the same series.
	/// </summary>
	internal class GroupPoint
	{
		internal double Value;

		internal int SeriesIndex;

		internal int PointIndex;

		internal RectangleF Bounds = RectangleF.Empty;

		internal bool SameAsPrevious;

		internal GroupPoint(double value, int seriesIndex, int pointIndex, bool sameAsPrevious)
		{
			Value = value;
			SeriesIndex = seriesIndex;
			PointIndex = pointIndex;
			SameAsPrevious = sameAsPrevious;
		}
	}

	internal class XValueGroup
	{
		internal double XValue;

		internal ArrayList Points;

		internal XValueGroup(double xValue, int capacity)
		{
			XValue = xValue;
			Points = new ArrayList(capacity);
		}

		internal GroupPoint[] ToArray()
		{
			GroupPoint[] array = new GroupPoint[Points.Count];
			Points.CopyTo(array);
			return array;
		}

		internal GroupPoint FindPointBySeries(int seriesIndex)
		{
			foreach (GroupPoint point in Points)
			{
				if (point.SeriesIndex == seriesIndex)
				{
					return point;
				}
			}
			return null;
		}

		/// <summary>
		/// Turns values into running totals in list order, for example 2, 3, -1 into 2, 5, 4.
		/// </summary>
		internal void AccumulateRunning()
		{
			int count = Points.Count;
			if (count > 1)
			{
				GroupPoint previous = (GroupPoint)Points[0];
				for (int i = 1; i < count; i++)
				{
					GroupPoint current = (GroupPoint)Points[i];
					current.Value += previous.Value;
					previous = current;
				}
			}
		}

		private void Accumulate(List<GroupPoint> points)
		{
			if (points.Count > 0)
			{
				GroupPoint previous = points[0];
				for (int i = 1; i < points.Count; i++)
				{
					GroupPoint current = points[i];
					current.Value += previous.Value;
					previous = current;
				}
			}
		}

		/// <summary>
		/// With absolute, every value is made positive before summing: 2, 3, -1 becomes 2, 5, 6.
		/// Otherwise, with separateNegatives, negatives and non-negatives are summed as two stacks
		/// and the negative stack moves to the front: 2, -1, 3, -2 becomes -1, -3, 2, 5. With
		/// neither flag it is a plain running total in the original order.
		/// </summary>
		internal void NormalizeValues(bool separateNegatives, bool absolute)
		{
			int count = Points.Count;
			if (absolute)
			{
				if (count > 0)
				{
					GroupPoint previous = (GroupPoint)Points[0];
					if (previous.Value < 0.0)
					{
						previous.Value = -previous.Value;
					}
					for (int i = 1; i < count; i++)
					{
						GroupPoint current = (GroupPoint)Points[i];
						if (current.Value < 0.0)
						{
							current.Value = -current.Value;
						}
						current.Value += previous.Value;
						previous = current;
					}
				}
				return;
			}
			List<GroupPoint> negatives = new List<GroupPoint>();
			List<GroupPoint> positives = new List<GroupPoint>();
			for (int j = 0; j < count; j++)
			{
				GroupPoint point = (GroupPoint)Points[j];
				if (point.Value >= 0.0 || !separateNegatives)
				{
					positives.Add(point);
				}
				else
				{
					negatives.Add(point);
				}
			}
			this.Accumulate(negatives);
			this.Accumulate(positives);
			if (negatives.Count > 0)
			{
				ArrayList arrayList = new ArrayList();
				arrayList.AddRange(negatives);
				arrayList.AddRange(positives);
				Points = arrayList;
			}
		}
	}

	private ChartData data;

	private int visibleSeriesCount;

	private ArrayList groups = new ArrayList();

	internal XValueIndex(ChartData chartData)
	{
		this.data = chartData;
		this.visibleSeriesCount = 0;
		foreach (object obj in chartData.SeriesList)
		{
			ChartDataSeries chartDataSeries = (ChartDataSeries)obj;
			if (chartDataSeries.Display != SeriesDisplayEnum.Exclude)
			{
				this.visibleSeriesCount++;
			}
		}
		// seriesIndex counts excluded series too, so GroupPoint.SeriesIndex is the position in
		// SeriesList.
		int seriesIndex = 0;
		foreach (ChartDataSeries series in chartData.SeriesList)
		{
			if (series.Display != SeriesDisplayEnum.Exclude)
			{
				this.AddSeries(seriesIndex, series);
			}
			seriesIndex++;
		}
	}

	private XValueGroup GetGroupAt(int index)
	{
		return (XValueGroup)this.groups[index];
	}

	internal XValueGroup GetGroup(int index)
	{
		return this.GetGroupAt(index);
	}

	internal int Count
	{
		get
		{
			return this.groups.Count;
		}
	}

	internal int GetVisibleSeriesCount()
	{
		return this.visibleSeriesCount;
	}

	/// <summary>
	/// Smallest positive distance between neighbouring X values; with fewer than two groups there
	/// is no gap and 2.0 is returned.
	/// </summary>
	internal double GetMinimumGap()
	{
		double minimum = double.MaxValue;
		int count = this.groups.Count;
		for (int i = 1; i < count; i++)
		{
			double gap = this.GetGroupAt(i).XValue - this.GetGroupAt(i - 1).XValue;
			if (gap < minimum && gap > 0.0)
			{
				minimum = gap;
			}
		}
		if (minimum == double.MaxValue)
		{
			return 2.0;
		}
		return minimum;
	}

	/// <summary>
	/// Linear search over the sorted groups that stops at the first X above xValue; returns null
	/// when no group has exactly that X.
	/// </summary>
	internal XValueGroup FindGroup(double xValue)
	{
		int count = this.groups.Count;
		for (int i = 0; i < count; i++)
		{
			XValueGroup group = this.GetGroupAt(i);
			if (group.XValue >= xValue)
			{
				if (group.XValue != xValue)
				{
					break;
				}
				return group;
			}
		}
		return null;
	}

	private void AddSeries(int seriesIndex, ChartDataSeries series)
	{
		DataPoint[] points = series.GetDataPoints();
		// X values of a float series, except holes, are passed through RoundToFloat before
		// grouping; hole X values are skipped below.
		if (points != null && series.X.DataType == typeof(float))
		{
			for (int i = 0; i < points.Length; i++)
			{
				if (!series.IsHole(points[i].X))
				{
					points[i].X = C1ChartDataConverter.RoundToFloat(points[i].X);
				}
			}
		}
		XValueGroup group = null;
		int pointCount = 0;
		if (points != null)
		{
			pointCount = points.Length;
		}
		int position = 0;
		int groupCount = 0;
		if (this.groups != null)
		{
			groupCount = this.groups.Count;
		}
		bool first = true;
		double previousX = 0.0;
		bool sameAsPrevious = false;
		for (int j = 0; j < pointCount; j++)
		{
			if (first)
			{
				first = false;
				previousX = points[j].X;
			}
			else
			{
				if (previousX == points[j].X)
				{
					sameAsPrevious = true;
				}
				else
				{
					sameAsPrevious = false;
				}
				previousX = points[j].X;
			}
			if (!series.IsHole(points[j].X))
			{
				if (series.Display != SeriesDisplayEnum.ExcludeHoles || !series.IsHole(points[j].Y))
				{
					// position only moves forward through the sorted groups, so each series is
					// merged in one pass: a new X is inserted at its sorted place and an existing
					// one is reused.
					while (position < groupCount && this.GetGroupAt(position).XValue < points[j].X)
					{
						position++;
					}
					if (position < groupCount)
					{
						if (this.GetGroupAt(position).XValue != points[j].X)
						{
							// Sized for one point per visible series.
							group = new XValueGroup(points[j].X, this.visibleSeriesCount);
							this.groups.Insert(position, group);
							groupCount = this.groups.Count;
						}
						else
						{
							group = this.GetGroupAt(position);
						}
					}
					else
					{
						group = new XValueGroup(points[j].X, this.visibleSeriesCount);
						this.groups.Add(group);
						groupCount = this.groups.Count;
					}
					// The group is created before this Y hole check, so for a series that is not
					// ExcludeHoles an X whose Y is a hole can leave a group with no points.
					double yValue = C1ChartDataConverter.ToDouble(points[j].Y, series.Y.DataType);
					if (!series.IsHole(yValue))
					{
						group.Points.Add(new GroupPoint(points[j].Y, seriesIndex, j, sameAsPrevious));
					}
				}
			}
		}
	}

	internal void AccumulateUnsigned()
	{
		// A plain running total in each group, with negatives kept in the same stack.
		this.AccumulateValues(false, false);
	}

	internal void AccumulateMode(bool separateNegatives)
	{
		this.AccumulateValues(separateNegatives, false);
	}

	internal void AccumulateValues(bool separateNegatives, bool absolute)
	{
		foreach (object obj in this.groups)
		{
			((XValueGroup)obj).NormalizeValues(separateNegatives, absolute);
		}
	}

	internal void ValidatePoints()
	{
		foreach (object obj in this.groups)
		{
			foreach (object item in ((XValueGroup)obj).Points)
			{
				GroupPoint point = (GroupPoint)item;
			}
		}
	}
}
