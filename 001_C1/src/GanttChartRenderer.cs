/*
 * Draws every data series of a Gantt group as floating bars. Each stored point's values at indices
 * 1 and 2 give the two ends of a bar on the value axis. The bar's position on the X axis is either
 * a running series slot or the point's own X value. Points with holes are dropped and the rest are
 * sorted by RangeComparer. Each bar is then clamped to the axis ranges, optionally log-scaled,
 * mapped to screen, filled from a point style or the series fill, and registered for hit testing
 * in the ShapeBarGroup installed as ChartCore.Mapper. When clip batching is on, shapes are
 * gathered in a ClipBatch and painted once at the end through ChartOverlay.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;

/// <summary>
/// Plots Gantt chart.
/// </summary>
[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
internal class GanttChartRenderer : ChartRendererBase
{
	public GanttChartRenderer(ChartPanel parent, ChartGroup g)
		: base(parent, g)
	{
	}

	/// <summary>
	/// Gantt.Width is a percentage of one axis unit: a width of 80 gives 0.8, so a bar at slot 2
	/// spans 1.6 to 2.4.
	/// </summary>
	private float BarWidth
	{
		get
		{
			return ChartCore.Gantt.Width / 100f;
		}
	}

	#region ------------------------ drawing

	public override void DrawSeries(Graphics g, Rectangle r)
	{
		// Resetting first means the mapper stays null when the plot area is not visible.
		ChartCore.Mapper = null;
		if (ChartPlotArea.Visible)
		{
			ChartData cd = ChartCore.ChartData;

			ChartAxis xa = ChartLayout.AxisX;
			ChartAxis ya = ValueAxis;
			ShapeBarGroup hi = new ShapeBarGroup(ChartPlotArea, ChartCore);
			hi.ShapeLayout = new HitTestRegistry();
			ChartCore.Mapper = hi;

			int seriesCount = cd.SeriesList.Count;
			double xScale = xa.PixelsPerUnit;
			double yScale = ya.PixelsPerUnit;
			double xOffset = xa.PixelOffset;
			double yOffset = ya.PixelOffset;
			hi.SetScaling(IsInverted, xScale, yScale, xOffset, yOffset);

			// Functions are drawn in two passes around the series, told apart by this flag; the
			// second pass follows the series loop.
			cd.FunctionsList.DrawFiltered(g, false);

			if (seriesCount > 0)
			{
				bool cX = ChartCore.Gantt.AxisLabelsSource == GanttAxisLabelEnum.XValues;

				// Model Cartesian to Screen transformation
				CoordinateMapper2 mdCS = this.CreateCoordinateMapper(xScale, yScale, xOffset, yOffset);

				Pen pn = new Pen(OutlineColor);
				Brush brush = null;
				double BW = this.BarWidth;
				// 3D faces are built only when the plot area has 3D depth and the core uses 3D.
				bool Depth = ChartPlotArea.view3D.Has3DDepth && ChartCore.Use3D;
				bool xLog = xa.LogScale;
				bool yLog = ya.LogScale;

				bool order = false;
				bool reverse = false;
				if (Depth)
				{
					if (hi.pointList == null)
						hi.pointList = new PolygonShapeList();
					else
						hi.pointList.Clear();
					reverse = ChartPlotArea.view3D.ShowsBackFace;
					order = ChartPlotArea.view3D.IsAxisVisible(ya);
				}
				ChartDataSeries cds = null;
				ArrayList us = new ArrayList();
				// With order false, bars sort ascending by their higher end; with order true, they
				// sort descending by their lower end.
				IComparer srt = new RangeComparer(order);
				int maxI = cd.SeriesList.Count;
				int n = 0;
				int np = cd.GetMaxPointCount();
				// A null batch selects direct drawing on g; otherwise paths are collected and
				// drawn after all series.
				ClipBatch gp = UseClipBatch ? new ClipBatch() : null;

				for (int i = 0; i < maxI; i++)
				{
					// When the 3D view shows its back face, both the series order and the category
					// position are mirrored, so the drawing order in 3D stays correct.
					int ii = reverse ? maxI - 1 - i : i;
					// With np = 5 and n = 1, reversed drawing puts this series at slot 3 instead
					// of 1.
					double jj = reverse ? np - 1 - n : n;
					cds = cd.SeriesList[ii];
					// A handler that reports the drawing as done skips the series completely,
					// including its slot counter and post-draw event.
					if (cds.HasDrawHandlers && cds.RaiseDraw(new DrawSeriesEventArgs(cds, g)))
						continue;
					if (cds.Display != SeriesDisplayEnum.Exclude)
					{
						if (cds.Display != SeriesDisplayEnum.Hide)
						{
							PointMarker symbol = null;
							if (cds.SymbolStyle.Shape != SymbolShapeEnum.None)
							{
								symbol = new PointMarker((SymbolShape)cds.SymbolStyle.Shape, cds.SymbolStyle.Color,
									cds.SymbolStyle.Size, null);

								if (!cds.SymbolStyle.OutlineColor.IsEmpty)
								{
									symbol.OutlineColor = cds.SymbolStyle.OutlineColor;
									symbol.OutlineWidth = cds.SymbolStyle.OutlineWidth;
								}
							}

							us.Clear();
							for (int j = 0; j < cds.DataStore.Count; j++)
							{
								double[] xyzw = cds.DataStore[j];
								// Points with a hole at either end are left out, but each kept
								// entry retains its original index j for point-style lookup and
								// hit testing.
								if (!cd.IsHole(xyzw[1]) && !cd.IsHole(xyzw[2]))
									us.Add(new IndexedValues(j, xyzw));
							}
							us.Sort(srt);
							foreach (IndexedValues dd in us)
							{
								int dataIndex = dd.Index;

								// Calculate the bar extent, two points
								if (cX)
									jj = dd.Values[0];
								LayoutRect rect;
								// Either order of ends gives the same rectangle: ends 3 and 7, or
								// 7 and 3, both give top 3 and height 4.
								if (dd.Values[1] < dd.Values[2])
									rect = new LayoutRect(jj - BW / 2d, dd.Values[1], BW, dd.Values[2] - dd.Values[1]);
								else
									rect = new LayoutRect(jj - BW / 2d, dd.Values[2], BW, dd.Values[1] - dd.Values[2]);
								DataPoint[] ss = new DataPoint[]
								{
									new DataPoint(rect.Left, rect.Top),
									new DataPoint(rect.Left + rect.Width, rect.Top + rect.Height)
								};

								// Clamping to the axis ranges trims bars that extend past the
								// visible area; a bar wholly outside collapses to zero size.
								ss[0].X = ChartMath.ClampDouble(ss[0].X, xa.Minimum, xa.Maximum);
								ss[0].Y = ChartMath.ClampDouble(ss[0].Y, ya.Minimum, ya.Maximum);
								ss[1].X = ChartMath.ClampDouble(ss[1].X, xa.Minimum, xa.Maximum);
								ss[1].Y = ChartMath.ClampDouble(ss[1].Y, ya.Minimum, ya.Maximum);
								if (xLog | yLog)
									ss = ApplyLogScale(ss, cd.Hole, xa, ya);
								// Convert points from model to screen coordinates
								ss = mdCS.TransformToDoublePoints(ss);

								// Normalize rectangle
								double tmp = 0;
								// The model-to-screen mapping can reverse an axis direction, so
								// corners are swapped to keep width and height non-negative.
								if (ss[0].X > ss[1].X)
								{
									tmp = ss[0].X;
									ss[0].X = ss[1].X;
									ss[1].X = tmp;
								}
								if (ss[0].Y > ss[1].Y)
								{
									tmp = ss[0].Y;
									ss[0].Y = ss[1].Y;
									ss[1].Y = tmp;
								}
								// Create Rectangle
								LayoutRect rd = new LayoutRect(
									ss[0].X,
									ss[0].Y,
									ss[1].X - ss[0].X,
									ss[1].Y - ss[0].Y
								);

								RectangleF a_rectf = rd.ToRectangleF();
								FillStyle fill = null;
								// A highlighted or matching point style wins over the series fill;
								// GetPointStyleAt returns null when neither applies.
								PointStyle ps = cd.PointStylesList.GetPointStyleAt(ii, dataIndex);
								if (ps != null)
									fill = ps.FillStyle;
								else
									fill = cds.FillStyle;

								#region processing events
								DrawDataSeriesEventArgs drawArgs =
									new DrawDataSeriesEventArgs(ChartSender, ii, a_rectf);

								ChartDrawer.OnDrawDataSeries(cds, drawArgs);

								// A brush supplied by the DrawDataSeries handler replaces the
								// fill's brush for this bar.
								if (drawArgs.Brush != null)
								{
									brush = drawArgs.Brush;
								}
								else
								{
									brush = fill.GetFillBrush(a_rectf);
								}

								// Without an outline color, the pen is made from the fill brush,
								// so the outline blends with the bar.
								if (!HasOutlineColor)
								{
									if (pn != null)
										pn.Dispose();

									pn = new Pen(brush);
								}
								else
									CreatePen(ref pn, fill);
								#endregion

								// Zero-size bars get no 3D faces.
								if (Depth && a_rectf.Width > 0 && a_rectf.Height > 0)
								{
									PolygonShape[] ar;
									if (gp != null)
									{
										ar = ChartPlotArea.view3D.BuildFaces(g, null, null, a_rectf, true, 1f);
										for (int ib = 0; ib < ar.Length; ib++)
										{
											GraphicsPath gg = new GraphicsPath();
											gg.AddPolygon(ar[ib].Points);
											gp.Add(new ColoredPath(fill.EffectivePrimaryColor, gg));
										}
									}
									else
									{
										SolidBrush sb = new SolidBrush(fill.EffectivePrimaryColor);
										int m_nIndex = ChartPlotArea.drawnGroupCount;
										// Groups drawn earlier are shifted further back: with
										// GroupCount 3 and no group drawn yet, k = 2, so the bar
										// moves by twice the 3D offset.
										int k = ChartPlotArea.view3D.GroupCount - m_nIndex - 1;
										a_rectf.Offset(k * ChartPlotArea.view3D.OffsetX, k * ChartPlotArea.view3D.OffsetY);
										ar = ChartPlotArea.view3D.BuildFaces(g, pn, sb, a_rectf, true, 1f);
										sb.Dispose();
									}
									// Tagging faces with series and point index lets 3D hit
									// testing report which bar was hit.
									ar[0].AnchorX = ii;
									ar[0].AnchorY = dataIndex;
									if (ar.Length == 2)
									{
										ar[1].AnchorX = ii;
										ar[1].AnchorY = dataIndex;
									}
									hi.pointList.AddRange(ar);
								}

								if (gp != null)
								{
									if (a_rectf.Width > 0 && a_rectf.Height > 0)
									{
										GraphicsPath gg = new GraphicsPath();
										gg.AddRectangle(a_rectf);
										gp.Add(new ColoredPath(fill.EffectivePrimaryColor, gg));
									}
								}
								else
								{
									if (brush != null)
										g.FillRectangle(brush, a_rectf);
									g.DrawRectangle(pn, a_rectf.X, a_rectf.Y, a_rectf.Width, a_rectf.Height);
								}

								// Every drawn bar is registered for hit testing with its rounded
								// screen rectangle, whichever drawing path was used.
								hi.ShapeLayout.Add(new HitTestEntry(ii, dataIndex, Rectangle.Round(a_rectf)));

								#region processing events DrawDataSeriesEventArgs
								drawArgs.DisposeOwnedObjects();
								#endregion

								// Draw symbols
								if (ChartCore.Gantt.ShowSymbols)
								{
									// Symbols mark both ends of a bar, but only when the bar's X
									// position is inside the axis and that end lies within the
									// value axis range.
									if ((symbol != null || ps != null) &&
										(jj >= xa.Minimum && jj <= xa.Maximum))
									{
										if (dd.Values[1] >= ya.Minimum && dd.Values[1] <= ya.Maximum)
										{
											DataPoint pt = new DataPoint(jj, dd.Values[1]);
											if (xLog | yLog)
												pt = ApplyLogScale(pt, cd.Hole, xa, ya);
											PointF pts = mdCS.TransformToPointF(pt);
											if (gp != null)
											{
												_prepareSymbol(gp, symbol, ps, pts);
											}
											else
											{
												// A point style's own symbol takes precedence over
												// the series symbol.
												if (ps != null)
													ps.DrawSymbol(g, pts);
												else
													symbol.DrawMarker(g, pts);
											}
										}

										if (dd.Values[2] >= ya.Minimum && dd.Values[2] <= ya.Maximum)
										{
											DataPoint pt = new DataPoint(jj, dd.Values[2]);
											if (xLog | yLog)
												pt = ApplyLogScale(pt, cd.Hole, xa, ya);
											PointF pts = mdCS.TransformToPointF(pt);
											if (gp != null)
											{
												_prepareSymbol(gp, symbol, ps, pts);
											}
											else
											{
												if (ps != null)
													ps.DrawSymbol(g, pts);
												else
													symbol.DrawMarker(g, pts);
											}
										}
									}
								}
							}
							if (symbol != null)
								symbol.ReleaseResources();
						}

						// The slot counter advances for hidden series too, so hiding a series
						// leaves its slot empty rather than shifting later series.
						n++;
						if (cds.HasPostDrawHandlers)
							cds.RaisePostDraw(new DrawSeriesEventArgs(cds, g));
					}
				}

				// Reversing the collected faces after all series sets the order in which 3D hit
				// testing sees them.
				if (Depth)
					hi.pointList.Reverse();

				pn.Dispose();
				mdCS.Reset();

				if (gp != null)
				{
					if (Depth)
						ChartOverlay.DrawItems(g, gp, ChartOverlay.Bounds, PaintOptions.Grouped);
					else
						ChartOverlay.Draw(g, gp);
					gp.Dispose();
				}
			}
			else
			{
				hi.SetScaling(IsInverted, xa.PixelsPerUnit, ya.PixelsPerUnit, xa.PixelOffset, ya.PixelOffset);
			}

			cd.FunctionsList.DrawFiltered(g, true);
		}
	}

	#endregion

	/// <summary>
	/// Pairs a point's stored values with its original index, so sorting does not lose the index.
	/// </summary>
	private class IndexedValues
	{
		public double[] Values;
		public int Index = -1;

		public IndexedValues(int index, double[] values)
		{
			this.Index = index;
			this.Values = values;
		}
	}

	private class RangeComparer : IComparer
	{
		private int _direction = 1;

		public RangeComparer(bool reverse)
		{
			_direction = reverse ? -1 : 1;
		}

		/// <summary>
		/// Entries that are not IndexedValues, or have fewer than three values, compare as equal.
		/// For bars [2,5] and [3,4], direction 1 compares 5 with 4 and puts [3,4] first. Direction
		/// -1 compares 2 with 3 and returns 1, so [3,4] again comes first.
		/// </summary>
		int IComparer.Compare(object x, object y)
		{
			if (!(x is IndexedValues) || !(y is IndexedValues))
				return 0;

			double[] vx = ((IndexedValues)x).Values;
			double[] vy = ((IndexedValues)y).Values;
			if (vx.Length < 3 || vy.Length < 3)
				return 0;

			double a, b;
			if (_direction == 1)
			{
				a = Math.Max(vx[1], vx[2]);
				b = Math.Max(vy[1], vy[2]);
			}
			else
			{
				a = Math.Min(vx[1], vx[2]);
				b = Math.Min(vy[1], vy[2]);
			}
			if (a < b)
				return -_direction;
			if (a > b)
				return _direction;
			return 0;
		}
	}
}
