using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

/// <summary>
/// The chart area: it holds the plot area and the X, Y and Y2 axes, works out the axis ranges
/// from the data of the two chart groups, lays the axes out around the plot area and draws them
/// with the groups' data.
/// </summary>
internal class ChartAreaCore : baseChartArea
{
	internal C1Chart Chart;
	internal ChartAxis AxisX;
	internal ChartAxis AxisY;
	internal ChartAxis AxisY2;
	internal ChartPanel PlotArea;
	internal AxesCollection Axes;
	private bool m_inverted;
	// chart labels are clipped to the chart area
	internal bool ClipLabel;
	// the interaction may rotate the 3D view with the arrow keys
	internal bool m_rotationenabled;

	internal ChartAreaCore(baseChartStyle style, C1Chart chart)
		: base(style, chart)
	{
		Chart = chart;
		baseChartStyle plotStyle = new baseChartStyle(chart.GetDefaultStyle("PlotArea", style));
		PlotArea = new ChartPanel(plotStyle, this, chart);
		AxisX = CreateAxis("AxisX", style, AxisIdEnum.AxisX);
		AxisY = CreateAxis("AxisY", style, AxisIdEnum.AxisY);
		AxisY2 = CreateAxis("AxisY2", style, AxisIdEnum.AxisY2);
		// The Y2 axis shows only when a chart asks for it.
		AxisY2.m_visible = false;
		Axes = new AxesCollection(this);
	}

	private ChartAxis CreateAxis(string name, baseChartStyle parent, AxisIdEnum id)
	{
		baseChartStyle axisStyle = new baseChartStyle(Chart.GetDefaultStyle(name, parent));
		// Axes draw their text over the area's background; they have no background of their own.
		axisStyle.Opaque = false;
		axisStyle.setAsDefaultStyle();
		ChartAxis axis = new ChartAxis(this, axisStyle, id);
		axis.ScrollBar.Parent = Chart;
		return axis;
	}

	/// <summary>
	/// Gets or sets whether the X axis runs vertically and the Y axes across.
	/// </summary>
	internal bool IsInverted
	{
		get { return m_inverted; }
		set
		{
			if (m_inverted != value)
			{
				m_inverted = value;
				NotifyChanges();
			}
		}
	}

	/// <summary>
	/// The axis whose value labels name the points of pie charts.
	/// </summary>
	internal ChartAxis AnnotationAxis
	{
		get { return AxisX; }
	}

	/// <summary>
	/// The settings of the area as a saved chart holds them.
	/// </summary>
	internal ChartAreaBase AreaBase
	{
		get { return new ChartAreaBase(this); }
		set
		{
			if (value != null)
				value.ApplyTo(this);
		}
	}

	/// <summary>
	/// The pixel of the data point (x, y) on the X axis and the given Y axis; on an inverted area
	/// the X axis runs down the screen and the Y axis across it.
	/// </summary>
	internal PointF ValueToPixel(ChartAxis yAxis, double x, double y)
	{
		float px = AxisX.ValueToPixel(x), py = yAxis.ValueToPixel(y);
		return m_inverted ? new PointF(py, px) : new PointF(px, py);
	}

	/// <summary>
	/// The pixel box spanned by the data points (x1, y1) and (x2, y2).
	/// </summary>
	internal RectangleF ValueToPixel(ChartAxis yAxis, double x1, double y1, double x2, double y2)
	{
		PointF a = ValueToPixel(yAxis, x1, y1), b = ValueToPixel(yAxis, x2, y2);
		return RectangleF.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y));
	}

	internal RectangleF ToPixelRectangle(Rectangle r)
	{
		return new RectangleF(r.X, r.Y, r.Width, r.Height);
	}

	/// <summary>
	/// The rectangle the data of the plot area is drawn in.
	/// </summary>
	internal Rectangle GetPlotRectangle(Rectangle plotBounds)
	{
		return plotBounds;
	}

	/// <summary>
	/// The front face of the plot area in the 3D view, where the axes lie: the plot area less the
	/// view's offsets, on the side away from them; the back face is the front moved by the offsets.
	/// Without depth the offsets are zero and it is the plot area.
	/// </summary>
	internal Rectangle FrontFace(Rectangle plot)
	{
		if (!AxisX.IsCartesian)
			return plot;
		int offsetX = (int)PlotArea.view3D.OffsetX, offsetY = (int)PlotArea.view3D.OffsetY;
		return new Rectangle(plot.X + Math.Max(0, -offsetX), plot.Y + Math.Max(0, -offsetY), plot.Width - Math.Abs(offsetX), plot.Height - Math.Abs(offsetY));
	}

	#region data ranges

	private bool GroupShown(ChartGroup g)
	{
		return g.Visible && g.ChartData.SeriesList.Count + g.ChartData.FunctionsList.Count > 0;
	}

	private static void Extend(ref double min, ref double max, double lo, double hi)
	{
		if (!IsValue(lo) || !IsValue(hi))
			return;
		if (!IsValue(min) || lo < min) min = lo;
		if (!IsValue(max) || hi > max) max = hi;
	}

	private static bool IsValue(double v)
	{
		return !double.IsNaN(v) && !double.IsInfinity(v) && v != double.MaxValue && v != double.MinValue
			&& Math.Abs(v) < float.MaxValue;
	}

	/// <summary>
	/// The range of the data of one group, in X and in Y.
	/// </summary>
	private void GroupRange(ChartGroup g, ref double minX, ref double maxX, ref double minY, ref double maxY)
	{
		double gMaxX = double.NaN, gMinX = double.NaN, gMaxY = double.NaN, gMinY = double.NaN;
		g.ChartData.ComputeBounds(ref gMaxX, ref gMinX, ref gMaxY, ref gMinY);
		Chart2DTypeEnum t = g.ChartType;
		// Bars, Gantt bars and the bodies of HiLo charts stand across their X value: half the smallest step
		// between two X values is kept free at both ends.
		if (IsValue(gMinX) && IsValue(gMaxX) && (t == Chart2DTypeEnum.Bar || t == Chart2DTypeEnum.Gantt || t == Chart2DTypeEnum.HiLo
			|| t == Chart2DTypeEnum.HiLoOpenClose || t == Chart2DTypeEnum.Candle))
		{
			double half = new XValueIndex(g.ChartData).GetMinimumGap() / 2;
			gMinX -= half;
			gMaxX += half;
		}
		Extend(ref minX, ref maxX, gMinX, gMaxX);
		// Filled charts and the radius of polar and radar charts start at zero, unless all
		// values lie on one side of it.
		if (IsValue(gMinY) && IsValue(gMaxY) && (t == Chart2DTypeEnum.Bar || t == Chart2DTypeEnum.Histogram || (t == Chart2DTypeEnum.Area && g.Stacked)
			|| t == Chart2DTypeEnum.Polar || t == Chart2DTypeEnum.Radar))
		{
			if (gMinY > 0) gMinY = 0;
			if (gMaxY < 0) gMaxY = 0;
		}
		if (g.Stacked && g.Is100Percent && t != Chart2DTypeEnum.Histogram)
		{
			gMinY = 0;
			gMaxY = 1;
		}
		Extend(ref minY, ref maxY, gMinY, gMaxY);
	}

	#endregion

	#region layout

	/// <summary>
	/// Places the area, then works out the axis ranges and lays the axes out around the plot
	/// area.
	/// </summary>
	public override void AutoPosition(Graphics g, Rectangle r)
	{
		base.AutoPosition(g, r);
		LayoutPlot(g);
	}

	private void LayoutPlot(Graphics g)
	{
		Rectangle inner = m_ChartStyle.GetInnermostRect(Bounds);

		ChartGroup g0 = Chart.ChartGroups[0];
		ChartGroup g1 = Chart.ChartGroups[1];
		double minX = double.NaN, maxX = double.NaN, minY = double.NaN, maxY = double.NaN, minY2 = double.NaN, maxY2 = double.NaN;
		if (GroupShown(g0))
			GroupRange(g0, ref minX, ref maxX, ref minY, ref maxY);
		if (GroupShown(g1))
			GroupRange(g1, ref minX, ref maxX, ref minY2, ref maxY2);
		// An axis without data of its own shows the range of the other value axis.
		if (!IsValue(minY) && IsValue(minY2)) { minY = minY2; maxY = maxY2; }
		if (!IsValue(minY2)) { minY2 = minY; maxY2 = maxY; }

		bool pie = g0.ChartType == Chart2DTypeEnum.Pie && (!GroupShown(g1) || g1.ChartType == Chart2DTypeEnum.Pie);
		bool circular = AxisX.IsCircular;

		// The axes sit on the sides of the plot area; inverted areas turn them a quarter round.
		AxisX.m_compass = m_inverted ? CompassEnum.West : CompassEnum.South;
		AxisY.m_compass = m_inverted ? CompassEnum.South : CompassEnum.West;
		AxisY2.m_compass = m_inverted ? CompassEnum.North : CompassEnum.East;

		int lengthX = m_inverted ? inner.Height : inner.Width;
		int lengthY = m_inverted ? inner.Width : inner.Height;
		// On a circle the values run along the radius.
		if (circular)
			lengthY = Math.Min(inner.Width, inner.Height) / 2;
		Rectangle plot = inner;
		// Two passes: the units depend on the axis length, the axis extents on the units.
		for (int pass = 0; pass < 2; pass++)
		{
			AxisX.ComputeRange(minX, maxX, lengthX);
			AxisY.ComputeRange(minY, maxY, lengthY);
			AxisY2.ComputeRange(minY2, maxY2, lengthY);
			// A scroll bar joins its axis at the first layout: the range worked out from the data
			// is the range it scrolls through, and the axis shows the window it sets.
			if (LinkScrollBar(AxisX)) AxisX.ComputeRange(minX, maxX, lengthX);
			if (LinkScrollBar(AxisY)) AxisY.ComputeRange(minY, maxY, lengthY);
			if (LinkScrollBar(AxisY2)) AxisY2.ComputeRange(minY2, maxY2, lengthY);
			plot = inner;
			if (circular)
			{
				// room round the circle for the annotation of the angles
				int room = (int)Math.Ceiling(g.MeasureString("000", AxisX.m_ChartStyle.Font).Width) + 4;
				plot = Rectangle.Inflate(inner, -room, -room);
				if (plot.Width < 1 || plot.Height < 1)
					plot = inner;
			}
			else if (!pie)
			{
				int ex = AxisX.MeasureExtent(g);
				int ey = AxisY.MeasureExtent(g);
				int ey2 = AxisY2.MeasureExtent(g);
				// Half a line of text is kept free at the ends of the axes, where the first and
				// last annotations reach past the plot area.
				int pad = (int)Math.Ceiling(AxisX.m_ChartStyle.Font.GetHeight(g) / 2) + 1;
				int left = ey, right = ey2, bottom = ex, top = 0;
				if (m_inverted)
				{
					left = ex; bottom = ey; top = ey2; right = 0;
				}
				left = Math.Max(left, pad);
				right = Math.Max(right, pad * 2);
				top = Math.Max(top, pad);
				bottom = Math.Max(bottom, pad);
				plot = Rectangle.FromLTRB(inner.Left + left, inner.Top + top, inner.Right - right, inner.Bottom - bottom);
				if (plot.Width < 1) plot.Width = 1;
				if (plot.Height < 1) plot.Height = 1;
			}
			lengthX = m_inverted ? plot.Height : plot.Width;
			lengthY = circular ? Math.Min(plot.Width, plot.Height) / 2 : (m_inverted ? plot.Width : plot.Height);
		}

		PlotArea.AutoPosition(g, plot);
		// the 3D view's depth follows the size of the plot area; the axes lie along its front face
		PlotArea.view3D.UpdateLayout();
		plot = FrontFace(PlotArea.Bounds);

		if (circular)
		{
			// The radius shows the Y range; the X axis goes round the circle.
			Rectangle square = AxisX.AxisRectangle;
			int radius = square.Width / 2;
			AxisY.SetPixelRange(0, radius);
			AxisY2.SetPixelRange(0, radius);
			AxisX.PixelsPerUnit = AxisY.PixelsPerUnit;
			AxisX.PixelOffset = 0;
		}
		else if (m_inverted)
		{
			AxisX.SetPixelRange(plot.Bottom, plot.Top);
			AxisY.SetPixelRange(plot.Left, plot.Right);
			AxisY2.SetPixelRange(plot.Left, plot.Right);
		}
		else
		{
			AxisX.SetPixelRange(plot.Left, plot.Right);
			AxisY.SetPixelRange(plot.Bottom, plot.Top);
			AxisY2.SetPixelRange(plot.Bottom, plot.Top);
		}

		foreach (ChartAxis axis in new ChartAxis[] { AxisX, AxisY, AxisY2 })
			axis.PlaceBeside(plot, axis.Visible ? axis.MeasureExtent(g) : 0);
	}

	private static bool LinkScrollBar(ChartAxis axis)
	{
		if (axis.ScrollBar.Axis != null)
			return false;
		axis.ScrollBar.Axis = axis;
		if (!axis.ScrollBar.IsScrollActive)
			return false;
		axis.ScrollBar.ApplyRange(false);
		return true;
	}

	#endregion

	#region drawing

	/// <summary>
	/// Draws the area's background, the plot area with its grid and the groups' data, and the
	/// axes.
	/// </summary>
	public override void Draw(Graphics g, Rectangle r)
	{
		if (!Visible)
			return;
		base.Draw(g, r);
		Rectangle plot = FrontFace(PlotArea.Bounds);
		bool cartesian = AxisX.IsCartesian;

		// the plot area's background, the owner-drawn background and the normal curves behind
		PlotArea.DrawTextContent(g, r);
		if (cartesian)
		{
			GraphicsState state = g.Save();
			// the grid lies on the back face, in the 3D view the front face moved by the offsets
			g.TranslateTransform(PlotArea.view3D.OffsetX, PlotArea.view3D.OffsetY);
			g.SetClip(plot);
			foreach (ChartAxis axis in new ChartAxis[] { AxisX, AxisY, AxisY2 })
			{
				if (axis.Visible)
					axis.DrawGrid(g, plot);
			}
			g.Restore(state);
		}
		else if (AxisX.IsCircular)
			DrawCircularGrid(g);
		DrawAlarmZones(g, plot);
		PlotArea.Draw(g, r);
		if (cartesian)
		{
			foreach (ChartAxis axis in new ChartAxis[] { AxisX, AxisY, AxisY2 })
				axis.DrawAxis(g, plot);
		}
	}

	/// <summary>
	/// The grid of polar and radar charts: a circle for each major value of the Y axis, a spoke
	/// every 30 degrees (polar) or for each point (radar), the outer circle, the Y values along the
	/// first spoke and the angles (polar) or point numbers (radar) round the outside.
	/// </summary>
	private void DrawCircularGrid(Graphics g)
	{
		PointF center = AxisX.CenterPointF;
		float radius = AxisX.AxisRectangle.Width / 2f;
		if (radius <= 0)
			return;
		bool radar = Chart.ChartGroups[0].ChartType == Chart2DTypeEnum.Radar;
		int spokes = radar ? RadarRenderer.SpokeCount(Chart.ChartGroups[0].ChartData) : 12;
		double sign = AxisX.Reversed ? 1 : -1;
		GraphicsState state = g.Save();
		g.SmoothingMode = SmoothingMode.AntiAlias;
		Font font = AxisY.m_ChartStyle.Font;
		using (Pen gridPen = AxisY.GridMajor.Visible ? AxisY.GridMajor.CreatePen() : null)
		using (Pen axisPen = new Pen(AxisX.m_ChartStyle.ForeColor))
		using (Brush textBrush = new SolidBrush(AxisY.m_ChartStyle.ForeColor))
		{
			Pen circlePen = gridPen != null ? gridPen : axisPen;
			foreach (double v in AxisY.GetMajorTickValues())
			{
				float rr = AxisY.ValueToPixel(v);
				if (rr <= 0 || rr > radius + 0.5f)
					continue;
				if (radar)
					g.DrawPolygon(circlePen, Spokes(center, rr, spokes, sign));
				else
					g.DrawEllipse(circlePen, center.X - rr, center.Y - rr, 2 * rr, 2 * rr);
				if (AxisY.Visible)
				{
					PointF at = Spoke(center, rr, 0, sign);
					g.DrawString(AxisY.GetAnnotation(v), font, textBrush, at.X + 2, at.Y);
				}
			}
			PointF[] ends = Spokes(center, radius, spokes, sign);
			for (int i = 0; i < ends.Length; i++)
			{
				g.DrawLine(circlePen, center, ends[i]);
				if (!AxisX.Visible)
					continue;
				string text = radar ? (i + 1).ToString() : AxisX.GetAnnotation(AxisX.CircularSettings.FullCircle * i / spokes);
				SizeF size = g.MeasureString(text, font);
				PointF at = Spoke(center, radius + Math.Max(size.Width, size.Height) / 2 + 2, (double)i / spokes, sign);
				g.DrawString(text, font, textBrush, at.X - size.Width / 2, at.Y - size.Height / 2);
			}
			if (radar)
				g.DrawPolygon(axisPen, ends);
			else
				g.DrawEllipse(axisPen, center.X - radius, center.Y - radius, 2 * radius, 2 * radius);
		}
		g.Restore(state);
	}

	/// <summary>The point at distance r on the spoke at the given share of the full circle.</summary>
	private PointF Spoke(PointF center, float r, double share, double sign)
	{
		double angle = AxisX.StartAngle * Math.PI / 180 + share * 2 * Math.PI;
		return new PointF((float)(center.X + r * Math.Cos(angle)), (float)(center.Y + sign * r * Math.Sin(angle)));
	}

	private PointF[] Spokes(PointF center, float r, int count, double sign)
	{
		PointF[] points = new PointF[count];
		for (int i = 0; i < count; i++)
			points[i] = Spoke(center, r, (double)i / count, sign);
		return points;
	}

	/// <summary>
	/// Fills the alarm zones of the plot area: the ranges of X and Y values they cover.
	/// </summary>
	private void DrawAlarmZones(Graphics g, Rectangle plot)
	{
		AlarmZonesCollection zones = PlotArea.AlarmZones;
		if (zones.Count == 0)
			return;
		GraphicsState state = g.Save();
		g.SetClip(plot);
		foreach (AlarmZone zone in zones)
			zone.Draw(g, plot);
		g.Restore(state);
	}

	#endregion

	/// <summary>
	/// The area is hit at its plot area, its axes or elsewhere inside it.
	/// </summary>
	internal override int HitTest(int x, int y)
	{
		if (!Visible)
			return 0;
		int hit = PlotArea.HitTest(x, y);
		if (hit != 0)
			return hit;
		foreach (ChartAxis axis in new ChartAxis[] { AxisX, AxisY, AxisY2 })
		{
			hit = axis.HitTest(x, y);
			if (hit != 0)
				return hit;
		}
		return base.HitTest(x, y);
	}
}

/// <summary>
/// The settings of the chart area as a saved chart holds them.
/// </summary>
internal class ChartAreaBase
{
	public System.Drawing.Point LocationDefault = new System.Drawing.Point(-1, -1);
	public System.Drawing.Size SizeDefault = new System.Drawing.Size(-1, -1);
	public bool Visible = true;
	public bool Inverted;
	public System.Drawing.Point PlotLocationDefault = new System.Drawing.Point(-1, -1);
	public System.Drawing.Size PlotSizeDefault = new System.Drawing.Size(-1, -1);

	public ChartAreaBase()
	{
	}

	internal ChartAreaBase(ChartAreaCore area)
	{
		LocationDefault = area.LocationDefault;
		SizeDefault = area.SizeDefault;
		Visible = area.m_visible;
		Inverted = area.IsInverted;
		PlotLocationDefault = area.PlotArea.LocationDefault;
		PlotSizeDefault = area.PlotArea.SizeDefault;
	}

	internal void ApplyTo(ChartAreaCore area)
	{
		area.m_locationDefault = LocationDefault;
		area.m_sizeDefault = SizeDefault;
		area.m_visible = Visible;
		area.IsInverted = Inverted;
		area.PlotArea.m_locationDefault = PlotLocationDefault;
		area.PlotArea.m_sizeDefault = PlotSizeDefault;
		area.NotifyChanges();
	}
}
