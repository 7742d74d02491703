/*
 * Draws every data series of a two-dimensional chart group onto a Graphics, clipped to the plot
 * area. Render turns each visible series into a point list. Depending on the settings it filters,
 * step-expands, log-scales and stack-merges that list, then splits it into segments and draws
 * lines, curves and markers. They are drawn directly or collected in a ClipBatch that ChartOverlay
 * paints at the end. In 3D the segments are only gathered in the first pass, and a second pass
 * draws them as depth ribbons. Bubble sizes rely on the range that ComputeBubbleRange stores
 * before GetBubbleSize reads it. Point-style lookups go through FindLineStyleIndex and
 * MapFilteredIndex, which share sortedX and filterIndex state across one segment.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

/// <summary>
/// Renders the data series of a two-dimensional chart group.
/// </summary>
[TypeConverter(typeof(c1ChartTypeConverter))]
internal class SeriesRenderer2D : ChartRendererBase
{
	/// <summary>
	/// Smallest and largest bubble size values over all series, and their difference.
	/// ComputeBubbleRange writes them for each render and GetBubbleSize reads them.
	/// </summary>
	double bubbleMax;
	double bubbleMin;
	double bubbleRange;

	/// <summary>
	/// Constructor.
	/// </summary>
	public SeriesRenderer2D(ChartPanel owner, ChartGroup group) : base(owner, group) { }

	internal global::C1.Win.C1Chart.Chart2DTypeEnum GroupChartType => ChartCore.ChartType;
	internal bool IsXYPlot => GroupChartType == Chart2DTypeEnum.XYPlot;
	internal bool IsBubble => GroupChartType == Chart2DTypeEnum.Bubble;
	internal bool IsStep => GroupChartType == Chart2DTypeEnum.Step;
	/// <summary>
	/// The bubble minimum size and the added range are percentages of the plot's shorter side,
	/// because GetBubbleSize multiplies by shortSide / 100.
	/// </summary>
	internal double BubbleMaxSize => ChartCore.Bubble.MaximumSize;
	internal double BubbleMinSize => ChartCore.Bubble.MinimumSize;
	internal double BubbleRange => ChartCore.Bubble.Range;

	/// <summary>
	/// Normalises the value to 0..1 over the data range, maps it onto
	/// MinimumSize..MinimumSize+Range, then scales to pixels. Example: bubbleMin 10, bubbleRange 40
	/// and value 30 give 0.5. With Range 20 and MinimumSize 5 that becomes 15, and on a 400x300
	/// plot it becomes 15 * 3 = 45 px.
	/// </summary>
	private int GetBubbleSize(double value)
	{
		value -= bubbleMin;
		// A zero data range, where all size values are equal, would divide by zero, so every
		// bubble gets the midpoint 0.5 of the size range instead.
		if (bubbleRange < 1e-323)
			value = 0.5;
		else value /= bubbleRange;
		value *= BubbleRange;
		value += BubbleMinSize;
		Size plotSize = ChartPlotArea.Size;
		double shortSide;
		if (plotSize.Width < plotSize.Height)
			shortSide = plotSize.Width;
		else shortSide = plotSize.Height;
		value *= shortSide / 100.0;
		return (int)Math.Round(value);
	}

	internal static DataPoint[] ExpandStepPoints(DataPoint[] points, ChartDataSeries series)
	{
		// Overload for callers that do not need the row mapping; the array it produces is
		// discarded.
		int[] rowIndexes = null;
		return ExpandStepPoints(points, series, ref rowIndexes);
	}

	/// <summary>
	/// Inserts a corner point (next X, current Y) between every consecutive pair, so n points
	/// become 2n - 1. Example: (0,1),(2,3),(5,4) becomes (0,1),(2,1),(2,3),(5,3),(5,4). rowIndexes
	/// receives the source row for each original point and -1 for each inserted corner.
	/// </summary>
	internal static DataPoint[] ExpandStepPoints(DataPoint[] points, ChartDataSeries series, ref int[] rowIndexes)
	{
		// Null or single-point input has no steps to insert and comes back as is; rowIndexes is then
		// left unchanged.
		if (points == null || points.Length < 2)
			return points;
		int i = 0;
		int j = 0;
		int[] sourceRows = null;
		// With ExcludeHoles, a first pass counts the points whose X or Y is a hole, and a second
		// pass copies the rest. The second pass also records each kept point's original row in
		// sourceRows.
		if (series.Display.Equals(SeriesDisplayEnum.ExcludeHoles))
		{
			for (i = 0; i < points.Length; i++)
			{
				if (series.IsHole(points[i].X) || series.IsHole(points[i].Y))
					j++;
			}
			if (j > 0)
			{
				// If fewer than two points would remain, the uncompacted input is returned and
				// rowIndexes is left unchanged.
				if (points.Length - j < 2) return points;
				DataPoint[] kept = new DataPoint[points.Length - j];
				sourceRows = new int[points.Length - j];
				i = 0;
				j = 0;
				for (; i < points.Length; i++)
				{
					if (!series.IsHole(points[i].X) && !series.IsHole(points[i].Y))
					{
						sourceRows[j] = i;
						kept[j++] = points[i];
					}
				}
				points = kept;
			}
		}
		DataPoint[] expanded = new DataPoint[points.Length * 2 - 1];
		rowIndexes = new int[expanded.Length];
		i = 0;
		j = 0;
		for (; i < points.Length - 1; i++)
		{
			// When holes were dropped, sourceRows maps each compacted index back to its original
			// row, so styles still refer to source rows.
			rowIndexes[j] = (sourceRows == null) ? i : sourceRows[i];
			expanded[j++] = points[i];
			rowIndexes[j] = -1;
			// A corner after a point with a hole X gets a hole Y, so the gap carries over into the
			// corner instead of producing a drawable horizontal step.
			if (series.IsHole(points[i].X))
				expanded[j++] = new DataPoint(points[i + 1].X, series.DataHole);
			else expanded[j++] = new DataPoint(points[i + 1].X, points[i].Y);
		}
		// The last point has no following corner, which fills the final slot of the 2n - 1 array.
		rowIndexes[j] = (sourceRows == null) ? (points.Length - 1) : sourceRows[points.Length - 1];
		expanded[j] = points[points.Length - 1];
		return expanded;
	}

	/// <summary>
	/// Returns false, with min and max reset to 0, for non-bubble charts or when no point
	/// qualifies. A point is skipped if any row of its column in the raw matrix is a hole. The size
	/// value is read from row 2 of each column, and the extremes are taken across all series
	/// together.
	/// </summary>
	bool ComputeBubbleRange(ChartData data)
	{
		bool found = false;
		bubbleMax = 0;
		bubbleMin = 0;
		if (!IsBubble)
			return found;
		double min = double.MaxValue;
		double max = double.MinValue;
		foreach (ChartDataSeries series in data.SeriesList)
		{
			double[,] matrix = series.GetRawMatrix();
			int rowCount = matrix.GetLength(0);
			int pointCount = matrix.GetLength(1);
			for (int point = 0; point < pointCount; point++)
			{
				bool hasHole = false;
				for (int row = 0; row < rowCount; row++)
				{
					if (data.IsHole(matrix[row, point]))
					{
						hasHole = true;
						break;
					}
				}
				if (!hasHole)
				{
					if (matrix[2, point] > max)
						max = matrix[2, point];
					if (matrix[2, point] < min)
						min = matrix[2, point];
				}
			}
		}
		// The sentinels still being in place means no point passed the hole check, so the range
		// stays unset.
		if (min < double.MaxValue && max > double.MinValue)
		{
			bubbleMax = max;
			bubbleMin = min;
			bubbleRange = bubbleMax - bubbleMin;
			found = true;
		}
		return found;
	}

	/// <summary>
	/// Bounding-box overlap test between the series' cached X/Y extents and the axis ranges. A
	/// series that only touches an axis limit still counts as in range.
	/// </summary>
	bool IsSeriesInRange(ChartDataSeries series, ChartAxis axisX, ChartAxis axisY)
	{
		return !(series.CachedMinX > axisX.Maximum || series.CachedMaxX < axisX.Minimum || series.CachedMinY > axisY.Maximum || series.CachedMaxY < axisY.Minimum);
	}

	/// <summary>
	/// Draws functions and trends before and after the series, and the series themselves in
	/// between. Clip and graphics state are restored at the end.
	/// </summary>
	public override void Render(System.Drawing.Graphics gr, System.Drawing.Rectangle r)
	{
		// The mapper is cleared first, so a hidden plot area leaves no mapper from an earlier
		// render on ChartCore.
		ChartCore.Mapper = null;
		if (ChartPlotArea.Visible)
		{

			// Depth rendering needs a 3D view with depth, a non-bubble chart and Use3D together;
			// otherwise everything goes through the 2D path.
			bool is3D = ChartPlotArea.view3D.Has3DDepth && !IsBubble && ChartCore.Use3D;
			GraphicsState savedState = gr.Save();
			RectangleF plotRect = (RectangleF)ChartLayout.ToPixelRectangle(ChartPlotArea.Bounds);

			// The clip is widened by 1.1 px, horizontally when inverted and vertically otherwise,
			// so strokes lying exactly on that plot edge are not cut.
			if (IsInverted)
				plotRect.Inflate(1.1f, 0f);
			else plotRect.Inflate(0f, 1.1f);

			gr.SetClip(plotRect);
			ChartData data = ChartCore.ChartData;
			ChartAxis axisX = ChartLayout.AxisX;
			ChartAxis axisY = ValueAxis;
			bool logX = axisX.LogScale;
			bool logY = axisY.LogScale;
			// The axis limits are converted into the same log space the points are moved into
			// below. The marker pass compares points against these limits.
			double minX, maxX;
			if (logX)
			{
				minX = axisX.ToLogScale(axisX.Minimum);
				maxX = axisX.ToLogScale(axisX.Maximum);
			}
			else
			{
				minX = axisX.Minimum;
				maxX = axisX.Maximum;
			}
			double minY, maxY;
			if (logY)
			{
				minY = axisY.ToLogScale(axisY.Minimum);
				maxY = axisY.ToLogScale(axisY.Maximum);
			}
			else
			{
				minY = axisY.Minimum;
				maxY = axisY.Maximum;
			}
			// The mapper is published on ChartCore and later receives bubble bounding sizes,
			// stacked points and the 3D polygon list.
			CoordinateMapper mapper = new CoordinateMapper(ChartPlotArea, ChartCore);
			ChartCore.Mapper = mapper;
			double scaleX = axisX.PixelsPerUnit;
			double scaleY = axisY.PixelsPerUnit;
			double offsetX = axisX.PixelOffset;
			double offsetY = axisY.PixelOffset;
			mapper.SetScaling(IsInverted, scaleX, scaleY, offsetX, offsetY);
			// Functions and trends are drawn here with false and again after the series with true,
			// giving one pass on each side of the series.
			data.FunctionsList.DrawFiltered(gr, false);
			data.TrendsList.DrawFiltered(gr, ChartCore, false);

			// Point styles matter when any exist or highlighting is active. This also makes
			// segments track row indexes.
			bool usePointStyles = data.PointStylesList.Count > 0 || data.HighLight.IsActive;
			// With a ClipBatch, lines, symbols and 3D paths become painter objects that
			// ChartOverlay draws together at the end instead of being drawn immediately.
			ClipBatch clipBatch = (UseClipBatch) ? new ClipBatch() : null;
			int seriesCount = data.SeriesList.Count;
			if (seriesCount > 0)
			{
				CoordinateMapper2 pixelMapper = CreateCoordinateMapper(scaleX, scaleY, offsetX, offsetY);
				int[][] pointSizes = null;
				// pointSizes holds one array of bubble bounding sizes per series, shared with the
				// mapper and filled in during the marker pass.
				if (ComputeBubbleRange(data))
				{
					pointSizes = (int[][])Array.CreateInstance(typeof(int[]), seriesCount);
					pointSizes.Initialize();
					mapper.SetPointSizes(pointSizes);
				}

				// The merger accumulates stacked series onto a running total, so each stacked
				// series is drawn on top of the ones before it.
				SeriesMerger merger = null;
				if (ChartCore.Stacked && !IsBubble)
					merger = new SeriesMerger();


				int seriesTotal = data.SeriesList.Count;
				PointSegments[] segments3D = null;
				// In 3D the first pass only stores each series' segments here, indexed by series;
				// drawing happens in the second pass.
				if (is3D)
					segments3D = (PointSegments[])Array.CreateInstance(typeof(PointSegments), seriesTotal);
				int seriesIndex = -1;
				int i = 0;
				int j = 0;
				// True when the layout changed or the layout cache was refreshed; the cache update
				// is skipped when the layout already changed. It is reassigned per series below,
				// so its value can change for later series.
				bool pointsRebuilt = ChartDrawer.IsLayoutChanged || data.UpdateLayoutCache(mapper);
				foreach (ChartDataSeries series in data.SeriesList)
				{
					bool handled = false;
					// A Draw handler returning true marks the series as handled: its lines and
					// markers are skipped, but stacked points are still added to the mapper. In 3D
					// the handlers are raised in the second pass instead.
					if (!is3D && series.HasDrawHandlers)
						handled = series.RaiseDraw(new DrawSeriesEventArgs(series, gr));
					seriesIndex++;
					if (series.PointData.Length > 0)
					{
						if ((series.Display == SeriesDisplayEnum.Show) || (series.Display == SeriesDisplayEnum.ExcludeHoles))
						{
							FitTypeEnum fitType = series.FitType;
							// Stacked series with Bezier fitting are not drawn at all.
							if (!(merger != null && fitType == FitTypeEnum.Beziers))
							{
								// Stacked series are processed even when out of range, because
								// each one adds onto the running total used by the next.
								if (merger != null || IsSeriesInRange(series, axisX, axisY))
								{
									Pen pen = null;
									bool ownsPen = true;
									// When clipping is needed, lines go through DrawClippedLines
									// or DrawStyledClippedLines, which clip each stretch against
									// the plot bounds themselves.
									bool needsClipping = NeedsClipping(axisX, axisY, series);

									DrawDataSeriesEventArgs drawArgs = null;

									PointMarker marker;
									DataPoint[] points;
									int[] stepRows;
									PointSegments segments;

									if (!is3D)
									{
										// The event bounds fall back to the whole plot when the
										// series has no bounds; otherwise they are widened by the
										// line thickness.
										RectangleF seriesBounds = GetSeriesBounds(series);
										if (seriesBounds.IsEmpty)
											seriesBounds = PlotBounds;
										else seriesBounds.Inflate(series.LineStyle.Thickness, series.LineStyle.Thickness);
										drawArgs = new DrawDataSeriesEventArgs(ChartSender, seriesIndex, seriesBounds);
										ChartDrawer.OnDrawDataSeries(series, drawArgs);
										// Pen precedence is: a brush from the event gives a new
										// owned pen; a pen from the event is borrowed and not
										// disposed; otherwise the selected point style's line,
										// else the series line.
										if (drawArgs.Brush != null)
											pen = new Pen(drawArgs.Brush, series.LineStyle.Thickness);
										else if (drawArgs.Pen != null)
										{
											pen = drawArgs.Pen;
											ownsPen = false;
										}
										else
										{
											PointStyle pointStyle = data.PointStylesList.FindSelectedPointStyle(seriesIndex);
											if (pointStyle != null)
												pen = pointStyle.LineStyle.CreatePen();
											else pen = series.LineStyle.CreatePen();
										}
									}

									marker = null;
									// Series-level symbols are only prepared in 2D; 3D ribbons
									// draw no markers.
									if ((series.SymbolStyle.Shape != global::C1.Win.C1Chart.SymbolShapeEnum.None) && !is3D)
									{
										marker = new PointMarker((SymbolShape)series.SymbolStyle.Shape, series.SymbolStyle.Color, series.SymbolStyle.Size, null);
										Color outlineColor = series.SymbolStyle.OutlineColor;
										if (!outlineColor.IsEmpty)
										{
											marker.OutlineColor = series.SymbolStyle.OutlineColor;
											marker.OutlineWidth = series.SymbolStyle.OutlineWidth;
										}
									}

									points = null;
									// Plot filtering applies only to 2D XY plots that are not
									// stacked. The cached filtered points are rebuilt after a
									// layout change, and every time with the Alternative method.
									if ((series.PlotFilterMethod != PlotFilterMethodEnum.None) && IsXYPlot && !is3D && !ChartCore.Stacked)
									{
										if (pointsRebuilt || series.PlotFilterMethod == PlotFilterMethodEnum.Alternative)
											series.ResetPointCache();
										points = series.RenderSeries(gr, pen, mapper);
									}
									else
									{
										points = series.PointData.GetPoints();
										// Once a series takes this path, pointsRebuilt becomes
										// logX | logY, so log scaling is applied whenever either
										// axis is logarithmic.
										pointsRebuilt = logX | logY;
									}

									stepRows = null;
									// The step corners now define the shape, so fitting is forced
									// to straight lines.
									if (IsStep)
									{
										points = ExpandStepPoints(points, series, ref stepRows);
										fitType = FitTypeEnum.Line;
									}

									// Stacked points use the stacked log conversion here; the
									// merged totals are converted again further on.
									if ((logX | logY) & pointsRebuilt)
									{
										if (merger == null)
											points = ApplyLogScale(points, data.Hole, axisX, axisY);
										else points = ApplyStackedLogScale(points, data.Hole, logX, logY);
									}

									// Points are split into segments at holes. ExcludeHoles lets
									// hole X values be skipped, and row indexes are kept when
									// bubbles, 3D or point styles need them.
									segments = new PointSegments(data.Hole, points);

									segments.IgnoreXInvalid = series.Display == SeriesDisplayEnum.ExcludeHoles;
									segments.HasRowIndexes = (IsBubble || is3D || usePointStyles);
									// Stacking splits with section flags and merges only the first
									// segment into the running total. If the merge changed the
									// points, fitting falls back to lines. The merged points are
									// then re-segmented with the same settings.
									if (merger != null)
									{
										bool ignoreXInvalid = segments.IgnoreXInvalid;
										segments.IgnoreYInvalid = !ignoreXInvalid;
										segments.HasSectionFlags = true;
										segments.SplitSegments();
										merger.MergeWith(segments[0], fitType == FitTypeEnum.Spline, segments.GetSectionFlags(0));
										if (merger.Modified)
											fitType = FitTypeEnum.Line;
										if ((logX | logY) & pointsRebuilt)
											points = ApplyLogScale(merger.Points, data.Hole, axisX, axisY);
										else points = merger.Points;
										segments = new PointSegments(data.Hole, points);

										segments.IgnoreXInvalid = ignoreXInvalid;
										segments.HasRowIndexes = (IsBubble || is3D || usePointStyles);
									}

									// These segments are drawn now in 2D, or stored for the depth
									// pass in 3D.
									segments.SplitSegments();
									if (is3D)
										segments3D[seriesIndex] = segments;

									foreach (DataPoint[] segment in segments)
									{
										PointF[] pixels = null;
										if (!is3D && !handled)
										{
											pixels = pixelMapper.TransformToPointFArray(segment);
											int pixelCount = pixels.Length;
											if ((pixelCount > 1) && (pen != null))
											{
												// A spline needs at least 3 points and a Bezier
												// chain at least 4; shorter segments fall back to
												// straight lines.
												bool tooFewForCurve = (fitType == FitTypeEnum.Spline && pixelCount < 3) ||
															(fitType == FitTypeEnum.Beziers && pixelCount < 4);
												if ((fitType == FitTypeEnum.Line) || (tooFewForCurve) || needsClipping)
												{
													if (usePointStyles)
													{
														int[] rows = segments.GetRowIndexes(segment);
														PointStyle[] visibleStyles = null;
														// For step charts the rows index the expanded array,
														// so stepRows translates the first and last of them
														// into source rows for the style range lookup.
														if (stepRows != null)
															visibleStyles = data.PointStylesList.GetVisiblePointStyles(seriesIndex, stepRows[rows[0]], stepRows[rows[rows.Length - 1]]);
														else visibleStyles = data.PointStylesList.GetVisiblePointStyles(seriesIndex, rows[0], rows[rows.Length - 1]);
														// -1 turns off the custom-selection search in
														// FindLineStyleIndex when the series has no selected
														// point style.
														int selectedSeries = (data.PointStylesList.FindSelectedPointStyle(seriesIndex) != null) ? seriesIndex : -1;

														if (needsClipping)
															DrawStyledClippedLines(gr, pen, pixelMapper, selectedSeries, segment, rows, visibleStyles, stepRows);
														else if (visibleStyles != null)
															DrawStyledLines(gr, pen, selectedSeries, pixels, rows, visibleStyles, stepRows);
														else if (clipBatch != null)
														{
															CurvePainter curve = new CurvePainter(pen.Color, pixels, ChartOverlay.ScaleIfEnabled(series.LineStyle.Thickness), fitType, plotRect);
															curve.bound = plotRect;
															clipBatch.Add(curve);
														}
														else DrawPolyline(gr, pen, pixels);
													}
													else if (needsClipping)
														this.DrawClippedLines(gr, pen, pixelMapper, segment);
													else if (clipBatch != null)
													{
														CurvePainter curve = new CurvePainter(pen.Color, pixels, ChartOverlay.ScaleIfEnabled(series.LineStyle.Thickness), fitType, plotRect);
														curve.bound = plotRect;
														clipBatch.Add(curve);
													}
													else DrawPolyline(gr, pen, pixels);
												}
												else if (fitType == FitTypeEnum.Spline)
												{
													if (clipBatch != null)
													{
														CurvePainter curve = new CurvePainter(pen.Color, pixels, ChartOverlay.ScaleIfEnabled(series.LineStyle.Thickness), fitType, plotRect);
														curve.bound = plotRect;
														clipBatch.Add(curve);
													}
													else DrawSpline(gr, pen, pixels);
												}
												else if (fitType == FitTypeEnum.Beziers)
												{
													int total = pixels.Length;
													// DrawBeziers takes 4 points, plus 3 per further
													// curve. Example: with total = 9 and
													// IntegerDivide(5, 3) giving 1, curvePoints is 7 and
													// linePoints is 2.
													int curvePoints = IntegerDivide(total - 4, 3) * 3 + 4;
													int linePoints = total - curvePoints;

													if (curvePoints > 0)
													{
														PointF[] part = (PointF[])Array.CreateInstance(typeof(PointF), curvePoints);
														i = 0;
														for (; i < curvePoints; i++)
															part[i] = pixels[i];

														if (clipBatch != null)
														{
															CurvePainter curve = new CurvePainter(pen.Color, part, ChartOverlay.ScaleIfEnabled(series.LineStyle.Thickness), fitType, plotRect);
															curve.bound = plotRect;
															clipBatch.Add(curve);
														}
														else
														{
															// If DrawBeziers throws, the same points are drawn
															// as straight lines instead.
															try
															{
																gr.DrawBeziers(pen, part);
															}
															catch
															{
																gr.DrawLines(pen, part);
															}
														}

														if (linePoints > 0)
														{
															// The tail starts at the last curve point so it
															// joins the curve. With 9 points that is indexes 6,
															// 7 and 8, which is linePoints + 1 entries.
															part = (PointF[])Array.CreateInstance(typeof(PointF), linePoints + 1);
															j = 0;
															i = curvePoints - 1;
															for (; i < total; i++)
															{
																part[j] = pixels[i];
																j++;
															}

															if (clipBatch != null)
															{
																CurvePainter curve = new CurvePainter(pen.Color, part, ChartOverlay.ScaleIfEnabled(series.LineStyle.Thickness), FitTypeEnum.Line, plotRect);
																curve.bound = plotRect;
																clipBatch.Add(curve);
															}
															else
																gr.DrawLines(pen, part);
														}
													}
												}
											}
											i = 0;
											if (marker != null)
											{
												if (IsBubble)
												{
													int[] bubbleRows = segments.GetRowIndexes(segment);
													double[] sizes = null;
													if (series.Y1.Length > 0)
														sizes = (double[])series.Y1.CopyDataOut(typeof(double));

													if (sizes != null)
													{
														int[] boundingSizes = null;
														// Existing per-series sizes are reused, so several
														// segments of one series fill the same array;
														// otherwise a zeroed array the length of the size
														// data is used.
														if ((pointSizes != null) && (pointSizes[seriesIndex] != null))
															boundingSizes = pointSizes[seriesIndex];
														else
														{
															boundingSizes = (int[])Array.CreateInstance(typeof(int), sizes.Length);
															boundingSizes.Initialize();
														}
														j = 0;
														foreach (PointF pixel in pixels)
														{
															i = bubbleRows[j];
															j++;
															// Rows beyond the size data, or with a hole size,
															// get no bubble.
															if (i < sizes.Length && !series.IsHole(sizes[i]))
															{
																PointStyle style = null;
																if (usePointStyles)
																	style = data.PointStylesList.GetPointStyleAt(seriesIndex, i);
																if ((style != null) && (style.SymbolStyle.Shape != global::C1.Win.C1Chart.SymbolShapeEnum.None))
																{
																	PointMarker styleMarker = new PointMarker((SymbolShape)style.SymbolStyle.Shape, style.SymbolStyle.Color, style.SymbolStyle.Size, null);
																	Color styleOutline = style.SymbolStyle.OutlineColor;
																	if (!styleOutline.IsEmpty)
																	{
																		styleMarker.OutlineColor = style.SymbolStyle.OutlineColor;
																		styleMarker.OutlineWidth = style.SymbolStyle.OutlineWidth;
																	}
																	styleMarker.MarkerSize = this.GetBubbleSize(sizes[i]);

																	if (clipBatch != null)
																	{
																		// In batch mode a bubble is kept only if its centre
																		// lies within the plot inflated by half the bubble
																		// size, so partly visible bubbles still appear.
																		RectangleF markerBounds = RectangleF.Inflate(PlotBounds, styleMarker.MarkerSize / 2, styleMarker.MarkerSize / 2);
																		if (markerBounds.Contains(pixel))
																		{
																			SymbolPainter symbol = new SymbolPainter(styleMarker.MarkerColor, pixel, style.SymbolStyle.Shape, styleMarker.MarkerSize);
																			symbol.bound = PlotBounds;
																			clipBatch.Add(symbol);
																		}
																	}
																	else
																		styleMarker.DrawMarker(gr, pixel);

																	boundingSizes[i] = styleMarker.BoundingSize;
																	styleMarker.ReleaseResources();
																}
																else
																{
																	marker.MarkerSize = this.GetBubbleSize(sizes[i]);
																	if (clipBatch != null)
																	{
																		RectangleF markerBounds = RectangleF.Inflate(PlotBounds, marker.MarkerSize / 2, marker.MarkerSize / 2);
																		if (markerBounds.Contains(pixel))
																		{
																			SymbolPainter symbol = new SymbolPainter(marker.MarkerColor, pixel, series.SymbolStyle.Shape, marker.MarkerSize);
																			symbol.bound = PlotBounds;
																			clipBatch.Add(symbol);
																		}
																	}
																	else
																		marker.DrawMarker(gr, pixel);
																	boundingSizes[i] = marker.BoundingSize;
																}
															}

														}
														if (pointSizes != null)
															pointSizes[seriesIndex] = boundingSizes;
													}
												}
												else
												{
													// On step charts the odd indexes are inserted
													// corners and get no symbol. For stacked series the
													// merger's visibility overrides this rule. The clip
													// is widened to the whole chart layout so edge
													// symbols are not cut, then restored afterwards.
													int symbolCount = pixels.Length;
													bool[] visible = null;
													bool isStep = IsStep;
													double[] sortedX = null;
													int filterIndex = -1;
													if (merger != null)
														visible = merger.GetVisibility();
													int[] symbolRows = (usePointStyles) ? segments.GetRowIndexes(segment) : null;
													gr.SetClip(ChartLayout.Bounds);

													i = 0;
													for (; i < symbolCount; i++)
													{
														bool showSymbol = true;
														if (isStep && (i & 1) != 0)
															showSymbol = false;
														if (visible != null)
															showSymbol = visible[i];
														// The bounds are the log-space axis limits computed
														// above, so points outside the axis range get no
														// symbol.
														if (showSymbol && (segment[i].X >= minX) && (segment[i].X <= maxX) && (segment[i].Y >= minY) && (segment[i].Y <= maxY))
														{
															PointStyle style = null;
															if (usePointStyles)
															{
																if (isStep)
																{
																	// Original points sit at even indexes of the
																	// expanded array, so halving gives the source row
																	// (index 4 gives row 2). stepRows replaces this when
																	// present, and its -1 entries mark corners that have
																	// no style.
																	int row = symbolRows[i] >> 1;
																	if (stepRows != null)
																		row = stepRows[symbolRows[i]];
																	if (row != -1)
																		style = data.PointStylesList.GetPointStyleAt(seriesIndex, row);
																}
																else
																{
																	// sortedX and filterIndex are fresh for each
																	// segment, so the forward-only lookup restarts per
																	// segment.
																	int row = MapFilteredIndex(seriesIndex, symbolRows[i], segment, ref sortedX, ref filterIndex);
																	style = data.PointStylesList.GetPointStyleAt(seriesIndex, row);
																}
															}

															if (style != null)
															{
																if (clipBatch != null)
																{
																	SymbolPainter symbol = new SymbolPainter(style.SymbolStyle.Color, pixels[i], style.SymbolStyle.Shape, ChartOverlay.ScaleIfEnabled(style.SymbolStyle.Size));
																	symbol.bound = PlotBounds;
																	clipBatch.Add(symbol);
																}
																else
																	style.DrawSymbol(gr, pixels[i]);
															}
															else if (clipBatch != null)
															{
																SymbolPainter symbol = new SymbolPainter(marker.MarkerColor, pixels[i], series.SymbolStyle.Shape, ChartOverlay.ScaleIfEnabled(marker.MarkerSize));
																symbol.bound = PlotBounds;
																clipBatch.Add(symbol);
															}
															else
																marker.DrawMarker(gr, pixels[i]);
														}
													}

													gr.SetClip(plotRect);
												}
											}
										}

										// Stacked points that the merger marks visible are added
										// to the mapper per series, even when drawing was handled
										// or deferred to 3D.
										if (merger != null)
										{
											int pointTotal = segment.Length;
											bool[] visibleStacked = merger.GetVisibility();
											i = 0;
											for (; i < pointTotal; i++)
											{
												if (visibleStacked[i])
													mapper.AddPoint(seriesIndex, segment[i]);
											}
										}
									}
									if (marker != null)
									{
										marker.ReleaseResources();
										marker = null;
									}
									// Only a pen created here is disposed; a pen borrowed from the
									// event args is left to its owner.
									if (pen != null & ownsPen)
										pen.Dispose();

									if (drawArgs != null)
										drawArgs.DisposeOwnedObjects();
								}
							}
						}
					}

					// In 3D the post-draw event is raised in the depth pass instead.
					if (!is3D && !handled && series.HasPostDrawHandlers)

						series.RaisePostDraw(new PostDrawSeriesEventArgs(series, gr));
				}

				if (is3D)
				{
					int drawnGroups = ChartPlotArea.drawnGroupCount;
					int groupCount = ChartPlotArea.view3D.GroupCount;

					int includedCount = 0;
					float depthStepX = 0;
					float depthStepY = 0;
					float depthX = 0;
					float depthY = 0;
					Pen outlinePen = null;
					SolidBrush fillBrush = null;
					int totalPoints = 0;
					float widthShare = 1;
					// The series width percentage is clamped to 10%..100% of a depth slot.
					// Example: SeriesWidth 50 gives widthShare 0.5 and offsetShare 0.5.
					if (data.SeriesWidth != 100)
					{
						widthShare = 0.01f * data.SeriesWidth;
						if (widthShare < 0.1f)
							widthShare = 0.1f;
						if (widthShare > 1.0f)
							widthShare = 1.0f;
					}
					// offsetShare is the unused share of each slot, which offsets the ribbon inside
					// its slot.
					float offsetShare = 1.0f - widthShare;

					this.CalcOrdinates(minX, minY, maxX, maxY, pixelMapper);

					// Counts the non-excluded series and their total points, to share out depth
					// and size the polygon list.
					foreach (ChartDataSeries series in data.SeriesList)
					{
						if (series.Display != SeriesDisplayEnum.Exclude)
						{
							includedCount++;
							totalPoints += series.Length;
						}
					}

					if (mapper.pointList == null)
						mapper.pointList = new PolygonShapeList(totalPoints);

					// Depth is shared evenly among the included series; includedCount counts only
					// series that are not excluded.
					depthStepX = ChartPlotArea.view3D.StepX / includedCount;
					depthStepY = ChartPlotArea.view3D.StepY / includedCount;
					// Example: with groupCount 2 and drawnGroups 0, depthX is twice StepX.
					depthX = ChartPlotArea.view3D.StepX * (groupCount - drawnGroups);
					depthY = ChartPlotArea.view3D.StepY * (groupCount - drawnGroups);

					if (HasOutlineColor)
						outlinePen = new Pen(OutlineColor);
					else outlinePen = new Pen(Color.Empty);
					fillBrush = new System.Drawing.SolidBrush(Color.Empty);
					{
						bool depthReversed = this.IsDepthReversed(-depthStepX, -depthStepY);
						int slot = -1;

						// Stacked series are drawn in reverse order. A slot is taken only by a
						// non-excluded series that no Draw handler claimed, because the handler
						// check comes first.
						for (seriesIndex = 0; seriesIndex < seriesTotal; seriesIndex++)
						{
							int index = seriesIndex;
							if (ChartCore.Stacked)
								index = seriesTotal - 1 - seriesIndex;

							ChartDataSeries series = data.SeriesList[index];

							if (series.HasDrawHandlers && series.RaiseDraw(new DrawSeriesEventArgs(series, gr)))
								continue;

							if (series.Display != SeriesDisplayEnum.Exclude)
								slot++;

							if (segments3D[index] != null)
							{

								// Fill precedence is: the event brush, else the series-level point
								// style (looked up at point index -1), else the shared brush in
								// the series line colour.
								Brush fill = null;
								fillBrush.Color = series.LineStyle.Color;

								DrawDataSeriesEventArgs drawArgs = new DrawDataSeriesEventArgs(ChartSender, index, PlotBounds);
								ChartDrawer.OnDrawDataSeries(series, drawArgs);
								if (drawArgs.Brush != null)
									fill = drawArgs.Brush;
								else
								{
									PointStyle pointStyle = data.PointStylesList.GetPointStyleAt(index, -1);
									if (pointStyle != null)
									{
										fillBrush.Color = pointStyle.LineStyle.Color;
										fill = pointStyle.FillStyle.GetFillBrush(PlotBounds);
									}
									else fill = fillBrush;
								}
								// Without a chart outline colour, the outline uses each series'
								// line colour.
								if (!HasOutlineColor)
									outlinePen.Color = series.LineStyle.Color;

								// When depth runs the other way, the segment order is reversed
								// before drawing.
								if (depthReversed)
									segments3D[index].Reverse();

								foreach (DataPoint[] segment in segments3D[index])
								{
									PointF[] pixels = pixelMapper.TransformToPointFArray(segment);
									int[] rows = segments3D[index].GetRowIndexes(segment);
									// Example: StepX 30 over 3 included series gives depthStepX
									// 10. With slot 1 and widthShare 0.5, the ribbon starts at
									// depthX - 10 - 5 and is -5 wide.
									DrawArea3D(gr, fill, outlinePen, pixels, depthX - depthStepX * slot - depthStepX * offsetShare, depthY - depthStepY * slot - depthStepY * offsetShare,
									-depthStepX * widthShare, -depthStepY * widthShare, depthReversed, index, rows, mapper.pointList, false);
								}

								drawArgs.DisposeOwnedObjects();
							}
							if (series.HasPostDrawHandlers)
								series.RaisePostDraw(new PostDrawSeriesEventArgs(series, gr));
						}

						if (clipBatch != null)
						{
							// In batch mode each collected polygon becomes a coloured path, using
							// the fill colour of the series at its AnchorX.
							foreach (PolygonShape shape in mapper.pointList)
							{
								ColoredPath path = new ColoredPath(data.SeriesList[shape.AnchorX].FillStyle.EffectivePrimaryColor, shape.GetPath());
								path.bound = PlotBounds;
								clipBatch.Add(path);
							}
						}

						if (outlinePen != null)
							outlinePen.Dispose();
						if (fillBrush != null)
							fillBrush.Dispose();

						mapper.pointList.Reverse();
					}
				}

				pixelMapper.Reset();
			}
			// 3D batches are drawn over the overlay bounds with depth painting; 2D batches are
			// drawn plainly. Both are disposed afterwards.
			if (clipBatch != null)
			{
				if (is3D)
					ChartOverlay.DrawItems(gr, clipBatch, ChartOverlay.Bounds, PaintOptions.Depth);
				else
					ChartOverlay.Draw(gr, clipBatch);
				clipBatch.Dispose();
			}
			// The clip may still be the widened marker clip, so it is reset to the plot before the
			// after-series trends and functions.
			gr.SetClip(plotRect);
			data.TrendsList.DrawFiltered(gr, ChartCore, true);
			data.FunctionsList.DrawFiltered(gr, true);
			gr.Restore(savedState);
		}
	}


	/// <summary>
	/// Linear search for the first style whose PointIndex equals pointIndex; returns -1 when there
	/// is none.
	/// </summary>
	int FindStyleIndex(int pointIndex, PointStyle[] styles)
	{
		for (int i = 0; i < styles.Length; i++)
		{
			if (styles[i].PointIndex == pointIndex)
				return i;
		}
		return -1;
	}

	/// <summary>
	/// Two passes, so custom selection wins. First, only when seriesIndex &gt;= 0, a Custom style
	/// with a visible line pattern whose select handlers accept the point. Then the first style
	/// whose PointIndex matches. Returns -1 for null, empty or no match.
	/// </summary>
	int FindLineStyleIndex(int seriesIndex, int pointIndex, PointStyle[] styles)
	{
		int i = 0;
		if (styles == null || styles.Length == 0)
			return -1;
		if (seriesIndex >= 0)
		{
			i = 0;
			for (; i < styles.Length; i++)
			{
				if ((styles[i].Selection == PointStyleSelectionEnum.Custom) &&
					(styles[i].LineStyle.Pattern != LinePatternEnum.None) &&
					styles[i].HasSelectHandlers && styles[i].TrySelect(seriesIndex, pointIndex))
					return i;
			}
		}
		i = 0;
		for (; i < styles.Length; i++)
		{
			if (styles[i].PointIndex == pointIndex)
				return i;
		}
		return -1;
	}

	/// <summary>
	/// For a plot-filtered XY series, maps a drawn pixel back to a position in the sorted X values.
	/// The pixel X is converted to data X at the plot's vertical centre, then filterIndex is moved
	/// forward until dataX lies in [xs[k], xs[k+1]]. Example: xs {1,3,5,7} and dataX 4 give 1. A
	/// value below xs[0] gives -1, and one past the end gives the last index.
	/// </summary>
	int MapFilteredIndex(int seriesIndex, int pointIndex, System.Drawing.PointF[] pixels, ref double[] sortedX, ref int filterIndex)
	{
		// int.MinValue in filterIndex marks that no filtering applies; after that the index is
		// passed through unchanged for the rest of the segment.
		if (filterIndex == int.MinValue)
			return pointIndex;
		int result = pointIndex;

		bool filtered = false;
		if (seriesIndex >= 0 && pointIndex >= 0 && IsXYPlot && pixels != null && pixels.Length > pointIndex)
		{
			ChartDataSeriesCollection seriesList = ChartCore.ChartData.SeriesList;
			if (seriesIndex < seriesList.Count)
			{
				ChartDataSeries series = seriesList[seriesIndex];
				if (series.PlotFilterMethod != PlotFilterMethodEnum.None)
				{
					filtered = true;

					float pixelX = pixels[pointIndex].X;
					double dataX = 0.0;
					double dataY = 0.0;
					// If the conversion fails, pointIndex is returned unchanged and filterIndex
					// keeps its position.
					if (ChartCore.CoordToDataCoord((int)Math.Round(pixelX), ChartPlotArea.CenterY, ref dataX, ref dataY))
					{

						if (sortedX == null)
						{
							sortedX = series.X.CopyDataOut(typeof(double)) as double[];
							if (sortedX != null)
								Array.Sort(sortedX);
						}
						double[] xs = sortedX;

						if (xs != null && xs.Length > 0)
						{
							// filterIndex moves forward only, so indexes have to be looked up in rising
							// X order; the sorted X values are cached in sortedX across calls.
							while (filterIndex < xs.Length - 1)
							{
								if (filterIndex < 0)
								{
									if (dataX < xs[0])
										break;
								}
								else if (dataX >= xs[filterIndex] && dataX < xs[filterIndex + 1])
									break;

								filterIndex++;
							}
							result = filterIndex;
						}
					}
				}
			}
		}
		// A series without filtering sets the sentinel, so later calls in the same segment return
		// immediately.
		if (!filtered)
			filterIndex = int.MinValue;
		return result;
	}

	/// <summary>
	/// Same forward walk as the pixel overload, but it reads the data X directly. A hole X returns
	/// pointIndex unchanged without moving filterIndex.
	/// </summary>
	int MapFilteredIndex(int seriesIndex, int pointIndex, DataPoint[] points, ref double[] sortedX, ref int filterIndex)
	{
		if (filterIndex == int.MinValue)
			return pointIndex;
		int result = pointIndex;

		bool filtered = false;
		if (seriesIndex >= 0 && pointIndex >= 0 && IsXYPlot && points != null && points.Length > pointIndex)
		{
			ChartDataSeriesCollection seriesList = ChartCore.ChartData.SeriesList;
			if (seriesIndex < seriesList.Count)
			{
				ChartDataSeries series = seriesList[seriesIndex];
				if (series.PlotFilterMethod != PlotFilterMethodEnum.None)
				{
					filtered = true;

					double x = points[pointIndex].X;
					if (!ChartCore.ChartData.IsHole(x))
					{
						if (sortedX == null)
						{
							sortedX = series.X.CopyDataOut(typeof(double)) as double[];
							if (sortedX != null)
								Array.Sort(sortedX);
						}
						double[] xs = sortedX;

						if (xs != null && xs.Length > 0)
						{
							while (filterIndex < xs.Length - 1)
							{
								if (filterIndex < 0)
								{
									if (x < xs[0])
										break;
								}
								else if (x >= xs[filterIndex] && x < xs[filterIndex + 1])
									break;

								filterIndex++;
							}
							result = filterIndex;
						}
					}
				}
			}
		}
		if (!filtered)
			filterIndex = int.MinValue;
		return result;
	}

	/// <summary>
	/// Collects pixels into a run and flushes it whenever a point's style switches the pen. The
	/// flush draws the run and starts a new one at the switching point. The caller's pen is
	/// modified in place and keeps the last style after return.
	/// </summary>
	void DrawStyledLines(System.Drawing.Graphics gr, System.Drawing.Pen pen, int seriesIndex, PointF[] pixels, int[] rows, PointStyle[] styles, int[] stepRows)
	{
		if (styles != null)
		{
			ArrayList run = new ArrayList();

			double[] sortedX = null;
			int filterIndex = -1;

			for (int i = 0; i < pixels.Length; i++)
			{
				run.Add(pixels[i]);
				int styleIndex = -1;
				if (IsStep)
				{
					// On step charts styles come only through stepRows, so inserted corners (-1)
					// and a null stepRows never change the pen.
					if (stepRows != null)
					{
						int row = stepRows[rows[i]];
						if (row != -1)
							styleIndex = FindLineStyleIndex(seriesIndex, row, styles);
					}
				}
				else
				{
					int row = this.MapFilteredIndex(seriesIndex, rows[i], pixels, ref sortedX, ref filterIndex);
					styleIndex = FindLineStyleIndex(seriesIndex, row, styles);
				}
				if (styleIndex != -1)
				{
					// A Custom style that matches the current pen in every property needs no
					// switch, and the point simply stays in the current run.
					if (styles[styleIndex].Selection == PointStyleSelectionEnum.Custom)
					{
						PointStyle style = styles[styleIndex];
						if (pen.Color == style.LineStyle.Color &&
						   pen.Width == style.LineStyle.Thickness &&
						   (global::C1.Win.C1Chart.LinePatternEnum)pen.DashStyle == (global::C1.Win.C1Chart.LinePatternEnum)style.LineStyle.Pattern &&
						   pen.MiterLimit == style.LineStyle.MiterLimit &&
						   pen.LineJoin == style.LineStyle.LineJoin)
							continue;
					}

					// A run of one point is not drawn; the new pen then applies from that point
					// onwards.
					if (run.Count > 1)
					{
						PointF[] runPoints = (PointF[])run.ToArray(typeof(PointF));
						DrawPolyline(gr, pen, runPoints);
						run.Clear();
						run.Add(pixels[i]);
					}

					pen.Color = styles[styleIndex].LineStyle.Color;
					pen.Width = styles[styleIndex].LineStyle.Thickness;
					pen.DashStyle = (global::System.Drawing.Drawing2D.DashStyle)styles[styleIndex].LineStyle.Pattern;
					pen.MiterLimit = styles[styleIndex].LineStyle.MiterLimit;
					pen.LineJoin = styles[styleIndex].LineStyle.LineJoin;
				}
			}
			if (run.Count > 1)
			{
				PointF[] runPoints = (PointF[])run.ToArray(typeof(PointF));
				DrawPolyline(gr, pen, runPoints);
			}
		}
		else
			DrawPolyline(gr, pen, pixels);
	}

	/// <summary>
	/// Works in double-precision pixel coordinates and lets ClipSegments cut the polyline against
	/// the plot bounds. The result is read as consecutive start/end pairs, and null means nothing
	/// to draw.
	/// </summary>
	void DrawClippedLines(System.Drawing.Graphics gr, System.Drawing.Pen pen, CoordinateMapper2 pixelMapper, DataPoint[] segment)
	{
		DataPoint[] pixels = pixelMapper.TransformToDoublePoints(segment);

		PointF[] ends = ClipSegments(ChartPlotArea.Bounds, pixels);

		if (ends != null)
		{
			for (int i = 0; i < ends.Length; i += 2)
				gr.DrawLine(pen, ends[i], ends[i + 1]);
		}
	}

	/// <summary>
	/// Draws one line per consecutive pair. The style of the pair's first point sets the pen, and
	/// each pair is clipped in place to the plot bounds. Segments of one point draw nothing, and
	/// null styles fall back to plain clipped lines.
	/// </summary>
	void DrawStyledClippedLines(System.Drawing.Graphics gr, System.Drawing.Pen pen, CoordinateMapper2 pixelMapper, int seriesIndex, DataPoint[] segment, int[] rows, PointStyle[] styles, int[] stepRows)
	{
		if (segment.Length <= 1)
			return;
		if (styles == null)
		{
			DrawClippedLines(gr, pen, pixelMapper, segment);
			return;
		}
		DataPoint[] pixels = pixelMapper.TransformToDoublePoints(segment);
		Rectangle bounds = ChartPlotArea.Bounds;

		double[] sortedX = null;
		int filterIndex = -1;

		for (int i = 0; i < pixels.Length - 1; i++)
		{
			int styleIndex = -1;
			if (stepRows != null)
			{
				int row = stepRows[rows[i]];
				if (row != -1)
					styleIndex = FindLineStyleIndex(seriesIndex, row, styles);
			}
			else
			{
				// Uses the data-point overload, since this path has data coordinates rather than
				// pixels.
				int row = MapFilteredIndex(seriesIndex, rows[i], segment, ref sortedX, ref filterIndex);
				styleIndex = FindLineStyleIndex(seriesIndex, row, styles);
			}

			if (styleIndex != -1)
			{
				pen.Color = styles[styleIndex].LineStyle.Color;
				pen.Width = styles[styleIndex].LineStyle.Thickness;
				pen.DashStyle = (global::System.Drawing.Drawing2D.DashStyle)styles[styleIndex].LineStyle.Pattern;
				pen.MiterLimit = styles[styleIndex].LineStyle.MiterLimit;
				pen.LineJoin = styles[styleIndex].LineStyle.LineJoin;
			}

			DataPoint start = pixels[i];
			DataPoint end = pixels[i + 1];
			double x1 = start.X;
			double y1 = start.Y;
			double x2 = end.X;
			double y2 = end.Y;

			// The pair is drawn only if some part of it lies inside the bounds after clipping.
			if (ChartMath.ClipLineSegmentInPlace(bounds, ref x1, ref y1, ref x2, ref y2))
				gr.DrawLine(pen, (float)x1, (float)y1, (float)x2, (float)y2);
		}
	}
}
