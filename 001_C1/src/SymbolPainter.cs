/*
 * Builds GraphicsPath outlines for chart point markers, centred on a location and scaled by a
 * size. The constructor passes the path to ColoredPath along with a colour, and Path is also
 * reachable from elsewhere in the assembly. Each shape is a polygon, rectangle or ellipse. The
 * open variants add a second, smaller figure inside the first one.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using C1.Util;
using C1.Win.C1Chart;

class SymbolPainter : ColoredPath
{
	/// <summary>
	/// The height-to-side ratio of an equilateral triangle; it gives the half-width of the triangle
	/// markers.
	/// </summary>
	static float s_sqrt3_div_2 = (float)(System.Math.Sqrt(3) * 0.5);
	/// <summary>
	/// Cos 45°; used to place diagonal points so that they stay within the symbol's size.
	/// </summary>
	static float s_sqrt2_div_2 = (float)(System.Math.Sqrt(2) * 0.5);
	public SymbolPainter(Color color, PointF location, SymbolShapeEnum symbol, float size) 
		: base(color, Path(location, symbol, size))
	{ 
	}
	/// <summary>
	/// Returns null for None and also for any shape without a case below, because path starts as
	/// null. The y axis points down, so subtracting from location.Y moves the point up on screen.
	/// </summary>
	internal static GraphicsPath Path(PointF location, SymbolShapeEnum symbol, float size)
	{
		if (symbol == SymbolShapeEnum.None)
			return null;

		GraphicsPath path = null;
		float sizeHalved1, sizeHalved2, fd4;
		PointF[] pts;
		switch (symbol)
		{
			case SymbolShapeEnum.Box:
			case SymbolShapeEnum.Square:
				path = new GraphicsPath();
				sizeHalved1 = size * 0.5F;
				// Gives an axis-aligned square of side size centred on location; for size 10 at
				// the origin it spans -5 to 5.
				path.AddRectangle(new RectangleF(location.X - sizeHalved1, location.Y - sizeHalved1,
					size, size));

				// The inner square is inset by 0.2·size on each side. For size 10 this gives an
				// inner square from -3 to 3. With the path's default alternate fill mode, the
				// inner figure becomes a hole.
				sizeHalved2 = 0.2f * size;
				if (symbol == SymbolShapeEnum.Square)
					path.AddRectangle(new RectangleF(location.X - sizeHalved1 + sizeHalved2,
						location.Y - sizeHalved1 + sizeHalved2,
						size - sizeHalved2 * 2,
						size - sizeHalved2 * 2));
				break;
			case SymbolShapeEnum.Dot:
			case SymbolShapeEnum.Circle:
				path = new GraphicsPath();
				sizeHalved1 = size * 0.5F;
				// Uses the same bounds as the box, so Dot is a filled disc of diameter size.
				// Circle adds an inner ellipse inset by 0.2·size, which leaves a ring.
				path.AddEllipse(new RectangleF(location.X - sizeHalved1, location.Y - sizeHalved1,
					size, size));

				sizeHalved2 = 0.2f * size;
				if (symbol == SymbolShapeEnum.Circle)
					path.AddEllipse(new RectangleF(location.X - sizeHalved1 + sizeHalved2,
						location.Y - sizeHalved1 + sizeHalved2,
						size - sizeHalved2 * 2,
						size - sizeHalved2 * 2));
				break;
			case SymbolShapeEnum.Cross:
				path = new GraphicsPath();
				sizeHalved1 = size * 0.5F;
				sizeHalved2 = 0.2f * size;
				// The arm half-thickness is 0.1·size. For size 10 the arms reach ±5 and are 2
				// units thick.
				float s2 = 0.5f * sizeHalved2;
				// The twelve outline corners are traced clockwise from the top-left of the upper
				// arm, and the last point repeats the first.
				pts = new PointF[] {
									   new PointF(location.X - s2, location.Y - sizeHalved1),
									   new PointF(location.X + s2, location.Y - sizeHalved1),
									   new PointF(location.X + s2, location.Y - s2),
									   new PointF(location.X + sizeHalved1, location.Y - s2),
									   new PointF(location.X + sizeHalved1, location.Y + s2),
									   new PointF(location.X + s2, location.Y + s2),
									   new PointF(location.X + s2, location.Y + sizeHalved1),
									   new PointF(location.X - s2, location.Y + sizeHalved1),
									   new PointF(location.X - s2, location.Y + s2),
									   new PointF(location.X - sizeHalved1, location.Y + s2),
									   new PointF(location.X - sizeHalved1, location.Y - s2),
									   new PointF(location.X - s2, location.Y - s2),
									   new PointF(location.X - s2, location.Y - sizeHalved1)
								   };
				path.AddPolygon(pts);
				break;
			case SymbolShapeEnum.DiagCross:
				path = new GraphicsPath();
				// Scales the half-size by cos 45°, so each diagonal tip lies size/2 from the
				// centre. For size 10 this gives 3.54, and the tip (3.54, 3.54) is about 5 units
				// away.
				sizeHalved1 = size * 0.5f * s_sqrt2_div_2;
				// Sets the arm thickness. Each corner is cut back by 0.4 of the half-size, which
				// is about 1.41 for size 10. The arms meet the centre at ±fd4 on the axes.
				fd4 = 0.4f * sizeHalved1;
				pts = new PointF[] {
									   new PointF(location.X - sizeHalved1 + fd4, location.Y - sizeHalved1),
									   new PointF(location.X, location.Y - fd4),
									   new PointF(location.X + sizeHalved1 - fd4, location.Y - sizeHalved1),
									   new PointF(location.X + sizeHalved1, location.Y - sizeHalved1 + fd4),
									   new PointF(location.X + fd4, location.Y),
									   new PointF(location.X + sizeHalved1, location.Y + sizeHalved1 - fd4),
									   new PointF(location.X + sizeHalved1 - fd4, location.Y + sizeHalved1),
									   new PointF(location.X, location.Y + fd4),
									   new PointF(location.X - sizeHalved1 + fd4, location.Y + sizeHalved1),
									   new PointF(location.X - sizeHalved1, location.Y + sizeHalved1 - fd4),
									   new PointF(location.X - fd4, location.Y),
									   new PointF(location.X - sizeHalved1, location.Y - sizeHalved1 + fd4),
									   new PointF(location.X - sizeHalved1 + fd4, location.Y - sizeHalved1)
								   };
				path.AddPolygon(pts);
				break;
			case SymbolShapeEnum.Star:
				path = new GraphicsPath();
				sizeHalved1 = size * 0.5f;
				sizeHalved2 = 0.2f * size;
				// Combines the straight cross arms (half-thickness s2 = 0.1·size) with diagonal
				// arms whose corner cut is fd4 = 0.2·size·cos 45°. For size 10, s2 is 1 and fd4 is
				// about 1.41.
				s2 = 0.5f * sizeHalved2;
				fd4 = sizeHalved2 * s_sqrt2_div_2;
				// Traces 24 outline points plus a closing repeat, one notch between each pair of
				// neighbouring arms, so the star has eight points.
				pts = new PointF[] {
									   new PointF(location.X - sizeHalved1 + fd4, location.Y - sizeHalved1),
									   new PointF(location.X - s2, location.Y - sizeHalved1 + s2+fd4),
									   new PointF(location.X - s2, location.Y - sizeHalved1),
									   new PointF(location.X + s2, location.Y - sizeHalved1),
									   new PointF(location.X + s2, location.Y - sizeHalved1 + s2+fd4),
									   new PointF(location.X + sizeHalved1 - fd4, location.Y - sizeHalved1),
									   new PointF(location.X + sizeHalved1, location.Y - sizeHalved1 + fd4),
									   new PointF(location.X + (sizeHalved1 - s2 - fd4), location.Y - s2),
									   new PointF(location.X + sizeHalved1, location.Y - s2),
									   new PointF(location.X + sizeHalved1, location.Y + s2),
									   new PointF(location.X + (sizeHalved1 - s2 - fd4), location.Y + s2),
									   new PointF(location.X + sizeHalved1, location.Y + sizeHalved1 - fd4),
									   new PointF(location.X + sizeHalved1 - fd4, location.Y + sizeHalved1),
									   new PointF(location.X + s2, location.Y + sizeHalved1 - s2 - fd4),
									   new PointF(location.X + s2, location.Y + sizeHalved1),
									   new PointF(location.X - s2, location.Y + sizeHalved1),
									   new PointF(location.X - s2, location.Y + sizeHalved1 - s2 - fd4),
									   new PointF(location.X - sizeHalved1 + fd4, location.Y + sizeHalved1),
									   new PointF(location.X - sizeHalved1, location.Y + sizeHalved1 - fd4),
									   new PointF(location.X - (sizeHalved1 - s2 - fd4), location.Y + s2),
									   new PointF(location.X - sizeHalved1, location.Y + s2),
									   new PointF(location.X - sizeHalved1, location.Y - s2),
									   new PointF(location.X - (sizeHalved1 - s2 - fd4), location.Y - s2),
									   new PointF(location.X - sizeHalved1, location.Y - sizeHalved1 + fd4),
									   new PointF(location.X - sizeHalved1 + fd4, location.Y - sizeHalved1)
								   };
				path.AddPolygon(pts);
				break;
			case SymbolShapeEnum.Diamond:
			case SymbolShapeEnum.OpenDiamond:
				path = new GraphicsPath();
				sizeHalved1 = size * 0.5F;
				// Places the vertices at size/2 left, up, right and down, which gives a rhombus
				// whose width and height both equal size.
				pts = new PointF[] {
									   new PointF(location.X - sizeHalved1, location.Y),
									   new PointF(location.X, location.Y - sizeHalved1),
									   new PointF(location.X + sizeHalved1, location.Y),
									   new PointF(location.X, location.Y + sizeHalved1),
									   new PointF(location.X - sizeHalved1, location.Y)};
				path.AddPolygon(pts);

				if (symbol == SymbolShapeEnum.OpenDiamond)
				{
					sizeHalved2 = 0.2f * size;
					// The inner diamond pulls each vertex 0.2·size towards the centre; for size 10
					// the vertices sit at ±3.
					PointF[] pts2 = new PointF[] {
													 new PointF(location.X - sizeHalved1 + sizeHalved2, location.Y),
													 new PointF(location.X, location.Y - sizeHalved1 + sizeHalved2),
													 new PointF(location.X + sizeHalved1 - sizeHalved2, location.Y),
													 new PointF(location.X, location.Y + sizeHalved1 - sizeHalved2),
													 new PointF(location.X - sizeHalved1 + sizeHalved2, location.Y)};
					path.AddPolygon(pts2);
				}
				break;
			case SymbolShapeEnum.Tri:
			case SymbolShapeEnum.OpenTri:
				path = new GraphicsPath();
				sizeHalved1 = size * 0.5F;
				fd4 = sizeHalved1 * 0.5F;
				// Inscribes an equilateral triangle in a circle of radius r = size/2. The apex is
				// at -r, the base at +r/2 and the half-width is r·√3/2. For size 10 the apex is
				// (0,-5) and the base runs from x = -4.33 to 4.33 at y = 2.5.
				float sizeHalved3 = sizeHalved1 * s_sqrt3_div_2;
				pts = new PointF[] {
									   new PointF(location.X, location.Y - sizeHalved1),
									   new PointF(location.X + sizeHalved3, location.Y + fd4),
									   new PointF(location.X - sizeHalved3, location.Y + fd4),
									   new PointF(location.X, location.Y - sizeHalved1)};
				path.AddPolygon(pts);

				if (symbol == SymbolShapeEnum.OpenTri)
				{
					// Scaling all three offsets by 0.6 about the centre gives a similar inner
					// triangle with the same centroid, so the hole sits evenly inside.
					sizeHalved1 *= 0.6F;
					fd4 *= 0.6F;
					sizeHalved3 *= 0.6F;
					PointF[] pts2 = new PointF[] {
													 new PointF(location.X, location.Y - sizeHalved1),
													 new PointF(location.X + sizeHalved3, location.Y + fd4),
													 new PointF(location.X - sizeHalved3, location.Y + fd4),
													 new PointF(location.X, location.Y - sizeHalved1)};
					path.AddPolygon(pts2);
				}
				break;
			case SymbolShapeEnum.InvertedTri:
			case SymbolShapeEnum.OpenInvertedTri:
				path = new GraphicsPath();
				sizeHalved1 = size * 0.5F;
				fd4 = sizeHalved1 * 0.5F;
				sizeHalved3 = sizeHalved1 * s_sqrt3_div_2;
				// This is the upward triangle mirrored about the horizontal line through location,
				// so the apex points down.
				pts = new PointF[] {
									   new PointF(location.X, location.Y + sizeHalved1),
									   new PointF(location.X + sizeHalved3, location.Y - fd4),
									   new PointF(location.X - sizeHalved3, location.Y - fd4),
									   new PointF(location.X, location.Y+ sizeHalved1)};
				path.AddPolygon(pts);

				if (symbol == SymbolShapeEnum.OpenInvertedTri)
				{
					sizeHalved1 *= 0.6F;
					fd4 *= 0.6F;
					sizeHalved3 *= 0.6F;
					PointF[] pts2 = new PointF[] {
													 new PointF(location.X, location.Y + sizeHalved1), 
													 new PointF(location.X + sizeHalved3, location.Y - fd4),
													 new PointF(location.X - sizeHalved3, location.Y - fd4),
													 new PointF(location.X, location.Y + sizeHalved1)};
					path.AddPolygon(pts2);
				}
				break;
			case SymbolShapeEnum.HorizontalLine:
				path = new GraphicsPath();
				sizeHalved1 = size * 0.5F;
				sizeHalved2 = 0.2f * size;
				s2 = 0.5f * sizeHalved2;
				// Forms a bar size wide and 0.2·size tall; for size 10 it spans x from -5 to 5 and
				// y from -1 to 1.
				pts = new PointF[] {
									   new PointF(location.X - sizeHalved1, location.Y - s2),
									   new PointF(location.X + sizeHalved1, location.Y - s2),
									   new PointF(location.X + sizeHalved1, location.Y + s2),
									   new PointF(location.X - sizeHalved1, location.Y + s2),
									   new PointF(location.X - sizeHalved1, location.Y - s2)};
				path.AddPolygon(pts);
				break;
			case SymbolShapeEnum.VerticalLine:
				path = new GraphicsPath();
				sizeHalved1 = size * 0.5F;
				sizeHalved2 = 0.2f * size;
				s2 = 0.5f * sizeHalved2;
				// Is the horizontal bar rotated a quarter turn: 0.2·size wide and size tall.
				pts = new PointF[] {
									   new PointF(location.X - s2, location.Y - sizeHalved1),
									   new PointF(location.X + s2, location.Y - sizeHalved1),
									   new PointF(location.X + s2, location.Y + sizeHalved1),
									   new PointF(location.X - s2, location.Y + sizeHalved1),
									   new PointF(location.X - s2, location.Y - sizeHalved1)};
				path.AddPolygon(pts);
				break;
		}
		return path;
	}
}
