/*
 * Keeps a group of drawing shapes and their placement data for a rich-text document, and moves
 * that group to and from RTF. Callers add lines, rectangles, ellipses, text boxes, pictures and
 * vertex paths through the GetOrAdd and Add methods, which reuse a child with matching bounds or
 * else create one. All of them funnel through AddElement, which puts a root group shape at index 0
 * before the first real child. ReadRtf and WriteRtf map the group's position, wrap and flag
 * settings to RTF shape keywords and a property bag, and RenderToMetafile paints the simple child
 * kinds with GDI+.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using System.Xml;

internal class DrawingNode : FieldBase, GroupNode, IRtfWritable
{
	/// <summary>
	/// Shared counter for shape ids: each new instance pre-increments it in init, so the first
	/// instance gets 1025 and the next 1026.
	/// </summary>
	internal static int _id = 1024;

	int lid;
	string name;
	float left;
	float top;
	float right;
	float bottom;
	/// <summary>
	/// Group extents, kept apart from the shape edges; the Group properties combine the two sets,
	/// and the ShapeProperties setter fills them from a parsed property bag.
	/// </summary>
	float text_left;
	float text_top;
	float text_right;
	float text_bottom;
	bool flipH;
	bool flipV;
	bool fAspectLock;
	float relativeHorizontalPosition;
	RelativePosition positionHRelTo;
	float relativeVerticalPosition;
	RelativePosition positionVRelTo;
	bool allowOverlap;
	bool docbackground;
	bool pseudoInline;
	bool layoutInCell;
	bool lockPosition;
	bool fLockRotation;
	DashStyle3 layer;
	WrapType webrap;
	/// <summary>
	/// Child shapes of the group. After AddElement has run, index 0 holds the root group shape,
	/// which WriteRtf refreshes and numbers first.
	/// </summary>
	ShapeCollection txbxContainer;
	bool proofing;

	/// <summary>
	/// Sets the default locks, paragraph-relative anchoring and square wrap before the child
	/// collection is created and init assigns the id.
	/// </summary>
	public DrawingNode(RtfNode doc)
		: base(doc)
	{
		fAspectLock = true;
		positionHRelTo = RelativePosition.Paragraph;
		positionVRelTo = RelativePosition.Paragraph;
		pseudoInline = true;
		layoutInCell = true;
		lockPosition = true;
		fLockRotation = true;
		layer = DashStyle3.Solid;
		webrap = WrapType.Square;
		if (doc == null)
			throw new ArgumentNullException("owner");
		txbxContainer = new ShapeCollection(this);
		init();
	}

	/// <summary>
	/// Marks the shape for proofing and takes the next value of the shared id counter.
	/// </summary>
	void init()
	{
		proofing = true;
		lid = ++_id;
	}


	#region Public properties

	public int Id
	{
		get { return lid; }
		internal set { lid = value; }
	}

	/// <summary>
	/// Name of the shape.
	/// </summary>
	public string Name
	{
		get { return name; }
		internal set { name = value; }
	}

	/// <summary>
	/// Bounds of the shape.
	/// </summary>
	public RectangleF Bounds
	{
		// Derived from the four edges each time, so a width or height comes out negative if Right
		// is left of Left.
		get
		{
			float left = Left;
			float top = Top;
			float right = Right;
			float bottom = Bottom;
			float w = right - left;
			float h = bottom - top;
			return new RectangleF(left, top, w, h);
		}
		// Sets the shape edges and the group extents together, so the Group properties read back
		// exactly this rectangle until either set changes.
		set
		{
			left = value.Left;
			top = value.Top;
			right = value.Right;
			bottom = value.Bottom;
			text_left = value.Left;
			text_top = value.Top;
			text_right = value.Right;
			text_bottom = value.Bottom;
		}
	}


	/// <summary>
	/// Gets the child shapes.
	/// </summary>
	public ShapeCollection Shapes
	{
		get { return txbxContainer; }
	}

	#endregion

	#region private/internal methods
	/// <summary>
	/// Wraps the source element in a new child shape and adds it through AddElement, so the root
	/// group shape is created first if needed.
	/// </summary>
	public WordShape CreateFromSource(Element2 source)
	{
		WordShape sr = new WordShape((RtfNode)this, source);
		return AddElement(sr);
	}

	public float Left
	{
		get { return left; }
		set { left = value; }
	}

	public float Top
	{
		get { return top; }
		set { top = value; }
	}

	public float Right
	{
		get { return right; }
		set { right = value; }
	}

	public float Bottom
	{
		get { return bottom; }
		set { bottom = value; }
	}

	public float Width
	{
		get { return right - left; }
	}

	public float Height
	{
		get { return bottom - top; }
	}

	/// <summary>
	/// Reads the union of group extent and shape edge, but the setter changes only the extent. With
	/// Left 10 and text_left 5 it returns 5; setting it to 20 still reads 10.
	/// </summary>
	public float GroupLeft
	{
		get { return Math.Min(text_left, left); }
		set { text_left = value; }
	}

	public float GroupTop
	{
		get { return Math.Min(text_top, top); }
		set { text_top = value; }
	}

	public float GroupRight
	{
		get { return Math.Max(text_right, right); }
		set { text_right = value; }
	}

	public float GroupBottom
	{
		get { return Math.Max(text_bottom, bottom); }
		set { text_bottom = value; }
	}

	/// <summary>
	/// Horizontal flip.
	/// </summary>
	public bool FlipHorizontal
	{
		get { return flipH; }
		set { flipH = value; }
	}

	/// <summary>
	/// Vertical flip.
	/// </summary>
	public bool FlipVertical
	{
		get { return flipV; }
		set { flipV = value; }
	}

	internal bool LockAspectRatio
	{
		get { return fAspectLock; }
		set { fAspectLock = value; }
	}

	public float PositionH
	{
		get { return relativeHorizontalPosition; }
		set { relativeHorizontalPosition = value; }
	}

	/// <summary>
	/// Horizontal anchor position.
	/// </summary>
	public RelativePosition PositionRelH
	{
		get { return positionHRelTo; }
		set { positionHRelTo = value; }
	}

	public float PositionV
	{
		get { return relativeVerticalPosition; }
		set { relativeVerticalPosition = value; }
	}

	/// <summary>
	/// Vertical anchor position.
	/// </summary>
	public RelativePosition PositionRelV
	{
		get { return positionVRelTo; }
		set { positionVRelTo = value; }
	}

	internal bool AllowOverlap
	{
		get { return allowOverlap; }
		set { allowOverlap = value; }
	}

	public bool DocumentBackground
	{
		get { return docbackground; }
		set { docbackground = value; }
	}

	internal bool PseudoInline
	{
		get { return pseudoInline; }
		set { pseudoInline = value; }
	}

	internal bool LayoutInCell
	{
		get { return layoutInCell; }
		set { layoutInCell = value; }
	}

	internal bool LockPosition
	{
		get { return lockPosition; }
		set { lockPosition = value; }
	}

	internal bool LockRotation
	{
		get { return fLockRotation; }
		set { fLockRotation = value; }
	}

	internal DashStyle3 Layer
	{
		get { return layer; }
		set { layer = value; }
	}

	public WrapType Wrap
	{
		get { return webrap; }
		set { webrap = value; }
	}
	#endregion

	#region Drawing wrappers

	/// <summary>
	/// Records the children into a new metafile sized to this shape. Only lines, rectangles,
	/// ellipses and rounded rectangles are painted. Any exception while drawing ends the loop, and
	/// the metafile is returned with the shapes drawn so far.
	/// </summary>
	public Metafile RenderToMetafile()
	{
		Metafile res = null;
		// Size is cut to whole pixels, so a Width of 100.7 gives a frame 100 pixels wide.
		Rectangle r = new Rectangle(0, 0, (int)Width, (int)Height);
		// 1x1 dummy bitmap to obtain Graphics and DC
		using (Bitmap bmp = new Bitmap(1, 1))
		using (Graphics temp = Graphics.FromImage(bmp))
		{
			IntPtr hDC = temp.GetHdc();
			// The device context of the one-pixel bitmap serves only as the reference for the
			// metafile, and it is released before drawing starts.
			res = new Metafile(hDC, r, MetafileFrameUnit.Pixel);
			temp.ReleaseHdc(hDC);
		}
		using (Graphics g = Graphics.FromImage(res))
		{
			try
			{
				foreach (WordShape d in txbxContainer)
				{
					switch (d.ShapeType)
					{
						case ShapeKind.Line:
							// A line is stored as a normalized rectangle with flip flags, so the
							// flags pick which edge each end sits on. FlipH with Left 20 and Right
							// 50 draws from x 50 to x 20.
							using (Pen p = new Pen(d.LineColor, (float)d.LineWidth))
								g.DrawLine(p, d.FlipH ? d.Right : d.Left, d.FlipV ? d.Bottom : d.Top, d.FlipH ? d.Left : d.Right, d.FlipV ? d.Top : d.Bottom);
							break;

						case ShapeKind.Rectangle:
							if (d.Filled)
							{
								Color c = d.FillColor;
								// Opacity is divided by 256 and capped at 255: 32768 gives alpha
								// 128, and 65536 or more gives 255.
								byte alpha = (byte)Math.Min(d.FillOpacity / 256, 255);
								c = Color.FromArgb(alpha, c.R, c.G, c.B);
								using (Brush b = new SolidBrush(c))
									g.FillRectangle(b, d.Left, d.Top, d.Right - d.Left, d.Bottom - d.Top);
							}
							if (d.HasLine)
							{
								using (Pen p = new Pen(d.LineColor, (float)d.LineWidth))
									g.DrawRectangle(p, d.Left, d.Top, d.Right - d.Left, d.Bottom - d.Top);
							}
							break;
						case ShapeKind.Ellipse:
							if (d.Filled)
							{
								Color c = d.FillColor;
								byte alpha = (byte)Math.Min(d.FillOpacity / 256, 255);
								c = Color.FromArgb(alpha, c.R, c.G, c.B);
								using (Brush b = new SolidBrush(c))
									g.FillEllipse(b, d.Left, d.Top, d.Right - d.Left, d.Bottom - d.Top);
							}
							if (d.HasLine)
							{
								using (Pen p = new Pen(d.LineColor, (float)d.LineWidth))
									g.DrawEllipse(p, d.Left, d.Top, d.Right - d.Left, d.Bottom - d.Top);
							}
							break;

						case ShapeKind.RoundRectangle:
							{
								#region rounded rect
								// Eight points, each inset by AdjustValue from a corner along one
								// edge, outline the rounded rectangle.
								float round = d.AdjustValue;
								PointF[] pts = new PointF[]
						{
							new PointF(d.Left + round, d.Top),
							new PointF(d.Right - round, d.Top),
							new PointF(d.Right, d.Top + round),
							new PointF(d.Right, d.Bottom - round),
							new PointF(d.Right - round, d.Bottom),
							new PointF(d.Left + round, d.Bottom),
							new PointF(d.Left, d.Bottom - round),
							new PointF(d.Left, d.Top + round),
						};
								GraphicsPath p = new GraphicsPath();
								// A closed cardinal curve through the eight points smooths the
								// corners rather than drawing exact arcs.
								p.AddClosedCurve(pts);
								if (d.Filled)
								{
									Color c = d.FillColor;
									byte alpha = (byte)Math.Min(d.FillOpacity / 256, 255);
									c = Color.FromArgb(alpha, c.R, c.G, c.B);
									using (Brush b = new SolidBrush(c))
										g.FillPath(b, p);
								}
								if (d.HasLine)
								{
									using (Pen pn = new Pen(d.LineColor, (float)d.LineWidth))
										g.DrawPath(pn, p);
								}
								#endregion
							}
							break;

						// Text boxes, picture frames (including the root group shape) and vertex
						// paths are not painted here.
						default:
							break;
					}
				}
			}
			catch (Exception)
			{
			}
		}
		return res;
	}
	#endregion

	#region internal wrappers
	internal WordShape CreateElement(ShapeKind kind)
	{
		WordShape d = new WordShape((RtfNode)this, kind);
		return AddElement(d);
	}
	/// <summary>
	/// Before the first child is added, a root PictureFrame group shape covering the current group
	/// extents is inserted at index 0, so every later child follows it.
	/// </summary>
	internal WordShape AddElement(WordShape s)
	{
		if (this.txbxContainer.Count == 0)
		{
			WordShape root = new WordShape((RtfNode)this, ShapeKind.PictureFrame)
			{
				Left = GroupLeft,
				Top = GroupTop,
				Right = GroupRight,
				Bottom = GroupBottom,
				isGroup = true,
				hasAnchor = true,
				hasShapeType = true,
				isPatriarch = true,
				isRoot = true,
				isContainer = true,
				HasLine = false,
				isChild = false
			};
			this.txbxContainer.Add(root);
		}
		// no border for text boxes and pictures
		if (s.ShapeType == ShapeKind.TextBox || s.ShapeType == ShapeKind.PictureFrame)
			s.HasLine = false;
		this.txbxContainer.Add(s);
		return s;
	}

	/// <summary>
	/// Uses the points only for bounds, matching or creating a path shape without setting its
	/// vertices.
	/// </summary>
	internal WordShape AddPoints(PointF[] pts)
	{
		return MergeOrAddPath(null, pts);
	}

	/// <summary>
	/// Turns one type byte per point into segment codes, then sets the vertices from all points.
	/// The codes are ints: 0x4000 opens the list and 0x8000 ends it.
	/// </summary>
	internal WordShape AddPathWithTypes(PointF[] pts, byte[] types, bool stroked)
	{
		WordShape s = MergeOrAddPath(null, pts);
		List<int> arr = new List<int>();
		for (int i = 0; i < pts.Length; i++)
		{
			switch (types[i])
			{
				// These type values add no code, so their points still appear among the vertices.
				case 7:
					continue;

				case 0x20:
					continue;
				case 0:
					arr.Add(0x4000);
					break;
				case 1:
					if (i == 0)
						arr.Add(0x4000);
					arr.Add(0xAC00);
					arr.Add(1);
					break;
				// Type 3 consumes three points as one curve segment, so the index skips the two
				// that follow.
				case 3:
					if (i == 0)
						arr.Add(0x4000);
					arr.Add(0xAD00);
					arr.Add(0x2001);
					i += 2;
					break;
				case 0x80:
					arr.Add(0xAC00);
					arr.Add(1);
					break;
				// The 0x81 and 0x83 types force the closing pair of codes even when the caller
				// passed stroked as false.
				case 0x81:
					stroked = true;
					arr.Add(0xAC00);
					arr.Add(1);
					break;
				case 0x83:
					stroked = true;
					arr.Add(0xAD00);
					arr.Add(0x2001);
					break;
				default:
					continue;
			}
		}
		// Appends the closing pair 0xAC00, 0x6001 before the end code when stroked.
		if (stroked)
		{
			arr.Add(0xAC00);
			arr.Add(0x6001);
		}
		arr.Add(0x8000);

		SetPath(s, pts, arr.ToArray());
		return s;
	}

	/// <summary>
	/// Computes the bounds of the points, widening any non-empty bounds of s, and returns an
	/// existing child that is NotPrimitive with ShapePath 0 and the same bounds. Otherwise it adds
	/// s, or a new NotPrimitive shape, and gives it these bounds.
	/// </summary>
	internal WordShape MergeOrAddPath(WordShape s, PointF[] pts)
	{
		float left = -1F;
		float top = -1;
		float right = -1;
		float bottom = -1;

		if (s != null)
		{
			if (!s.Bounds.IsEmpty)
			{
				left = s.Left;
				top = s.Top;
				right = s.Right;
				bottom = s.Bottom;
			}
		}
		// A value of -1 means no value yet for left and top. Points (10,5) and (30,20) give left
		// 10, top 5, right 30 and bottom 20.
		for (int i = 0; i < pts.Length; i++)
		{
			if (pts[i].X < left || left == -1f)
				left = (float)pts[i].X;
			if (pts[i].X > right)
				right = (float)pts[i].X;
			if (pts[i].Y < top || top == -1f)
				top = (float)pts[i].Y;
			if (pts[i].Y > bottom)
				bottom = (float)pts[i].Y;
		}
		// Shapes completed by this method get ShapePath 4, so only children still at 0 can match.
		for (int j = 0; j < txbxContainer.Count; j++)
		{
			if (txbxContainer[j].ShapeType == ShapeKind.NotPrimitive
					&& txbxContainer[j].ShapePath == 0
					&& txbxContainer[j].MatchesBounds(left, top, right, bottom))
			{
				// Merging keeps the wider line, and copies line color, fill color, fill image and
				// dash pattern from s only where s has a visible alpha, an image, or a non-empty
				// pattern.
				if (s != null)
				{
					WordShape found = txbxContainer[j];
					found.LineWidth = Math.Max(found.LineWidth, s.LineWidth);
					if (s.LineColor.A > 0)
						found.LineColor = s.LineColor;
					if (s.FillColor.A > 0)
						found.FillColor = s.FillColor;
					if (s.FillImage != null)
						found.FillImage = s.FillImage;
					if (s.dashPattern.Length > 0)
						found.dashPattern = s.dashPattern;
				}
				return txbxContainer[j];
			}
		}
		// A non-null s that matched nothing is added to the group here, before its bounds are
		// overwritten.
		if (s == null)
			s = CreateElement(ShapeKind.NotPrimitive);
		else
			AddElement(s);
		s.Left = left;
		s.Top = top;
		s.Right = right;
		s.Bottom = bottom;
		// Geometry size is the bounding box's width and height: for the example above, 20 by 15.
		s.GeoBottom = bottom - top;
		s.GeoRight = right - left;
		s.ShapePath = (short)4;
		return s;
	}

	/// <summary>
	/// Builds segment codes from curve points: a curve point takes three points for one curve code,
	/// any other point takes one for a line code. An empty array changes nothing.
	/// </summary>
	internal void AddCurvePoints(WordShape s, CurvePoint[] points, bool closed)
	{
		if (points.Length == 0)
			return;
		PointF[] pts = new PointF[points.Length];
		for (int i = 0; i < pts.Length; i++)
			pts[i] = new PointF(points[i].X, points[i].Y);
		s = MergeOrAddPath(s, pts);
		List<int> arr = new List<int>();
		arr.Add(0x4000);
		int n = 1;
		// The loop stops before the last point, which the trailing 0xAC00 code accounts for.
		while (n < pts.Length - 1)
		{
			if (points[n].IsCurve)
			{
				arr.Add(0xAD00);
				arr.Add(0x2001);
				n += 3;
			}
			else
			{
				arr.Add(0xAC00);
				arr.Add(1);
				n++;
			}
		}
		arr.Add(0xAC00);
		if (closed)
			arr.Add(0x6001);
		arr.Add(0x8000);
		SetPath(s, pts, arr.ToArray());
	}

	private WordShape CreatePath(PointF[] pts, int[] info)
	{
		WordShape s = AddPoints(pts);
		SetPath(s, pts, info);
		return s;
	}

	/// <summary>
	/// Stores vertices relative to the shape's top-left corner, times 20 and rounded. Point (12.5,
	/// 8) on a shape at Left 10, Top 5 becomes (50, 60).
	/// </summary>
	private void SetPath(WordShape s, PointF[] pts, int[] info)
	{
		int[,] vertices = new int[pts.Length, 2];
		for (int i = 0; i < pts.Length; i++)
		{
			vertices[i, 0] = (int)Math.Round((pts[i].X - s.Left) * 20f);
			vertices[i, 1] = (int)Math.Round((pts[i].Y - s.Top) * 20f);
		}
		s.Vertices = vertices;
		s.SegmentInfo = info;
	}

	/// <summary>
	/// Segment count is (n-1)/3 curves or n-1 lines: 7 curved points give 2 curve codes, and 4
	/// polyline points give 3 line codes.
	/// </summary>
	private WordShape BuildPath(PointF[] pts, bool closed, bool curved)
	{
		int count = Math.Abs(curved ? (pts.Length - 1) / 3 : pts.Length - 1);
		List<int> info = new List<int> { 0x4000 };
		for (int i = 0; i < count; i++)
		{
			info.Add(curved ? 0xAD00 : 0xAC00);
			info.Add(curved ? 0x2001 : 1);
		}
		info.Add(0xAC00);
		if (closed)
			info.Add(0x6001);
		info.Add(0x8000);
		return CreatePath(pts, info.ToArray());
	}

	public WordShape AddPolyline(PointF[] pts)
	{
		return BuildPath(pts, false, false);
	}

	public WordShape AddPolygon(PointF[] pts)
	{
		return BuildPath(pts, true, false);
	}

	/// <summary>
	/// The curve is treated as closed when the first and last points coincide exactly.
	/// </summary>
	internal WordShape AddSmoothCurve(PointF[] pts)
	{
		bool closed = pts[0].X == pts[pts.Length - 1].X && pts[0].Y == pts[pts.Length - 1].Y;
		return BuildPath(pts, closed, true);
	}

	/// <summary>
	/// Builds a pie-shaped path: it starts at the ellipse center, samples the arc, returns to the
	/// center and closes. Angles are given in degrees and converted to radians.
	/// </summary>
	internal WordShape AddArc(RectangleF rect, float startAngle, float sweepAngle, bool clockwise)
	{
		float cx = (rect.Left + rect.Right) / 2f;
		float cy = (rect.Top + rect.Bottom) / 2f;
		float rx = rect.Width / 2f;
		float ry = rect.Height / 2f;
		startAngle = (float)(startAngle / 180f * Math.PI);
		sweepAngle = (float)(sweepAngle / 180f * Math.PI);
		float endAngle = startAngle + sweepAngle;
		// A negative sweep is swapped into start and end, so the loop always walks toward the
		// larger angle.
		if (endAngle < startAngle)
		{
			float swap = startAngle;
			startAngle = endAngle;
			endAngle = swap;
		}
		// Counter-clockwise negates the sine term, mirroring the arc about the center line cy.
		float direction = clockwise ? 1 : -1;

		List<PointF> points = new List<PointF> { new PointF(cx, cy) };
		List<int> info = new List<int> { 0x4000, 0xAC00, 1 };
		int pending = 0;
		bool done = false;
		float angle = startAngle;
		// Adds one sampled point per step of about 0.035 radians, stopping at exactly endAngle.
		// Every third point emits one curve code.
		while (!done)
		{
			if (angle >= endAngle)
			{
				angle = endAngle;
				done = true;
			}
			pending++;
			points.Add(new PointF(cx + (float)(rx * Math.Cos(angle)), cy + (float)(ry * Math.Sin(angle) * direction)));
			if (pending == 3)
			{
				info.Add(0xAD00);
				info.Add(0x2001);
				pending = 0;
			}
			angle += 0.034906585f;
		}
		// Sampled points that did not complete a group of three are dropped. If 7 points were
		// added, the 7th is removed, and the exact end point is then appended as a line.
		for (; pending > 0; pending--)
			points.RemoveAt(points.Count - 1);
		points.Add(new PointF(cx + (float)(rx * Math.Cos(endAngle)), cy + (float)(ry * Math.Sin(endAngle) * direction)));
		info.Add(0xAC00);
		info.Add(1);
		points.Add(new PointF(cx, cy));
		info.Add(0xAC00);
		info.Add(0x6001);
		info.Add(0x8000);
		return CreatePath(points.ToArray(), info.ToArray());
	}

	/// <summary>
	/// Same sampling as AddArc, but the path runs only along the arc from the start point, with no
	/// center point and no close code.
	/// </summary>
	internal WordShape AddArcSegment(RectangleF rect, float startAngle, float sweepAngle, bool clockwise)
	{
		float cx = (rect.Left + rect.Right) / 2f;
		float cy = (rect.Top + rect.Bottom) / 2f;
		float rx = rect.Width / 2f;
		float ry = rect.Height / 2f;
		startAngle = (float)(startAngle / 180f * Math.PI);
		sweepAngle = (float)(sweepAngle / 180f * Math.PI);
		float endAngle = startAngle + sweepAngle;
		if (endAngle < startAngle)
		{
			float swap = startAngle;
			startAngle = endAngle;
			endAngle = swap;
		}
		float direction = clockwise ? 1 : -1;

		List<PointF> points = new List<PointF>
		{
			new PointF(cx + (float)(rx * Math.Cos(startAngle)), cy + (float)(ry * Math.Sin(startAngle) * direction))
		};
		List<int> info = new List<int> { 0x4000, 0xAC00, 1 };
		int pending = 0;
		bool done = false;
		float angle = startAngle;
		while (!done)
		{
			if (angle >= endAngle)
			{
				angle = endAngle;
				done = true;
			}
			pending++;
			points.Add(new PointF(cx + (float)(rx * Math.Cos(angle)), cy + (float)(ry * Math.Sin(angle) * direction)));
			if (pending == 3)
			{
				info.Add(0xAD00);
				info.Add(0x2001);
				pending = 0;
			}
			angle += 0.034906585f;
		}
		for (; pending > 0; pending--)
			points.RemoveAt(points.Count - 1);
		points.Add(new PointF(cx + (float)(rx * Math.Cos(endAngle)), cy + (float)(ry * Math.Sin(endAngle) * direction)));
		info.Add(0xAC00);
		info.Add(0x8000);
		return CreatePath(points.ToArray(), info.ToArray());
	}

	/// <summary>
	/// Bounds are normalized and the direction kept in the flip flags: (50,10) to (20,40) gives a
	/// 30 by 30 box at (20,10) with a horizontal flip only. A line is reused only if both bounds
	/// and flips match.
	/// </summary>
	internal WordShape GetOrAddLine(float x1, float y1, float x2, float y2)
	{
		WordShape d;
		RectangleF bounds = new RectangleF(Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1));
		bool flipX = x1 > x2;
		bool flipY = y1 > y2;
		for (int i = 0; i < txbxContainer.Count; i++)
		{
			d = txbxContainer[i];
			if (d.ShapeType == ShapeKind.Line && d.MatchesBounds(bounds) && d.FlipH == flipX && d.FlipV == flipY)
				return d;
		}
		d = CreateElement(ShapeKind.Line);
		d.FlipH = flipX;
		d.FlipV = flipY;
		d.Bounds = bounds;
		return d;
	}

	/// <summary>
	/// The first child of the same kind with matching bounds is reused; otherwise a new one is
	/// added with these bounds. The ellipse and rounded-rectangle methods follow the same pattern.
	/// </summary>
	internal WordShape GetOrAddRectangle(RectangleF rect)
	{
		WordShape d;
		for (int i = 0; i < txbxContainer.Count; i++)
		{
			d = txbxContainer[i];
			if (d.ShapeType == ShapeKind.Rectangle && d.MatchesBounds(rect))
				return d;
		}
		d = CreateElement(ShapeKind.Rectangle);
		d.Bounds = rect;
		return d;
	}

	internal WordShape GetOrAddRoundedRectangle(RectangleF rect, float round)
	{
		WordShape d;
		for (int i = 0; i < txbxContainer.Count; i++)
		{
			d = txbxContainer[i];
			if (d.ShapeType == ShapeKind.RoundRectangle && d.MatchesBounds(rect))
				return d;
		}
		d = CreateElement(ShapeKind.RoundRectangle);
		d.Bounds = rect;
		d.AdjustValue = round;
		return d;
	}

	internal WordShape GetOrAddEllipse(RectangleF rect)
	{
		WordShape d;
		for (int i = 0; i < txbxContainer.Count; i++)
		{
			d = txbxContainer[i];
			if (d.ShapeType == ShapeKind.Ellipse && d.MatchesBounds(rect))
				return d;
		}
		d = CreateElement(ShapeKind.Ellipse);
		d.Bounds = rect;
		return d;
	}

	/// <summary>
	/// With clear set, a reused text box has its content emptied, so new text replaces the old.
	/// </summary>
	internal WordShape GetOrAddTextBox(RectangleF rect, bool clear = false)
	{
		WordShape d;
		for (int i = 0; i < txbxContainer.Count; i++)
		{
			d = txbxContainer[i];
			if (d.ShapeType == ShapeKind.TextBox && d.MatchesBounds(rect))
			{
				if (clear)
					((RtfShape)d.Element).Content.Clear();
				return d;
			}
		}
		d = CreateElement(ShapeKind.TextBox);
		d.Bounds = rect;
		return d;
	}

	internal WordShape GetOrAddPicture(RectangleF rect)
	{
		WordShape d;
		for (int i = 0; i < txbxContainer.Count; i++)
		{
			d = txbxContainer[i];
			// Frames with no Picture set are skipped, so an empty frame is never reused as a
			// picture.
			if (d.ShapeType == ShapeKind.PictureFrame && d.Picture != null && d.MatchesBounds(rect))
				return d;
		}
		d = CreateElement(ShapeKind.PictureFrame);
		d.Bounds = rect;
		return d;
	}
	#endregion

	#region attribute utility methods
	/// <summary>
	/// Maps an anchor to its RTF keyword, using by for vertical and bx for horizontal; other values
	/// give an empty string.
	/// </summary>
	static string to_string(RelativePosition rel, bool vertical)
	{
		switch (rel)
		{
			case RelativePosition.Margin: return vertical ? "shpbymargin" : "shpbxmargin";
			case RelativePosition.Page: return vertical ? "shpbypage" : "shpbxpage";
			case RelativePosition.Paragraph: return vertical ? "shpbypara" : "shpbxpara";
			case RelativePosition.Column: return vertical ? "shpbycolumn" : "shpbxcolumn";
			default: return "";
		}
	}

	/// <summary>
	/// Inverse of to_string. It returns false for any other word, leaving Paragraph and horizontal
	/// in the out values.
	/// </summary>
	bool of_string(string name, out RelativePosition r, out bool vertical)
	{
		r = RelativePosition.Paragraph;
		vertical = false;
		switch (name)
		{
			case "shpbymargin":
				r = RelativePosition.Margin;
				vertical = true;
				return true;
			case "shpbxmargin":
				r = RelativePosition.Margin;
				return true;
			case "shpbypage":
				r = RelativePosition.Page;
				vertical = true;
				return true;
			case "shpbxpage":
				r = RelativePosition.Page;
				return true;
			case "shpbypara":
				r = RelativePosition.Paragraph;
				vertical = true;
				return true;
			case "shpbxpara":
				r = RelativePosition.Paragraph;
				return true;
			case "shpbycolumn":
				r = RelativePosition.Column;
				vertical = true;
				return true;
			case "shpbxcolumn":
				r = RelativePosition.Column;
				return true;
			default: return false;
		}
	}
	#endregion



	#region abstract implementation
	/// <summary>
	/// Reads tokens until a closing group drops below the depth at entry. Property groups collect
	/// into one bag, which is applied through ShapeProperties only on that close.
	/// </summary>
	internal override void ReadRtf(RtfReader r)
	{
		int level = r.Depth;
		PropertyBag tmp = new PropertyBag(this);
		while (r.Read(false, false))
		{
			TokenKind t = r.CurrentKind;
			switch (t)
			{
				case TokenKind.Text:
					continue;
				case TokenKind.ControlWord:
					switch (r.CurrentText)
					{
						case "shpinst": continue;
						case "noproof":
							proofing = false;
							continue;
						// Each property group adds to the same bag, so later values for a key
						// replace earlier ones.
						case "sp":
							tmp.ReadRtf(r);
							continue;
						// Each nested shape is parsed into a child, and children that read back
						// empty are not kept.
						case "shp":
							WordShape shape = new WordShape((RtfNode)this);
							shape.ReadRtf(r);
							if (shape.IsEmpty)
								continue;
							txbxContainer.Add(shape);
							continue;
						default:
							RelativePosition rel;
							bool vert;
							if (of_string(r.CurrentText, out rel, out vert))
							{
								if (vert)
									positionVRelTo = rel;
								else
									positionHRelTo = rel;
								continue;
							}
							else
								WordDocument.SkipUnknown(r);
							break;
					}
					break;
				case TokenKind.Integer:
					RtfNumberedControlWord prop = (RtfNumberedControlWord)r.Current;
					switch (r.CurrentText)
					{
						case "shpfhdr": continue;
						case "shplid": lid = prop.Value; break;
						// Values are divided by 20, so 1440 becomes 72.
						case "shpleft": left = prop.Value / 20f; break;
						case "shptop": top = prop.Value / 20f; break;
						case "shpright": right = prop.Value / 20f; break;
						case "shpbottom": bottom = prop.Value / 20f; break;
						case "shpwr":
							webrap = (WrapType)prop.Value;
							break;
						// A value of 1 turns the wrap into Through whatever shpwr set, provided it
						// comes after shpwr.
						case "shpwrk":
							if (prop.Value == 1) webrap = WrapType.Through;
							break;
						case "shpfblwtxt":
							docbackground = prop.Value == 1;
							break;
						default:
							WordDocument.SkipUnknown(r);
							break;
					}
					break;
				case TokenKind.Group:
					RtfGroup group = (RtfGroup)r.Current;
					// Only a closing group below the starting depth ends the read; inner groups
					// pass through.
					if (level > r.Depth && group.IsClosing)
					{
						ShapeProperties = tmp;
						return;
					}
					break;
				case TokenKind.LineBreak: continue;
				case TokenKind.IgnorableGroup:
					continue;
				default:
					WordDocument.SkipUnknown(r);
					break;
			}
		}
	}

	/// <summary>
	/// Writes the group and its instruction destination: edges, anchors, wrap and flags, then the
	/// property bag, then every child. Both groups are closed at the end.
	/// </summary>
	internal override void WriteRtf(RtfWriter w)
	{
		w.OpenGroup();
		w.WriteKeyword("shpgrp");

		w.OpenDestination();
		w.WriteKeyword("shpinst");
		// Edges are written in twips, the inverse of the division by 20 in ReadRtf.
		w.WriteTwips("shpleft", left);
		w.WriteTwips("shptop", top);
		w.WriteTwips("shpright", right);
		w.WriteTwips("shpbottom", bottom);
		w.WriteValue("shpfhdr", 0);

		w.WriteKeyword(to_string(positionHRelTo, false));
		w.WriteKeyword("");
		w.WriteKeyword(to_string(positionVRelTo, true));
		w.WriteKeyword("shpbyignore");

		// Through is written as Square plus shpwrk 1, matching how ReadRtf restores it.
		w.WriteValue("shpwr", (int)(webrap == WrapType.Through ? WrapType.Square : webrap));
		w.WriteValue("shpwrk", webrap == WrapType.Through ? 1 : 0);
		w.WriteValue("shpfblwtxt", docbackground ? 1 : 0);
		w.WriteKeyword("shplockanchor");
		w.WriteValue("shplid", lid);
		ShapeProperties.WriteRtf(w);

		// update root shape bounds from group bounds
		txbxContainer[0].Left = GroupLeft;
		txbxContainer[0].Top = GroupTop;
		txbxContainer[0].Right = GroupRight;
		txbxContainer[0].Bottom = GroupBottom;
		// Children are numbered on from the group id: with lid 1025 and three children, they get
		// 1026, 1027 and 1028.
		int group = lid;
		for (int i = 0; i < txbxContainer.Count; i++)
			txbxContainer[i].Index = ++group;
		txbxContainer.WriteRtf(w);

		w.CloseGroup();
		w.CloseGroup();
	}
	internal override void ReadXml(System.Xml.XmlReader xmlr)
	{
	}

	internal override void WriteXml(System.Xml.XmlWriter xmlw)
	{
	}

	internal override void ReadText(TextReader rd)
	{
	}

	/// <summary>
	/// Plain-text output is only that of the children.
	/// </summary>
	internal override void WriteText(TextWriter rd)
	{
		txbxContainer.WriteText(rd);
	}

	#endregion

	#region abstract implementation
	/// <summary>
	/// True when there are no children, including the state left by Reset.
	/// </summary>
	public override bool IsEmpty
	{
		get { return txbxContainer == null || txbxContainer.Count == 0; }
	}
	#endregion

	#region public void ToString()
	/// <summary>
	/// Gives the name and child count, for example "box,N=3", plus a merge-format switch when set.
	/// </summary>
	public override string ToString()
	{
		StringBuilder sb = new StringBuilder();
		sb.Append(name);
		sb.AppendFormat(",N={0}", txbxContainer.Count);
		if (((FieldBase)this).HasMergeFormat)
			sb.Append(" SHAPE \\\\* MERGEFORMAT");
		return sb.ToString();
	}
	#endregion

	/// <summary>
	/// Clears the children after the base reset, so the next AddElement inserts a new root shape.
	/// </summary>
	internal override void Reset()
	{
		base.Reset();
		txbxContainer.Clear();
	}

	/// <summary>
	/// Each child registers its own colors with the shared context.
	/// </summary>
	internal override void RegisterColors(DocumentContext context)
	{
		foreach (WordShape sr in txbxContainer)
			sr.RegisterColors(context);
	}

	/// <summary>
	/// Builds a new bag from the current fields on each read, so changes to a returned bag do not
	/// reach this shape.
	/// </summary>
	PropertyBag ShapeProperties
	{
		get
		{
			PropertyBag tmp = new PropertyBag(this);

			tmp["groupLeft"] = GroupLeft;
			tmp["groupTop"] = GroupTop;
			tmp["groupRight"] = GroupRight;
			tmp["groupBottom"] = GroupBottom;
			tmp["fFlipH"] = flipH;
			tmp["fFlipV"] = flipV;
			tmp["fLockRotation"] = fLockRotation;
			tmp["fLockAspectRatio"] = fAspectLock;
			tmp["fLockPosition"] = lockPosition;
			tmp["posh"] = relativeHorizontalPosition;
			tmp["posrelh"] = positionHRelTo;
			tmp["posv"] = relativeVerticalPosition;
			tmp["posrelv"] = positionVRelTo;
			tmp["fLayoutInCell"] = layoutInCell;
			tmp["fAllowOverlap"] = allowOverlap;
			tmp["fBehindDocument"] = docbackground;
			tmp["dgmt"] = 0;
			tmp["fPseudoInline"] = pseudoInline;

			return tmp;
		}
		// A null or empty bag changes nothing. Only keys present overwrite fields, so absent keys
		// keep their defaults.
		set
		{
			if (value == null || value.IsEmpty)
				return;
			// Group extents and positions are read as integers and divided by 20. Flag values are
			// cast straight to bool, so they must already be boxed booleans.
			if (value.Contains2("groupLeft"))
				text_left = Convert.ToInt32(value["groupLeft"]) / 20f;
			if (value.Contains2("groupTop"))
				text_top = Convert.ToInt32(value["groupTop"]) / 20f;
			if (value.Contains2("groupRight"))
				text_right = Convert.ToInt32(value["groupRight"]) / 20f;
			if (value.Contains2("groupBottom"))
				text_bottom = Convert.ToInt32(value["groupBottom"]) / 20f;

			if (value.Contains2("fFlipH"))
				flipH = (bool)(value["fFlipH"]);
			if (value.Contains2("fFlipV"))
				flipV = (bool)(value["fFlipV"]);

			if (value.Contains2("fLockRotation")) fLockRotation = (bool)value["fLockRotation"];
			if (value.Contains2("fLockAspectRatio")) fAspectLock = (bool)(value["fLockAspectRatio"]);
			if (value.Contains2("fLockPosition"))
				lockPosition = (bool)value["fLockPosition"];

			if (value.Contains2("posh"))
				relativeHorizontalPosition = Convert.ToInt32(value["posh"]) / 20f;
			if (value.Contains2("posrelh"))
				positionHRelTo = (RelativePosition)value["posrelh"];
			if (value.Contains2("posv"))
				relativeVerticalPosition = Convert.ToInt32(value["posv"]) / 20f;
			if (value.Contains2("posrelv"))
				positionVRelTo = (RelativePosition)value["posrelv"];

			if (value.Contains2("fLayoutInCell"))
				layoutInCell = (bool)value["fLayoutInCell"];

			if (value.Contains2("fAllowOverlap")) allowOverlap = (bool)value["fAllowOverlap"];

			if (value.Contains2("fBehindDocument"))
				docbackground = (bool)value["fBehindDocument"];
			if (value.Contains2("fPseudoInline"))
				pseudoInline = (bool)value["fPseudoInline"];

			if (value.Contains2("fLayoutInCell"))
				layoutInCell = (bool)value["fLayoutInCell"];

		}
	}

}
