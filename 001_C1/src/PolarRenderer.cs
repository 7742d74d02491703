using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;

/// <summary>
/// Draws the series of a polar group: X is the angle (degrees or radians, from the X axis' start
/// angle) and Y the distance from the centre, on the circle the chart area lays out. Each series
/// is a line through its points with its symbols.
/// </summary>
internal class PolarRenderer : ChartRendererBase
{
	public PolarRenderer(ChartPanel panel, ChartGroup group) : base(panel, group)
	{
	}

	public override void DrawSeries(Graphics g, Rectangle r)
	{
		ChartGroup group = ChartCore;
		group.Mapper = null;
		if (!ChartPlotArea.Visible)
			return;
		CircularSeries mapper = new CircularSeries(ChartPlotArea, group);
		group.Mapper = mapper;
		GraphicsState state = g.Save();
		if (ChartLayout.Chart.UseAntiAliasedGraphics)
			g.SmoothingMode = SmoothingMode.AntiAlias;
		ChartData data = group.ChartData;
		for (int s = 0; s < data.SeriesList.Count; s++)
		{
			ChartDataSeries series = data.SeriesList[s];
			if (series.Display == SeriesDisplayEnum.Exclude || series.Display == SeriesDisplayEnum.Hide)
				continue;
			List<PointF> points = new List<PointF>();
			for (int i = 0; i < series.Length; i++)
			{
				double[] v = series.GetValueArray(i);
				if (series.IsHole(v[0]) || series.IsHole(v[1]))
					continue;
				points.Add(ToScreen(mapper, series, i, v[0], v[1]));
			}
			DrawSeriesShape(g, s, series, points.ToArray(), Closed);
		}
		g.Restore(state);
	}

	/// <summary>Whether the line of a series goes back to its first point.</summary>
	protected virtual bool Closed
	{
		get { return false; }
	}

	/// <summary>The pixel of a point of a series.</summary>
	protected virtual PointF ToScreen(CircularSeries mapper, ChartDataSeries series, int index, double x, double y)
	{
		return mapper.ToScreenPoint(x, y);
	}

	/// <summary>
	/// Draws the line (and, for filled radars, the area) through the points, then the symbols.
	/// </summary>
	protected void DrawSeriesShape(Graphics g, int seriesIndex, ChartDataSeries series, PointF[] points, bool closed)
	{
		if (points.Length == 0)
			return;
		DrawDataSeriesEventArgs e = new DrawDataSeriesEventArgs(ChartSender, seriesIndex, PlotBounds);
		ChartDrawer.OnDrawDataSeries(series, e);
		if (closed && ChartCore.Radar.Filled && points.Length > 2)
		{
			Brush brush = e.Brush != null ? e.Brush : series.FillStyle.GetFillBrush(BoundsOf(points));
			if (brush != null)
				g.FillPolygon(brush, points);
		}
		Pen pen = e.Pen != null ? e.Pen : series.LineStyle.CreatePen();
		if (pen != null && points.Length > 1)
		{
			if (closed && points.Length > 2)
				g.DrawPolygon(pen, points);
			else
				g.DrawLines(pen, points);
		}
		if (pen != null && e.Pen == null)
			pen.Dispose();
		ChartSymbolStyle symbol = series.SymbolStyle;
		if (symbol.Shape != SymbolShapeEnum.None && symbol.Size > 0)
		{
			PointMarker marker = new PointMarker((SymbolShape)symbol.Shape, symbol.Color, symbol.Size, null);
			foreach (PointF p in points)
				marker.DrawMarker(g, p);
		}
		e.DisposeOwnedObjects();
	}

	static RectangleF BoundsOf(PointF[] points)
	{
		float l = float.MaxValue, t = float.MaxValue, r = float.MinValue, b = float.MinValue;
		foreach (PointF p in points)
		{
			l = Math.Min(l, p.X); t = Math.Min(t, p.Y);
			r = Math.Max(r, p.X); b = Math.Max(b, p.Y);
		}
		return RectangleF.FromLTRB(l, t, Math.Max(r, l + 1), Math.Max(b, t + 1));
	}
}

/// <summary>
/// Draws the series of a radar group: the points of a series stand on spokes spread evenly round
/// the circle in the order of their X values, Y is the distance from the centre, and the line
/// closes back to the first point (filled with Radar.Filled).
/// </summary>
internal class RadarRenderer : PolarRenderer
{
	public RadarRenderer(ChartPanel panel, ChartGroup group) : base(panel, group)
	{
	}

	protected override bool Closed
	{
		get { return true; }
	}

	/// <summary>The number of spokes: the most points of a series.</summary>
	internal static int SpokeCount(ChartData data)
	{
		return Math.Max(data.GetMaxPointCount(), 1);
	}

	protected override PointF ToScreen(CircularSeries mapper, ChartDataSeries series, int index, double x, double y)
	{
		// the point on spoke index, as an angle in the units of the circular axis
		ChartAxis axis = ChartLayout.AxisX;
		double angle = axis.CircularSettings.FullCircle * index / SpokeCount(ChartCore.ChartData);
		return mapper.ToScreenPoint(angle, y);
	}
}
