using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

/// <summary>
/// The base of the renderers that draw the data of one chart group into the plot area. It gives
/// them the group, the plot area, the axes and the chart, the plot bounds in pixels, the
/// data-to-pixel mapping with logarithmic scaling, and the shared line, clipping and 3D helpers.
/// </summary>
internal abstract class ChartRendererBase : IDisposable
{
	private ChartPanel m_panel;
	private ChartGroup m_group;

	// Set by the 3D drawing: whether the baseline lies inside the value range, the corners of the
	// end face of the last extruded curve, and the point where the curve meets the baseline.
	internal bool IsBaselineInside;
	internal PointF[] XFacePoints;
	internal PointF YAxisConnector;

	protected ChartRendererBase(ChartPanel panel, ChartGroup group)
	{
		m_panel = panel;
		m_group = group;
	}

	public virtual void Dispose()
	{
	}

	#region the drawing passes

	/// <summary>
	/// Draws the data of the group. The renderers override one of the three steps.
	/// </summary>
	public virtual void Render(Graphics g, Rectangle r)
	{
		DrawSeries(g, r);
	}

	public virtual void DrawSeries(Graphics g, Rectangle r)
	{
		PaintChart(g, r);
	}

	public virtual void PaintChart(Graphics g, Rectangle r)
	{
	}

	/// <summary>
	/// Draws what lies over the plot area background before the data.
	/// </summary>
	public virtual void PostRender(Graphics g, Rectangle r)
	{
	}

	#endregion

	#region context

	/// <summary>The chart group drawn.</summary>
	internal ChartGroup ChartCore
	{
		get { return m_group; }
	}

	/// <summary>The plot area drawn into.</summary>
	internal ChartPanel ChartPlotArea
	{
		get { return m_panel; }
	}

	/// <summary>The chart area holding the plot area and the axes.</summary>
	internal ChartAreaCore ChartLayout
	{
		get { return m_panel.Layout; }
	}

	/// <summary>The chart, which raises the drawing events.</summary>
	internal C1Chart ChartDrawer
	{
		get { return m_panel.Chart; }
	}

	/// <summary>The visual effects painter of the chart.</summary>
	internal SmartPainterCore ChartOverlay
	{
		get { return m_panel.Chart.SmartPainter; }
	}

	/// <summary>The index of the group, passed to the drawing events.</summary>
	internal int ChartSender
	{
		get { return m_group.DrawingOrder; }
	}

	/// <summary>Whether the X axis runs vertically.</summary>
	internal bool IsInverted
	{
		get { return ChartLayout.IsInverted; }
	}

	/// <summary>The Y axis the group is drawn against: Y for the first group, Y2 for the second.</summary>
	internal ChartAxis ValueAxis
	{
		get { return m_group != m_group.Chart.ChartGroups.Group1 ? ChartLayout.AxisY : ChartLayout.AxisY2; }
	}

	internal bool IsXReversed
	{
		get { return ChartLayout.AxisX.Reversed; }
	}

	internal bool IsYReversed
	{
		get { return ValueAxis.Reversed; }
	}

	/// <summary>
	/// Whether the group is drawn through the visual effects painter, which is the case when the
	/// effects of its group preset are enabled, else when the default effects are (as the legend
	/// keys draw).
	/// </summary>
	internal bool UseClipBatch
	{
		get
		{
			ChartItem preset = ChartOverlay.GetPreset("Group" + m_group.DrawingOrder.ToString());
			return preset != null && preset.Enabled || ChartOverlay.PathOutliner;
		}
	}

	/// <summary>Whether the group draws outlines in a colour of its own.</summary>
	internal bool HasOutlineColor
	{
		get { return m_group.ShowOutline && !m_group.OutlineColor.IsEmpty; }
	}

	internal Color OutlineColor
	{
		get { return m_group.OutlineColor; }
	}

	#endregion

	#region plot bounds

	internal RectangleF PlotBounds
	{
		get { return ChartLayout.ToPixelRectangle(m_panel.Bounds); }
	}

	internal float PlotLeft
	{
		get { return PlotBounds.Left; }
	}

	internal float PlotTop
	{
		get { return PlotBounds.Top; }
	}

	internal float PlotRight
	{
		get { return PlotBounds.Right; }
	}

	internal float PlotBottom
	{
		get { return PlotBounds.Bottom; }
	}

	#endregion

	#region mapping

	/// <summary>
	/// The data-to-pixel mapping: x and y (log values on log axes) are scaled and offset per
	/// axis; with inverted axes the X axis runs down the screen and the Y axis across it.
	/// </summary>
	internal CoordinateMapper2 CreateCoordinateMapper(double xScale, double yScale, double xOffset, double yOffset)
	{
		if (IsInverted)
			return new CoordinateMapper2(0, xScale, yScale, 0, yOffset, xOffset);
		return new CoordinateMapper2(xScale, 0, 0, yScale, xOffset, yOffset);
	}

	/// <summary>The pixel of a data point of the group, at the group's front in the 3D view.</summary>
	internal PointF ToPixel(double x, double y)
	{
		PointF p = ChartLayout.ValueToPixel(ValueAxis, x, y), shift = DepthShift;
		return new PointF(p.X + shift.X, p.Y + shift.Y);
	}

	internal static int IntegerDivide(int dividend, int divisor)
	{
		return ChartMath.IntegerDivide(dividend, divisor);
	}

	/// <summary>Half of a length in pixels, rounded down.</summary>
	internal int Half(int length)
	{
		return IntegerDivide(length, 2);
	}

	/// <summary>A distance in pixels, rounded to the nearest pixel.</summary>
	internal int Round(double value)
	{
		return (int)Math.Round(value);
	}

	internal RectangleF ConvertRectangle(Rectangle rect)
	{
		return new RectangleF(rect.X, rect.Y, rect.Width, rect.Height);
	}

	/// <summary>
	/// The colour a brush paints with: its colour, the first colour of a gradient, or the
	/// foreground of a hatch; Empty for other brushes.
	/// </summary>
	internal Color GetBrushColor(Brush brush)
	{
		SolidBrush solid = brush as SolidBrush;
		if (solid != null)
			return solid.Color;
		LinearGradientBrush gradient = brush as LinearGradientBrush;
		if (gradient != null)
			return gradient.LinearColors[0];
		PathGradientBrush path = brush as PathGradientBrush;
		if (path != null)
			return path.CenterColor;
		HatchBrush hatch = brush as HatchBrush;
		if (hatch != null)
			return hatch.ForegroundColor;
		return Color.Empty;
	}

	/// <summary>
	/// Turns the values of the log axes into log values. A value a log axis cannot show (not
	/// above zero) becomes the hole value, so the line breaks there.
	/// </summary>
	internal DataPoint[] ApplyLogScale(DataPoint[] points, double hole, ChartAxis xAxis, ChartAxis yAxis)
	{
		if (points == null)
			return null;
		DataPoint[] result = new DataPoint[points.Length];
		for (int i = 0; i < points.Length; i++)
			result[i] = ApplyLogScale(points[i], hole, xAxis, yAxis);
		return result;
	}

	internal DataPoint ApplyLogScale(DataPoint point, double hole, ChartAxis xAxis, ChartAxis yAxis)
	{
		double x = point.X;
		double y = point.Y;
		if (xAxis.LogScale && x != hole)
			x = x > 0 ? xAxis.ToLogScale(x) : hole;
		if (yAxis.LogScale && y != hole)
			y = y > 0 ? yAxis.ToLogScale(y) : hole;
		return new DataPoint(x, y);
	}

	/// <summary>
	/// The same for stacked series, whose sums are taken before scaling, with the log flags given.
	/// </summary>
	internal DataPoint[] ApplyStackedLogScale(DataPoint[] points, double hole, bool logX, bool logY)
	{
		if (points == null)
			return null;
		ChartAxis xAxis = ChartLayout.AxisX;
		ChartAxis yAxis = ValueAxis;
		DataPoint[] result = new DataPoint[points.Length];
		for (int i = 0; i < points.Length; i++)
		{
			double x = points[i].X;
			double y = points[i].Y;
			if (logX && x != hole)
				x = x > 0 ? xAxis.ToLogScale(x) : hole;
			if (logY && y != hole)
				y = y > 0 ? yAxis.ToLogScale(y) : hole;
			result[i] = new DataPoint(x, y);
		}
		return result;
	}

	/// <summary>
	/// Whether a series reaches so far beyond the axis ranges that its lines must be clipped
	/// before drawing (GDI+ cannot draw lines of very large coordinates).
	/// </summary>
	internal bool NeedsClipping(ChartAxis xAxis, ChartAxis yAxis, ChartDataSeries series)
	{
		double xRange = xAxis.Maximum - xAxis.Minimum;
		double yRange = yAxis.Maximum - yAxis.Minimum;
		if (xRange <= 0 || yRange <= 0 || xAxis.LogScale || yAxis.LogScale)
			return false;
		double far = 100;
		return series.CachedMinX < xAxis.Minimum - far * xRange || series.CachedMaxX > xAxis.Maximum + far * xRange ||
			series.CachedMinY < yAxis.Minimum - far * yRange || series.CachedMaxY > yAxis.Maximum + far * yRange;
	}

	/// <summary>
	/// The pixel bounds of the series' data within the plot area, or empty when it has none.
	/// </summary>
	internal RectangleF GetSeriesBounds(ChartDataSeries series)
	{
		return GetBoundingRect(series, double.NaN);
	}

	/// <summary>
	/// The pixel bounds of the series' data and, when it is a number, of the baseline the series
	/// is filled to.
	/// </summary>
	internal RectangleF GetBoundingRect(ChartDataSeries series, double baseline)
	{
		double minX = series.CachedMinX, maxX = series.CachedMaxX;
		double minY = series.CachedMinY, maxY = series.CachedMaxY;
		if (double.IsNaN(minX) || double.IsNaN(minY) || minX > maxX || minY > maxY)
			return RectangleF.Empty;
		ChartAxis xAxis = ChartLayout.AxisX;
		ChartAxis yAxis = ValueAxis;
		if (!double.IsNaN(baseline))
		{
			if (yAxis.LogScale && baseline != 0)
				baseline = yAxis.FromLogScale(baseline);
			minY = Math.Min(minY, baseline);
			maxY = Math.Max(maxY, baseline);
		}
		DataPoint[] corners = new DataPoint[] { new DataPoint(minX, minY), new DataPoint(maxX, maxY) };
		corners = ApplyLogScale(corners, double.NaN, xAxis, yAxis);
		CoordinateMapper2 map = CreateCoordinateMapper(xAxis.PixelsPerUnit, yAxis.PixelsPerUnit, xAxis.PixelOffset, yAxis.PixelOffset);
		PointF[] p = map.TransformToPointFArray(corners);
		RectangleF r = RectangleF.FromLTRB(Math.Min(p[0].X, p[1].X), Math.Min(p[0].Y, p[1].Y),
			Math.Max(p[0].X, p[1].X), Math.Max(p[0].Y, p[1].Y));
		r.Intersect(PlotBounds);
		return r;
	}

	/// <summary>
	/// Clips the segments of a polyline (in pixels) to the rectangle and returns the visible
	/// pieces as pairs of end points, or null when nothing shows.
	/// </summary>
	internal PointF[] ClipSegments(Rectangle bounds, DataPoint[] points)
	{
		if (points == null || points.Length < 2)
			return null;
		RectangleF rect = bounds;
		ArrayList pieces = new ArrayList();
		for (int i = 1; i < points.Length; i++)
		{
			double x1 = points[i - 1].X, y1 = points[i - 1].Y;
			double x2 = points[i].X, y2 = points[i].Y;
			if (double.IsNaN(x1) || double.IsNaN(y1) || double.IsNaN(x2) || double.IsNaN(y2))
				continue;
			if (ChartMath.ClipLineSegmentInPlace(rect, ref x1, ref y1, ref x2, ref y2))
			{
				pieces.Add(new PointF((float)x1, (float)y1));
				pieces.Add(new PointF((float)x2, (float)y2));
			}
		}
		return pieces.Count > 0 ? (PointF[])pieces.ToArray(typeof(PointF)) : null;
	}

	#endregion

	#region lines

	internal void DrawPolyline(Graphics g, Pen pen, PointF[] points)
	{
		if (points != null && points.Length > 1)
			g.DrawLines(pen, points);
	}

	internal void DrawSpline(Graphics g, Pen pen, PointF[] points)
	{
		if (points == null || points.Length < 2)
			return;
		if (points.Length < 3)
			g.DrawLines(pen, points);
		else
			g.DrawCurve(pen, points);
	}

	/// <summary>
	/// Makes the outline pen of a filled series: the group's outline colour, or the series' fill
	/// colour when the group has none.
	/// </summary>
	internal void CreatePen(ref Pen pen, FillStyle fill)
	{
		CreateUnselectedPen(ref pen, fill, HasOutlineColor ? OutlineColor : Color.Empty);
	}

	/// <summary>
	/// Makes an outline pen of the given colour, or of the fill's colour when it is empty.
	/// </summary>
	internal static void CreateUnselectedPen(ref Pen pen, FillStyle fill, Color color)
	{
		if (color.IsEmpty && fill != null)
			color = fill.EffectivePrimaryColor;
		if (pen == null)
			pen = new Pen(color);
		else
			pen.Color = color;
	}

	/// <summary>
	/// Adds the marker of a point to the batch drawn through the visual effects painter.
	/// </summary>
	internal void _prepareSymbol(ClipBatch batch, PointMarker symbol, PointStyle style, PointF point)
	{
		if (style != null)
			batch.Add(new SymbolPainter(style.SymbolStyle.Color, point, style.SymbolStyle.Shape, ChartOverlay.ScaleIfEnabled(style.SymbolStyle.Size)));
		else if (symbol != null)
			batch.Add(new SymbolPainter(symbol.MarkerColor, point, (SymbolShapeEnum)symbol.Shape, ChartOverlay.ScaleIfEnabled(symbol.MarkerSize)));
	}

	#endregion

	#region 3D

	/// <summary>
	/// Resets the 3D state before the series of a group are extruded over the given range.
	/// </summary>
	internal void CalcOrdinates(double xMin, double yMin, double xMax, double yMax, CoordinateMapper2 map)
	{
		XFacePoints = null;
		YAxisConnector = PointF.Empty;
		IsBaselineInside = false;
	}

	/// <summary>
	/// The shift of the group's front in the 3D view: the groups drawn later lie in front, each
	/// one step of the view deep, as the extruded curves do. Empty when the group has no depth.
	/// </summary>
	internal PointF DepthShift
	{
		get
		{
			if (!m_group.Is3DView)
				return PointF.Empty;
			View3D view = m_panel.view3D;
			int slot = view.GroupCount - m_panel.drawnGroupCount - 1;
			return new PointF(view.StepX * slot, view.StepY * slot);
		}
	}

	/// <summary>
	/// Whether the extruded curves must be drawn from their last point to their first, so that
	/// the faces further back are painted first. The depth runs by (dx, dy) per series.
	/// </summary>
	internal bool IsDepthReversed(float dx, float dy)
	{
		float along = IsInverted ? dy : dx;
		bool reversed = along > 0;
		if (IsInverted ? IsYReversed : IsXReversed)
			reversed = !reversed;
		return reversed;
	}

	/// <summary>
	/// Draws a curve extruded in depth: each segment becomes a face from the curve, moved by
	/// (x, y), to the curve moved by (x + dx, y + dy). The faces are recorded for hit testing, and
	/// the corners of the end faces are kept in <see cref="XFacePoints"/>.
	/// </summary>
	internal void DrawArea3D(Graphics g, Brush brush, Pen pen, PointF[] points, float x, float y, float dx, float dy,
		bool reversed, int seriesIndex, int[] rowIndexes, PolygonShapeList shapes, bool area)
	{
		if (points == null || points.Length < 2)
			return;
		int n = points.Length;
		PointF[] front = new PointF[n];
		PointF[] back = new PointF[n];
		for (int i = 0; i < n; i++)
		{
			front[i] = new PointF(points[i].X + x, points[i].Y + y);
			back[i] = new PointF(front[i].X + dx, front[i].Y + dy);
		}
		for (int k = 0; k < n - 1; k++)
		{
			int i = reversed ? n - 2 - k : k;
			PointF[] face = new PointF[] { front[i], front[i + 1], back[i + 1], back[i] };
			if (brush != null)
				g.FillPolygon(brush, face);
			if (pen != null && !pen.Color.IsEmpty)
				g.DrawPolygon(pen, face);
			if (shapes != null)
			{
				int row = (rowIndexes != null && i < rowIndexes.Length) ? rowIndexes[i] : i;
				shapes.Add(new PolygonShape(seriesIndex, row, face));
			}
		}
		XFacePoints = new PointF[] { front[0], front[n - 1], back[n - 1], back[0] };
	}

	/// <summary>
	/// Draws a box in depth in the 3D view, one step of the view deep and shaded from the colour:
	/// the top and side of a bar, or a whole cone or pyramid, its tip toward the low end of the
	/// value axis when tipAtStart (a bar below zero on an axis not reversed). Through the visual
	/// effects the faces go to the batch. Returns whether the view could shape the box.
	/// </summary>
	internal bool DrawDepth(Graphics g, ClipBatch batch, Pen pen, Color color, RectangleF box, BarAppearanceEnum look, bool tipAtStart)
	{
		View3D view = m_panel.view3D;
		if (batch != null)
			pen = null;
		using (SolidBrush brush = batch == null ? new SolidBrush(color) : null)
		{
			PolygonShape[] faces = look == BarAppearanceEnum.Bar ? view.BuildFaces(g, pen, brush, box, true, 1f)
				: view.BuildBars(g, pen, brush, box, 1f, 0, 0, look == BarAppearanceEnum.Pyramid, tipAtStart);
			if (faces != null && batch != null)
			{
				foreach (PolygonShape face in faces)
					AddToBatch(batch, new ColoredPath(color, face.GetPath()));
			}
			return faces != null;
		}
	}

	/// <summary>Adds an item to the visual effects batch, clipped to the plot area.</summary>
	internal void AddToBatch(ClipBatch batch, PaintItem item)
	{
		item.bound = PlotBounds;
		batch.Add(item);
	}

	#endregion
}
