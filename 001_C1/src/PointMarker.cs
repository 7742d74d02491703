/*
 * Draws a single chart point marker of a chosen shape, color and size with GDI+. Each shape
 * routine first calls PrepareDraw, which creates the pen, brush and optional outline pen when they
 * are missing and maps the center through the optional matrix. It then builds a cached array of
 * integer offsets around the origin if none exists and shifts the offsets to the rounded center.
 * Property setters discard the cached pens, brush or offsets when the values they depend on
 * change, so one instance can draw many points and rebuild only what changed. DrawMarker picks the
 * routine for the current shape, and ReleaseResources disposes the GDI objects.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// Defines a marker given a size, color, and type.
/// </summary>
class PointMarker
{
	/// <summary>
	/// Private copy of the caller's matrix. Only the marker's center is mapped through it; the
	/// shape keeps its pixel size.
	/// </summary>
	Matrix transform;
	Color color;
	/// <summary>
	/// boundingSize equals size until a shape is drawn. Drawing replaces it with that shape's
	/// extent plus half the pen width.
	/// </summary>
	int size, boundingSize;
	SymbolShape shape;

	/// <summary>
	/// Float constants that scale the arms of the diagonal cross and asterisk and the sides of the
	/// triangles.
	/// </summary>
	const float Sqrt2 = 1.41421356f;
	const float HalfSqrt2 = 0.707106769f;
	const float Sqrt3 = 1.73205076f;
	const float InvSqrt3 = 0.577350259f;
	const float OneThird = 1f / 3f;

	/// <summary>
	/// The matrix is cloned, so later changes to the caller's matrix do not move this marker.
	/// </summary>
	void Initialize(SymbolShape shape, Color color, int size, Matrix transform)
	{
		this.shape = shape;
		this.color = color;
		this.size = size;
		this.boundingSize = size;
		if (transform == null) this.transform = null;
		else this.transform = transform.Clone();
	}

	/// <summary>
	/// Pens and brush come back on the next draw through PrepareDraw. The transform is not rebuilt,
	/// so markers drawn after this call are no longer transformed.
	/// </summary>
	public void ReleaseResources()
	{
		if (transform != null) { transform.Dispose(); transform = null; }
		if (brush != null) { brush.Dispose(); brush = null; }
		if (pen != null) { pen.Dispose(); pen = null; }
		if (outlinePen != null) { outlinePen.Dispose(); outlinePen = null; }
	}
	Brush brush = null;
	Pen pen = null, outlinePen = null;
	Color outlineColor = Color.Empty;
	int outlineWidth = 1;

	/// <summary>
	/// Offsets are relative to the marker center and are built by whichever shape routine runs
	/// first. Null means they are rebuilt on the next draw.
	/// </summary>
	Point[] offsets = null;

	/// <summary>
	/// With shape None and size 0, PrepareDraw returns false, so this marker draws nothing until
	/// both are set.
	/// </summary>
	public PointMarker() { Initialize(SymbolShape.None, Color.Black, 0, null); }

	public PointMarker(SymbolShape shape, Color color, int size) { Initialize(shape, color, size, null); }

	public PointMarker(SymbolShape shape, Color color, int size, Matrix transform) { Initialize(shape, color, size, transform); }

	internal int RoundSingle(float value) { return ChartMath.FloatToInt(value); }

	internal int RoundDouble(double value) { return ChartMath.DoubleToInt(value); }

	public Color MarkerColor
	{
		get { return this.color; }

		set
		{
			// Disposing the pen and brush makes PrepareDraw recreate them in the new color. The
			// outline pen has its own color and is not affected.
			if (!this.color.Equals(value))
			{
				if (this.brush != null) { this.brush.Dispose(); this.brush = null; }
				if (pen != null) { pen.Dispose(); pen = null; }
			}
			this.color = value;
		}
	}

	public Color OutlineColor
	{
		get { return this.outlineColor; }

		// The outline pen is updated in place instead of being recreated, or released when the
		// color becomes empty.
		set
		{
			// If no outline pen exists yet, only the field changes, and PrepareDraw creates the
			// pen later when the color is not empty.
			if (!this.outlineColor.Equals(value) && this.outlinePen != null)
			{
				if (value.IsEmpty) { this.outlinePen.Dispose(); this.outlinePen = null; }
				else this.outlinePen.Color = value;
			}
			this.outlineColor = value;
		}
	}

	public int OutlineWidth
	{
		get { return this.outlineWidth; }

		set
		{
			if (this.outlineWidth != value)
				if (this.outlinePen != null) this.outlinePen.Width = value;
			this.outlineWidth = value;
		}
	}

	public int MarkerSize
	{
		get { return this.size; }

		set
		{
			// Pen width is derived from size, so the pen is dropped along with the offsets.
			if (this.size != value)
			{
				this.offsets = null;
				if (this.pen != null) { this.pen.Dispose(); this.pen = null; }
			}
			this.size = value;
			this.boundingSize = this.size;
		}
	}

	public SymbolShape Shape
	{
		get { return this.shape; }

		set
		{
			// Each shape lays out its own points, so offsets cached for the old shape cannot be
			// reused.
			if (this.shape != value) this.offsets = null;
			this.shape = value;
		}
	}

	public Matrix Transform
	{
		get { return this.transform; }

		set
		{
			if (value == null) this.transform = null;
			else this.transform = value.Clone();
			this.offsets = null;
		}
	}

	bool PrepareDraw(ref PointF center)
	{
		// Returning false makes every draw routine exit without drawing. Pen width is 1 below size
		// 10 and otherwise size/10 truncated; for example, size 25 gives width 2.
		if (this.shape == SymbolShape.None || size == 0) return false;
		if (this.pen == null)
		{
			int penWidth = 1;
			if (size >= 10) penWidth = (int)(size / 10);
			this.pen = new Pen(this.color, penWidth);
		}
		if (this.brush == null) this.brush = new SolidBrush(this.color);
		if (!this.outlineColor.IsEmpty && this.outlinePen == null)
			this.outlinePen = new Pen(this.outlineColor, this.outlineWidth);
		if (this.transform != null)
		{
			// Only the center point is transformed, through a one-element array, because
			// TransformPoints works on arrays in place.
			PointF[] points = new PointF[] { center };
			this.transform.TransformPoints(points);
			center = points[0];
		}
		return true;
	}

	Point[] OffsetPoints(PointF center)
	{
		// The cached offsets are cloned so that shifting them to this center leaves the cache
		// intact. Math.Round uses banker's rounding here, so 2.5 becomes 2.
		Point[] points = (Point[])this.offsets.Clone();
		for (int index = 0; index < points.Length; index++)
		{
			points[index].X += (int)Math.Round(center.X, 0);
			points[index].Y += (int)Math.Round(center.Y, 0);
		}
		return points;
	}

	internal void DrawCircle(Graphics graphics, PointF center, bool filled)
	{
		if (!PrepareDraw(ref center)) return;
		if (offsets == null)
		{
			// Shifting size+1 right by one rounds odd sizes up: size 7 gives half 4. The second
			// entry holds width and height (8 by 8), not a point.
			int half = (size + 1) >> 1;
			offsets = new Point[] { 
				new Point(-half, -half), 
				new Point(half + half, half + half)
			};
			boundingSize = (half << 1) + RoundSingle(this.pen.Width * 0.5f);
		}
		int x = (int)Math.Round(center.X, 0);
		int y = (int)Math.Round(center.Y, 0);
		// With an outline pen, the plain pen stroke is skipped. The fill is drawn first and the
		// outline is drawn inset on top of it, so the outline stays inside the shape's bounds.
		if (outlinePen == null)
			graphics.DrawEllipse(pen, offsets[0].X + x, offsets[0].Y + y, offsets[1].X, offsets[1].Y);
		if (filled)
			graphics.FillEllipse(this.brush, offsets[0].X + x, offsets[0].Y + y, offsets[1].X, offsets[1].Y);
		if (outlinePen != null)
		{
			// Inset alignment is set only for this call and reset to Center, because the same pen
			// strokes line markers with centered alignment.
			outlinePen.Alignment = PenAlignment.Inset;
			graphics.DrawEllipse(outlinePen, offsets[0].X + x, offsets[0].Y + y, offsets[1].X, offsets[1].Y);
			outlinePen.Alignment = PenAlignment.Center;
		}
	}

	internal void DrawSquare(Graphics graphics, PointF center, bool filled)
	{
		if (!PrepareDraw(ref center)) return;
		if (offsets == null)
		{
			int half = (size + 1) >> 1;
			offsets = new Point[] { 
				new Point(-half, -half), 
				new Point(half + half, half + half)
			};
			boundingSize = (half << 1) + RoundSingle(this.pen.Width * 0.5f);
		}
		int x = (int)Math.Round(center.X, 0);
		int y = (int)Math.Round(center.Y, 0);
		if (outlinePen == null)
			graphics.DrawRectangle(pen, offsets[0].X + x, offsets[0].Y + y, offsets[1].X, offsets[1].Y);
		if (filled)
			graphics.FillRectangle(this.brush, offsets[0].X + x, offsets[0].Y + y, offsets[1].X, offsets[1].Y);
		if (outlinePen != null)
		{
			outlinePen.Alignment = PenAlignment.Inset;
			graphics.DrawRectangle(outlinePen, offsets[0].X + x, offsets[0].Y + y, offsets[1].X, offsets[1].Y);
			outlinePen.Alignment = PenAlignment.Center;
		}
	}

	internal void DrawDiamond(Graphics graphics, PointF center, bool filled)
	{
		if (!PrepareDraw(ref center)) return;
		if (offsets == null)
		{
			// The vertices sit on the axes at distance half from the center, so the diamond spans
			// the same width and height as the square.
			int half = (size + 1) >> 1;
			offsets = new Point[] { 
				new Point(0, -half),
				new Point(half, 0),
				new Point(0, half),
				new Point(-half, 0)
			};
			boundingSize = (half << 1) + RoundSingle(this.pen.Width * 0.5f);
		}
		Point[] points = OffsetPoints(center);
		if (outlinePen == null)
			graphics.DrawPolygon(pen, points);
		if (filled)
			graphics.FillPolygon(this.brush, points);
		if (outlinePen != null)
		{
			outlinePen.Alignment = PenAlignment.Inset;
			graphics.DrawPolygon(outlinePen, points);
			outlinePen.Alignment = PenAlignment.Center;
		}
	}

	internal void DrawVerticalLine(Graphics graphics, PointF center)
	{
		if (!PrepareDraw(ref center)) return;
		if (offsets == null)
		{
			int half = (size + 1) >> 1;
			offsets = new Point[] { 
				new Point(0, -half),
				new Point(0, half)
			};
			boundingSize = (half << 1) + RoundSingle(this.pen.Width * 0.5f);
		}
		Point[] points = OffsetPoints(center);
		// With an outline, a wide round-capped stroke is drawn first and the colored line goes on
		// top of it. This leaves an outline-width border around the line, including its ends.
		if (outlinePen != null) { DrawWideLines(graphics, points); DrawCappedLines(graphics, points); }
		else graphics.DrawLines(pen, points);
	}

	internal void DrawHorizontalLine(Graphics graphics, PointF center)
	{
		if (!PrepareDraw(ref center)) return;
		if (offsets == null)
		{
			int half = (size + 1) >> 1;
			offsets = new Point[] { 
				new Point(-half, 0),
				new Point(half, 0)
			};
			boundingSize = (half << 1) + RoundSingle(this.pen.Width * 0.5f);
		}
		Point[] points = OffsetPoints(center);
		if (outlinePen != null) { DrawWideLines(graphics, points); DrawCappedLines(graphics, points); }
		else graphics.DrawLines(pen, points);
	}

	internal void DrawCross(Graphics graphics, PointF center)
	{
		if (!PrepareDraw(ref center)) return;
		if (offsets == null)
		{
			int half = (size + 1) >> 1;
			offsets = new Point[] { 
				new Point(-half, 0),
				new Point(half, 0),
				new Point(0, -half),
				new Point(0, half)
			};
			boundingSize = (half << 1) + RoundSingle(this.pen.Width * 0.5f);
		}
		Point[] points = OffsetPoints(center);
		if (outlinePen != null)
		{
			DrawWideLine(graphics, points[0], points[1]);
			DrawWideLine(graphics, points[2], points[3]);
			// Round caps cover the rounded ends of the wide outline stroke. They are reset to Flat
			// afterward so that other shapes drawn with this pen keep square ends.
			pen.StartCap = LineCap.Round;
			pen.EndCap = LineCap.Round;
			graphics.DrawLine(pen, points[0], points[1]);
			graphics.DrawLine(pen, points[2], points[3]);
			pen.StartCap = LineCap.Flat;
			pen.EndCap = LineCap.Flat;
		}
		else
		{
			graphics.DrawLine(pen, points[0], points[1]);
			graphics.DrawLine(pen, points[2], points[3]);
		}
	}

	internal void DrawDiagonalCross(Graphics graphics, PointF center)
	{
		if (!PrepareDraw(ref center)) return;
		if (offsets == null)
		{
			// The half size is scaled by half of root two and truncated, so each arm ends at
			// roughly the half size from the center. For example, size 10 gives 5 × 0.707, which
			// is 3.
			int half = (int)((((size + 1) >> 1) * HalfSqrt2));
			offsets = new Point[] { 
				new Point(-half, -half),
				new Point(half, half),
				new Point(-half, half),
				new Point(half, -half)
			};
			boundingSize = (half << 1) + RoundSingle(this.pen.Width * 0.5f);
		}
		Point[] points = OffsetPoints(center);
		if (outlinePen != null)
		{
			DrawWideLine(graphics, points[0], points[1]);
			DrawWideLine(graphics, points[2], points[3]);
			pen.StartCap = LineCap.Round;
			pen.EndCap = LineCap.Round;
			graphics.DrawLine(pen, points[0], points[1]);
			graphics.DrawLine(pen, points[2], points[3]);
			pen.StartCap = LineCap.Flat;
			pen.EndCap = LineCap.Flat;
		}
		else
		{
			graphics.DrawLine(pen, points[0], points[1]);
			graphics.DrawLine(pen, points[2], points[3]);
		}
	}

	internal void DrawAsterisk(Graphics graphics, PointF center)
	{
		if (!PrepareDraw(ref center)) return;
		if (offsets == null)
		{
			int half = (size + 1) >> 1;
			// The diagonal arms use the same scaling as the diagonal cross but are rounded rather
			// than truncated. Their ends lie on the circle through the ends of the straight arms.
			int diagonal = RoundSingle(half * HalfSqrt2);
			offsets = new Point[] { 
				new Point(-half, 0),
				new Point(half, 0),
				new Point(0, -half),
				new Point(0, half),
				new Point(-diagonal, -diagonal), 
				new Point(diagonal, diagonal), 
				new Point(-diagonal, diagonal), 
				new Point(diagonal, -diagonal)
			};
			boundingSize = (half << 1) + RoundSingle(this.pen.Width * 0.5f);
		}
		Point[] points = OffsetPoints(center);
		if (outlinePen != null)
		{
			DrawWideLine(graphics, points[0], points[1]);
			DrawWideLine(graphics, points[2], points[3]);
			DrawWideLine(graphics, points[4], points[5]);
			DrawWideLine(graphics, points[6], points[7]);
			pen.StartCap = LineCap.Round;
			pen.EndCap = LineCap.Round;
			graphics.DrawLine(pen, points[0], points[1]);
			graphics.DrawLine(pen, points[2], points[3]);
			graphics.DrawLine(pen, points[4], points[5]);
			graphics.DrawLine(pen, points[6], points[7]);
			pen.StartCap = LineCap.Flat;
			pen.EndCap = LineCap.Flat;
		}
		else
		{
			graphics.DrawLine(pen, points[0], points[1]);
			graphics.DrawLine(pen, points[2], points[3]);
			graphics.DrawLine(pen, points[4], points[5]);
			graphics.DrawLine(pen, points[6], points[7]);
		}
	}

	internal void DrawTriangle(Graphics graphics, PointF center, bool filled, bool inverted)
	{
		if (!PrepareDraw(ref center)) return;
		if (offsets == null)
		{
			// The apex is at twice the height above the center and the base is at the height below
			// it, so the center is the triangle's centroid. A half base of size/√3 makes the
			// triangle equilateral.
			int height = RoundDouble(size * OneThird + 0.5);
			int halfBase = RoundDouble(size * InvSqrt3 + 0.5);
			// Negating height puts the apex below the center and the base above it, giving the
			// inverted triangle.
			if (inverted) height = -height;
			offsets = new Point[] { 
				new Point(0, -(height + height)),
				new Point(halfBase, height),
				new Point(-halfBase, height)
			};
			// The full triangle height is three times the computed height, so that value, plus
			// half the pen width, is the bounding size.
			boundingSize = (Math.Abs(height) * 3) + RoundSingle(this.pen.Width * 0.5f);
		}
		Point[] points = OffsetPoints(center);
		if (outlinePen == null)
			graphics.DrawPolygon(this.pen, points);
		if (filled)
			graphics.FillPolygon(this.brush, points);
		if (outlinePen != null)
		{
			outlinePen.Alignment = PenAlignment.Inset;
			graphics.DrawPolygon(outlinePen, points);
			outlinePen.Alignment = PenAlignment.Center;
		}
	}

	internal int BoundingSize { get { return this.boundingSize; } }

	public void DrawMarker(Graphics graphics, PointF center)
	{
		// The stored outline width is capped at the marker size. Because the field itself changes,
		// the cap stays in place after this call. Shapes not listed in the switch, including None,
		// draw nothing.
		if (outlineWidth > size) outlineWidth = size;
		switch (this.shape)
		{
			case SymbolShape.Box: DrawSquare(graphics, center, true); break;
			case SymbolShape.Dot: DrawCircle(graphics, center, true); break;
			case SymbolShape.Circle: DrawCircle(graphics, center, false); break;
			case SymbolShape.Tri: DrawTriangle(graphics, center, true, false); break;
			case SymbolShape.InvertedTri: DrawTriangle(graphics, center, true, true); break;
			case SymbolShape.OpenTri: DrawTriangle(graphics, center, false, false); break;
			case SymbolShape.OpenInvertedTri: DrawTriangle(graphics, center, false, true); break;
			case SymbolShape.OpenBox: DrawSquare(graphics, center, false); break;
			case SymbolShape.Star: DrawAsterisk(graphics, center); break;
			case SymbolShape.OpenDiamond: DrawDiamond(graphics, center, false); break;
			case SymbolShape.Diamond: DrawDiamond(graphics, center, true); break;
			case SymbolShape.VerticalLine: DrawVerticalLine(graphics, center); break;
			case SymbolShape.HorizontalLine: DrawHorizontalLine(graphics, center); break;
			case SymbolShape.Cross: DrawCross(graphics, center); break;
			case SymbolShape.DiagonalCross: DrawDiagonalCross(graphics, center); break;
		}
	}

	public void DrawMarker(Graphics graphics, Point center)
	{
		PointF point = new PointF(center.X, center.Y);
		this.DrawMarker(graphics, point);
	}

	internal void DrawWideLines(Graphics graphics, Point[] points)
	{
		// The outline pen is widened to twice its width plus the colored pen's width, so it shows
		// the outline width on each side of the line. Width and caps are restored afterward
		// because polygon shapes use this pen at its normal width.
		float width = outlinePen.Width;
		outlinePen.StartCap = LineCap.Round;
		outlinePen.EndCap = LineCap.Round;
		outlinePen.Width = width * 2 + pen.Width;
		graphics.DrawLines(outlinePen, points);
		outlinePen.Width = width;
		outlinePen.StartCap = LineCap.Flat;
		outlinePen.EndCap = LineCap.Flat;
	}

	internal void DrawWideLine(Graphics graphics, Point start, Point end) { DrawWideLines(graphics, new Point[] { start, end }); }

	internal void DrawCappedLines(Graphics graphics, Point[] points)
	{
		// Round caps are applied only for this stroke and reset to Flat, because later shape
		// routines use the shared pen with flat ends.
		pen.StartCap = LineCap.Round;
		pen.EndCap = LineCap.Round;
		graphics.DrawLines(pen, points);
		pen.StartCap = LineCap.Flat;
		pen.EndCap = LineCap.Flat;
	}

	internal void DrawCappedLine(Graphics graphics, Point start, Point end) { DrawCappedLines(graphics, new Point[] { start, end }); }
}
