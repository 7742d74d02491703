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
	internal double BubbleMaxSize => ChartCore.Bubble.MaximumSize;
	internal double BubbleMinSize => ChartCore.Bubble.MinimumSize;
	internal double BubbleRange => ChartCore.Bubble.Range;

	/// <summary>
	/// Scales a bubble value linearly from the data range onto the configured size range, as a
	/// percentage of the plot's shorter side.
	/// </summary>
	private int GetBubbleSize(double a_)
	{
		a_ -= bubbleMin;
		// A zero data range, with all bubble values equal, would divide by zero, so every bubble
		// gets the middle of the size range.
		if (bubbleRange < 1e-323)
			a_ = 0.5;
		else a_ /= bubbleRange;
		a_ *= BubbleRange;
		a_ += BubbleMinSize;
		Size a = ChartPlotArea.Size;
		double b;
		if (a.Width < a.Height)
			b = a.Width;
		else b = a.Height;
		// Example: value 5 in data range 0..10 with Range 20 and MinimumSize 5 gives 0.5 * 20 + 5
		// = 15; on a 400x300 plot that is 15 * 3 = 45 pixels.
		a_ *= b / 100.0;
		return (int)Math.Round(a_);
	}

	internal static DataPoint[] ExpandStepPoints(DataPoint[] a_, ChartDataSeries b_)
	{
		int[] a = null;
		return ExpandStepPoints(a_, b_, ref a);
	}

	internal static DataPoint[] ExpandStepPoints(DataPoint[] a_, ChartDataSeries b_, ref int[] c_)
	{
		// Null or single-point input has no steps to insert and comes back as is; c_ is then left
		// unchanged.
		if (a_ == null || a_.Length < 2)
			return a_;
		int a = 0;
		int b = 0;
		int[] c = null;
		if (b_.Display.Equals(SeriesDisplayEnum.ExcludeHoles))
		{
			for (a = 0; a < a_.Length; a++)
			{
				if (b_.IsHole(a_[a].X) || b_.IsHole(a_[a].Y))
					b++;
			}
			if (b > 0)
			{
				// If fewer than two points survive once holes are dropped, no steps can be built
				// and the input is returned unexpanded.
				if (a_.Length - b < 2) return a_;
				DataPoint[] d = new DataPoint[a_.Length - b];
				c = new int[a_.Length - b];
				a = 0;
				b = 0;
				for (; a < a_.Length; a++)
				{
					if (!b_.IsHole(a_[a].X) && !b_.IsHole(a_[a].Y))
					{
						c[b] = a;
						d[b++] = a_[a];
					}
				}
				a_ = d;
			}
		}
		// Each point except the last is followed by one corner point, so n points become 2n - 1;
		// for example 4 points give 7.
		DataPoint[] e = new DataPoint[a_.Length * 2 - 1];
		c_ = new int[e.Length];
		a = 0;
		b = 0;
		for (; a < a_.Length - 1; a++)
		{
			// When holes were dropped, c maps each compacted index back to its original row, so
			// styles still refer to source rows.
			c_[b] = (c == null) ? a : c[a];
			e[b++] = a_[a];
			// Inserted corner points get row index -1 because they have no source row; style
			// lookups skip -1.
			c_[b] = -1;
			// A hole in X carries into the corner as a hole in Y, so the step is broken there and
			// not drawn to a wrong level.
			if (b_.IsHole(a_[a].X))
				e[b++] = new DataPoint(a_[a + 1].X, b_.DataHole);
			else e[b++] = new DataPoint(a_[a + 1].X, a_[a].Y);
		}
		c_[b] = (c == null) ? (a_.Length - 1) : c[a_.Length - 1];
		e[b] = a_[a_.Length - 1];
		return e;
	}

	/// <summary>
	/// Finds the minimum and maximum bubble size value over all series, looking at row 2 of each
	/// raw matrix. Returns false when the group is not a bubble chart or every point has a hole.
	/// </summary>
	bool ComputeBubbleRange(ChartData a_)
	{
		bool a = false;
		bubbleMax = 0;
		bubbleMin = 0;
		if (!IsBubble)
			return a;
		double b = double.MaxValue;
		double c = double.MinValue;
		foreach (ChartDataSeries d_ in a_.SeriesList)
		{
			double[,] e = d_.GetRawMatrix();
			int f = e.GetLength(0);
			int g = e.GetLength(1);
			for (int h = 0; h < g; h++)
			{
				// A point is skipped when any of its rows is a hole, so a missing X or Y never
				// widens the size range.
				bool i = false;
				for (int j = 0; j < f; j++)
				{
					if (a_.IsHole(e[j, h]))
					{
						i = true;
						break;
					}
				}
				if (!i)
				{
					if (e[2, h] > c)
						c = e[2, h];
					if (e[2, h] < b)
						b = e[2, h];
				}
			}
		}
		if (b < double.MaxValue && c > double.MinValue)
		{
			bubbleMax = c;
			bubbleMin = b;
			bubbleRange = bubbleMax - bubbleMin;
			a = true;
		}
		return a;
	}

	/// <summary>
	/// Returns false only when the series' cached extent lies wholly outside the axis limits on X
	/// or Y, so such a series can be skipped.
	/// </summary>
	bool IsSeriesInRange(ChartDataSeries a_, ChartAxis b_, ChartAxis c_)
	{
		return !(a_.CachedMinX > b_.Maximum || a_.CachedMaxX < b_.Minimum || a_.CachedMinY > c_.Maximum || a_.CachedMaxY < c_.Minimum);
	}

	public override void Render(System.Drawing.Graphics gr, System.Drawing.Rectangle r)
	{
		// The mapper is cleared first so a hidden plot area leaves no stale hit-test positions.
		ChartCore.Mapper = null;
		if (ChartPlotArea.Visible)
		{

			bool cb_ = ChartPlotArea.view3D.Has3DDepth && !IsBubble && ChartCore.Use3D;
			GraphicsState k = gr.Save();
			RectangleF l = (RectangleF)ChartLayout.ToPixelRectangle(ChartPlotArea.Bounds);

			// The clip is widened by about a pixel across the value axis so lines lying exactly on
			// the min or max edge are not cut off.
			if (IsInverted)
				l.Inflate(1.1f, 0f);
			else l.Inflate(0f, 1.1f);

			gr.SetClip(l);
			ChartData m = ChartCore.ChartData;
			ChartAxis n = ChartLayout.AxisX;
			ChartAxis o;
			if (ChartCore.DrawingOrder == 0)
				o = ChartLayout.AxisY;
			else o = ChartLayout.AxisY2;
			bool p = n.LogScale;
			bool q = o.LogScale;
			double an_, ap_;
			if (p)
			{
				an_ = n.ToLogScale(n.Minimum);
				ap_ = n.ToLogScale(n.Maximum);
			}
			else
			{
				an_ = n.Minimum;
				ap_ = n.Maximum;
			}
			double aq_, au_;
			if (q)
			{
				aq_ = o.ToLogScale(o.Minimum);
				au_ = o.ToLogScale(o.Maximum);
			}
			else
			{
				aq_ = o.Minimum;
				au_ = o.Maximum;
			}
			CoordinateMapper cf_ = new CoordinateMapper(ChartPlotArea, ChartCore);
			ChartCore.Mapper = cf_;
			double cg_ = n.PixelsPerUnit;
			double ch_ = o.PixelsPerUnit;
			double ci_ = n.PixelOffset;
			double cj_ = o.PixelOffset;
			cf_.SetScaling(IsInverted, cg_, ch_, ci_, cj_);
			m.FunctionsList.DrawFiltered(gr, false);
			m.TrendsList.DrawFiltered(gr, ChartCore, false);

			bool cm_ = m.PointStylesList.Count > 0 || m.HighLight.IsActive;
			ClipBatch cn_ = (UseClipBatch) ? new ClipBatch() : null;
			int co_ = m.SeriesList.Count;
			if (co_ > 0)
			{
				CoordinateMapper2 cp_ = CreateCoordinateMapper(cg_, ch_, ci_, cj_);
				int[][] cq_ = null;
				if (ComputeBubbleRange(m))
				{
					cq_ = (int[][])Array.CreateInstance(typeof(int[]), co_);
					cq_.Initialize();
					cf_.SetPointSizes(cq_);
				}

				SeriesMerger cr_ = null;
				if (ChartCore.Stacked && !IsBubble)
					cr_ = new SeriesMerger();


				int cs_ = m.SeriesList.Count;
				PointSegments[] ct_ = null;
				if (cb_)
					ct_ = (PointSegments[])Array.CreateInstance(typeof(PointSegments), cs_);
				int cu_ = -1;
				int cv_ = 0;
				int cw_ = 0;
				// Cached filtered points are only valid while the layout and scale stay unchanged;
				// either change forces a rebuild.
				bool cx_ = ChartDrawer.IsLayoutChanged || m.UpdateLayoutCache(cf_);
				foreach (ChartDataSeries cy_ in m.SeriesList)
				{
					bool cz_ = false;
					if (!cb_ && cy_.HasDrawHandlers)
						cz_ = cy_.RaiseDraw(new DrawSeriesEventArgs(cy_, gr));
					cu_++;
					if (cy_.PointData.Length > 0)
					{
						if ((cy_.Display == SeriesDisplayEnum.Show) || (cy_.Display == SeriesDisplayEnum.ExcludeHoles))
						{
							FitTypeEnum da_ = cy_.FitType;
							// Bézier series are skipped when stacking, because merged stacked
							// points cannot keep Bézier control-point groups.
							if (!(cr_ != null && da_ == FitTypeEnum.Beziers))
							{
								// Stacked series are always processed, even out of range, because
								// later series are stacked onto this one.
								if (cr_ != null || IsSeriesInRange(cy_, n, o))
								{
									Pen db_ = null;
									bool dc_ = true;
									bool dd_ = NeedsClipping(n, o, cy_);

									DrawDataSeriesEventArgs de_ = null;

									PointMarker df_;
									DataPoint[] dg_;
									int[] dh_;
									PointSegments di_;

									if (!cb_)
									{
										RectangleF dj_ = GetSeriesBounds(cy_);
										if (dj_.IsEmpty)
											dj_ = PlotBounds;
										else dj_.Inflate(cy_.LineStyle.Thickness, cy_.LineStyle.Thickness);
										de_ = new DrawDataSeriesEventArgs(ChartSender, cu_, dj_);
										ChartDrawer.OnDrawDataSeries(cy_, de_);
										if (de_.Brush != null)
											db_ = new Pen(de_.Brush, cy_.LineStyle.Thickness);
										else if (de_.Pen != null)
										{
											db_ = de_.Pen;
											dc_ = false;
										}
										else
										{
											PointStyle dk_ = m.PointStylesList.FindSelectedPointStyle(cu_);
											if (dk_ != null)
												db_ = dk_.LineStyle.CreatePen();
											else db_ = cy_.LineStyle.CreatePen();
										}
									}

									df_ = null;
									if ((cy_.SymbolStyle.Shape != global::C1.Win.C1Chart.SymbolShapeEnum.None) && !cb_)
									{
										df_ = new PointMarker((SymbolShape)cy_.SymbolStyle.Shape, cy_.SymbolStyle.Color, cy_.SymbolStyle.Size, null);
										Color dl_ = cy_.SymbolStyle.OutlineColor;
										if (!dl_.IsEmpty)
										{
											df_.OutlineColor = cy_.SymbolStyle.OutlineColor;
											df_.OutlineWidth = cy_.SymbolStyle.OutlineWidth;
										}
									}

									dg_ = null;
									if ((cy_.PlotFilterMethod != PlotFilterMethodEnum.None) && IsXYPlot && !cb_ && !ChartCore.Stacked)
									{
										if (cx_ || cy_.PlotFilterMethod == PlotFilterMethodEnum.Alternative)
											cy_.ResetPointCache();
										dg_ = cy_.RenderSeries(gr, db_, cf_);
									}
									else
									{
										dg_ = cy_.PointData.GetPoints();
										// Points taken straight from the data are in data units,
										// so they need log scaling whenever an axis is
										// logarithmic.
										cx_ = p | q;
									}

									dh_ = null;
									if (IsStep)
									{
										dg_ = ExpandStepPoints(dg_, cy_, ref dh_);
										// Expanded step points are drawn as straight lines
										// whatever fit type is set.
										da_ = FitTypeEnum.Line;
									}

									if ((p | q) & cx_)
									{
										if (cr_ == null)
											dg_ = ApplyLogScale(dg_, m.Hole, n, o);
										else dg_ = ApplyStackedLogScale(dg_, m.Hole, p, q);
									}

									di_ = new PointSegments(m.Hole, dg_);

									di_.IgnoreXInvalid = cy_.Display == SeriesDisplayEnum.ExcludeHoles;
									di_.HasRowIndexes = (IsBubble || cb_ || cm_);
									// For stacking, the first segment is merged into the running
									// sum and then rebuilt from the merged points, which are log
									// scaled only after summing.
									if (cr_ != null)
									{
										bool dm_ = di_.IgnoreXInvalid;
										di_.IgnoreYInvalid = !dm_;
										di_.HasSectionFlags = true;
										di_.SplitSegments();
										cr_.MergeWith(di_[0], da_ == FitTypeEnum.Spline, di_.GetSectionFlags(0));
										// Merging may add points that spline control would
										// misplace, so a modified merge falls back to straight
										// lines.
										if (cr_.Modified)
											da_ = FitTypeEnum.Line;
										if ((p | q) & cx_)
											dg_ = ApplyLogScale(cr_.Points, m.Hole, n, o);
										else dg_ = cr_.Points;
										di_ = new PointSegments(m.Hole, dg_);

										di_.IgnoreXInvalid = dm_;
										di_.HasRowIndexes = (IsBubble || cb_ || cm_);
									}

									di_.SplitSegments();
									if (cb_)
										ct_[cu_] = di_;

									foreach (DataPoint[] dn_ in di_)
									{
										PointF[] do_ = null;
										if (!cb_ && !cz_)
										{
											do_ = cp_.TransformToPointFArray(dn_);
											int dp_ = do_.Length;
											if ((dp_ > 1) && (db_ != null))
											{
												// Splines need at least 3 points and Béziers at
												// least 4, so shorter segments are drawn as plain
												// lines.
												bool dq_ = (da_ == FitTypeEnum.Spline && dp_ < 3) ||
															(da_ == FitTypeEnum.Beziers && dp_ < 4);
												if ((da_ == FitTypeEnum.Line) || (dq_) || dd_)
												{
													if (cm_)
													{
														int[] dr_ = di_.GetRowIndexes(dn_);
														PointStyle[] ds_ = null;
														if (dh_ != null)
															ds_ = m.PointStylesList.GetVisiblePointStyles(cu_, dh_[dr_[0]], dh_[dr_[dr_.Length - 1]]);
														else ds_ = m.PointStylesList.GetVisiblePointStyles(cu_, dr_[0], dr_[dr_.Length - 1]);
														int dt_ = (m.PointStylesList.FindSelectedPointStyle(cu_) != null) ? cu_ : -1;

														if (dd_)
															DrawStyledClippedLines(gr, db_, cp_, dt_, dn_, dr_, ds_, dh_);
														else if (ds_ != null)
															DrawStyledLines(gr, db_, dt_, do_, dr_, ds_, dh_);
														else if (cn_ != null)
														{
															CurvePainter du_ = new CurvePainter(db_.Color, do_, ChartOverlay.ScaleIfEnabled(cy_.LineStyle.Thickness), da_, l);
															du_.bound = l;
															cn_.Add(du_);
														}
														else DrawPolyline(gr, db_, do_);
													}
													else if (dd_)
														this.DrawClippedLines(gr, db_, cp_, dn_);
													else if (cn_ != null)
													{
														CurvePainter dv_ = new CurvePainter(db_.Color, do_, ChartOverlay.ScaleIfEnabled(cy_.LineStyle.Thickness), da_, l);
														dv_.bound = l;
														cn_.Add(dv_);
													}
													else DrawPolyline(gr, db_, do_);
												}
												else if (da_ == FitTypeEnum.Spline)
												{
													if (cn_ != null)
													{
														CurvePainter dw_ = new CurvePainter(db_.Color, do_, ChartOverlay.ScaleIfEnabled(cy_.LineStyle.Thickness), da_, l);
														dw_.bound = l;
														cn_.Add(dw_);
													}
													else DrawSpline(gr, db_, do_);
												}
												else if (da_ == FitTypeEnum.Beziers)
												{
													int dx_ = do_.Length;
													// DrawBeziers takes 3k + 1 points; with 9 points, (9
													// - 4) / 3 * 3 + 4 = 7 go to curves and the last 3
													// go to lines that start at the shared point 6.
													int dy_ = IntegerDivide(dx_ - 4, 3) * 3 + 4;
													int dz_ = dx_ - dy_;

													if (dy_ > 0)
													{
														PointF[] ea_ = (PointF[])Array.CreateInstance(typeof(PointF), dy_);
														cv_ = 0;
														for (; cv_ < dy_; cv_++)
															ea_[cv_] = do_[cv_];

														if (cn_ != null)
														{
															CurvePainter eb_ = new CurvePainter(db_.Color, ea_, ChartOverlay.ScaleIfEnabled(cy_.LineStyle.Thickness), da_, l);
															eb_.bound = l;
															cn_.Add(eb_);
														}
														else
														{
															try
															{
																gr.DrawBeziers(db_, ea_);
															}
															catch
															{
																gr.DrawLines(db_, ea_);
															}
														}

														if (dz_ > 0)
														{
															ea_ = (PointF[])Array.CreateInstance(typeof(PointF), dz_ + 1);
															cw_ = 0;
															cv_ = dy_ - 1;
															for (; cv_ < dx_; cv_++)
															{
																ea_[cw_] = do_[cv_];
																cw_++;
															}

															if (cn_ != null)
															{
																CurvePainter ec_ = new CurvePainter(db_.Color, ea_, ChartOverlay.ScaleIfEnabled(cy_.LineStyle.Thickness), FitTypeEnum.Line, l);
																ec_.bound = l;
																cn_.Add(ec_);
															}
															else
																gr.DrawLines(db_, ea_);
														}
													}
												}
											}
											cv_ = 0;
											if (df_ != null)
											{
												if (IsBubble)
												{
													int[] ed_ = di_.GetRowIndexes(dn_);
													double[] ee_ = null;
													if (cy_.Y1.Length > 0)
														ee_ = (double[])cy_.Y1.CopyDataOut(typeof(double));

													if (ee_ != null)
													{
														int[] ef_ = null;
														if ((cq_ != null) && (cq_[cu_] != null))
															ef_ = cq_[cu_];
														else
														{
															ef_ = (int[])Array.CreateInstance(typeof(int), ee_.Length);
															ef_.Initialize();
														}
														cw_ = 0;
														foreach (PointF eg_ in do_)
														{
															cv_ = ed_[cw_];
															cw_++;
															// Row indexes past the end of Y1 or a hole size
															// value draw no bubble.
															if (cv_ < ee_.Length && !cy_.IsHole(ee_[cv_]))
															{
																PointStyle eh_ = null;
																if (cm_)
																	eh_ = m.PointStylesList.GetPointStyleAt(cu_, cv_);
																if ((eh_ != null) && (eh_.SymbolStyle.Shape != global::C1.Win.C1Chart.SymbolShapeEnum.None))
																{
																	PointMarker ei_ = new PointMarker((SymbolShape)eh_.SymbolStyle.Shape, eh_.SymbolStyle.Color, eh_.SymbolStyle.Size, null);
																	Color ej_ = eh_.SymbolStyle.OutlineColor;
																	if (!ej_.IsEmpty)
																	{
																		ei_.OutlineColor = eh_.SymbolStyle.OutlineColor;
																		ei_.OutlineWidth = eh_.SymbolStyle.OutlineWidth;
																	}
																	ei_.MarkerSize = this.GetBubbleSize(ee_[cv_]);

																	if (cn_ != null)
																	{
																		RectangleF ek_ = RectangleF.Inflate(PlotBounds, ei_.MarkerSize / 2, ei_.MarkerSize / 2);
																		if (ek_.Contains(eg_))
																		{
																			SymbolPainter el_ = new SymbolPainter(ei_.MarkerColor, eg_, eh_.SymbolStyle.Shape, ei_.MarkerSize);
																			el_.bound = PlotBounds;
																			cn_.Add(el_);
																		}
																	}
																	else
																		ei_.DrawMarker(gr, eg_);

																	// Bounding sizes are saved per row so hit testing
																	// can use the size that was actually drawn.
																	ef_[cv_] = ei_.BoundingSize;
																	ei_.ReleaseResources();
																}
																else
																{
																	df_.MarkerSize = this.GetBubbleSize(ee_[cv_]);
																	if (cn_ != null)
																	{
																		RectangleF em_ = RectangleF.Inflate(PlotBounds, df_.MarkerSize / 2, df_.MarkerSize / 2);
																		if (em_.Contains(eg_))
																		{
																			SymbolPainter en_ = new SymbolPainter(df_.MarkerColor, eg_, cy_.SymbolStyle.Shape, df_.MarkerSize);
																			en_.bound = PlotBounds;
																			cn_.Add(en_);
																		}
																	}
																	else
																		df_.DrawMarker(gr, eg_);
																	ef_[cv_] = df_.BoundingSize;
																}
															}

														}
														if (cq_ != null)
															cq_[cu_] = ef_;
													}
												}
												else
												{
													int eo_ = do_.Length;
													bool[] ep_ = null;
													bool eq_ = IsStep;
													double[] er_ = null;
													int es_ = -1;
													if (cr_ != null)
														ep_ = cr_.GetVisibility();
													int[] et_ = (cm_) ? di_.GetRowIndexes(dn_) : null;
													// Symbols are clipped to the whole chart instead of
													// the plot, so markers on the edge are drawn whole;
													// the plot clip comes back afterwards.
													gr.SetClip(ChartLayout.Bounds);

													cv_ = 0;
													for (; cv_ < eo_; cv_++)
													{
														bool eu_ = true;
														// In step charts the odd indexes are inserted
														// corners and get no symbol.
														if (eq_ && (cv_ & 1) != 0)
															eu_ = false;
														if (ep_ != null)
															eu_ = ep_[cv_];
														// Symbols are drawn only when the point is inside
														// the axis range, compared in log-scaled units when
														// an axis is logarithmic.
														if (eu_ && (dn_[cv_].X >= an_) && (dn_[cv_].X <= ap_) && (dn_[cv_].Y >= aq_) && (dn_[cv_].Y <= au_))
														{
															PointStyle ev_ = null;
															if (cm_)
															{
																if (eq_)
																{
																	// Halving maps an expanded step index to its source
																	// row when no compacting map is present.
																	int ew_ = et_[cv_] >> 1;
																	if (dh_ != null)
																		ew_ = dh_[et_[cv_]];
																	if (ew_ != -1)
																		ev_ = m.PointStylesList.GetPointStyleAt(cu_, ew_);
																}
																else
																{
																	int ex_ = MapFilteredIndex(cu_, et_[cv_], dn_, ref er_, ref es_);
																	ev_ = m.PointStylesList.GetPointStyleAt(cu_, ex_);
																}
															}

															if (ev_ != null)
															{
																if (cn_ != null)
																{
																	SymbolPainter ey_ = new SymbolPainter(ev_.SymbolStyle.Color, do_[cv_], ev_.SymbolStyle.Shape, ChartOverlay.ScaleIfEnabled(ev_.SymbolStyle.Size));
																	ey_.bound = PlotBounds;
																	cn_.Add(ey_);
																}
																else
																	ev_.DrawSymbol(gr, do_[cv_]);
															}
															else if (cn_ != null)
															{
																SymbolPainter ez_ = new SymbolPainter(df_.MarkerColor, do_[cv_], cy_.SymbolStyle.Shape, ChartOverlay.ScaleIfEnabled(df_.MarkerSize));
																ez_.bound = PlotBounds;
																cn_.Add(ez_);
															}
															else
																df_.DrawMarker(gr, do_[cv_]);
														}
													}

													gr.SetClip(l);
												}
											}
										}

										// Only points visible after stacking are registered for
										// hit testing.
										if (cr_ != null)
										{
											int fa_ = dn_.Length;
											bool[] fb_ = cr_.GetVisibility();
											cv_ = 0;
											for (; cv_ < fa_; cv_++)
											{
												if (fb_[cv_])
													cf_.AddPoint(cu_, dn_[cv_]);
											}
										}
									}
									if (df_ != null)
									{
										df_.ReleaseResources();
										df_ = null;
									}
									// A pen handed in by the event handler stays with the handler
									// and is not disposed here.
									if (db_ != null & dc_)
										db_.Dispose();

									if (de_ != null)
										de_.DisposeOwnedObjects();
								}
							}
						}
					}

					if (!cb_ && !cz_ && cy_.HasPostDrawHandlers)

						cy_.RaisePostDraw(new PostDrawSeriesEventArgs(cy_, gr));
				}

				if (cb_)
				{
					int fc_ = ChartPlotArea.drawnGroupCount;
					int fd_ = ChartPlotArea.view3D.GroupCount;

					int fe_ = 0;
					float ff_ = 0;
					float fg_ = 0;
					float fh_ = 0;
					float fi_ = 0;
					Pen fj_ = null;
					SolidBrush fk_ = null;
					int fl_ = 0;
					float fm_ = 1;
					// Series width is read as a percentage of the depth slot and clamped to
					// 10..100 %.
					if (m.SeriesWidth != 100)
					{
						fm_ = 0.01f * m.SeriesWidth;
						if (fm_ < 0.1f)
							fm_ = 0.1f;
						if (fm_ > 1.0f)
							fm_ = 1.0f;
					}
					// fn_ is the unused share of each slot, which offsets the ribbon inside its
					// slot.
					float fn_ = 1.0f - fm_;

					this.CalcOrdinates(an_, aq_, ap_, au_, cp_);

					foreach (ChartDataSeries fo_ in m.SeriesList)
					{
						if (fo_.Display != SeriesDisplayEnum.Exclude)
						{
							fe_++;
							fl_ += fo_.Length;
						}
					}

					if (cf_.pointList == null)
						cf_.pointList = new PolygonShapeList(fl_);

					// Depth is shared evenly among the included series; fe_ counts only series
					// that are not excluded.
					ff_ = ChartPlotArea.view3D.StepX / fe_;
					fg_ = ChartPlotArea.view3D.StepY / fe_;
					fh_ = ChartPlotArea.view3D.StepX * (fd_ - fc_);
					fi_ = ChartPlotArea.view3D.StepY * (fd_ - fc_);

					if (HasOutlineColor)
						fj_ = new Pen(OutlineColor);
					else fj_ = new Pen(Color.Empty);
					fk_ = new System.Drawing.SolidBrush(Color.Empty);
					{
						bool fp_ = this.IsDepthReversed(-ff_, -fg_);
						int fq_ = -1;

						for (cu_ = 0; cu_ < cs_; cu_++)
						{
							int fr_ = cu_;
							// Stacked series are drawn last to first so the front ribbons overlay
							// the back ones.
							if (ChartCore.Stacked)
								fr_ = cs_ - 1 - cu_;

							ChartDataSeries fs_ = m.SeriesList[fr_];

							if (fs_.HasDrawHandlers && fs_.RaiseDraw(new DrawSeriesEventArgs(fs_, gr)))
								continue;

							if (fs_.Display != SeriesDisplayEnum.Exclude)
								fq_++;

							if (ct_[fr_] != null)
							{

								Brush ft_ = null;
								fk_.Color = fs_.LineStyle.Color;

								DrawDataSeriesEventArgs fu_ = new DrawDataSeriesEventArgs(ChartSender, fr_, PlotBounds);
								ChartDrawer.OnDrawDataSeries(fs_, fu_);
								if (fu_.Brush != null)
									ft_ = fu_.Brush;
								else
								{
									PointStyle fv_ = m.PointStylesList.GetPointStyleAt(fr_, -1);
									if (fv_ != null)
									{
										fk_.Color = fv_.LineStyle.Color;
										ft_ = fv_.FillStyle.GetFillBrush(PlotBounds);
									}
									else ft_ = fk_;
								}
								if (!HasOutlineColor)
									fj_.Color = fs_.LineStyle.Color;

								// When the view shows the back side, segments are reversed so the
								// painting order still runs back to front.
								if (fp_)
									ct_[fr_].Reverse();

								foreach (DataPoint[] fw_ in ct_[fr_])
								{
									PointF[] fx_ = cp_.TransformToPointFArray(fw_);
									int[] fy_ = ct_[fr_].GetRowIndexes(fw_);
									DrawArea3D(gr, ft_, fj_, fx_, fh_ - ff_ * fq_ - ff_ * fn_, fi_ - fg_ * fq_ - fg_ * fn_,
									-ff_ * fm_, -fg_ * fm_, fp_, fr_, fy_, cf_.pointList, false);
								}

								fu_.DisposeOwnedObjects();
							}
							if (fs_.HasPostDrawHandlers)
								fs_.RaisePostDraw(new PostDrawSeriesEventArgs(fs_, gr));
						}

						if (cn_ != null)
						{
							foreach (PolygonShape fz_ in cf_.pointList)
							{
								ColoredPath ga_ = new ColoredPath(m.SeriesList[fz_.AnchorX].FillStyle.EffectivePrimaryColor, fz_.GetPath());
								ga_.bound = PlotBounds;
								cn_.Add(ga_);
							}
						}

						if (fj_ != null)
							fj_.Dispose();
						if (fk_ != null)
							fk_.Dispose();

						// The shape list is reversed so hit testing checks the front-most shapes
						// first.
						cf_.pointList.Reverse();
					}
				}

				cp_.Reset();
			}
			if (cn_ != null)
			{
				if (cb_)
					ChartOverlay.DrawItems(gr, cn_, ChartOverlay.Bounds, PaintOptions.Depth);
				else
					ChartOverlay.Draw(gr, cn_);
				cn_.Dispose();
			}
			gr.SetClip(l);
			m.TrendsList.DrawFiltered(gr, ChartCore, true);
			m.FunctionsList.DrawFiltered(gr, true);
			gr.Restore(k);
		}
	}


	int FindStyleIndex(int a_, PointStyle[] b_)
	{
		for (int a = 0; a < b_.Length; a++)
		{
			if (b_[a].PointIndex == a_)
				return a;
		}
		return -1;
	}

	int FindLineStyleIndex(int a_, int b_, PointStyle[] c_)
	{
		int a = 0;
		if (c_ == null || c_.Length == 0)
			return -1;
		if (a_ >= 0)
		{
			a = 0;
			for (; a < c_.Length; a++)
			{
				if ((c_[a].Selection == PointStyleSelectionEnum.Custom) &&
					(c_[a].LineStyle.Pattern != LinePatternEnum.None) &&
					c_[a].HasSelectHandlers && c_[a].TrySelect(a_, b_))
					return a;
			}
		}
		a = 0;
		for (; a < c_.Length; a++)
		{
			if (c_[a].PointIndex == b_)
				return a;
		}
		return -1;
	}

	int MapFilteredIndex(int a_, int b_, System.Drawing.PointF[] c_, ref double[] d_, ref int e_)
	{
		// int.MinValue in e_ marks that no filtering applies; after that the index is passed
		// through unchanged for the rest of the segment.
		if (e_ == int.MinValue)
			return b_;
		int a = b_;

		bool b = false;
		if (a_ >= 0 && b_ >= 0 && IsXYPlot && c_ != null && c_.Length > b_)
		{
			ChartDataSeriesCollection c = ChartCore.ChartData.SeriesList;
			if (a_ < c.Count)
			{
				ChartDataSeries d = c[a_];
				if (d.PlotFilterMethod != PlotFilterMethodEnum.None)
				{
					b = true;

					float e = c_[b_].X;
					double f = 0.0;
					double g = 0.0;
					if (ChartCore.CoordToDataCoord((int)Math.Round(e), ChartPlotArea.CenterY, ref f, ref g))
					{

						if (d_ == null)
						{
							d_ = d.X.CopyDataOut(typeof(double)) as double[];
							if (d_ != null)
								Array.Sort(d_);
						}
						double[] h = d_;

						if (h != null && h.Length > 0)
						{
							// e_ moves forward only, so indexes have to be looked up in rising X
							// order; the sorted X values are cached in d_ across calls.
							while (e_ < h.Length - 1)
							{
								if (e_ < 0)
								{
									if (f < h[0])
										break;
								}
								else if (f >= h[e_] && f < h[e_ + 1])
									break;

								e_++;
							}
							a = e_;
						}
					}
				}
			}
		}
		if (!b)
			e_ = int.MinValue;
		return a;
	}

	int MapFilteredIndex(int a_, int b_, DataPoint[] c_, ref double[] d_, ref int e_)
	{
		if (e_ == int.MinValue)
			return b_;
		int a = b_;

		bool b = false;
		if (a_ >= 0 && b_ >= 0 && IsXYPlot && c_ != null && c_.Length > b_)
		{
			ChartDataSeriesCollection c = ChartCore.ChartData.SeriesList;
			if (a_ < c.Count)
			{
				ChartDataSeries d = c[a_];
				if (d.PlotFilterMethod != PlotFilterMethodEnum.None)
				{
					b = true;

					double e = c_[b_].X;
					if (!ChartCore.ChartData.IsHole(e))
					{
						if (d_ == null)
						{
							d_ = d.X.CopyDataOut(typeof(double)) as double[];
							if (d_ != null)
								Array.Sort(d_);
						}
						double[] f = d_;

						if (f != null && f.Length > 0)
						{
							while (e_ < f.Length - 1)
							{
								if (e_ < 0)
								{
									if (e < f[0])
										break;
								}
								else if (e >= f[e_] && e < f[e_ + 1])
									break;

								e_++;
							}
							a = e_;
						}
					}
				}
			}
		}
		if (!b)
			e_ = int.MinValue;
		return a;
	}

	void DrawStyledLines(System.Drawing.Graphics a_, System.Drawing.Pen b_, int c_, PointF[] d_, int[] e_, PointStyle[] f_, int[] g_)
	{
		if (f_ != null)
		{
			ArrayList a = new ArrayList();

			double[] b = null;
			int c = -1;

			for (int d = 0; d < d_.Length; d++)
			{
				// Points are collected until the style changes; each run is drawn with the pen of
				// the previous style, and the boundary point begins the next run.
				a.Add(d_[d]);
				int h = -1;
				if (IsStep)
				{
					if (g_ != null)
					{
						int e = g_[e_[d]];
						if (e != -1)
							h = FindLineStyleIndex(c_, e, f_);
					}
				}
				else
				{
					int f = this.MapFilteredIndex(c_, e_[d], d_, ref b, ref c);
					h = FindLineStyleIndex(c_, f, f_);
				}
				if (h != -1)
				{
					if (f_[h].Selection == PointStyleSelectionEnum.Custom)
					{
						PointStyle i = f_[h];
						// A custom style that matches the current pen exactly causes no break in
						// the polyline.
						if (b_.Color == i.LineStyle.Color &&
						   b_.Width == i.LineStyle.Thickness &&
						   (global::C1.Win.C1Chart.LinePatternEnum)b_.DashStyle == (global::C1.Win.C1Chart.LinePatternEnum)i.LineStyle.Pattern &&
						   b_.MiterLimit == i.LineStyle.MiterLimit &&
						   b_.LineJoin == i.LineStyle.LineJoin)
							continue;
					}

					if (a.Count > 1)
					{
						PointF[] j = (PointF[])a.ToArray(typeof(PointF));
						DrawPolyline(a_, b_, j);
						a.Clear();
						a.Add(d_[d]);
					}

					// The pen passed in is changed in place, so its final style stays set on it
					// once the call returns.
					b_.Color = f_[h].LineStyle.Color;
					b_.Width = f_[h].LineStyle.Thickness;
					b_.DashStyle = (global::System.Drawing.Drawing2D.DashStyle)f_[h].LineStyle.Pattern;
					b_.MiterLimit = f_[h].LineStyle.MiterLimit;
					b_.LineJoin = f_[h].LineStyle.LineJoin;
				}
			}
			if (a.Count > 1)
			{
				PointF[] k = (PointF[])a.ToArray(typeof(PointF));
				DrawPolyline(a_, b_, k);
			}
		}
		else
			DrawPolyline(a_, b_, d_);
	}

	void DrawClippedLines(System.Drawing.Graphics a_, System.Drawing.Pen b_, CoordinateMapper2 c_, DataPoint[] d_)
	{
		DataPoint[] a = c_.TransformToDoublePoints(d_);

		PointF[] b = ClipSegments(ChartPlotArea.Bounds, a);

		if (b != null)
		{
			// ClipSegments returns pairs of endpoints, one pair for each visible piece.
			for (int c = 0; c < b.Length; c += 2)
				a_.DrawLine(b_, b[c], b[c + 1]);
		}
	}

	void DrawStyledClippedLines(System.Drawing.Graphics a_, System.Drawing.Pen b_, CoordinateMapper2 c_, int d_, DataPoint[] e_, int[] f_, PointStyle[] g_, int[] h_)
	{
		if (e_.Length <= 1)
			return;
		if (g_ == null)
		{
			DrawClippedLines(a_, b_, c_, e_);
			return;
		}
		DataPoint[] a = c_.TransformToDoublePoints(e_);
		Rectangle b = ChartPlotArea.Bounds;

		double[] c = null;
		int d = -1;

		for (int e = 0; e < a.Length - 1; e++)
		{
			int f = -1;
			if (h_ != null)
			{
				int g = h_[f_[e]];
				if (g != -1)
					f = FindLineStyleIndex(d_, g, g_);
			}
			else
			{
				MapFilteredIndex(d_, f_[e], e_, ref c, ref d);
				f = FindLineStyleIndex(d_, f_[e], g_);
			}

			if (f != -1)
			{
				b_.Color = g_[f].LineStyle.Color;
				b_.Width = g_[f].LineStyle.Thickness;
				b_.DashStyle = (global::System.Drawing.Drawing2D.DashStyle)g_[f].LineStyle.Pattern;
				b_.MiterLimit = g_[f].LineStyle.MiterLimit;
				b_.LineJoin = g_[f].LineStyle.LineJoin;
			}

			DataPoint h = a[e];
			DataPoint i = a[e + 1];
			double j = h.X;
			double k = h.Y;
			double l = i.X;
			double m = i.Y;

			// Each segment is clipped on its own, so a segment that falls wholly outside the plot
			// is skipped.
			if (ChartMath.ClipLineSegmentInPlace(b, ref j, ref k, ref l, ref m))
				a_.DrawLine(b_, (float)j, (float)k, (float)l, (float)m);
		}
	}
}
