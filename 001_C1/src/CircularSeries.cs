using System.Drawing;

internal class CircularSeries:GroupRenderer
{
	protected C1.Win.C1Chart.Circular circular;
	/// <summary>
	/// -1 unless the primary axis is reversed; it flips the sign of the vertical screen term.
	/// </summary>
	protected double directionSign;
	/// <summary>
	/// Y axis minimum, or its maximum when the Y axis is reversed; radial distance is measured from
	/// here, so Y values inside the axis range never give a negative distance.
	/// </summary>
	protected double valueOffset;
	protected double angleOffset;
	protected bool useRadialScale;
	protected bool isClockwise;
	protected DataPoint centerPoint;
	protected double scaleFactor;
	protected double maxY;
	protected double minY;
	protected double maxX;
	protected double minX;

	internal CircularSeries(ChartPanel panel, C1.Win.C1Chart.ChartGroup group):base(panel, group)
	{
		this.directionSign = 1.0;
		this.centerPoint = DataPoint.Zero;
		this.scaleFactor = 1.0;
		this.maxY = double.NaN;
		this.minY = double.NaN;
		this.maxX = double.NaN;
		this.minX = double.NaN;
		ChartAxis axis = this.PrimarySettings;
		if (axis.Reversed)
		{
			this.directionSign = 1.0;
		}
		else
		{
			this.directionSign = -1.0;
		}
		this.circular = axis.CircularSettings;
		this.angleOffset = axis.StartAngle;
		this.centerPoint = new DataPoint(axis.CenterPointF);
		this.useRadialScale = axis.IsDegrees;
		this.scaleFactor = axis.PixelsPerUnit;
		this.minX = axis.Minimum;
		this.maxX = axis.Maximum;
		axis = this.SecondarySettings;
		this.isClockwise = axis.Reversed;
		if (this.isClockwise)
		{
			this.valueOffset = axis.Maximum;
		}
		else
		{
			this.valueOffset = axis.Minimum;
		}
		this.minY = axis.Minimum;
		this.maxY = axis.Maximum;
	}

	internal ChartAxis PrimarySettings
	{
		get
		{
			return this.Context.Layout.AxisX;
		}
	}

	internal ChartAxis SecondarySettings
	{
		get
		{
			return this.Context.Layout.AxisY;
		}
	}

	public override System.Drawing.Point ToScreenPoint(double x, double y)
	{
		System.Drawing.Point result = this.OriginPoint;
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
		result.X = (int)System.Math.Round(length * System.Math.Cos(angle) * this.scaleFactor + this.centerPoint.X);
		// Screen Y grows downward, so with directionSign -1 a positive sine moves the point up.
		result.Y = (int)System.Math.Round(length * System.Math.Sin(angle) * this.directionSign * this.scaleFactor + this.centerPoint.Y);
		return result;
	}

	public override DataPoint GetDataValue(int x, int y)
	{
		double dx = (double)x - this.centerPoint.X;
		double dy = (double)y - this.centerPoint.Y;
		double length = System.Math.Sqrt(dx * dx + dy * dy);
		// A pixel exactly at the center has no direction; it gets angle 0 instead of a division by
		// zero.
		if (length != 0.0)
		{
			dx /= length;
			dy /= length * this.directionSign;
		}
		else
		{
			dx = 0.0;
			dy = 0.0;
		}
		double angle = System.Math.Atan2(dy, dx);
		double fullCircle = 6.283185307179586;
		angle -= this.circular.GetStartRadians();
		angle %= fullCircle;
		if (angle < 0.0)
		{
			angle += fullCircle;
		}
		// Set from IsDegrees; otherwise the angle stays in radians.
		if (this.useRadialScale)
		{
			angle = this.circular.FromRadians(angle);
		}
		// Example: scaleFactor 2 on a reversed Y axis with maximum 100 turns 40 pixels into 20
		// units and a Y of 80.
		length /= this.scaleFactor;
		if (this.isClockwise)
		{
			length = this.valueOffset - length;
		}
		else
		{
			length += this.valueOffset;
		}
		return new DataPoint(angle, length);
	}

	/// <summary>
	/// Linear search for the first stored record with the same series and an exactly equal X; its Y
	/// replaces value.Y, and no match yields EmptyValue.
	/// </summary>
	public virtual DataPoint FindMatchingPoint(int series, int point, DataPoint value)
	{
		int i = 0;
		int count = this.Points.Count;
		while (i < count)
		{
			GroupRenderer.PointRecord record = (GroupRenderer.PointRecord)this.Points[i];
			if (record.SeriesIndex == series && record.X == value.X)
			{
				value.Y = record.Y;
				break;
			}
			i++;
		}
		if (i == count)
		{
			return this.EmptyValue;
		}
		return value;
	}

	public override System.Drawing.Point GetScreenPoint(int series, int point)
	{
		DataPoint value = this.GetValueAt(series, point);
		if (!this.IsValidPoint(value))
		{
			return this.OriginPoint;
		}
		// With stored records the Y range is not checked here; without them an out-of-range Y is
		// drawn at the origin point.
		if (this.HasPoints)
		{
			value = this.FindMatchingPoint(series, point, value);
		}
		else if (value.Y < this.minY || value.Y > this.maxY)
		{
			return this.OriginPoint;
		}
		return this.ToScreenPoint(value.X, value.Y);
	}

	public override DataPoint GetLocalValue(int series, int point)
	{
		// Returns the unit direction from the center toward the point's plotted position, not a
		// data value.
		DataPoint value = this.ToDoubleValue(series, point);
		DataPoint center = this.centerPoint;
		return GroupRenderer.GetUnitDirection(center.X, center.Y, value.X, value.Y);
	}

	public override DataPoint GetRawValue(int series, int point)
	{
		return this.GetLocalValue(series, point);
	}

	/// <summary>
	/// XCoord and YCoord compare data values along one axis, so those distances are in data units;
	/// XandYCoord measures pixels to the plotted position, and any other focus yields
	/// double.MaxValue, which never wins.
	/// </summary>
	private double GetFocusDistance(int x, int y, C1.Win.C1Chart.CoordinateFocusEnum focus, int series, int point)
	{
		double result = 1.7976931348623157E+308;
		DataPoint target = this.EmptyValue;
		DataPoint current = this.EmptyValue;
		switch (focus)
		{
		case C1.Win.C1Chart.CoordinateFocusEnum.XCoord:
			target = this.GetDataValue(x, y);
			current = this.GetValueAt(series, point);
			result = System.Math.Abs(current.X - target.X);
			break;
		case C1.Win.C1Chart.CoordinateFocusEnum.YCoord:
			target = this.GetDataValue(x, y);
			current = this.GetValueAt(series, point);
			if (this.HasPoints)
			{
				current = this.FindMatchingPoint(series, point, current);
			}
			result = System.Math.Abs(current.Y - target.Y);
			break;
		case C1.Win.C1Chart.CoordinateFocusEnum.XandYCoord:
			current = this.ToDoubleValue(series, point);
			target.X = current.X - (double)x;
			target.Y = current.Y - (double)y;
			result = System.Math.Sqrt(target.X * target.X + target.Y * target.Y);
			break;
		}
		return result;
	}

	public override bool TryFindFocus(int x, int y, C1.Win.C1Chart.CoordinateFocusEnum focus, ref int series, out int point, out int distance)
	{
		bool found = false;
		point = -1;
		distance = -1;
		double nearest = 1.7976931348623157E+308;
		double current = 0.0;
		int count = this.SeriesCollection.Count;
		int s = 0;
		// A valid series index restricts the search to that series; otherwise all series are
		// searched and series receives the winner.
		if (series >= 0 && series < count)
		{
			s = series;
			count = series + 1;
		}
		for (; s < count; s++)
		{
			C1.Win.C1Chart.ChartDataSeries chartDataSeries = this.SeriesCollection[s];
			DataPoint[] values = chartDataSeries.PointData.GetPoints();
			int length = values.Length;
			for (int i = 0; i < length; i++)
			{
				DataPoint value = values[i];
				if (!chartDataSeries.IsHole(value.X) && !chartDataSeries.IsHole(value.Y))
				{
					current = this.GetFocusDistance(x, y, focus, s, i);
					// Strict comparison keeps the earliest point on ties.
					if (current < nearest)
					{
						series = s;
						point = i;
						nearest = current;
						found = true;
					}
				}
			}
		}
		// point and distance stay -1 when every value is a hole or there are no points.
		if (found)
		{
			distance = (int)System.Math.Round((double)nearest);
		}
		return found;
	}

	public override bool TryFindNearest(int x, int y, ref int series, out int distance)
	{
		bool found = false;
		distance = -1;
		double nearest = 1.7976931348623157E+308;
		double current = 0.0;
		int count = this.SeriesCollection.Count;
		int s = 0;
		if (series >= 0 && series < count)
		{
			s = series;
			count = series + 1;
		}
		for (; s < count; s++)
		{
			C1.Win.C1Chart.ChartDataSeries chartDataSeries = this.SeriesCollection[s];
			DataPoint[] values = chartDataSeries.PointData.GetPoints();
			int length = values.Length;
			// Each step measures the segment to the next point and skips it if either end has a
			// hole value, so a series with fewer than two points is never chosen.
			for (int i = 0; i < length - 1; i++)
			{
				DataPoint first = values[i];
				DataPoint second = values[i + 1];
				if (!chartDataSeries.IsHole(first.X) && !chartDataSeries.IsHole(first.Y) && !chartDataSeries.IsHole(second.X) && !chartDataSeries.IsHole(second.Y))
				{
					first = this.ToDoubleValue(s, i);
					second = this.ToDoubleValue(s, i + 1);
					current = ChartMath.DistanceToSegment(first.X, first.Y, second.X, second.Y, (double)x, (double)y);
					if (current < nearest)
					{
						series = s;
						nearest = current;
						found = true;
					}
				}
			}
		}
		if (found)
		{
			distance = (int)System.Math.Round((double)nearest);
		}
		return found;
	}

	/// <summary>
	/// All four bounds are inclusive.
	/// </summary>
	public override bool IsInRange(double x, double y)
	{
		return x >= this.minX && x <= this.maxX && y >= this.minY && y <= this.maxY;
	}
}
