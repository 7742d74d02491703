/*
 * Collects the outline points of a freeform shape and hands them to the parent drawing. AddPoint
 * and AddCurvePoint append a point only when it differs from the last stored one after conversion
 * to float, and AddCurvePoint also sets the curve flag. Flush passes a snapshot of the points to
 * the parent DrawingNode. IntersectsBounds checks whether a point set's bounding box encloses this
 * shape's edges within a tolerance taken from the line width, widened tenfold once curve points
 * exist.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal class ShapeOutline : WordShape
{

	#region fields
	private bool hasCurvePoints;
	private List<CurvePoint> points;
	#endregion

	#region ctor
	internal ShapeOutline(RtfNode owner) : base(owner, ShapeKind.Freeform)
	{
		this.points = new System.Collections.Generic.List<CurvePoint>();
	}
	#endregion

	#region public methods
	public bool HasCurvePoints => this.hasCurvePoints;

	public void AddPoint(double x, double y)
	{
		// n is -1 for an empty list, which skips the duplicate test. The comparison uses the
		// float-converted values, so two doubles that round to the same float count as a repeat.
		int n = this.points.Count - 1;
		if (n < 0 || this.points[n].X != (float)x || this.points[n].Y != (float)y)
		{
			this.points.Add(new CurvePoint((float)x, (float)y));
		}
	}

	public void AddCurvePoint(double x, double y)
	{
		int n = this.points.Count - 1;
		// A curve point that repeats the previous coordinates is dropped and does not set
		// hasCurvePoints.
		if (n < 0 || this.points[n].X != (float)x || this.points[n].Y != (float)y)
		{
			this.points.Add(new CurvePoint((float)x, (float)y, true));
			this.hasCurvePoints = true;
		}
	}

	internal void Flush(bool ellipse)
	{
		DrawingNode drawing = this.Parent as DrawingNode;
		// The points go out as an array copy, so points added afterwards do not reach the drawing.
		CurvePoint[] curvePoints = this.points.ToArray();
		drawing.AddCurvePoints(this, curvePoints, ellipse);
	}

	internal bool IntersectsBounds(PointF[] pts)
	{
		// Two or fewer points never count as enclosing the shape.
		if (pts.Length <= 2)
		{
			return false;
		}
		double minX = double.MaxValue;
		double minY = double.MaxValue;
		double maxX = double.MinValue;
		double maxY = double.MinValue;
		for (int i = 0; i < pts.Length; i++)
		{
			minX = Math.Min((double)pts[i].X, minX);
			maxX = Math.Max((double)pts[i].X, maxX);
			minY = Math.Min((double)pts[i].Y, minY);
			maxY = Math.Max((double)pts[i].Y, maxY);
		}
		// Example: LineWidth 19050 gives 2, or 20 once the outline has curve points. A zero width
		// is raised to the floor of 1.
		float tolerance = this.LineWidth / 9525f;
		tolerance = Math.Max(tolerance, 1f) * (this.hasCurvePoints ? 10 : 1);
		if (minX - tolerance <= this.Left && minY - tolerance <= this.Top && maxX + tolerance >= this.Right && maxY + tolerance >= this.Bottom)
		{
			return true;
		}
		return false;
	}
	#endregion

}
