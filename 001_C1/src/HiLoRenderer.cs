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
				int size = series.SymbolStyle.Size;
				if (type == Chart2DTypeEnum.Candle && ohlc)
				{
					DrawCandle(g, e, linePen, series, settings, v, size);
					continue;
				}
				g.DrawLine(linePen, high, low);
				if (type == Chart2DTypeEnum.HiLoOpenClose && ohlc)
				{
					g.DrawLine(linePen, Across(ToPixel(v[0], v[3]), -size), ToPixel(v[0], v[3]));
					g.DrawLine(linePen, ToPixel(v[0], v[4]), Across(ToPixel(v[0], v[4]), size));
				}
			}
			if (pen != null)
				pen.Dispose();
			e.DisposeOwnedObjects();
		}
		g.Restore(state);
	}

	void DrawCandle(Graphics g, DrawDataSeriesEventArgs e, Pen pen, ChartDataSeries series, HiLoData settings, double[] v, int size)
	{
		double open = v[3], close = v[4];
		double top = Math.Max(open, close), bottom = Math.Min(open, close);
		// the wicks above and below the body
		g.DrawLine(pen, ToPixel(v[0], v[1]), ToPixel(v[0], top));
		g.DrawLine(pen, ToPixel(v[0], bottom), ToPixel(v[0], v[2]));
		PointF a = Across(ToPixel(v[0], top), -size / 2f);
		PointF b = Across(ToPixel(v[0], bottom), size / 2f);
		RectangleF body = RectangleF.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y));
		Color rising = settings.FillTransparent ? ChartPlotArea.ChartStyle.BackColor : series.SymbolStyle.Color;
		Color falling = series.LineStyle.Color;
		if (!settings.FillFalling)
		{
			Color c = rising;
			rising = falling;
			falling = c;
		}
		if (e.Brush != null)
			g.FillRectangle(e.Brush, body);
		else
			using (Brush brush = new SolidBrush(close < open ? falling : rising))
				g.FillRectangle(brush, body);
		g.DrawRectangle(pen, body.X, body.Y, body.Width, body.Height);
	}

	/// <summary>A point moved across the X direction by the given pixels (to the right, or up when inverted).</summary>
	PointF Across(PointF p, float pixels)
	{
		return IsInverted ? new PointF(p.X, p.Y - pixels) : new PointF(p.X + pixels, p.Y);
	}
}
