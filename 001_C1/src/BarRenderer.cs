using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;

/// <summary>
/// Draws the series of a bar group: for each X value a cluster of bars side by side, or one
/// stacked bar (in percent of the total with Is100Percent). The bars start at zero (at the low end
/// of a log axis) and their boxes are kept for hit testing.
/// </summary>
internal class BarRenderer : ChartRendererBase
{
	public BarRenderer(ChartPanel panel, ChartGroup group) : base(panel, group)
	{
	}

	public override void DrawSeries(Graphics g, Rectangle r)
	{
		ChartGroup group = ChartCore;
		ChartData data = group.ChartData;
		group.Mapper = null;
		if (!ChartPlotArea.Visible)
			return;

		XValueIndex layout = new XValueIndex(data);
		BarGroup mapper = new BarGroup(ChartPlotArea, group);
		mapper.BarLayout = layout;
		group.Mapper = mapper;

		bool stacked = group.Stacked;
		if (stacked && group.Is100Percent)
			ToPercent(layout);
		if (stacked)
			layout.AccumulateMode(true);

		// the visible place of each series in a cluster
		int[] place = new int[data.SeriesList.Count];
		int visible = 0;
		for (int i = 0; i < place.Length; i++)
			place[i] = data.SeriesList[i].Display != SeriesDisplayEnum.Exclude ? visible++ : -1;
		if (visible == 0)
			return;

		double cluster = layout.GetMinimumGap() * group.Bar.ClusterWidth / 100.0;
		double barWidth = stacked ? cluster : cluster / (visible - (visible - 1) * group.Bar.ClusterOverlap / 100.0);
		double step = barWidth * (1 - group.Bar.ClusterOverlap / 100.0);

		ChartAxis yAxis = ValueAxis;
		double origin = yAxis.LogScale ? yAxis.Minimum : Math.Max(yAxis.Minimum, Math.Min(0, yAxis.Maximum));

		// In the 3D view the group lies at its depth, and the bars further back are drawn first:
		// from the last X value on when the view shows the back face.
		PointF shift = DepthShift;
		bool backwards = group.Is3DView && ChartPlotArea.view3D.ShowsBackFace;
		ClipBatch batch = UseClipBatch ? new ClipBatch() : null;

		GraphicsState state = g.Save();
		g.SetClip(PlotBounds);
		if (ChartLayout.Chart.UseAntiAliasedGraphics)
			g.SmoothingMode = SmoothingMode.AntiAlias;
		Pen pen = null;
		for (int n = 0; n < layout.Count; n++)
		{
			XValueIndex.XValueGroup xGroup = layout.GetGroup(backwards ? layout.Count - 1 - n : n);
			double below = 0, above = 0;
			XValueIndex.GroupPoint[] points = xGroup.ToArray();
			if (backwards && !stacked)
				Array.Reverse(points);
			foreach (XValueIndex.GroupPoint point in points)
			{
				ChartDataSeries series = data.SeriesList[point.SeriesIndex];
				double low, high;
				if (stacked)
				{
					// the running totals of the values below and above zero
					if (point.Value < 0 || (point.Value == 0 && below < 0))
					{
						low = below;
						below = point.Value;
					}
					else
					{
						low = above;
						above = point.Value;
					}
					high = stacked && point.Value < 0 ? below : above;
				}
				else
				{
					low = origin;
					high = point.Value;
				}
				double left = xGroup.XValue - cluster / 2 + (stacked ? 0 : place[point.SeriesIndex] * step);
				RectangleF box = ChartLayout.ValueToPixel(yAxis, left, low, left + barWidth, high);
				box.Offset(shift);
				point.Bounds = box;
				if (series.Display == SeriesDisplayEnum.Hide || box.Width <= 0 || box.Height < 0)
					continue;

				PointStyle style = data.PointStylesList.GetPointStyleAt(point.SeriesIndex, point.PointIndex);
				FillStyle fill = style != null ? style.FillStyle : series.FillStyle;
				DrawDataSeriesEventArgs e = new DrawDataSeriesEventArgs(ChartSender, point.SeriesIndex, box);
				ChartDrawer.OnDrawDataSeries(series, e);
				Brush brush = e.Brush != null ? e.Brush : fill.GetFillBrush(box);
				if (HasOutlineColor)
					CreatePen(ref pen, fill);
				bool bar = group.Bar.Appearance == BarAppearanceEnum.Bar;
				// in depth the 3D view draws the top and side of a box, or a cone or pyramid whole
				bool whole = group.Is3DView && DrawDepth(g, batch, HasOutlineColor ? pen : null, fill.EffectivePrimaryColor, box, group.Bar.Appearance, (high < low) != IsYReversed) && !bar;
				if (!whole && batch != null)
				{
					PaintItem item;
					if (bar)
						item = new RectItem(fill.EffectivePrimaryColor, box);
					else
					{
						GraphicsPath path = new GraphicsPath();
						path.AddPolygon(Triangle(box, high < low));
						item = new ColoredPath(fill.EffectivePrimaryColor, path);
					}
					AddToBatch(batch, item);
				}
				else if (!whole)
				{
					if (brush != null)
					{
						if (bar)
							g.FillRectangle(brush, box);
						else
							g.FillPolygon(brush, Triangle(box, high < low));
					}
					if (HasOutlineColor)
					{
						if (bar)
							g.DrawRectangle(pen, box.X, box.Y, box.Width, box.Height);
						else
							g.DrawPolygon(pen, Triangle(box, high < low));
					}
				}
				e.DisposeOwnedObjects();
			}
		}
		if (pen != null)
			pen.Dispose();
		if (batch != null)
		{
			ChartOverlay.Draw(g, batch);
			batch.Dispose();
		}
		g.Restore(state);
	}

	/// <summary>The values of each X value in percent of their total (of absolute values).</summary>
	static void ToPercent(XValueIndex layout)
	{
		for (int k = 0; k < layout.Count; k++)
		{
			XValueIndex.XValueGroup xGroup = layout.GetGroup(k);
			double total = 0;
			foreach (XValueIndex.GroupPoint point in xGroup.ToArray())
				total += Math.Abs(point.Value);
			if (total > 0)
				foreach (XValueIndex.GroupPoint point in xGroup.ToArray())
					point.Value = point.Value * 100 / total;
		}
	}

	/// <summary>The outline of a cone or pyramid bar: its tip at the value end of the box.</summary>
	PointF[] Triangle(RectangleF box, bool negative)
	{
		bool tipAtStart = negative != (IsInverted ? IsYReversed : !IsYReversed);
		if (IsInverted)
		{
			float tipX = tipAtStart ? box.Left : box.Right;
			float baseX = tipAtStart ? box.Right : box.Left;
			return new PointF[] { new PointF(tipX, box.Top + box.Height / 2), new PointF(baseX, box.Top), new PointF(baseX, box.Bottom) };
		}
		float tipY = tipAtStart ? box.Top : box.Bottom;
		float baseY = tipAtStart ? box.Bottom : box.Top;
		return new PointF[] { new PointF(box.Left + box.Width / 2, tipY), new PointF(box.Left, baseY), new PointF(box.Right, baseY) };
	}
}
