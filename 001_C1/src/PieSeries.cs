/*
 * Gives screen anchors and hit-test distances for pie charts in which each point is one pie and
 * each series one slice of it. Pies sit in a grid of rows and columns unless per-point values or
 * radii are set, and then they are measured from the shared center centers[0]. SetSlice stores
 * each slice as a RectangleF whose location is the pie center and whose width and height hold the
 * start and sweep angles in degrees; GetSliceAnchor refuses a slice not yet stored. Once radii are
 * given, slices are treated as ellipses and angles pass through ProjectAngle.
 */
using System;
using System.Drawing;

internal class PieSeries:GroupRenderer
{
	/// <summary>
	/// Fixed in the constructor; the per-pie arrays have pointCount entries and sliceRects has
	/// seriesCount times pointCount.
	/// </summary>
	private int rowCount;
	private int columnCount;
	private int seriesCount;
	private int pointCount;

	private System.Drawing.RectangleF plotArea = System.Drawing.RectangleF.Empty;

	/// <summary>
	/// Radius of every pie while no per-point values are set.
	/// </summary>
	private double defaultValue = 1.0;
	/// <summary>
	/// Radius of the center hole: the outer radius times InnerRadius percent, so 80 with
	/// InnerRadius 25 gives 20.
	/// </summary>
	private double innerValue;
	private double defaultRadius;
	private double defaultAngle;
	/// <summary>
	/// True once any ellipse radii are given; anchors and hit tests then take the elliptical paths.
	/// </summary>
	internal bool hasRadii;
	/// <summary>
	/// True once per-point values or radii are set; FindNearestSlice then chooses a pie by distance
	/// from centers[0] instead of by grid cell.
	/// </summary>
	internal bool hasPointValues;
	private double innerRadius;
	private double innerAngle;

	/// <summary>
	/// Indexed as in GetSliceIndex; an empty rectangle marks a slice SetSlice has not filled.
	/// </summary>
	private System.Drawing.RectangleF[] sliceRects;

	/// <summary>
	/// Label hit shapes per pie, allocated on the first SetSliceLabels call.
	/// </summary>
	private HitShapeList[] sliceLabels;
	internal System.Drawing.Point[] centers;
	internal double[] pointValues;
	internal double[] pointRadii;
	internal double[] pointAngles;
	internal double[] pointTotals;

	/// <summary>
	/// Pixels by which the enlarged ellipse center is raised in GetEllipticalSliceDistance.
	/// </summary>
	internal int labelOffset;

	internal PieSeries(ChartPanel panel, C1.Win.C1Chart.ChartGroup group, System.Drawing.RectangleF area, int rows, int columns, int seriesCount, int pointCount):base(panel, group)
	{
		this.plotArea = area;
		this.rowCount = rows;
		this.columnCount = columns;
		this.seriesCount = seriesCount;
		this.pointCount = pointCount;
		int count = this.seriesCount * this.pointCount;
		this.sliceRects = new System.Drawing.RectangleF[count];
		for (int i = 0; i < count; i++)
		{
			this.sliceRects[i] = System.Drawing.RectangleF.Empty;
		}
		this.centers = new System.Drawing.Point[this.pointCount];
	}

	/// <summary>
	/// Slices are stored point-major: with 3 series, point 2 series 1 is index 7, so the slices of
	/// one pie are consecutive. Out-of-range indices throw.
	/// </summary>
	internal int GetSliceIndex(int series, int point)
	{
		if (series < 0 || series >= this.seriesCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid series index specified"));
		}
		if (point < 0 || point >= this.pointCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid point index specified"));
		}
		return point * this.seriesCount + series;
	}

	/// <summary>
	/// Undoes GetSliceIndex: SnapIndex gives the point from the index and the series count, and the
	/// series is what is left over.
	/// </summary>
	internal int GetSeriesAndPoint(int index, out int series)
	{
		if (index < 0 || index >= this.seriesCount * this.pointCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid index specified"));
		}
		int point = this.SnapIndex(index, this.seriesCount);
		series = index - point * this.seriesCount;
		return point;
	}

	/// <summary>
	/// Keeps the sum of the slice values of a pie.
	/// </summary>
	internal void SetTotal(int point, double total)
	{
		if (this.pointTotals == null)
		{
			this.pointTotals = new double[this.pointCount];
		}
		if (point < 0 || point >= this.pointCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid point index specified"));
		}
		this.pointTotals[point] = total;
	}

	/// <summary>
	/// The first call allocates the array, leaving other points at 0 until set, and turns on
	/// hasPointValues. Only point 0 updates innerValue, so the hole follows the first pie.
	/// </summary>
	internal void SetPointValue(int point, double value)
	{
		if (this.pointValues == null)
		{
			this.hasPointValues = true;
			this.pointValues = new double[this.pointCount];
		}
		if (point < 0 || point >= this.pointCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid point index specified"));
		}
		this.pointValues[point] = value;
		if (point == 0)
		{
			this.innerValue = value * 0.01 * this.ChartGroup.Pie.InnerRadius;
		}
	}

	internal double GetPointValue(int point)
	{
		if (this.pointValues == null)
		{
			return this.defaultValue;
		}
		if (point < 0 || point >= this.pointCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid point index specified"));
		}
		return this.pointValues[point];
	}

	/// <summary>
	/// Also recomputes innerValue, replacing whatever SetPointValue stored for point 0.
	/// </summary>
	internal void SetDefaultValue(double value)
	{
		this.defaultValue = value;
		this.innerValue = this.defaultValue * 0.01 * this.ChartGroup.Pie.InnerRadius;
	}

	/// <summary>
	/// radius is the horizontal semi-axis and angle the vertical one, as GetSliceAnchor uses them;
	/// the hole keeps both scaled by InnerRadius percent.
	/// </summary>
	internal void SetDefaultRadiusAndAngle(double radius, double angle)
	{
		this.defaultRadius = radius;
		this.defaultAngle = angle;
		this.hasRadii = true;
		double factor = 0.01 * this.ChartGroup.Pie.InnerRadius;
		this.innerRadius = radius * factor;
		this.innerAngle = angle * factor;
	}

	/// <summary>
	/// Each array is allocated on first need; setting any point also turns on hasRadii and
	/// hasPointValues.
	/// </summary>
	internal void SetPointRadiusAndAngle(int point, double radius, double angle)
	{
		if (this.pointRadii == null)
		{
			this.hasRadii = true;
			this.hasPointValues = true;
			this.pointRadii = new double[this.pointCount];
		}
		if (this.pointAngles == null)
		{
			this.pointAngles = new double[this.pointCount];
		}
		if (point < 0 || point >= this.pointCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid point index specified"));
		}
		this.pointRadii[point] = radius;
		this.pointAngles[point] = angle;
	}

	/// <summary>
	/// Falls back to defaultRadius while no per-point radii exist; GetPointAngle does the same with
	/// defaultAngle.
	/// </summary>
	internal double GetPointRadius(int point)
	{
		if (this.pointRadii == null)
		{
			return this.defaultRadius;
		}
		if (point < 0 || point >= this.pointCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid point index specified"));
		}
		return this.pointRadii[point];
	}

	internal double GetPointAngle(int point)
	{
		if (this.pointAngles == null)
		{
			return this.defaultAngle;
		}
		if (point < 0 || point >= this.pointCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid point index specified"));
		}
		return this.pointAngles[point];
	}

	internal void SetSlice(int series, int point, double centerX, double centerY, double startAngle, double sweepAngle)
	{
		int index = this.GetSliceIndex(series, point);
		this.sliceRects[index] = new LayoutRect(centerX, centerY, startAngle, sweepAngle).ToRectangleF();
	}

	/// <summary>
	/// Point on the bisector of a slice at its outer edge. In relative mode it is an offset from
	/// (0,0) with the horizontal radius taken as 1, so GetLocalValue gets a direction rather than a
	/// screen position. Throws when the slice has not been stored.
	/// </summary>
	private DataPoint GetSliceAnchor(int series, int point, bool relative)
	{
		int index = this.GetSliceIndex(series, point);
		System.Drawing.RectangleF slice = this.sliceRects[index];
		if (slice.Equals(System.Drawing.RectangleF.Empty))
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Pie slice does not exist"));
		}
		double value;
		DataPoint anchor;
		if (relative)
		{
			value = 1.0;
			anchor = new DataPoint(0f, 0f);
		}
		else
		{
			value = this.GetPointValue(point);
			anchor = new DataPoint(slice.Location);
		}
		double radiusX = this.GetPointRadius(point);
		double radiusY = this.GetPointAngle(point);
		if (this.hasRadii)
		{
			// Both edges are converted to radians and projected onto the ellipse with
			// GetAdjustedAngle before averaging.
			double start = slice.Width;
			start *= ChartMath.DegreesToRadians;
			double end = slice.Width + slice.Height;
			end *= ChartMath.DegreesToRadians;
			start = this.GetAdjustedAngle(point, start);
			end = this.GetAdjustedAngle(point, end);
			// An end below the start means the slice crosses angle zero; adding a full turn keeps
			// the middle inside the slice.
			if (end < start)
			{
				end += 6.283185307179586;
			}
			double middle = (start + end) / 2.0;
			if (relative)
			{
				anchor.X += System.Math.Cos(middle);
				anchor.Y += radiusY / radiusX * System.Math.Sin(middle);
			}
			else
			{
				anchor.X += radiusX * System.Math.Cos(middle);
				anchor.Y += radiusY * System.Math.Sin(middle);
			}
		}
		else
		{
			// Circular pies take the middle of start and sweep directly: start 30, sweep 60 and
			// radius 100 put the anchor at 60 degrees, about (50, 86.6) from the center.
			double middle = slice.Width + slice.Height / 2f;
			middle *= ChartMath.DegreesToRadians;
			anchor.X += value * System.Math.Cos(middle);
			anchor.Y += value * System.Math.Sin(middle);
		}
		return anchor;
	}

	public override System.Drawing.Point GetScreenPoint(int series, int point)
	{
		return this.GetSliceAnchor(series, point, false).ToPoint();
	}

	/// <summary>
	/// Errors from a bad index or a missing slice become EmptyValue here instead of propagating.
	/// </summary>
	public override DataPoint GetLocalValue(int series, int point)
	{
		try
		{
			return this.GetSliceAnchor(series, point, true);
		}
		catch
		{
			return this.EmptyValue;
		}
	}

	public override DataPoint GetRawValue(int series, int point)
	{
		return this.GetLocalValue(series, point);
	}

	/// <summary>
	/// series is reset to -1 on entry, so a passed index does not restrict the search. Returns true
	/// whenever there is at least one slice, with point and series left at -1 if FindNearestSlice
	/// finds none.
	/// </summary>
	public override bool TryFindFocus(int x, int y, C1.Win.C1Chart.CoordinateFocusEnum focus, ref int series, out int point, out int distance)
	{
		series = -1;
		point = -1;
		distance = -1;
		if (this.seriesCount <= 0 || this.pointCount <= 0)
		{
			return false;
		}
		double nearest = double.MaxValue;
		int index = this.FindNearestSlice(x, y, out nearest);
		if (index >= 0)
		{
			distance = (int)System.Math.Round(nearest);
			point = this.GetSeriesAndPoint(index, out series);
		}
		return true;
	}

	/// <summary>
	/// Negates the value when the pie is drawn clockwise; the circular hit tests pass both the
	/// pointer angle and the slice angles through it.
	/// </summary>
	private double ApplyDirection(double value)
	{
		if (!this.ChartGroup.Pie.Clockwise)
		{
			return value;
		}
		return -value;
	}

	/// <summary>
	/// Returns the slice index nearest the pixel, or -1, with distance 0 inside a slice. The pie is
	/// chosen first, by radius around centers[0] when per-point values exist or by grid cell
	/// otherwise; then its slices are measured, and finally slice labels may take over.
	/// </summary>
	internal int FindNearestSlice(double x, double y, out double distance)
	{
		int result = -1;
		distance = double.MaxValue;
		int column = 0;
		int row = 0;
		int pie = 0;
		double radius = 0.0;
		if (this.hasPointValues)
		{
			System.Drawing.PointF center = this.centers[0];
			double distanceSquared = (x - (double)center.X) * (x - (double)center.X) + (y - (double)center.Y) * (y - (double)center.Y);
			if (this.hasRadii)
			{
				if (this.pointRadii == null || this.pointAngles == null)
				{
					return result;
				}
				// Atan2 with x and y swapped measures from the vertical; when the first ellipse is
				// taller than wide, the angle is turned into one measured from the horizontal.
				double angle = System.Math.Atan2(x - (double)center.X, y - (double)center.Y);
				if (this.pointAngles[0] > this.pointRadii[0])
				{
					angle = 1.5707963267948966 - angle;
				}
				// Scanning from the last pie down, the first whose edge reaches the pointer wins;
				// if none does, pie stays 0.
				for (int i = this.pointCount - 1; i >= 0; i--)
				{
					double radiusXSquared = this.pointRadii[i] * this.pointRadii[i];
					double radiusYSquared = this.pointAngles[i] * this.pointAngles[i];
					double sin = System.Math.Sin(angle);
					double cos = System.Math.Cos(angle);
					// Compares the squared distance with the squared radius of the ellipse in this
					// direction, taken from its polar form.
					if (radiusXSquared * radiusYSquared / (radiusXSquared * sin * sin + radiusYSquared * cos * cos) >= distanceSquared)
					{
						pie = i;
						break;
					}
				}
			}
			else
			{
				if (this.pointValues == null)
				{
					return result;
				}
				for (int j = this.pointCount - 1; j >= 0; j--)
				{
					// Same scan with circles of radius pointValues[j]; a match also sets the
					// radius used for the slice tests, and with no match radius stays 0.
					if (this.pointValues[j] * this.pointValues[j] >= distanceSquared)
					{
						pie = j;
						radius = this.pointValues[j];
						break;
					}
				}
			}
		}
		else
		{
			double cellWidth = this.plotArea.Width / (float)this.columnCount;
			double cellHeight = this.plotArea.Height / (float)this.rowCount;
			// Cell indices are clamped so pointers outside the plot area still map to an edge
			// cell.
			column = this.SnapDouble((x - (double)this.plotArea.X) / cellWidth);
			if (column < 0)
			{
				column = 0;
			}
			if (column >= this.columnCount)
			{
				column = this.columnCount - 1;
			}
			row = this.SnapDouble((y - (double)this.plotArea.Y) / cellHeight);
			if (row < 0)
			{
				row = 0;
			}
			if (row >= this.rowCount)
			{
				row = this.rowCount - 1;
			}
			pie = row * this.columnCount + column;
			// A cell past the last pie in a partly filled last row borrows a neighbour: with 3
			// columns and 5 pies, cell 5 goes to pie 2 above when the pointer's offset into the
			// cell is no larger downward than across, else to pie 4 on its left; cells two or more
			// past the end move up a row.
			if (pie >= this.pointCount)
			{
				if (pie - 1 >= this.pointCount)
				{
					pie -= this.columnCount;
				}
				else if (y - ((double)this.plotArea.Top + (double)row * cellHeight) <= x - ((double)this.plotArea.Left + (double)column * cellWidth))
				{
					pie -= this.columnCount;
				}
				else
				{
					pie--;
				}
			}
			radius = this.defaultValue;
		}
		double radiusSquared = radius * radius;
		// Slices of one pie are consecutive, so this walks all series of the chosen pie.
		int index = this.GetSliceIndex(0, pie);
		int last = index + this.seriesCount;
		while (index < last)
		{
			if (this.hasRadii)
			{
				double sliceDistance = this.GetSliceDistanceAt(index, x, y);
				if (sliceDistance < distance)
				{
					distance = sliceDistance;
					result = index;
				}
				// A distance of 0 means the pointer is inside this slice, so the search stops.
				if (distance != 0.0)
				{
					index++;
					continue;
				}
				break;
			}
			else
			{
				System.Drawing.RectangleF slice = this.sliceRects[index];
				if (!this.ChartDataSource.IsHole((double)slice.X) && !this.ChartDataSource.IsHole((double)slice.Y))
				{
					double dx = x - slice.X;
					double dy = y - slice.Y;
					double distanceSquared = dx * dx + dy * dy;
					// Pointer angle in degrees, with screen Y flipped so angles grow
					// counterclockwise and ApplyDirection mirroring them for clockwise pies,
					// normalized into 0 to 360.
					double angle = System.Math.Atan2(this.ApplyDirection(-dy), dx) * 180.0 / System.Math.PI % 360.0;
					if (angle < 0.0)
					{
						angle += 360.0;
					}
					double start = this.ApplyDirection(-slice.Width);
					double end = this.ApplyDirection(-(slice.Width + slice.Height));
					// A negative start is moved up a full turn together with its end, so the end
					// can pass 360; the second test then accepts pointer angles that lie past zero
					// inside such a slice.
					if (start < 0.0)
					{
						start += 360.0;
						end += 360.0;
					}
					if ((angle >= start && angle <= end) || (end >= 360.0 && angle + 360.0 <= end))
					{
						if (distanceSquared <= radiusSquared)
						{
							// Inside the center hole the distance is to the hole's edge, yet the
							// slice is still accepted.
							if (distanceSquared < this.innerValue * this.innerValue)
							{
								distance = this.innerValue - System.Math.Sqrt(distanceSquared);
							}
							else
							{
								distance = 0.0;
							}
							result = index;
							break;
						}
						// Beyond the rim but within the slice's angles, the distance is to the
						// rim.
						double edge = System.Math.Sqrt(distanceSquared) - radius;
						if (edge < distance)
						{
							distance = edge;
							result = index;
						}
					}
					else
					{
						// Outside the angles, the distance is to the nearer of the two edge radii,
						// each a segment from the center to the rim.
						start *= ChartMath.DegreesToRadians;
						end *= ChartMath.DegreesToRadians;
						double startX = slice.X + radius * System.Math.Cos(start);
						double startY = slice.Y + this.ApplyDirection(-1.0) * radius * System.Math.Sin(start);
						double endX = slice.X + radius * System.Math.Cos(end);
						double endY = slice.Y + this.ApplyDirection(-1.0) * radius * System.Math.Sin(end);
						double segment = this.ComputeSegment(slice.X, slice.Y, startX, startY, x, y);
						if (segment < distance)
						{
							distance = segment;
							result = index;
						}
						segment = this.ComputeSegment(slice.X, slice.Y, endX, endY, x, y);
						if (segment < distance)
						{
							distance = segment;
							result = index;
						}
					}
				}
				index++;
			}
		}
		// When no slice contains the pointer, the labels of the chosen pie are searched with the
		// current distance, and a label found there replaces the result with its own slice.
		if (this.sliceLabels != null && distance != 0.0 && pie < this.sliceLabels.Length)
		{
			int labelSeries;
			int labelPoint;
			double labelDistance;
			if (this.sliceLabels[pie] != null && this.sliceLabels[pie].FindNearest(x, y, distance, out labelSeries, out labelPoint, out labelDistance))
			{
				result = this.GetSliceIndex(labelSeries, labelPoint);
				distance = labelDistance;
			}
		}
		return result;
	}

	/// <summary>
	/// Returns the center and start angle of the stored slice, with Height set to the end angle
	/// rather than the sweep; hole centers give an empty rectangle.
	/// </summary>
	public override System.Drawing.RectangleF GetSymbolBounds(int series, int point)
	{
		System.Drawing.RectangleF result = System.Drawing.Rectangle.Empty;
		int index = this.GetSliceIndex(series, point);
		System.Drawing.RectangleF slice = this.sliceRects[index];
		if (!this.ChartDataSource.IsHole((double)slice.X) && !this.ChartDataSource.IsHole((double)slice.Y))
		{
			result.X = slice.X;
			result.Y = slice.Y;
			result.Width = slice.Width;
			result.Height = result.Width + slice.Height;
		}
		return result;
	}

	internal double GetDefaultAngle(double angle, bool inverse)
	{
		return this.ProjectAngle(angle, inverse, this.defaultRadius, this.defaultAngle);
	}

	internal double GetAngleForPoint(int point, double angle, bool inverse)
	{
		if (this.pointRadii == null || this.pointAngles == null)
		{
			return this.GetDefaultAngle(angle, inverse);
		}
		if (point < 0 || point >= this.pointCount)
		{
			throw new System.ArgumentException(LocalizationManager.GetString("Invalid point index specified"));
		}
		return this.ProjectAngle(angle, inverse, this.pointRadii[point], this.pointAngles[point]);
	}

	/// <summary>
	/// Maps an angle between a circle and the ellipse with the given semi-axes through atan(ratio
	/// times tan), with the ratio inverted when inverse is set; unchanged when no radii exist. With
	/// radiusX 2 and radiusY 1, pi/4 becomes atan 2, about 1.107.
	/// </summary>
	private double ProjectAngle(double angle, bool inverse, double radiusX, double radiusY)
	{
		if (!this.hasRadii)
		{
			return angle;
		}
		double ratio;
		if (inverse)
		{
			ratio = radiusY / radiusX;
		}
		else
		{
			ratio = radiusX / radiusY;
		}
		// Brings the angle into the range from 0 to a full turn so the quadrant test below holds.
		while (angle < 0.0)
		{
			angle += 6.283185307179586;
		}
		for (; angle > 6.283185307179586; angle -= 6.283185307179586)
		{
		}
		double projected = System.Math.Atan(ratio * System.Math.Tan(angle));
		// Atan only returns angles between minus and plus a quarter turn, so angles in the left
		// half get half a turn added and negative results a full turn: 3pi/4 gives atan(-2) plus
		// pi, about 2.034.
		if (angle > 1.5707963267948966 && angle <= 4.71238898038469)
		{
			projected += System.Math.PI;
		}
		if (projected < 0.0)
		{
			projected += 6.283185307179586;
		}
		return projected;
	}

	internal double GetAngleForDefault(double angle)
	{
		return this.GetDefaultAngle(angle, false);
	}

	internal double GetAdjustedAngle(int point, double angle)
	{
		return this.GetAngleForPoint(point, angle, false);
	}

	/// <summary>
	/// Validates both indices, then truncates the slice distance to an integer.
	/// </summary>
	internal int GetHitDistance(int series, int point, int x, int y, bool enlarged)
	{
		this.GetSliceIndex(series, point);
		return (int)this.GetSliceDistance(series, point, x, y, enlarged);
	}

	/// <summary>
	/// Distance from the pixel to a circular slice, 0 inside it; elliptical pies go to
	/// GetEllipticalSliceDistance. Unlike FindNearestSlice, this test does not consider the center
	/// hole.
	/// </summary>
	private double GetSliceDistance(int series, int point, double x, double y, bool enlarged)
	{
		int index = this.GetSliceIndex(series, point);
		if (this.hasRadii)
		{
			return this.GetEllipticalSliceDistance(series, point, x, y, enlarged);
		}
		double radius = this.GetPointValue(point);
		System.Drawing.RectangleF slice = this.sliceRects[index];
		if (enlarged)
		{
			// The enlarged test uses the pie center from centers and a radius 10 percent larger.
			slice.X = (float)this.centers[point].X;
			slice.Y = (float)this.centers[point].Y;
			radius *= 1.1;
		}
		double result = double.MaxValue;
		double radiusSquared = radius * radius;
		if (!this.ChartDataSource.IsHole((double)slice.X) && !this.ChartDataSource.IsHole((double)slice.Y))
		{
			double dx = x - slice.X;
			double dy = y - slice.Y;
			double distanceSquared = dx * dx + dy * dy;
			double angle = System.Math.Atan2(this.ApplyDirection(-dy), dx) * 180.0 / System.Math.PI % 360.0;
			if (angle < 0.0)
			{
				angle += 360.0;
			}
			double start = this.ApplyDirection(-slice.Width);
			double end = this.ApplyDirection(-(slice.Width + slice.Height));
			if (start < 0.0)
			{
				start += 360.0;
				end += 360.0;
			}
			if ((angle >= start && angle <= end) || (end >= 360.0 && angle + 360.0 <= end))
			{
				if (distanceSquared <= radiusSquared)
				{
					result = 0.0;
					return result;
				}
				double edge = System.Math.Sqrt(distanceSquared) - radius;
				if (edge < result)
				{
					result = edge;
				}
			}
			else
			{
				start *= ChartMath.DegreesToRadians;
				end *= ChartMath.DegreesToRadians;
				double startX = slice.X + radius * System.Math.Cos(start);
				double startY = slice.Y + this.ApplyDirection(-1.0) * radius * System.Math.Sin(start);
				double endX = slice.X + radius * System.Math.Cos(end);
				double endY = slice.Y + this.ApplyDirection(-1.0) * radius * System.Math.Sin(end);
				double segment = this.ComputeSegment(slice.X, slice.Y, startX, startY, x, y);
				if (segment < result)
				{
					result = segment;
				}
				segment = this.ComputeSegment(slice.X, slice.Y, endX, endY, x, y);
				if (segment < result)
				{
					result = segment;
				}
			}
		}
		return result;
	}

	private double GetEllipticalSliceDistance(int series, int point, double x, double y, bool enlarged)
	{
		double result = double.MaxValue;
		int index = this.GetSliceIndex(series, point);
		System.Drawing.RectangleF slice = this.sliceRects[index];
		double radiusX = this.GetPointRadius(point);
		double radiusY = this.GetPointAngle(point);
		if (enlarged)
		{
			slice.X = (float)this.centers[point].X;
			slice.Y = (float)((int)this.centers[point].Y - this.labelOffset);
			radiusX *= 1.1;
			radiusY *= 1.1;
		}
		if (!this.ChartDataSource.IsHole((double)slice.X) && !this.ChartDataSource.IsHole((double)slice.Y))
		{
			double dx = x - slice.X;
			double dy = y - slice.Y;
			double distanceSquared = dx * dx + dy * dy;
			// Unlike the circular test, the angle is neither flipped nor mirrored, and it is
			// compared with the stored degrees as they are.
			double angle = System.Math.Atan2(dy, dx) * 180.0 / System.Math.PI;
			if (angle < 0.0)
			{
				angle += 360.0;
			}
			double start = slice.Width;
			double end = slice.Width + slice.Height;
			double adjusted = this.GetAdjustedAngle(point, angle * System.Math.PI / 180.0);
			if ((angle >= start && angle <= end) || (end >= 360.0 && angle + 360.0 <= end))
			{
				// Rim point in the pointer's direction after projecting the angle onto the
				// ellipse; its squared length is the ellipse's reach in that direction.
				double edgeX = radiusX * System.Math.Cos(adjusted);
				double edgeY = radiusY * System.Math.Sin(adjusted);
				double edgeSquared = edgeX * edgeX + edgeY * edgeY;
				if (distanceSquared <= edgeSquared)
				{
					// The hole scales the rim point by innerRadius over radiusX and innerAngle
					// over radiusY; with per-point values there is no hole.
					double innerX = this.hasPointValues ? 0.0 : (this.innerRadius * edgeX / radiusX);
					double innerY = this.hasPointValues ? 0.0 : (this.innerAngle * edgeY / radiusY);
					double innerSquared = this.hasPointValues ? 0.0 : (innerX * innerX + innerY * innerY);
					if (distanceSquared > innerSquared)
					{
						result = 0.0;
					}
					else
					{
						result = System.Math.Sqrt(innerSquared) - System.Math.Sqrt(distanceSquared);
					}
				}
				else
				{
					double outside = System.Math.Sqrt(distanceSquared) - System.Math.Sqrt(edgeSquared);
					if (outside < result)
					{
						result = outside;
					}
				}
			}
			else
			{
				// Edge radii are projected like the rim before measuring the distance to them.
				start *= ChartMath.DegreesToRadians;
				end *= ChartMath.DegreesToRadians;
				start = this.GetAdjustedAngle(point, start);
				end = this.GetAdjustedAngle(point, end);
				double startX = slice.X + radiusX * System.Math.Cos(start);
				double startY = slice.Y + radiusY * System.Math.Sin(start);
				double endX = slice.X + radiusX * System.Math.Cos(end);
				double endY = slice.Y + radiusY * System.Math.Sin(end);
				double segment = this.ComputeSegment(slice.X, slice.Y, startX, startY, x, y);
				if (segment < result)
				{
					result = segment;
				}
				segment = this.ComputeSegment(slice.X, slice.Y, endX, endY, x, y);
				if (segment < result)
				{
					result = segment;
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Same elliptical test for a slice given by its storage index, except that the hole is scaled
	/// by the default radii.
	/// </summary>
	private double GetSliceDistanceAt(int index, double x, double y)
	{
		double result = double.MaxValue;
		System.Drawing.RectangleF slice = this.sliceRects[index];
		if (!this.ChartDataSource.IsHole((double)slice.X) && !this.ChartDataSource.IsHole((double)slice.Y))
		{
			double dx = x - slice.X;
			double dy = y - slice.Y;
			double distanceSquared = dx * dx + dy * dy;
			double angle = System.Math.Atan2(dy, dx) * 180.0 / System.Math.PI;
			if (angle < 0.0)
			{
				angle += 360.0;
			}
			double start = slice.Width;
			double end = slice.Width + slice.Height;
			int series = 0;
			int point = this.GetSeriesAndPoint(index, out series);
			double adjusted = this.GetAdjustedAngle(point, angle * System.Math.PI / 180.0);
			double radiusX = this.GetPointRadius(point);
			double radiusY = this.GetPointAngle(point);
			if ((angle >= start && angle <= end) || (end >= 360.0 && angle + 360.0 <= end))
			{
				double edgeX = radiusX * System.Math.Cos(adjusted);
				double edgeY = radiusY * System.Math.Sin(adjusted);
				double edgeSquared = edgeX * edgeX + edgeY * edgeY;
				if (distanceSquared <= edgeSquared)
				{
					double innerX = this.hasPointValues ? 0.0 : (this.innerRadius * edgeX / this.defaultRadius);
					double innerY = this.hasPointValues ? 0.0 : (this.innerAngle * edgeY / this.defaultAngle);
					double innerSquared = this.hasPointValues ? 0.0 : (innerX * innerX + innerY * innerY);
					if (distanceSquared > innerSquared)
					{
						result = 0.0;
					}
					else
					{
						result = System.Math.Sqrt(innerSquared) - System.Math.Sqrt(distanceSquared);
					}
				}
				else
				{
					double outside = System.Math.Sqrt(distanceSquared) - System.Math.Sqrt(edgeSquared);
					if (outside < result)
					{
						result = outside;
					}
				}
			}
			else
			{
				start *= ChartMath.DegreesToRadians;
				end *= ChartMath.DegreesToRadians;
				start = this.GetAdjustedAngle(point, start);
				end = this.GetAdjustedAngle(point, end);
				double startX = slice.X + radiusX * System.Math.Cos(start);
				double startY = slice.Y + radiusY * System.Math.Sin(start);
				double endX = slice.X + radiusX * System.Math.Cos(end);
				double endY = slice.Y + radiusY * System.Math.Sin(end);
				double segment = this.ComputeSegment(slice.X, slice.Y, startX, startY, x, y);
				if (segment < result)
				{
					result = segment;
				}
				segment = this.ComputeSegment(slice.X, slice.Y, endX, endY, x, y);
				if (segment < result)
				{
					result = segment;
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Indices at or past pointCount are ignored.
	/// </summary>
	internal void SetSliceLabels(int point, HitShapeList labels)
	{
		if (this.sliceLabels == null)
		{
			this.sliceLabels = new HitShapeList[this.pointCount];
		}
		if (point < this.pointCount)
		{
			this.sliceLabels[point] = labels;
		}
	}

	/// <summary>
	/// Rebuilds labelShapes as one flat list from all pies and returns its length; GetPointAt and
	/// GetPointsF read that list, so they reflect the last GetCount call. Without labels it returns
	/// 0 and leaves labelShapes as it was.
	/// </summary>
	public override int GetCount()
	{
		if (this.sliceLabels != null)
		{
			if (this.labelShapes == null)
			{
				this.labelShapes = new HitShapeList();
			}
			else
			{
				this.labelShapes.Clear();
			}
			for (int i = 0; i < this.sliceLabels.Length; i++)
			{
				if (this.sliceLabels[i] != null)
				{
					this.labelShapes.AddRange((System.Collections.ICollection)this.sliceLabels[i].ToArray(typeof(HitShape)));
				}
			}
			return this.labelShapes.Count;
		}
		return 0;
	}
	private HitShapeList labelShapes;

	/// <summary>
	/// An index outside labelShapes gives Point.Empty; GetPointsF gives null in that case.
	/// </summary>
	public override System.Drawing.Point GetPointAt(int index)
	{
		if (this.labelShapes != null && index >= 0 && index < this.labelShapes.Count)
		{
			return ((HitShape)this.labelShapes[index]).GetAnchorPoint();
		}
		return System.Drawing.Point.Empty;
	}

	public override System.Drawing.PointF[] GetPointsF(int index)
	{
		if (this.labelShapes != null && index >= 0 && index < this.labelShapes.Count)
		{
			return ((HitShape)this.labelShapes[index]).GetOutlinePoints();
		}
		return null;
	}
}
