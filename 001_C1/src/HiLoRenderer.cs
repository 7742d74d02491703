using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;

/// <summary>
/// Draws the series of a HiLo, HiLoOpenClose or Candle group. Each point holds X, the high value
/// (Y), the low value (Y1) and, for the last two types, the open (Y2) and close (Y3) values: a line
/// from high to low, ticks for open (left) and close (right), or a candle whose body spans open and
/// close. Ticks and candles are as wide as the series' symbol. A rising candle is filled with the
/// symbol colour (or the plot background with FillTransparent) and a falling one with the line
/// colour; without FillFalling the two are swapped.
/// </summary>
internal class HiLoRenderer : ChartRendererBase
{
	// the items drawn through the visual effects, or null
	ClipBatch batch;

	public HiLoRenderer(ChartPanel panel, ChartGroup group) : base(panel, group)
	{
	}

	public override void DrawSeries(Graphics g, Rectangle r)
	{
		ChartGroup group = ChartCore;
		ChartData data = group.ChartData;
		group.Mapper = null;
		if (!ChartPlotArea.Visible)
			return;
		group.Mapper = new HiLoGroup(ChartPlotArea, group);

		Chart2DTypeEnum type = group.ChartType;
		HiLoData settings = group.HiLoData;

		batch = UseClipBatch ? new ClipBatch() : null;
		GraphicsState state = g.Save();
		g.SetClip(PlotBounds);
		if (ChartLayout.Chart.UseAntiAliasedGraphics)
			g.SmoothingMode = SmoothingMode.AntiAlias;
		for (int s = 0; s < data.SeriesList.Count; s++)
		{
			ChartDataSeries series = data.SeriesList[s];
			if (series.Display == SeriesDisplayEnum.Exclude || series.Display == SeriesDisplayEnum.Hide)
				continue;
			DrawDataSeriesEventArgs e = new DrawDataSeriesEventArgs(ChartSender, s, PlotBounds);
			ChartDrawer.OnDrawDataSeries(series, e);
			Pen pen = e.Pen != null ? null : series.LineStyle.CreatePen();
			Pen linePen = e.Pen != null ? e.Pen : pen;
			if (linePen == null)
				linePen = pen = new Pen(series.LineStyle.Color);
			for (int i = 0; i < series.Length; i++)
			{
				double[] v = series.GetValueArray(i);
				if (v.Length < 3 || series.IsHole(v[0]) || series.IsHole(v[1]) || series.IsHole(v[2]))
					continue;
				PointF high = ToPixel(v[0], v[1]);
				PointF low = ToPixel(v[0], v[2]);
				bool ohlc = type != Chart2DTypeEnum.HiLo && v.Length >= 5 && !series.IsHole(v[3]) && !series.IsHole(v[4]);
				// the visual effects may scale the width as they scale symbols
				float size = ChartOverlay.ScaleIfEnabled(series.SymbolStyle.Size);
				if (type == Chart2DTypeEnum.Candle && ohlc)
				{
					DrawCandle(g, e, linePen, series, settings, v, size);
					continue;
				}
				DrawLine(g, linePen, high, low);
				if (type == Chart2DTypeEnum.HiLoOpenClose && ohlc)
				{
					DrawLine(g, linePen, Across(ToPixel(v[0], v[3]), -size), ToPixel(v[0], v[3]));
					DrawLine(g, linePen, ToPixel(v[0], v[4]), Across(ToPixel(v[0], v[4]), size));
				}
			}
			if (pen != null)
				pen.Dispose();
			e.DisposeOwnedObjects();
		}
		if (batch != null)
		{
			ChartOverlay.Draw(g, batch);
			batch.Dispose();
		}
		g.Restore(state);
	}

	void DrawCandle(Graphics g, DrawDataSeriesEventArgs e, Pen pen, ChartDataSeries series, HiLoData settings, double[] v, float size)
	{
		double open = v[3], close = v[4];
		double top = Math.Max(open, close), bottom = Math.Min(open, close);
		// the wicks above and below the body
		DrawLine(g, pen, ToPixel(v[0], v[1]), ToPixel(v[0], top));
		DrawLine(g, pen, ToPixel(v[0], bottom), ToPixel(v[0], v[2]));
		PointF topCorner = Across(ToPixel(v[0], top), -size / 2f);
		PointF bottomCorner = Across(ToPixel(v[0], bottom), size / 2f);
		RectangleF body = RectangleF.FromLTRB(Math.Min(topCorner.X, bottomCorner.X), Math.Min(topCorner.Y, bottomCorner.Y), Math.Max(topCorner.X, bottomCorner.X), Math.Max(topCorner.Y, bottomCorner.Y));
		Color rising = settings.FillTransparent ? ChartPlotArea.ChartStyle.BackColor : series.SymbolStyle.Color;
		Color falling = series.LineStyle.Color;
		if (!settings.FillFalling)
		{
			Color c = rising;
			rising = falling;
			falling = c;
		}
		Color color = close < open ? falling : rising;
		if (ChartCore.Is3DView)
			DrawDepth(g, batch, pen, color, body, BarAppearanceEnum.Bar, false);
		if (batch != null)
			AddToBatch(batch, new RectItem(color, body));
		else
		{
			if (e.Brush != null)
				g.FillRectangle(e.Brush, body);
			else
				using (Brush brush = new SolidBrush(color))
					g.FillRectangle(brush, body);
			g.DrawRectangle(pen, body.X, body.Y, body.Width, body.Height);
		}
	}

	/// <summary>
	/// Draws a line of a point: in the 3D view as a face one step of the view deep, shaded from
	/// the line's colour; through the visual effects as a face of the line's width in the batch.
	/// </summary>
	void DrawLine(Graphics g, Pen pen, PointF a, PointF b)
	{
		View3D view = ChartPlotArea.view3D;
		bool depth = ChartCore.Is3DView;
		if (!depth && batch == null)
		{
			g.DrawLine(pen, a, b);
			return;
		}
		// the face runs from the line moved by near to the line moved by far
		PointF near = PointF.Empty, far = new PointF(view.StepX, view.StepY);
		if (!depth)
		{
			float dx = b.X - a.X, dy = b.Y - a.Y;
			float k = ChartOverlay.ScaleIfEnabled(pen.Width) / 2 / Math.Max(0.001f, (float)Math.Sqrt(dx * dx + dy * dy));
			far = new PointF(-dy * k, dx * k);
			near = new PointF(dy * k, -dx * k);
		}
		PointF[] face = { new PointF(a.X + near.X, a.Y + near.Y), new PointF(b.X + near.X, b.Y + near.Y),
			new PointF(b.X + far.X, b.Y + far.Y), new PointF(a.X + far.X, a.Y + far.Y) };
		if (batch != null)
		{
			GraphicsPath path = new GraphicsPath();
			path.AddPolygon(face);
			AddToBatch(batch, new ColoredPath(pen.Color, path));
			return;
		}
		using (Brush brush = new SolidBrush(view.GetShadedColor(pen.Color, ColorSlot.Horizontal2)))
			g.FillPolygon(brush, face);
		g.DrawPolygon(pen, face);
	}

	/// <summary>A point moved across the X direction by the given pixels (to the right, or up when inverted).</summary>
	PointF Across(PointF p, float pixels)
	{
		return IsInverted ? new PointF(p.X, p.Y - pixels) : new PointF(p.X + pixels, p.Y);
	}
}
