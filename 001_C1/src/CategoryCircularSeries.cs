/*
 * Maps data to a polar plot whose angular positions are categories: an X value must equal one of
 * the primary axis major tick values, and its index among them picks one of a set of evenly spaced
 * angles. ToScreenPoint and GetDataValue invert each other using that tick array plus the offsets
 * and scale set up by CircularSeries. Y values come from the model passed to SetCategoryModel;
 * until it is set, GetScreenPoint falls back to the base mapping.
 */
using System.Drawing;
using System.Collections;
using System.Collections.Generic;

internal class CategoryCircularSeries:CircularSeries
{
	/// <summary>
	/// Read once in the constructor; an X matches a category only by exact equality, and the array
	/// length sets the angular step.
	/// </summary>
	protected double[] categoryValues;
	protected XValueIndex categoryModel;

	internal CategoryCircularSeries(ChartPanel panel, C1.Win.C1Chart.ChartGroup group):base(panel, group)
	{
		this.categoryValues = this.PrimarySettings.GetMajorTickValues();
	}

	internal void SetCategoryModel(XValueIndex model)
	{
		this.categoryModel = model;
	}

	protected override bool HasPoints
	{
		get
		{
			return this.categoryModel != null;
		}
	}

	public override System.Drawing.Point ToScreenPoint(double x, double y)
	{
		System.Drawing.Point result = this.OriginPoint;
		int count = this.categoryValues.Length;
		int i;
		for (i = 0; i < count; i++)
		{
			if (x == this.categoryValues[i])
			{
				break;
			}
		}
		// An x that matches no tick is drawn at the origin point.
		if (i >= count)
		{
			return result;
		}
		x = this.circular.FullCircle;
		// The first category sits at a quarter of circular.FullCircle, and each next one is
		// FullCircle/count further. With 4 categories, category 2 is at 0.75 FullCircle.
		x = 0.25 * x + (double)i * x / (double)count;
		double angle = this.circular.ToRadians(x + this.angleOffset);
		double length;
		if (!this.isClockwise)
		{
			length = y - this.valueOffset;
		}
		else
		{
			length = this.valueOffset - y;
		}
		result.X = (int)System.Math.Round(-this.directionSign * length * System.Math.Cos(angle) * this.scaleFactor + this.centerPoint.X);
		result.Y = (int)System.Math.Round(-length * System.Math.Sin(angle) * this.scaleFactor + this.centerPoint.Y);
		return result;
	}

	/// <summary>
	/// Inverts ToScreenPoint: the pixel's direction is negated to undo the signs used there and
	/// snapped to the nearest category, and its distance from the center becomes Y.
	/// </summary>
	public override DataPoint GetDataValue(int x, int y)
	{
		double dx = (double)x - this.centerPoint.X;
		double dy = (double)y - this.centerPoint.Y;
		double length = System.Math.Sqrt(dx * dx + dy * dy);
		dx /= -length * this.directionSign;
		dy /= -length;
		double angle = System.Math.Atan2(dy, dx);
		double fullCircle = 6.283185307179586;
		angle -= this.circular.GetStartRadians();
		// Subtracting a quarter turn undoes the 0.25 FullCircle start that ToScreenPoint gives
		// category 0.
		angle -= 1.5707963267948966;
		angle %= fullCircle;
		if (angle < 0.0)
		{
			angle += fullCircle;
		}
		int count = this.categoryValues.Length;
		double step = fullCircle / (double)count;
		x = this.SnapDouble(angle / step);
		// The snapped index moves to the next category if that one is closer; the last index has
		// no next one, so a full turn stands in for it, and angles nearer to that wrap to category
		// 0.
		if (x < count - 1)
		{
			if (System.Math.Abs(angle - (double)x * step) > System.Math.Abs(((double)x + 1.0) * step - angle))
			{
				x++;
			}
		}
		else if (System.Math.Abs(angle - (double)x * step) > System.Math.Abs(fullCircle - angle))
		{
			x = 0;
		}
		// With scaleFactor 2 and valueOffset 10 on a non-reversed Y axis, a pixel distance of 40
		// gives a Y of 30.
		length /= this.scaleFactor;
		if (this.isClockwise)
		{
			length = this.valueOffset - length;
		}
		else
		{
			length += this.valueOffset;
		}
		return new DataPoint(this.categoryValues[x], length);
	}

	/// <summary>
	/// A missing group or series entry, a Y outside the axis range or a hole value all yield
	/// EmptyValue.
	/// </summary>
	public override DataPoint FindMatchingPoint(int series, int point, DataPoint value)
	{
		XValueIndex.XValueGroup group = this.categoryModel.FindGroup(value.X);
		if (group == null)
		{
			return this.EmptyValue;
		}
		XValueIndex.GroupPoint groupPoint = group.FindPointBySeries(series);
		if (groupPoint == null || groupPoint.Value < this.minY || groupPoint.Value > this.maxY || this.ChartDataSource.IsHole(groupPoint.Value))
		{
			return this.EmptyValue;
		}
		value.Y = groupPoint.Value;
		return value;
	}

	public override System.Drawing.Point GetScreenPoint(int series, int point)
	{
		if (this.categoryModel == null)
		{
			return base.GetScreenPoint(series, point);
		}
		DataPoint value = this.GetValueAt(series, point);
		if (!this.IsValidPoint(value))
		{
			return this.OriginPoint;
		}
		if (this.HasPoints)
		{
			value = this.FindMatchingPoint(series, point, value);
		}
		if (value.Y < this.minY || value.Y > this.maxY)
		{
			return this.OriginPoint;
		}
		return this.ToScreenPoint(value.X, value.Y);
	}

	/// <summary>
	/// Counts the extra series entries whose SeriesIndex equals series; zero when the list is null.
	/// </summary>
	public override int GetPointCount(int series)
	{
		int count = 0;
		if (this.ExtraSeries != null)
		{
			System.Collections.IEnumerator enumerator = this.ExtraSeries.GetEnumerator();
			while (enumerator.MoveNext())
			{
				object current = enumerator.Current;
				if (((Chart2DPainter.SeriesPointData)current).SeriesIndex == series)
				{
					count++;
				}
			}
		}
		return count;
	}

	private Chart2DPainter.SeriesPointData FindPointData(int series, int point)
	{
		if (this.ExtraSeries != null)
		{
			System.Collections.IEnumerator enumerator = this.ExtraSeries.GetEnumerator();
			while (enumerator.MoveNext())
			{
				Chart2DPainter.SeriesPointData data = (Chart2DPainter.SeriesPointData)enumerator.Current;
				if (data.SeriesIndex == series && data.PointIndex == point)
				{
					return data;
				}
			}
		}
		return null;
	}

	public override double[] GetValues(int series, int point)
	{
		Chart2DPainter.SeriesPointData data = this.FindPointData(series, point);
		if (data != null)
		{
			return data.XValues;
		}
		return null;
	}

	public override double[] GetHistogramValues(int series, int point)
	{
		Chart2DPainter.SeriesPointData data = this.FindPointData(series, point);
		if (data != null)
		{
			return data.YValues;
		}
		return null;
	}
}
