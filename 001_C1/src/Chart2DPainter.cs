/*
 * Renders area-style 2D series (plain, stacked, 100% stacked, histogram, and a variant with 3D
 * depth) inside a clipped plot rectangle. PaintChart builds a CoordinateMapper, stores it on
 * ChartCore, and uses a second mapper for pixel transforms. For each series it splits the point
 * data into segments with PointSegments, stacks them through a shared SeriesMerger when the chart
 * is stacked, closes each segment back to the baseline with DrawBorderDelimiter, and fills and
 * outlines the GraphicsPath or hands it to a ClipBatch. In 100% stacked and 3D modes the segments
 * are first collected per series and drawn in later passes. Every drawn piece is also recorded on
 * the mapper's ExtraSeries, ExtraItems and pointList collections.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

#region Chart2DPainter
/// <summary>
/// Paints the default 2D chart types.
/// </summary>
[TypeConverterAttribute(typeof(c1ChartTypeConverter))]
internal class Chart2DPainter : ChartRendererBase
{
	public Chart2DPainter( ChartPanel ctl, ChartGroup g ) : base( ctl, g )
	{
	}

	#region chart type helpers
	/// <summary>
	/// Read from ChartCore on every access, so a chart type change shows up at the next paint.
	/// </summary>
	internal Chart2DTypeEnum Chart2DType
	{
		get
		{
			return ChartCore.ChartType;
		}
	}
	internal bool IsHistogram
	{
		get { return Chart2DType == Chart2DTypeEnum.Histogram; }
	}
	/// <summary>
	/// Expands histogram data into the points that are actually drawn. Null or single-point input
	/// comes back unchanged, and ds is never read in that case. FrequencyGraph yields n-1 points at
	/// the X midpoints of neighbours, each keeping the left Y: (0,5),(2,7),(4,9) gives (1,5),(3,7).
	/// Any other display type yields 2n-1 step points, with a corner at each next X on the current
	/// Y: (0,5),(2,5),(2,7),(4,7),(4,9).
	/// </summary>
	internal static DataPoint[] BuildStepPoints( DataPoint[] pts, ChartDataSeries ds )
	{
		if ( pts == null || pts.Length < 2 )
		{
			return pts;
		}
		DataPoint[] points = null;
		int i;
		int j;
		if ( ds.Histogram.DisplayType.Equals( DisplayTypeEnum.FrequencyGraph ) )
		{
			points = new DataPoint[pts.Length - 1];
			for ( i = 0, j = 0; i < pts.Length - 1; i++, j++ )
			{
				double x = ( pts[i].X + pts[i + 1].X ) * 0.5;
				points[j] = new DataPoint( x, pts[i].Y );
			}
		}
		else
		{
			// Two slots per interval (the point and its corner) plus the final point, hence
			// Length*2-1.
			points = new DataPoint[pts.Length * 2 - 1];
			for ( i = 0, j = 0; i < pts.Length - 1; i++ )
			{
				points[j++] = pts[i];
				points[j++] = new DataPoint( pts[i + 1].X, pts[i].Y );
			}
			// After the loop j has reached the last slot, which takes the unchanged final input
			// point.
			points[j] = pts[pts.Length - 1];
		}
		return points;
	}
	#endregion
	#region border delimiter
	/// <summary>
	/// Adds one separate closed figure per distinct pixel X (per distinct Y when inverted), running
	/// from the point to the baseline. The figures land in the same path that is later filled and
	/// outlined, so they appear as bar dividers. Only consecutive duplicates are skipped, which
	/// collapses the shared-X pairs that BuildStepPoints produces.
	/// </summary>
	void DrawSeparator( GraphicsPath path, 
		CoordinateMapper2 coordSyst, PointF[] p, double fromValue )
	{
		// Both coordinates come from fromValue. Only the one that is not overwritten in the loop
		// matters: the baseline's pixel Y normally, or its pixel X when inverted.
		PointF toPoint = coordSyst.TransformToPointF( new DataPoint( fromValue, fromValue ) );
		// float.MinValue guarantees that the first point always produces a divider.
		float prevValue = float.MinValue;
		foreach ( PointF f in p )
		{
			if ( IsInverted )
			{
				if ( f.Y != prevValue )
				{
					prevValue = f.Y;
					toPoint.Y = f.Y;
					path.AddLine( f, toPoint );
					path.CloseFigure();
				}
			}
			else
			{
				if ( f.X != prevValue )
				{
					prevValue = f.X;
					toPoint.X = f.X;
					path.AddLine( f, toPoint );
					path.CloseFigure();
				}
			}
		}
	}

	/// <summary>
	/// Draws histogram dividers straight onto the Graphics for the 3D mode. For each distinct X it
	/// draws from the plot edge to that edge shifted by (fx, fy), then on to the shifted data
	/// point. The crossed flags choose the starting edge: right instead of left, top instead of
	/// bottom.
	/// </summary>
	void DrawSeparator( Graphics g, Pen p, 
		PointF[] pts, bool xCrossed, bool yCrossed,
		float fx, float fy )
	{
		bool swap = false;
		// When inverted, the Y-crossed flag picks the horizontal edge and IsXReversed picks the
		// vertical one. The xCrossed argument is dropped, and swap switches the loop to compare Y
		// values.
		if ( IsInverted )
		{
			swap = IsXReversed;
			xCrossed = yCrossed; 
			yCrossed = swap;
			swap = true;
		}
		float prevValue = float.MinValue;
		PointF pt = new PointF( 
			xCrossed ? PlotRight : PlotLeft, 
			yCrossed ? PlotTop : PlotBottom );
		PointF ptLast = new PointF( 
			pt.X + fx, 
			pt.Y + fy );
		PointF ptNext = PointF.Empty;
		foreach ( PointF t in pts )
		{
			if ( swap )
			{
				if ( t.Y != prevValue )
				{
					prevValue = t.Y;
					ptNext = new PointF( 
						t.X + fx, 
						t.Y + fy );
					pt.Y = t.Y;
					ptLast.Y = pt.Y + fy;
					g.DrawLine( p, pt, ptLast );
					g.DrawLine( p, ptLast, ptNext );
				}
			}
			else
			{
				if ( t.X != prevValue )
				{
					prevValue = t.X;
					ptNext = new PointF( 
						t.X + fx, 
						t.Y + fy );
					pt.X = t.X;
					ptLast.X = pt.X + fx;
					g.DrawLine( p, pt, ptLast );
					g.DrawLine( p, ptLast, ptNext );
				}
			}
		}
	}

	/// <summary>
	/// Appends three points to close a segment down to the baseline: the last data point, then
	/// (lastX, fromValue), then (firstX, fromValue). CloseFigure then returns to the first point.
	/// For p = (1,4),(3,6) and fromValue 0 it adds (3,6),(3,0),(1,0). It adds nothing for fewer
	/// than two points.
	/// </summary>
	void DrawBorderDelimiter( 
		GraphicsPath path, 
		double fromValue,
		DataPoint[] p, CoordinateMapper2 coordSyst )
	{
		if ( p.Length > 1 )
		{
			DataPoint[] data = new DataPoint[]{
												  new DataPoint( 0f, 0f ), 
												  new DataPoint( 0d, fromValue ),
												  new DataPoint( 0d, fromValue )};
			// The placeholder in data[0] is replaced here. Only the Y values of data[1] and
			// data[2] come from fromValue.
			data[0] = p[p.Length - 1];
			data[1].X = data[0].X;
			data[2].X = p[0].X;
			coordSyst.TransformDoublePoints( data );
			path.AddLines( DataPoint.ToPointFArray( data ) );
		}
	}
	/// <summary>
	/// Closes a stacked segment along the previous series' outline instead of the baseline. The
	/// path runs from the curve's end to annot[0], through the snapshot, and from annot's last
	/// point back to p[0]. Both joins step down to the baseline when the X ranges do not meet.
	/// Without a merger or a snapshot it falls back to the plain baseline closure.
	/// </summary>
	void DrawBorderDelimiter(
		GraphicsPath path, 
		double fromValue,
		DataPoint[] p, 
		SeriesMerger merger, 
		CoordinateMapper2 coordSyst )
	{
		if ( merger == null )
		{
			DrawBorderDelimiter( path, fromValue, p, coordSyst );
			return;
		}
		// The snapshot taken by the previous call on this merger, which becomes the lower edge for
		// this segment.
		DataPoint[] annot = merger.Snapshot;
		if ( annot == null )
		{
			DrawBorderDelimiter( path, fromValue, p, coordSyst );
		}
		else
		{
			int curveLength = p.Length;
			int annotLength = annot.Length;
			// The curve reaches past the snapshot's start, so the path drops to the baseline and
			// moves across before following the snapshot.
			if ( curveLength > 1 && p[curveLength - 1].X > annot[0].X )
			{
				DataPoint[] data = new DataPoint[]{
													  new DataPoint( p[curveLength - 1].X, fromValue ), 
													  new DataPoint( annot[0].X, fromValue ), annot[0]};
				coordSyst.TransformDoublePoints( data );
				path.AddLines( DataPoint.ToPointFArray( data ) );
			}
			// The snapshot is added as a smooth curve only when the merger reports it ordered and
			// unmodified. Otherwise straight lines avoid curving through reordered points.
			if ( merger.SnapshotOrdered && !merger.SnapshotModified )
			{
				path.AddCurve( coordSyst.TransformToPointFArray( annot ) );
			}
			else
			{
				path.AddLines( coordSyst.TransformToPointFArray( annot ) );
			}
			if ( annotLength > 1 && p[0].X < annot[annotLength - 1].X )
			{
				DataPoint[] data = new DataPoint[]{
													  new DataPoint( annot[annotLength - 1].X, fromValue ), 
													  new DataPoint( p[0].X, fromValue ), p[0]};
				coordSyst.TransformDoublePoints( data );
				path.AddLines( DataPoint.ToPointFArray( data ) );
			}
		}
		// Runs whenever a merger exists, including the fallback path with no snapshot, so the
		// first stacked segment still seeds the snapshot that the next call reads.
		merger.Reverse();
		merger.TakeSnapshot();
	}
	#endregion

	#region draw series
	/// <summary>
	/// Called by the framework to do the actual painting of current series data.
	/// </summary>
	/// <param name="g">The Graphics to paint to.</param>
	/// <param name="r">The rectangle in which the data should be rendered.</param>
	public override void PaintChart( Graphics g, Rectangle r )
	{
		// Cleared first so ChartCore.Mapper stays null when the plot area is hidden.
		ChartCore.Mapper = null;

		if ( ChartPlotArea.Visible )
		{
			bool isSpiral3D = ChartPlotArea.view3D.Has3DDepth && ChartCore.Use3D;
			// The graphics state, including the clip, is restored only at the end of the visible
			// branch.
			GraphicsState cliptmp = g.Save();
			Rectangle plotRect = ChartLayout.GetPlotRectangle( ChartPlotArea.Bounds );
			// Widening by one pixel on each side keeps strokes that lie on the plot rectangle's
			// edge inside the clip.
			plotRect.Inflate( 1, 1 );
			g.SetClip( plotRect );
			ChartData data = ChartCore.ChartData;
			ChartAxis xa = ChartLayout.AxisX;
			ChartAxis ya = ValueAxis;
			double ox = 0.0;
			// Baseline for the areas. It is 0 unless both axis ends have the same nonzero sign, in
			// which case it is the axis minimum. With the axis at 10..50, ox is 10. At -5..20 or
			// 0..20 the signs differ and ox stays 0. At -50..-10 ox is -50.
			if ( Math.Sign( ya.Minimum ) == Math.Sign( ya.Maximum ) )
			{
				// zero is not inside axis' range
				ox = ya.Minimum;
			}

			bool xa_inv = xa.LogScale;
			bool ya_inv = ya.LogScale;
			// The baseline moves into log space only when it is positive. A zero baseline is left
			// as is.
			if ( ya_inv && ox > 0 )
			{
				ox = ya.ToLogScale( ox );
			}

			// prepare coordinate transformer:
			CoordinateMapper coordSyst = new CoordinateMapper( ChartPlotArea, ChartCore );
			// Published before any drawing, so the callbacks raised below already see the current
			// mapper.
			ChartCore.Mapper = coordSyst;

			double xScale = xa.PixelsPerUnit;
			double yScale = ya.PixelsPerUnit;
			double xOffset = xa.PixelOffset;
			double yOffset = ya.PixelOffset;
			coordSyst.SetScaling( IsInverted, xScale, yScale, xOffset, yOffset );
			coordSyst.ExtraItems = new ArrayList();

			// The false pass runs before the series and the true pass after them, so the two
			// passes paint beneath and above the filled areas.
			data.FunctionsList.DrawFiltered( g, false );

			#region Draw series
			if ( data.SeriesList.Count > 0 )
			{
				data.TrendsList.DrawFiltered( g, ChartCore, false );

				// Pixel-transform mapper for the series geometry. It is reset after all series are
				// drawn.
				CoordinateMapper2 trCoordSyst = CreateCoordinateMapper( xScale, yScale, xOffset, yOffset );
				coordSyst.ExtraSeries = new ArrayList();
				SeriesMerger merger = null;
				// Histograms are never merged, even when the chart is stacked.
				if ( ChartCore.Stacked && !IsHistogram )
				{
					merger = new SeriesMerger();
				}
				// prepare data helpers:
				int serCount = data.SeriesList.Count;
				PointSegments[] helpers = null;
				bool is100percss = ChartCore.Stacked && ChartCore.Is100Percent && !IsHistogram;
				// Only these two modes need the segments kept for a later pass. Slots for series
				// that produce nothing stay null.
				if ( isSpiral3D | is100percss )
				{
					helpers = (PointSegments[])Array.CreateInstance( typeof( PointSegments ), serCount );
				}
				// Incremented for every series regardless of Display, so it equals the series'
				// position in SeriesList and indexes helpers directly.
				int serIndexShown = -1;
				int j = 0;
				// The DrawDataSeries event, which may supply a fill brush, is raised only when
				// this flag is set.
				bool isFirstIteration = ChartDrawer.isHandleDrawDataSeries;
				ClipBatch clipBatch = UseClipBatch ? new ClipBatch() : null;
				foreach ( ChartDataSeries cds in data.SeriesList )
				{
					// draw series
					bool isDefaultDraw = false;
					// A true result means a handler drew the series. Its points are still merged
					// below, keeping the stack correct for later series, but it is not filled,
					// recorded or post-drawn here.
					if ( cds.HasDrawHandlers )
					{
						isDefaultDraw = cds.RaiseDraw( new DrawSeriesEventArgs( cds, g ) );
					}
					bool isNormalSerie = !isSpiral3D && !is100percss && !isDefaultDraw;

					// Decided per series. The clamp bounds below start at zero and are filled in
					// lazily on the first segment.
					bool needsClipping = NeedsClipping( xa, ya, cds );
					double maxBoundX = 0.0;
					double minBoundX = 0.0;
					double maxBoundY = 0.0;
					double minBoundY = 0.0;
					serIndexShown++;

					if ( cds.PointData.Length > 0 )
					{
						if ( cds.Display == SeriesDisplayEnum.Show ||
							cds.Display == SeriesDisplayEnum.ExcludeHoles )
						{
							FitTypeEnum fitTypeTMP = cds.FitType;
							// When stacking, a series whose FitType is Beziers is skipped
							// completely in this pass. It neither draws nor adds to the stack.
							if ( merger == null || fitTypeTMP != FitTypeEnum.Beziers )
							{
								DataPoint[] pa = cds.PointData.GetPoints();

								// for histogram we need additional points
								if ( IsHistogram )
								{
									pa = BuildStepPoints( pa, cds );
									DisplayTypeEnum historgam = cds.Histogram.DisplayType;
									// Step outlines must stay straight, so every histogram display
									// except FrequencyGraph is forced to Line.
									if ( !historgam.Equals( DisplayTypeEnum.FrequencyGraph ) )
									{
										fitTypeTMP = FitTypeEnum.Line;
									}
								}

								if ( xa_inv | ya_inv )
								{
									if ( merger == null )
									{
										pa = ApplyLogScale( pa, data.Hole, xa, ya );
									}
									else
									{
										// Stacked series go through ApplyStackedLogScale before
										// merging, and the merged result is log-scaled again
										// further down.
										pa = ApplyStackedLogScale( pa, data.Hole, xa_inv, ya_inv );
									}
								}

								PointSegments helper = new PointSegments( data.Hole, pa );
								helper.IgnoreXInvalid = cds.Display == SeriesDisplayEnum.ExcludeHoles;
								// Only the first segment, helper[0], is merged after splitting
								// with invalid Y values ignored. The merged cumulative points then
								// replace pa and are split again. The ExcludeHoles flag is carried
								// across in area.
								if ( merger != null )
								{
									// stacked
									helper.IgnoreYInvalid = true;
									helper.SplitSegments();
									bool area = helper.IgnoreXInvalid;
									merger.Update( helper[0], fitTypeTMP == FitTypeEnum.Spline );
									// Once the merger has modified points, a spline through them
									// is replaced by straight lines.
									if ( merger.Modified )
									{
										fitTypeTMP = FitTypeEnum.Line;
									}
									if ( xa_inv | ya_inv )
									{
										pa = ApplyLogScale( merger.Points, ox, xa, ya );
									}
									else
									{
										pa = merger.Points;
									}
									helper = new PointSegments( data.Hole, pa );
									helper.IgnoreXInvalid = area;
								}
								helper.SplitSegments();
								// The split segments are kept for the 100% and 3D passes, which
								// draw them later.
								if ( isSpiral3D | is100percss )
								{
									helpers[serIndexShown] = helper;
								}
								// fill/draw separator
								Brush brush = null; // fill brush
								DrawDataSeriesEventArgs evtArgsTMP = null;
								if ( isNormalSerie )
								{
									// The rectangle passed to the brush and the event. An empty
									// bound falls back to the plot bounds.
									RectangleF rect = GetBoundingRect( cds, ox );
									if ( rect.IsEmpty )
									{
										rect = PlotBounds;
									}
									else if ( cds.FitType != FitTypeEnum.Line )
									{
										// Splines and Beziers can bend outside the points'
										// bounding box, so the brush area grows by 2 pixels.
										rect.Inflate( 2, 2 );
									}
									if ( isFirstIteration )
									{
										evtArgsTMP = new DrawDataSeriesEventArgs( ChartSender, serIndexShown, rect );
										ChartDrawer.OnDrawDataSeries( cds, evtArgsTMP ); // chart control's event
										if ( evtArgsTMP.Brush != null )
										{
											brush = evtArgsTMP.Brush;
										}
									}
									// Brush priority runs from the event's brush, to the point
									// style at this series index, to the series FillStyle.
									if ( brush == null )
									{
										PointStyle ps = data.PointStylesList.GetPointStyleAt( serIndexShown, -1 );
										if ( ps != null )
										{
											brush = ps.FillStyle.GetFillBrush( rect );
										}
									}
									if ( brush == null )
									{
										brush = cds.FillStyle.GetFillBrush( rect );
									}
								}
								Pen pen = null;
								// The outline pen exists only with an outline colour and is
								// disposed after all segments of this series.
								if ( HasOutlineColor )
								{
									CreatePen( ref pen, cds.FillStyle );
								}
								// Segment counter for SeriesPointData. It advances only for
								// normally drawn series.
								int bi = 0;
								foreach ( DataPoint[] curve in helper )
								{
									if ( needsClipping )
									{
										// All four bounds at zero means they are not yet set for
										// this series. Each axis range is widened by 10000 times
										// its span on both sides. An axis of 0..10 gives
										// -100000..100010. Values beyond that are clamped, so
										// extreme data maps to finite, far off-plot pixels.
										if ( minBoundX == maxBoundX && minBoundY == maxBoundY )
										{
											minBoundX = xa.Minimum;
											maxBoundX = xa.Maximum;
											if ( xa_inv )
											{
												maxBoundX = xa.ToLogScale( maxBoundX );
												minBoundX = xa.ToLogScale( minBoundX );
											}
											double delta = ( maxBoundX - minBoundX ) * 10000;
											minBoundX -= delta;
											maxBoundX += delta;
											minBoundY = ya.Minimum;
											maxBoundY = ya.Maximum;
											if ( ya_inv )
											{
												maxBoundY = ya.ToLogScale( maxBoundY );
												minBoundY = ya.ToLogScale( minBoundY );
											}
											delta = ( maxBoundY - minBoundY ) * 10000;
											minBoundY -= delta;
											maxBoundY += delta;
										}

										for ( int k = 0; k < curve.Length; k++ )
										{
											if ( curve[k].X > maxBoundX )
											{
												curve[k].X = maxBoundX;
											}
											else if ( curve[k].X < minBoundX )
											{
												curve[k].X = minBoundX;
											}

											// In 100% mode the Y values are left unclamped.
											if ( !is100percss )
											{
												if ( curve[k].Y > maxBoundY )
												{
													curve[k].Y = maxBoundY;
												}
												else if ( curve[k].Y < minBoundY )
												{
													curve[k].Y = minBoundY;
												}
											}
										}
									}

									if ( isNormalSerie )
									{
										// Records the segment (after clamping) under the series'
										// SeriesList index. The extra closing slot stays (0,0)
										// here.
										coordSyst.ExtraSeries.Add( new SeriesPointData(
											data.SeriesList.IndexOf( cds ), bi, curve ) );
										bi++;
									}

									PointF[] clereLines2D = trCoordSyst.TransformToPointFArray( curve );
									int n = clereLines2D.Length;
									if ( n > 1 )
									{
										if ( isNormalSerie )
										{
											GraphicsPath path = new GraphicsPath();
											// A spline needs 3 pixel points and a Bezier run needs
											// 4. Shorter segments fall back to straight lines.
											bool common = ( ( fitTypeTMP == FitTypeEnum.Spline ) && ( n < 3 ) ) || ( ( fitTypeTMP == FitTypeEnum.Beziers ) && ( n < 4 ) );

											if ( ( fitTypeTMP == FitTypeEnum.Line ) | common )
											{
												// add lines
												path.StartFigure();
												path.AddLines( clereLines2D );
												DrawBorderDelimiter( path, ox, curve, merger, trCoordSyst );
												path.CloseFigure();
											}
											else if ( fitTypeTMP == FitTypeEnum.Spline )
											{
												// add curve
												path.StartFigure();
												path.AddCurve( clereLines2D );
												DrawBorderDelimiter( path, ox, curve, merger, trCoordSyst );
												path.CloseFigure();
											}
											else if ( fitTypeTMP == FitTypeEnum.Beziers )
											{
												// add beziers
												int lineLen = clereLines2D.Length;
												// AddBeziers takes 3k+1 points, so this takes the
												// largest such prefix, and any leftover points are
												// drawn as lines. With 9 points and IntegerDivide(5,
												// 3) giving 1, 7 points form two Beziers and the
												// remaining 2 form the tail.
												int bezierPointsCount = IntegerDivide( lineLen - 4, 3 ) * 3 + 4;
												int lineLabels = lineLen - bezierPointsCount;
												if ( bezierPointsCount > 0 )
												{
													path.StartFigure();
													PointF[] bez = (PointF[])Array.CreateInstance( typeof( PointF ), bezierPointsCount );
													j = 0;
													for ( ; j < bezierPointsCount; j++ )
													{
														bez[j] = clereLines2D[j];
													}
													path.AddBeziers( bez );
													if ( lineLabels > 0 )
													{
														bez = (PointF[])Array.CreateInstance(
															typeof( PointF ),
															lineLabels + 1 );
														int m = 0;
														// The tail starts at the last Bezier point, so the
														// lines continue from where the curves end. That is
														// why it has lineLabels + 1 points.
														for ( j = bezierPointsCount - 1 ; j < lineLen; j++ )
														{
															bez[m] = clereLines2D[j];
															m++;
														}
														path.AddLines( bez );
													}
													// The Beziers fit only reaches here without a merger
													// (see the skip above), so the plain baseline
													// closure is enough.
													DrawBorderDelimiter( path, ox, curve, trCoordSyst );
													path.CloseFigure();
												}
											}
											// The path's points are captured before the path can
											// be disposed.
											coordSyst.ExtraItems.Add( new GroupRenderer.PointSet( serIndexShown, path.PathPoints ) );

											// Histogram dividers are added to the path only when
											// drawing directly and an outline pen exists, so they
											// are filled and stroked together with the area.
											if ( ( clipBatch == null ) && IsHistogram && ( pen != null ) )
											{
												DisplayTypeEnum historgam = cds.Histogram.DisplayType;
												if ( historgam.Equals( DisplayTypeEnum.Histogram ) )
												{
													DrawSeparator( path, trCoordSyst, clereLines2D, ox );
												}
											}

											// The batch keeps the path together with the current
											// clip, so the path is not disposed on this branch.
											if ( clipBatch != null )
											{
												ColoredPath p2 = new ColoredPath( cds.FillStyle.EffectivePrimaryColor, path );
												p2.clippath = g.Clip;
												clipBatch.Add( p2 );
											}
											else
											{
												if ( brush != null )
												{
													g.FillPath( brush, path );
												}
												if ( pen != null )
												{
													g.DrawPath( pen, path );
												}
												path.Dispose();
											}
										}

										// add visible points of the stack
										if ( merger != null )
										{
											// GetVisibility is indexed by point position and is
											// read for every pixel point, so it must be at least
											// as long as the curve. Only the flagged points of the
											// stacked curve are registered as points.
											int len = clereLines2D.Length;
											bool[] draws = merger.GetVisibility();
											for ( j = 0; j < len; j++ )
											{
												if ( draws[j] )
												{
													coordSyst.AddPoint( serIndexShown, curve[j] );
												}
											}
										}
									}
								}
								// Owned per series, and released after all of its segments.
								if ( pen != null )
								{
									pen.Dispose();
								}
								if ( evtArgsTMP != null )
								{
									evtArgsTMP.DisposeOwnedObjects();
								}
							}
						}
					}
					// Handler-drawn series and those deferred to the 100% or 3D pass do not get
					// PostDraw here.
					if ( isNormalSerie && cds.HasPostDrawHandlers )
					{
						cds.RaisePostDraw( new PostDrawSeriesEventArgs( cds, g ) );
					}
				}

				// Converts the stacked cumulative values into fractions of the top series. Series
				// are walked from the last index down.
				if ( is100percss ) // calc percentage
				{
					double[] tmpa2 = null;
					Pen p3 = null;
					if ( HasOutlineColor )
					{
						CreatePen( ref p3, null );
					}
					for ( int i = serCount - 1; i >= 0; i-- )
					{
						if ( helpers[i] != null )
						{
							int len = 0;
							// The first non-null series found is the top of the stack. Its Y
							// values become the totals, flattened across its segments, and are set
							// to 1.
							if ( tmpa2 == null )
							{
								foreach ( DataPoint[] ppp in helpers[i] )
								{
									len += ppp.Length;
								}
								tmpa2 = new double[len];
								len = 0;
								foreach ( DataPoint[] ppp in helpers[i] )
								{
									for ( j = 0; j < ppp.Length; j++ )
									{
										tmpa2[ len++ ] = ppp[j].Y;
										ppp[j].Y = 1;
									}
								}
							}
							else
							{
								// Lower series divide each Y by the total at the same flattened
								// position. For example, a cumulative 2 under a total of 8 becomes
								// 0.25. Positions with a zero total, or beyond the totals array,
								// stay unchanged.
								foreach ( DataPoint[] ppp in helpers[i] )
								{
									for ( j = 0; j < ppp.Length; j++ )
									{
										if ( len < tmpa2.Length )
										{
											if ( tmpa2[ len ] != 0 )
											{
												ppp[j].Y /= tmpa2[len]; 
											}
											len++;
										}
									}
								}
							}
						}
					}
					// In 3D mode the normalized segments are drawn by the 3D pass instead.
					if ( !isSpiral3D )
					{
						// This index keeps counting across all series, unlike the per-series
						// counter in the first pass.
						int pointIndex = 0;
						for ( int i = serCount - 1; i >= 0; i-- )
						{
							if ( helpers[i] != null )
							{
								ChartDataSeries s = data[i];
								// Draw handlers are raised again for this pass. A true result
								// skips the series, including its PostDraw.
								if ( !s.HasDrawHandlers || !s.RaiseDraw( new DrawSeriesEventArgs( s, g ) ) )
								{
									Brush brush = null; // fill brush
									DrawDataSeriesEventArgs evtArgsTMP = null;
									if ( isFirstIteration )
									{
										evtArgsTMP = new DrawDataSeriesEventArgs( ChartSender, i, PlotBounds );
										ChartDrawer.OnDrawDataSeries( data[i], evtArgsTMP ); // chart control's event
										if ( evtArgsTMP.Brush != null )
										{
											brush = evtArgsTMP.Brush;
										}
									}
									if ( brush == null )
									{
										// No point-style lookup happens here. The brush comes from
										// the event or the series FillStyle, over the whole plot
										// bounds.
										brush = data[i].FillStyle.GetFillBrush( PlotBounds );
									}
									FitTypeEnum fitTypeTMP = data[i].FitType;
									foreach ( DataPoint[] curve in helpers[i] )
									{
										coordSyst.ExtraSeries.Add( new SeriesPointData( i, pointIndex, curve ) ); 
										pointIndex++;
										PointF[] clereLines2D = trCoordSyst.TransformToPointFArray( curve );
										if ( clereLines2D.Length > 1 )
										{
											GraphicsPath path = new GraphicsPath();
											// Fewer than four pixel points always use straight
											// lines here, even for Spline.
											if ( ( fitTypeTMP == FitTypeEnum.Line ) || ( clereLines2D.Length < 4 ) )
											{
												// add lines
												path.StartFigure();
												path.AddLines( clereLines2D );
												// The null merger closes each area to the baseline.
												// Series are drawn from the top of the stack down,
												// so each smaller fraction is painted over the
												// larger ones above it.
												DrawBorderDelimiter( path, ox, curve, null, trCoordSyst );
												path.CloseFigure();
											}
											else if ( fitTypeTMP == FitTypeEnum.Spline )
											{
												// add curve
												path.StartFigure();
												path.AddCurve( clereLines2D );
												DrawBorderDelimiter( path, ox, curve, null, trCoordSyst );
												path.CloseFigure();
											}
											coordSyst.ExtraItems.Add( new GroupRenderer.PointSet( i, path.PathPoints ) );
											// Unlike the first pass, the pen is rebuilt from each
											// series' FillStyle at stroke time.
											if ( clipBatch != null )
											{
												ColoredPath p2 = new ColoredPath( s.FillStyle.EffectivePrimaryColor, path );
												p2.clippath = g.Clip;
												clipBatch.Add( p2 );
											}
											else
											{
												if ( brush != null )
												{
													g.FillPath( brush, path );
												}
												if ( HasOutlineColor )
												{
													CreatePen( ref p3, s.FillStyle );
												}
												if ( p3 != null )
												{
													g.DrawPath( p3, path );
												}
												path.Dispose();
											}
										}
									}
									if ( evtArgsTMP != null )
									{
										evtArgsTMP.DisposeOwnedObjects();
									}
									if ( s.HasPostDrawHandlers )
									{
										s.RaisePostDraw( new PostDrawSeriesEventArgs( s, g ) );
									}
								}
							}
						}
					}
					if ( p3 != null )
					{
						p3.Dispose();
					}
				}
				// 3D pass: each shown series becomes a slab at its own depth offset inside this
				// group's layer.
				if ( isSpiral3D )
				{
					#region 3D
					int drawnGroups = ChartPlotArea.drawnGroupCount;
					int depth = ChartPlotArea.view3D.GroupCount;
					int serCountShown = 0;
					float width = 0;
					float height = 0;
					float elevationTop = 0;
					float elevationBottom = 0;
					Pen hpen = null;
					SolidBrush sbrush2 = null;
					float seriesWidthf = 1.0f;
					// SeriesWidth is a percentage, clamped to 0.1..1. A value of 50 gives 0.5,
					// leaving ceilingPartf 0.5 as the gap in front of the slab. A value of 5
					// becomes 0.1.
					if ( data.SeriesWidth != 100 )
					{
						seriesWidthf = 0.01f * data.SeriesWidth;
						if ( seriesWidthf < 0.1f )
							seriesWidthf = 0.1f;
						if ( seriesWidthf > 1f )
							seriesWidthf = 1.0f;
					}
					float ceilingPartf = 1.0f - seriesWidthf;
					PolygonShape areaData = null;
					double xa_min, xa_max;
					if ( xa_inv )
					{
						xa_min = xa.ToLogScale( xa.Minimum );
						xa_max = xa.ToLogScale( xa.Maximum );
					}
					else
					{
						xa_min = xa.Minimum;
						xa_max = xa.Maximum;
					}
					double ya_min, ya_max;
					if ( ya_inv )
					{
						ya_min = ya.ToLogScale( ya.Minimum );
						ya_max = ya.ToLogScale( ya.Maximum );
					}
					else
					{
						ya_min = ya.Minimum;
						ya_max = ya.Maximum;
					}

					CalcOrdinates( xa_min, ya_min, xa_max, ya_max, trCoordSyst ); // calculate common coordinates

					// The baseline counts as inside only when it lies strictly between the axis
					// ends.
					IsBaselineInside = ( ox > ya_min && ox < ya_max ); // is ZERO marker is inside

					// calculate shown series (exclude hidden)
					foreach ( ChartDataSeries cds in data.SeriesList )
					{
						// Excluded series take no depth slot, and the rest share the step equally.
						if ( cds.Display != SeriesDisplayEnum.Exclude )
						{
							serCountShown++;
						}
					}
					// clear surface segments
					if ( coordSyst.pointList == null )
					{
						coordSyst.pointList = new PolygonShapeList();
					}
					// decrease the sizes of the 3d shapes
					width = ChartPlotArea.view3D.StepX / serCountShown;
					// Each shown series gets step/count of depth. The elevation offsets this
					// group's layer by the number of groups behind it: StepX 30 with 3 shown
					// series gives width 10, and one remaining group gives elevationTop 30.
					height = ChartPlotArea.view3D.StepY / serCountShown;
					elevationTop = ChartPlotArea.view3D.StepX * ( depth - drawnGroups );
					elevationBottom = ChartPlotArea.view3D.StepY * ( depth - drawnGroups );

					if ( HasOutlineColor )
					{
						hpen = new Pen( OutlineColor );
					}
					else
					{
						hpen = new Pen( Color.Empty );
					}
					sbrush2 = new SolidBrush( Color.Empty );
					// When depth runs reversed, each series' segments are reversed and the face
					// anchored at the first point instead of the last.
					bool isXAxisReversed = IsDepthReversed( -width, -height );
					PointF[] sbrush = (PointF[])Array.CreateInstance( typeof( PointF ), 4 );
					PointF[] sbrushY = (PointF[])Array.CreateInstance( typeof( PointF ), 4 );
					int indCounter = -1;
					serIndexShown = 0;
					// In stacked charts the series are walked from the last index down.
					for ( ; serIndexShown < serCount; serIndexShown++ )
					{
						int k = serIndexShown;
						if ( merger != null )
							k = serCount - 1 - serIndexShown;
						ChartDataSeries cds = data.SeriesList[k];
						if ( !cds.HasDrawHandlers || !cds.RaiseDraw( new DrawSeriesEventArgs( cds, g ) ) )
						{
							if ( cds.Display != SeriesDisplayEnum.Exclude )
							{
								// indCounter is the depth slot of this series among the shown
								// ones. It starts at -1, so the first shown series gets slot 0.
								indCounter++;
							}

							if ( helpers[ k ] != null )
							{
								sbrush2.Color = cds.LineStyle.Color;
								if ( !HasOutlineColor )
								{
									hpen.Color = cds.LineStyle.Color;
								}
								else
								{
									CreatePen( ref hpen, cds.FillStyle );
								}

								Brush brush = null; // fill brush
								DrawDataSeriesEventArgs evtArgsTMP = null;
								if ( isFirstIteration )
								{
									evtArgsTMP = new DrawDataSeriesEventArgs( ChartSender, k, PlotBounds );
									ChartDrawer.OnDrawDataSeries( cds, evtArgsTMP ); // chart control's event
									if ( evtArgsTMP.Brush != null )
									{
										brush = evtArgsTMP.Brush;
									}
								}

								if ( brush == null )
								{
									brush = cds.FillStyle.GetFillBrush( PlotBounds );
								}

								if ( isXAxisReversed )
								{
									helpers[k].Reverse();
								}
								// Depth offset for this slot. With elevationTop 30 and width 10,
								// slot 1 gives 20.
								float xShift1 = elevationTop - width * indCounter;
								float yShift1 = elevationBottom - height * indCounter;
								int c2 = 0;
								foreach ( DataPoint[] aa in helpers[k] )
								{
									// Together with the decrement after drawing, this leaves every
									// segment of a series at the same offset. The decremented
									// value is what shifts the front path and its clip.
									if ( c2 > 0 )
									{
										xShift1 += width;
										yShift1 += height;
									}
									SeriesPointData sah = new SeriesPointData( data.SeriesList.IndexOf( cds ), c2, aa );
									// The trailing slot of the record holds the front-face offset
									// that the path is translated by below.
									sah.SetLastPoint( xShift1 - width, yShift1 - height );
									coordSyst.ExtraSeries.Add( sah );
									c2++;
									PointF[] clereLines2D = trCoordSyst.TransformToPointFArray( aa );
									int subLen = clereLines2D.Length;
									GraphicsPath path = new GraphicsPath();
									// add lines
									path.StartFigure();
									path.AddLines( clereLines2D );
									// The front face always closes to the baseline, even when
									// stacked.
									DrawBorderDelimiter( path, ox, aa, trCoordSyst );
									path.CloseFigure();

									bool historgamCheck;

									if ( IsHistogram )
									{
										DisplayTypeEnum historgam = cds.Histogram.DisplayType;
										historgamCheck = historgam.Equals( DisplayTypeEnum.Histogram );
									}
									else
									{
										historgamCheck = false;
									}
						
									if ( historgamCheck )
									{
										DrawSeparator( path, trCoordSyst, clereLines2D, ox );
									}

									// surface
									DataPoint topP = new DataPoint();
									// The end face sits at the last X, or at the first when depth
									// is reversed.
									if ( isXAxisReversed )
									{
										topP.X = aa[0].X;
									}
									else
									{
										topP.X = aa[subLen - 1].X;
									}
									topP.Y = ox;

									// The end pixels are clamped into the plot so that the side
									// faces never leave it.
									float yShiftRight = ChartMath.ClampFloat( clereLines2D[0].Y, PlotTop, PlotBottom );
									float yShiftLeft = ChartMath.ClampFloat( clereLines2D[subLen - 1].Y, PlotTop, PlotBottom );
									float xShiftLeft = ChartMath.ClampFloat( clereLines2D[0].X, PlotLeft, PlotRight );
									float xShiftRight = ChartMath.ClampFloat( clereLines2D[subLen - 1].X, PlotLeft, PlotRight );

									// sbrush becomes the end face: the curve's end point and the
									// baseline point under it, shifted to the slab front, plus
									// copies pushed back by the slab depth.
									if ( isXAxisReversed )
									{
										sbrush[0].X = xShiftLeft + xShift1 - width * ceilingPartf;
										sbrush[0].Y = yShiftRight + yShift1 - height * ceilingPartf;
									}
									else
									{
										sbrush[0].X = xShiftRight + xShift1 - width * ceilingPartf;
										sbrush[0].Y = yShiftLeft + yShift1 - height * ceilingPartf;
									}
									sbrush[1].X = sbrush[0].X - width * seriesWidthf;
									sbrush[1].Y = sbrush[0].Y - height * seriesWidthf;
									sbrush[3] = trCoordSyst.TransformToPointF( topP );
									sbrush[3].X = ChartMath.ClampFloat( sbrush[3].X, PlotLeft, PlotRight );
									sbrush[3].Y = ChartMath.ClampFloat( sbrush[3].Y, PlotTop, PlotBottom );
									sbrush[3].X = sbrush[3].X + xShift1 - width * ceilingPartf;
									sbrush[3].Y = sbrush[3].Y + yShift1 - height * ceilingPartf;
									sbrush[2].X = sbrush[3].X - width * seriesWidthf;
									sbrush[2].Y = sbrush[3].Y - height * seriesWidthf;

									// sbrushY becomes the floor quad along the baseline from the
									// first X to the last, extruded the same way. YAxisConnector
									// keeps its unshifted first-X corner.
									topP.X = aa[0].X;
									topP.Y = ox;
									sbrushY[0] = trCoordSyst.TransformToPointF( topP );
									sbrushY[0].X = ChartMath.ClampFloat( sbrushY[0].X, PlotLeft, PlotRight );
									sbrushY[0].Y = ChartMath.ClampFloat( sbrushY[0].Y, PlotTop, PlotBottom );
									YAxisConnector = sbrushY[0];

									bool usualChecker;
									// Decides from the elevation sign, inversion and axis reversal
									// whether the floor under the baseline is visible. That choice
									// selects which baseline edges and faces are drawn below.
									if ( ( !IsInverted && elevationBottom > 0f && !IsYReversed ) ||
										( !IsInverted && elevationBottom < 0f && IsYReversed ) ||
										( IsInverted && elevationTop < 0f && !IsXReversed ) )
									{
										usualChecker = true;
									}
									else if ( IsInverted && elevationTop > 0f )
									{
										usualChecker = IsXReversed;
									}
									else
									{
										usualChecker = false;
									}
									topP.X = aa[subLen - 1].X;
									topP.Y = ox;
									sbrushY[3] = trCoordSyst.TransformToPointF( topP );
									sbrushY[3].X = ChartMath.ClampFloat( sbrushY[3].X, PlotLeft, PlotRight );
									sbrushY[3].Y = ChartMath.ClampFloat( sbrushY[3].Y, PlotTop, PlotBottom );
									sbrushY[0].X += xShift1 - width * ceilingPartf;
									sbrushY[0].Y += yShift1 - height * ceilingPartf;
									sbrushY[1].X = sbrushY[0].X - width * seriesWidthf;
									sbrushY[1].Y = sbrushY[0].Y - height * seriesWidthf;
									sbrushY[3].X += xShift1 - width * ceilingPartf;
									sbrushY[3].Y += yShift1 - height * ceilingPartf;
									sbrushY[2].X = sbrushY[3].X - width * seriesWidthf;
									sbrushY[2].Y = sbrushY[3].Y - height * seriesWidthf;

									// Baseline edge lines are skipped when the floor quad
									// collapses to a single point.
									if ( !usualChecker || IsBaselineInside )
									{
										if ( !sbrushY[0].Equals( sbrushY[3] ) )
										{
											g.DrawLine( hpen, sbrushY[0], sbrushY[3] );
											if ( isXAxisReversed )
											{
												g.DrawLine( hpen, sbrushY[2], sbrushY[3] );
											}
											else
											{
												g.DrawLine( hpen, sbrushY[0], sbrushY[1] );
											}
										}
									}

									// Shaded colour used for the top surface and floor faces.
									sbrush2.Color = ChartPlotArea.view3D.GetShadedColor( cds.FillStyle.EffectivePrimaryColor, ColorSlot.Horizontal2 );
									if ( usualChecker )
									{
										if ( historgamCheck && ( hpen != null ) )
										{
											DrawSeparator( g, hpen, clereLines2D, xa.Reversed, ya.Reversed,
												xShift1, yShift1 );
										}
										DrawArea3D( g, sbrush2, hpen, clereLines2D, 
											xShift1 - width * ceilingPartf,
											yShift1 - height * ceilingPartf,
											-width * seriesWidthf, -height * seriesWidthf,
											isXAxisReversed, k, null,
											coordSyst.pointList, true );
										// With the baseline outside the axis range, the floor
										// spans under it are filled and the floor quad is recorded
										// with anchor -1.
										if ( !IsBaselineInside )
										{
											FillSurfaceUnderOx( g, sbrush2, hpen, trCoordSyst, aa, ox, xShift1 - width * ceilingPartf, 
												yShift1 - height * ceilingPartf,
												width * seriesWidthf, height * seriesWidthf, usualChecker );
											areaData = new PolygonShape( k, -1, (PointF[])sbrushY.Clone() );
											coordSyst.pointList.Add( areaData );
										}
									}
									else
									{
										if ( historgamCheck && ( hpen != null ) )
										{
											DrawSeparator( g, hpen, clereLines2D, xa.Reversed, ya.Reversed,
												xShift1, yShift1 );
										}
										DrawArea3D( g, sbrush2, hpen, clereLines2D, 
											xShift1 - width * ceilingPartf,	
											yShift1 - height * ceilingPartf,
											-width * seriesWidthf, -height * seriesWidthf,
											isXAxisReversed, k, null,
											coordSyst.pointList, true );
									}

									//move series
									xShift1 -= width;
									yShift1 -= height;
									// put path for selection
									if ( xShift1 != 0 || yShift1 != 0 )
									{
										// xShift1 and yShift1 have just been moved back one slot
										// width, and the front face is translated by that offset.
										// The path is then filled in translated form, so the fill
										// and the recorded selection points match.
										System.Drawing.Drawing2D.Matrix mxe = new System.Drawing.Drawing2D.Matrix();
										mxe.Translate( xShift1, yShift1 );
										path.Transform( mxe );
									}
									coordSyst.ExtraItems.Add( new GroupRenderer.PointSet( k, path.PathPoints ) );
									// The clip is narrowed to the plot rectangle moved by the same
									// offset, plus one pixel, and restored right after.
									Region cliptmp2 = g.Clip;
									Rectangle rt = new Rectangle( 
										(int)Math.Round( PlotLeft + xShift1 ),
										(int)Math.Round( PlotTop + yShift1 ),
										(int)Math.Round( PlotRight - PlotLeft ) + 1,
										(int)Math.Round( PlotBottom - PlotTop ) + 1 );
									g.SetClip( rt );
									sbrush2.Color = cds.FillStyle.EffectivePrimaryColor;
									if ( clipBatch == null )
									{
										if ( brush != null )
										{
											g.FillPath( brush, path );
										}
										if ( hpen != null )
										{
											g.DrawPath( hpen, path );
										}
									}
									g.Clip = cliptmp2;
									// draw X face

									if ( XFacePoints != null )
									{
										// The side face takes two corners from XFacePoints. The
										// other two corners are aligned to them along X (along Y
										// when inverted), so its edges stay parallel to that axis.
										if ( isXAxisReversed )
										{
											sbrush[0] = XFacePoints[0];
											sbrush[1] = XFacePoints[3];
										}
										else
										{
											sbrush[0] = XFacePoints[1];
											sbrush[1] = XFacePoints[2];
										}
										if ( IsInverted )
										{
											sbrush[2].Y = sbrush[1].Y;
											sbrush[3].Y = sbrush[0].Y;
										}
										else
										{
											sbrush[2].X = sbrush[1].X;
											sbrush[3].X = sbrush[0].X;
										}
										sbrush2.Color = ChartPlotArea.view3D.GetShadedColor( cds.FillStyle.EffectivePrimaryColor, ColorSlot.Vertical2 );
										g.FillPolygon( sbrush2, sbrush );
										if ( hpen != null )
										{
											g.DrawPolygon( hpen, sbrush );
										}
										areaData = new PolygonShape( k, -1, (PointF[])sbrush.Clone() );
										coordSyst.pointList.Add( areaData );
									}
									// In batch mode, each shape recorded for this series goes into
									// the batch: anchor -1 as a plain coloured path, -2 as a
									// gradient path. The front face is added last with its bound.
									if ( clipBatch != null )
									{
										Color col = cds.FillStyle.EffectivePrimaryColor;
										ColoredPath pd2 = null;
										foreach ( PolygonShape dp2 in coordSyst.pointList )
										{
											if ( dp2.AnchorX == k )
											{
												if ( dp2.AnchorY == -1 )
												{
													pd2 = new ColoredPath( col, dp2.GetPath() );
												}
												else if ( dp2.AnchorY == -2 )
												{
													pd2 = new GradientPath( col, dp2.GetPath() );
												}
												pd2.clippath = g.Clip;
												clipBatch.Add( pd2 );
											}
										}
										pd2 = new ColoredPath( col, path );
										pd2.bound = rt;
										clipBatch.Add( pd2 );
									}
									else
									{
										path.Dispose();
									}
								}
								if ( evtArgsTMP != null )
								{
									evtArgsTMP.DisposeOwnedObjects();
								}
							}
							if ( cds.HasPostDrawHandlers )
							{
								cds.RaisePostDraw( new PostDrawSeriesEventArgs( cds, g ) );
							}
						}
					}
					if ( hpen != null )
					{
						hpen.Dispose();
					}
					if ( sbrush2 != null )
					{
						sbrush2.Dispose();
					}
					// Reverses pointList so it runs from the last-added shape back to the first.
					coordSyst.pointList.Reverse();
					#endregion
				}
				// Batched paths are painted only now, in one go, with 3D depth painting when in
				// the 3D mode.
				if ( clipBatch != null )
				{
					if ( isSpiral3D )
					{
						ChartOverlay.DrawItems( g, clipBatch, ChartOverlay.Bounds, PaintOptions.Depth3D );
					}
					else
					{
						ChartOverlay.Draw( g, clipBatch );
					}
					clipBatch.Dispose();
				}
				// Reset only after the batch is drawn.
				trCoordSyst.Reset();
			}
			else
			{
				coordSyst.SetScaling( IsInverted, xa.PixelsPerUnit, ya.PixelsPerUnit, xa.PixelOffset, ya.PixelOffset );
			}
			#endregion

			// Second pass of trends and functions, drawn above the series.
			data.TrendsList.DrawFiltered( g, ChartCore, true );
			data.FunctionsList.DrawFiltered( g, true );

			g.Restore( cliptmp );
		}
	}
	#endregion
	#region clipping by oy
	/// <summary>
	/// Returns X values in pairs, each pair bounding a span where the curve lies on one side of y.
	/// Every crossing adds the linearly interpolated X. A start span opens at X0 according to the
	/// first point's side. An odd count is closed at the last X. For (0,2),(2,-2),(4,2) with y 0
	/// and the baseline outside, this gives [0,1,3,4]. coll must not be empty.
	/// </summary>
	private double[] ClipCurve( DataPoint[] coll, double y, bool yIsCrossed )
	{
		ArrayList list1 = new ArrayList();
		double posOx;
		int lenK = coll.Length;

		// The first point's side sets which side the spans cover. With the baseline inside the
		// axis range, the yIsCrossed flag flips it.
		if ( IsBaselineInside )
		{
			if ( ( coll[ 0 ].Y < y && !yIsCrossed ) ||
				( coll[ 0 ].Y >= y && yIsCrossed ) )
			{
				posOx = coll[ 0 ].X;
				list1.Add( posOx );
			}
		}
		else
		{
			if ( coll[ 0 ].Y >= y )
			{
				posOx = coll[ 0 ].X;
				list1.Add( posOx );
			}
		}

		// A crossing requires Y values on both sides of y, so the divisor is never zero.
		for ( int l = 0; l < lenK - 1; l++ )
		{
			if ( coll[ l ].Y >= y && coll[ l + 1 ].Y < y )
			{
				posOx = coll[ l ].X + ( coll[ l + 1 ].X - coll[ l ].X ) * ( y -
					coll[ l ].Y ) / ( coll[ l + 1 ].Y - coll[ l ].Y );
				list1.Add( posOx );
			}

			if ( coll[ l ].Y < y && coll[ l + 1 ].Y >= y )
			{
				posOx = coll[ l ].X + ( coll[ l + 1 ].X - coll[ l ].X ) * ( y -
					coll[ l ].Y ) / ( coll[ l + 1 ].Y - coll[ l ].Y );
				list1.Add( posOx );
			}
		}
		if ( list1.Count % 2 != 0 )
		{
			posOx = coll[ lenK - 1 ].X;
			list1.Add( posOx );
		}
		return (double[])list1.ToArray( typeof( double ) );
	}

	/// <summary>
	/// Draws one extruded quad on the baseline for each span from ClipCurve. The baseline pixels
	/// are clamped into the plot, shifted by (dx, dy), and copied back by (dx2, dy2) to form the
	/// far edge.
	/// </summary>
	private void FillSurfaceUnderOx(
		Graphics g, Brush brush, Pen pen,
		CoordinateMapper2 co,
		DataPoint[] p, double ox, float dx, float dy, float dx2, float dy2,
		bool IsYInverted )
	{
		double[] reg = ClipCurve( p, ox, IsYInverted );
		int spansCount = reg.Length / 2;
		PointF[] pf = new PointF[ 4 ];
		DataPoint point = new DataPoint();

		for ( int ii = 0; ii < spansCount; ii++ )
		{
			point.X = reg[ ii * 2 ];
			point.Y = ox;
			pf[0] = co.TransformToPointF( point );
			pf[0].X = ChartMath.ClampFloat( pf[0].X, PlotLeft, PlotRight );
			pf[0].Y = ChartMath.ClampFloat( pf[0].Y, PlotTop, PlotBottom );

			point.X = reg[ ii * 2 + 1 ];
			point.Y = ox;
			pf[3] = co.TransformToPointF( point );
			pf[3].X = ChartMath.ClampFloat( pf[3].X, PlotLeft, PlotRight );
			pf[3].Y = ChartMath.ClampFloat( pf[3].Y, PlotTop, PlotBottom );

			// Corners 0 and 3 are the front baseline points, and 1 and 2 are their copies pushed
			// back by the slab depth.
			pf[0].X += dx;
			pf[0].Y += dy;
			pf[1].X = pf[0].X - dx2;
			pf[1].Y = pf[0].Y - dy2;
			pf[3].X += dx;
			pf[3].Y += dy;
			pf[2].X = pf[3].X - dx2;
			pf[2].Y = pf[3].Y - dy2;

			g.FillPolygon( brush, pf );
			if ( pen != null )
			{
				g.DrawPolygon( pen, pf );
			}
		}
	}
	#endregion
	/// <summary>
	/// Copies a curve's coordinates, tagged with its series index and segment index, for storage in
	/// the mapper's ExtraSeries list.
	/// </summary>
	internal class SeriesPointData
	{
		public double[] XValues;
		public double[] YValues;
		public int SeriesIndex;
		public int PointIndex;

		/// <summary>
		/// With closeCurve set, one extra trailing slot is allocated and set to (0,0). It stays
		/// that way unless SetLastPoint overwrites it.
		/// </summary>
		public void SetData( int serIndex, int pointIndex, DataPoint[] curve, bool closeCurve )
		{
			int count = curve.Length;
			if ( closeCurve )
				count += 1;
			this.SeriesIndex = serIndex;
			this.PointIndex = pointIndex;
			XValues = new double[ count ];
			YValues = new double[ count ];
			for ( int j = 0; j < curve.Length; j++ )
			{
				XValues[j] = curve[j].X;
				YValues[j] = curve[j].Y;
			}
			if ( closeCurve )
			{
				XValues[ curve.Length ] = 0;
				YValues[ curve.Length ] = 0;
			}
		}
		public void SetData( int serIndex, int pointIndex, PointF[] curve, bool closeCurve )
		{
			int count = curve.Length;
			if ( closeCurve )
				count += 1;
			this.SeriesIndex = serIndex;
			this.PointIndex = pointIndex;
			XValues = new double[ count ];
			YValues = new double[ count ];
			for ( int j = 0; j < curve.Length; j++ )
			{
				XValues[j] = curve[j].X;
				YValues[j] = curve[j].Y;
			}
			if ( closeCurve )
			{
				XValues[ curve.Length ] = 0;
				YValues[ curve.Length ] = 0;
			}
		}
		/// <summary>
		/// The constructors without a flag always add the trailing slot.
		/// </summary>
		public SeriesPointData( int serIndex, int pointIndex, DataPoint[] curve )
		{
			SetData( serIndex, pointIndex, curve, true );
		}
		public SeriesPointData( int serIndex, int pointIndex, PointF[] curve )
		{
			SetData( serIndex, pointIndex, curve, true );
		}
		public SeriesPointData( int serIndex, int pointIndex, DataPoint[] curve, bool closeCurve )
		{
			SetData( serIndex, pointIndex, curve, closeCurve );
		}
		public SeriesPointData( int serIndex, int pointIndex, PointF[] curve, bool closeCurve )
		{
			SetData( serIndex, pointIndex, curve, closeCurve );
		}
		/// <summary>
		/// Overwrites the final element. That is the trailing slot when the record was built with
		/// closeCurve, and otherwise the curve's real last point.
		/// </summary>
		public void SetLastPoint( double tmpX, double tmpY )
		{
			if ( XValues != null && XValues.Length > 0 )
			{
				XValues[XValues.Length - 1] = tmpX;
			}
			if ( YValues != null && YValues.Length > 0 )
			{
				YValues[YValues.Length - 1] = tmpY;
			}
		}
	}
}
#endregion
