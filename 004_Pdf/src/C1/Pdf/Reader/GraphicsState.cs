using System.Collections.Generic;
using System.Drawing;
using C1.Win.Interop;

namespace C1.Pdf.Reader
{
	internal delegate void OperatorHandler(PageContentInterpreter p);

	internal enum LineCap
	{
		Butt,
		Round,
		Square,
	}

	internal enum LineJoin
	{
		Miter,
		Round,
		Bevel,
	}

	internal enum TextRenderMode
	{
		Fill,
		Stroke,
		FillStroke,
		Invisible,
		FillClip,
		StrokeClip,
		FillStrokeClip,
		Clip,
	}

	internal enum FillRule
	{
		NonZero,
		EvenOdd,
	}

	internal enum ColorSpaceKind
	{
		Unknown,
		Invalid,
		Gray,
		Rgb,
		Cmyk,
		Separation,
		DeviceN,
		Pattern,
	}

	/// <summary>
	/// A colour of the graphics state with the kind of colour space it was set in.
	/// </summary>
	internal struct ColorState
	{
		public ColorSpaceKind Kind;
		public Color Color;
	}

	/// <summary>
	/// The text state: matrices, spacing, font and the like (PDF Reference 9.3).
	/// </summary>
	internal struct TextState
	{
		public Matrix TextMatrix;
		public Matrix LineMatrix;
		public double CharSpacing;
		public double WordSpacing;
		public double HorizontalScale;
		public double Leading;
		public PdfFont Font;
		public double FontSize;
		public TextRenderMode RenderMode;
		public double Rise;

		/// <summary>
		/// Moves the text position along the line by <paramref name="offset"/> (text space units).
		/// </summary>
		public void Advance(double offset)
		{
			TextMatrix = new Matrix(1, 0, 0, 1, offset, 0).Multiply(TextMatrix);
		}
	}

	/// <summary>
	/// The graphics state of a page being interpreted.
	/// </summary>
	internal class GraphicsState
	{
		public double LineWidth = 1;
		public LineCap LineCap;
		public LineJoin LineJoin;
		public double MiterLimit = 10;
		public double DashPhase;
		public float[] DashArray;
		public ColorState StrokeColor = new ColorState { Kind = ColorSpaceKind.Gray, Color = Color.Black };
		public ColorState FillColor = new ColorState { Kind = ColorSpaceKind.Gray, Color = Color.Black };
		public Matrix Transform = Matrix.Identity;
		public int ClipCount;
		public TextState TextState = new TextState { TextMatrix = Matrix.Identity, LineMatrix = Matrix.Identity, HorizontalScale = 1 };

		public GraphicsState Clone()
		{
			return (GraphicsState)MemberwiseClone();
		}
	}

	/// <summary>
	/// A point of a path figure and how it is reached.
	/// </summary>
	internal struct PathPoint
	{
		public double X;
		public double Y;
		// true for the three points (two controls, end) of a Bezier segment
		public bool Curve;
	}

	internal class PathFigure
	{
		public List<PathPoint> Points = new List<PathPoint>();
		public bool Closed;
	}

	/// <summary>
	/// The path being built by the path operators, in user space.
	/// </summary>
	internal class PathBuilder
	{
		public List<PathFigure> Figures = new List<PathFigure>();
		private PathFigure current;
		private double startX, startY, lastX, lastY;

		public void MoveTo(double x, double y)
		{
			current = new PathFigure();
			Figures.Add(current);
			Add(x, y, false);
			startX = x;
			startY = y;
		}

		public void LineTo(double x, double y)
		{
			Begin();
			Add(x, y, false);
		}

		public void CurveTo(double x1, double y1, double x2, double y2, double x3, double y3)
		{
			Begin();
			Add(x1, y1, true);
			Add(x2, y2, true);
			Add(x3, y3, true);
		}

		/// <summary>
		/// A curve whose first control point is the current point, as the v operator gives it.
		/// </summary>
		public void CurveToShort(double x, double y, double x3, double y3)
		{
			CurveTo(lastX, lastY, x, y, x3, y3);
		}

		public void Close()
		{
			if (current != null)
			{
				current.Closed = true;
				current = null;
				lastX = startX;
				lastY = startY;
			}
		}

		public void AddRectangle(double x, double y, double width, double height)
		{
			MoveTo(x, y);
			LineTo(x + width, y);
			LineTo(x + width, y + height);
			LineTo(x, y + height);
			Close();
		}

		public void Reset()
		{
			Figures.Clear();
			current = null;
		}

		// a segment after a close starts a new figure at the closed one's start
		private void Begin()
		{
			if (current == null)
				MoveTo(lastX, lastY);
		}

		private void Add(double x, double y, bool curve)
		{
			current.Points.Add(new PathPoint { X = x, Y = y, Curve = curve });
			lastX = x;
			lastY = y;
		}
	}
}
