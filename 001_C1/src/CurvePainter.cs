/*
 * Turns chart curves into filled outline paths. Points are joined as a polyline, a spline, Beziers
 * or a closed curve, and the result is widened by a round pen of the given diameter. The stored
 * path is therefore the area the stroke covers, which ColoredPath can fill.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using C1.Util;
using C1.Win.C1Chart;

class CurvePainter : ColoredPath
{
	public CurvePainter(Color color, PointF[] points, float diameter, FitTypeEnum fitType, RectangleF rect)
		: base(color, CurvePainter.Path(points, diameter, fitType))
	{
		if (fitType == FitTypeEnum.NurbShape )  
			Closed = true;
		// Widening reaches half the diameter past the centre line, so the bounds grow by that
		// amount on every side.
		rect.Inflate(0.5F * diameter, 0.5F * diameter);
		bound = rect;
	}

	public CurvePainter(Color color, GraphicsPath path, float diameter, System.Drawing.Region region)
		: base(color)
	{
		// The caller's path is widened in place and then kept, so the caller's GraphicsPath object
		// itself is changed.
		CurvePainter.WidenForStroke(path, diameter);
		gpath = path;
		clippath = region;
	}

	static GraphicsPath Path(PointF[] points, float diameter, FitTypeEnum fitType)
	{
		GraphicsPath path = new GraphicsPath();
		// A fit type not listed here leaves the path empty before widening.
		switch (fitType)
		{
			case FitTypeEnum.Line:
				path.AddLines(points);
				break;
			case FitTypeEnum.Spline:
				path.AddCurve(points);
				break;
			case FitTypeEnum.Beziers:
				path.AddBeziers(points);
				break;
			case FitTypeEnum.NurbShape:
				path.AddClosedCurve(points);
				break;
		}
		// Stroke
		CurvePainter.WidenForStroke(path, diameter);
		return path;
	}

	static void WidenForStroke(GraphicsPath path, float diameter)
	{
		Pen pen = new Pen(Color.Black, diameter);
		pen.LineJoin =LineJoin.Round;
		pen.StartCap = LineCap.Round;
		pen.EndCap =LineCap.Round;
		path.Widen(pen);
		pen.Dispose();
	}
}
