/*
 * Holds one chart series: its value arrays, styles, data label, histogram options and drawing
 * caches. Every setter that affects drawing goes through NotifyChanges into OnDataSeriesChanged.
 * That call clears the cached range, the cached fit results, each array's statistics and the
 * histogram bins, then raises DataSeriesChanged and tells the parent ChartData. Range queries
 * (MaxX, MinY and the Cached* wrappers) read DataStore, or the histogram bins when the owning
 * group is a histogram. RenderSeries checks the data and then picks one of four point-thinning
 * routines, which either draw a pixel polyline or return thinned data points, and caches the
 * result until the next change.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Xml;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The series keeps its values in DataStore and exposes them through six ChartDataArray views.
	/// The line, symbol and fill styles and the histogram options are created with this series as
	/// their change target.
	/// </summary>
	[TypeConverter(typeof(HiddenPropsTypeConverter))]
	public class ChartDataSeries : iNotifyChanges, ICloneable, ChartElement
	{
		/// <summary>
		/// Owning data object; null for a free-standing series. In that case OwnerGroup is null,
		/// DataHole is NaN, and NotifyChanges does anything only when DataSeriesChanged has
		/// handlers.
		/// </summary>
		internal ChartData _data;
		internal ChartLineStyle LineStyleValue;
		internal ChartSymbolStyle SymbolStyleValue;
		/// <summary>
		/// Holds the actual values. Each ChartDataArray below is built with this series and an
		/// index that selects which of the store's arrays it exposes.
		/// </summary>
		internal ChartSeriesData DataStore;
		internal ChartDataArray PointDataArray;
		internal ChartDataArray XArray;
		internal ChartDataArray YArray;
		internal ChartDataArray Y1Array;
		internal ChartDataArray Y2Array;
		internal ChartDataArray Y3Array;
		internal FitTypeEnum FitTypeValue;
		internal SeriesDisplayEnum DisplayValue;
		internal object TagValue;
		internal bool AutoEnumerateValue = false;

		internal FillStyle FillStyleValue = null;
		/// <summary>
		/// Minimum pixel step between kept points in DrawFit and DrawFitCollection; the PlotFilter
		/// setter keeps it within 1..10.
		/// </summary>
		internal int PlotFilterValue = 1;
		internal PlotFilterMethodEnum PlotFilterMethodValue;
		internal DataLabel DataLabelValue = new DataLabel();
		internal ChartHistogram HistogramValue;
		/// <summary>
		/// Histogram bins, built on demand by HasIntervalBins and dropped on every change
		/// notification.
		/// </summary>
		internal HistogramBins BinsValue;
		internal Rectangle BoundsValue = Rectangle.Empty;
		internal string TooltipTextValue = string.Empty;
		internal string TooltipTextLegendValue = string.Empty;
		/// <summary>
		/// Scratch list shared by the four fit routines. It collects points before they are copied
		/// into an array, is created with capacity 1000 on first use, and is emptied before each
		/// rebuild.
		/// </summary>
		private ArrayList m_sysa;
		/// <summary>
		/// Pixel polyline cached by DrawFit and DrawFitHistogram. Null means it is rebuilt on the
		/// next draw; ResetPointCache clears it.
		/// </summary>
		private Point[] mFitPoints;
		/// <summary>
		/// Thinned data-space points cached by DrawFitCollection and DrawFitCollectionHistogram;
		/// cleared together with mFitPoints.
		/// </summary>
		private DataPoint[] mFitValues;

		/// <summary>
		/// Binds the data label to the chart and resolves its style. A set StyleName selects the
		/// named style. An empty StyleName takes the default style and writes that style's name
		/// back into the label state. Does nothing without parent data. With parent data it reads
		/// OwnerGroup.Chart, so the group and chart must already exist.
		/// </summary>
		internal void ApplyDataLabelStyle()
		{
			if (_data != null)
			{
				C1Chart chart = this.OwnerGroup.Chart;
				DataLabelValue.LabelState.OwnerChart = chart;
				DataLabelValue.LabelState.AttachData.SetParentGroup(null);
				C1.Win.C1ChartBase.baseChartStyle s;
				if (DataLabelValue.StyleName.Length > 0)
				{
					s = chart.ChartLabels.StyleBase.GetStyleByName(DataLabelValue.StyleName);
					DataLabelValue.LabelState.ChangeStyle(s);
				}
				else
				{
					s = chart.ChartLabels.StyleBase.GetDefaultStyle(null);

					DataLabelValue.LabelState.StyleName = s.GetName();
					DataLabelValue.LabelState.ChangeStyle(s);
				}
			}
		}

		/// <summary>
		/// Formatter for data label text. It is kept between calls and cleared at the start of each
		/// LayoutDataLabels run, so values from an earlier series do not carry over.
		/// </summary>
		private NamedArgumentFormatter mContextUser = null;
		/// <summary>
		/// Formats and places one label per point that passes the label filter. Labels whose
		/// Compass2 is Auto are not drawn here: they become ArrangeItem entries in arrColl for
		/// later arrangement. Fixed-compass labels are drawn at once and their bounds are added to
		/// arrRend. A single LabelState object is reused for every point, so each point overwrites
		/// its text and point index before positioning.
		/// </summary>
		internal void LayoutDataLabels(
			Graphics g,
			Rectangle dataRect,
			int groupIndex,
			int seriesIndex,
			ArrayList arrColl,
			ArrayList arrRend)
		{
			if (DataLabelValue.Text.Length > 0 &&
				DataLabelValue.Visible)
			{
				ChartLabelCore l = DataLabelValue.LabelState;
				// The label is attached by data index; the group, series and point indices set
				// below tell AutoPosition which point to follow.
				l.ChartGeometry = AttachMethodEnum.DataIndex;

				l.AttachData.GroupIndex = groupIndex;
				l.AttachData.SeriesIndex = seriesIndex;

				if (mContextUser == null)
				{
					mContextUser = new NamedArgumentFormatter();
				}
				else
				{
					mContextUser.Clear();
				}
				// #TEXT and #ISERIES are the same for every point of this series, so they are set
				// once before the loop.
				mContextUser["#TEXT"] = this.Label;
				mContextUser["#ISERIES"] = seriesIndex;

				int pi;
				// The loop runs over PointData's length. The X and Y views are checked one by one
				// because any of them may be shorter.
				for (pi = 0; pi < PointData.Length; pi++)
				{
					// Filter thins the labels. With Filter 3, points 0, 3, 6 and so on are
					// labeled, and the rest are skipped.
					if (pi % DataLabelValue.Filter == 0)
					{
						mContextUser["#IPOINT"] = pi;
						// Each placeholder is assigned only when this point index exists in that
						// array; otherwise the entry keeps whatever the formatter held before.
						if (pi < X.Length)
						{
							mContextUser["#XVAL"] = X[pi];
						}
						if (pi < Y.Length)
						{
							mContextUser["#YVAL"] = Y[pi];

							// %YVAL is the point's share of the accumulated total, computed only
							// for Pie and Bar groups whose mapper is a GroupRenderer holding
							// accumulated values. Pie looks the total up by point index, Bar by
							// the point's X value, and a NaN X is skipped. Example: Y = 25 with a
							// total of 100 gives %YVAL = 0.25. When the total stays 0, %YVAL is
							// not assigned.
							double totalVal = 0d;
							Chart2DTypeEnum chartType = this.OwnerGroup.ChartType;
							if (chartType == Chart2DTypeEnum.Pie || chartType == Chart2DTypeEnum.Bar)
							{
								GroupRenderer cc = this.OwnerGroup.Mapper as GroupRenderer;
								if (cc != null && cc.Accumulated != null)
								{
									double xval = (chartType == Chart2DTypeEnum.Pie ? pi : this.X.GetDoubleElement(pi));

									if (!double.IsNaN(xval))
									{
										totalVal = cc.GetAccumulated(xval);
									}
								}
							}

							if (totalVal != 0d)
							{
								mContextUser["%YVAL"] = Y.GetDoubleElement(pi) / totalVal;
							}
						}
						if (pi < Y1.Length)
						{
							mContextUser["#Y1VAL"] = Y1[pi];
						}
						if (pi < Y2.Length)
						{
							mContextUser["#Y2VAL"] = Y2[pi];
						}
						if (pi < Y3.Length)
						{
							mContextUser["#Y3VAL"] = Y3[pi];
						}
						// The label text is a template: the formatter replaces names such as
						// #TEXT, #IPOINT, #XVAL or %YVAL with the values set above.
						l.m_text = mContextUser.Format(DataLabelValue.Text);

						l.AttachData.PointIndex = pi;
						// AutoPosition computes the anchor points, size and bounds for this point.
						// Only labels it reports as positioned are queued or drawn.
						l.AutoPosition(g, dataRect);
						if (l.isPositioned)
						{
							if (l.Compass2 == LabelCompassEnum.Auto)
							{
								// The arranger receives the second anchor point, the label size
								// and the text. Tag links the item back to the label state.
								ArrangeItem ja = new ArrangeItem(
									l.anchorPoints[1],
									l.Size,
									l.m_text);
								ja.Tag = l;
								arrColl.Add(ja);
							}
							else
							{
								arrRend.Add(l.Bounds);
								l.Draw(g, dataRect);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Gets a DataLabel object representing the label settings for the series.
		/// </summary>
		public DataLabel DataLabel
		{
			get
			{
				return DataLabelValue;
			}
		}

		/// <summary>
		/// Gets or sets the plot filter value.
		/// </summary>
		[LocalizedDescription("Gets or sets the plot filter value.")]
		[DefaultValue(1)]
		public int PlotFilter
		{
			get
			{
				return PlotFilterValue;
			}
			set
			{
				// Values outside 1..10 are ignored rather than clamped, so setting 0 or 11 leaves
				// the old value in place. A change raises NotifyChanges, which clears the cached
				// fit points.
				if (value < 1 || value > 10)
				{
					return;
				}
				if (PlotFilterValue != value)
				{
					PlotFilterValue = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the plot filter method.
		/// </summary>
		[LocalizedDescription("Gets or sets the plot filter method.")]
		[DefaultValue(PlotFilterMethodEnum.None)]
		public PlotFilterMethodEnum PlotFilterMethod
		{
			get
			{
				return PlotFilterMethodValue;
			}
			set
			{
				// Switching methods changes which fit routine RenderSeries uses; Alternative takes
				// effect only when the X values are sorted.
				if (PlotFilterMethodValue != value)
				{
					PlotFilterMethodValue = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Cached copies of MaxX, MinX, MaxY and MinY. UpdateCachedRange fills all four at once,
		/// and ResetCache marks them stale.
		/// </summary>
		internal bool RangeCached = false; // is data rect calculated?
		internal double CachedMaxXValue; // data rect
		internal double CachedMinXValue;
		internal double CachedMaxYValue;
		internal double CachedMinYValue;
		/// <summary>
		/// Each Cached* getter fills all four values on first read, so later reads do not rescan
		/// the data until the next change.
		/// </summary>
		internal double CachedMaxX
		{
			get
			{
				if (!RangeCached)
				{
					UpdateCachedRange();
				}
				return CachedMaxXValue;
			}
		}
		internal double CachedMinX
		{
			get
			{
				if (!RangeCached)
				{
					UpdateCachedRange();
				}
				return CachedMinXValue;
			}
		}
		internal double CachedMaxY
		{
			get
			{
				if (!RangeCached)
				{
					UpdateCachedRange();
				}
				return CachedMaxYValue;
			}
		}
		internal double CachedMinY
		{
			get
			{
				if (!RangeCached)
				{
					UpdateCachedRange();
				}
				return CachedMinYValue;
			}
		}
		/// <summary>
		/// Reads the four public range properties. On a histogram series this can build the bins
		/// through HasIntervalBins.
		/// </summary>
		internal void UpdateCachedRange()
		{
			CachedMaxXValue = MaxX;
			CachedMinXValue = MinX;
			CachedMaxYValue = MaxY;
			CachedMinYValue = MinY;
			RangeCached = true;
		}

		/// <summary>
		/// Gets or sets the fill style.
		/// </summary>
		[LocalizedDescription("Gets or sets the fill style.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public FillStyle FillStyle
		{
			get
			{
				return FillStyleValue;
			}
			set
			{
				if (FillStyleValue != value)
				{
					// The old fill style's changeNotifier is cleared before the new one is
					// attached, so edits to a replaced style no longer reach this series.
					if (FillStyleValue != null)
					{
						FillStyleValue.changeNotifier = null;
					}
					FillStyleValue = value;

					if (FillStyleValue != null)
					{
						FillStyleValue.changeNotifier = this;
					}
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the tooltip text.
		/// </summary>
		[LocalizedDescription("Gets or sets the tooltip text.")]
		public string TooltipText
		{
			get
			{
				return TooltipTextValue;
			}
			set
			{
				// Null is stored as an empty string, so the getter never returns null. This setter
				// raises no change notification.
				if (TooltipTextValue != value)
				{
					if (value == null)
					{
						TooltipTextValue = String.Empty;
					}
					else
					{
						TooltipTextValue = value;
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the legend tooltip text.
		/// </summary>
		[LocalizedDescription("Gets or sets the legend tooltip text.")]
		public string TooltipTextLegend
		{
			get
			{
				return TooltipTextLegendValue;
			}
			set
			{
				// Same null-to-empty rule as TooltipText, also without a change notification.
				if (TooltipTextLegendValue != value)
				{
					if (value == null)
					{
						TooltipTextLegendValue = String.Empty;
					}
					else
					{
						TooltipTextLegendValue = value;
					}
				}
			}
		}
		/// <summary>
		/// NaN when the series has no parent data; otherwise the parent's hole marker.
		/// ApplyAxisScale writes this value into log-scaled arrays for values that cannot be
		/// plotted.
		/// </summary>
		internal double DataHole
		{
			get
			{
				if (_data == null)
				{
					return double.NaN;
				}
				return _data.Hole;
			}
		}
		/// <summary>
		/// True when the owning group is a histogram and bins exist or can be built. Bins are built
		/// on first access and kept in BinsValue until OnDataSeriesChanged drops them. Automatic
		/// derives start and width from the histogram options; SemiAutomatic uses the configured
		/// start and width; XDataBoundaries uses the X values as bin edges. Any other method
		/// returns false and leaves BinsValue null, so the next call tries again.
		/// </summary>
		internal bool HasIntervalBins
		{
			get
			{
				if (OwnerGroup == null)
				{
					return false;
				}
				bool res = OwnerGroup.IsHistogram;
				if (res && BinsValue == null)
				{
					// -1 tells HistogramBins that there is no normalization.
					double normInt = (OwnerGroup.Histogram.Normalized ? OwnerGroup.Histogram.NormalizationInterval : -1);

					// Interval settings come from this series' Histogram object, while the
					// normalization flag and interval come from the group's Histogram.
					ChartHistogram hist = this.Histogram;
					IntervalMethodEnum method = hist.IntervalCreationMethod;
					switch (method)
					{
						case IntervalMethodEnum.Automatic:
							double start;
							double width;

							hist.CalculateIntervalRange(out start, out width);
							BinsValue = new HistogramBins(DataStore.yValues, start, width, hist.IntervalNumber, normInt);
							break;
						case IntervalMethodEnum.SemiAutomatic:
							BinsValue = new HistogramBins(DataStore.yValues, hist.IntervalStart, hist.IntervalWidth, hist.IntervalNumber, normInt);
							break;
						case IntervalMethodEnum.XDataBoundaries:
							BinsValue = new HistogramBins(DataStore.yValues, DataStore.xValues, normInt);
							break;
						default:
							res = false;
							break;
					}
				}
				return res;
			}
		}

		/// <summary>
		/// Gets the histogram options.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ChartHistogram Histogram
		{
			get
			{
				return HistogramValue;
			}
			// The new options object is pointed back at this series, and a change is reported
			// unconditionally.
			set
			{
				HistogramValue = value;
				HistogramValue.dataSeries = this;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Shared constructor body. It creates the data store first, then the six array views bound
		/// to it, then the line, symbol, fill and histogram objects, each tied to this series.
		/// FillStyleValue is therefore non-null after construction, even though its field
		/// initializer is null.
		/// </summary>
		private void Initialize(ChartData parent)
		{
			_data = parent;
			DataStore = new ChartSeriesData(this);
			LineStyleValue = new ChartLineStyle((iNotifyChanges)this);
			SymbolStyleValue = new ChartSymbolStyle((iNotifyChanges)this);
			PointDataArray = new ChartDataArray(this, ChartSeriesData._arrayIndexEnum.PointData);
			XArray = new ChartDataArray(this, ChartSeriesData._arrayIndexEnum.X);
			YArray = new ChartDataArray(this, ChartSeriesData._arrayIndexEnum.Y);
			Y1Array = new ChartDataArray(this, ChartSeriesData._arrayIndexEnum.Y1);
			Y2Array = new ChartDataArray(this, ChartSeriesData._arrayIndexEnum.Y2);
			Y3Array = new ChartDataArray(this, ChartSeriesData._arrayIndexEnum.Y3);
			FillStyleValue = new FillStyle((iNotifyChanges)this);
			HistogramValue = new ChartHistogram(this);
		}
		internal String LabelText = "";
		internal bool LegendEntryValue = true;

		/// <summary>
		/// Constructs a new ChartDataSeries.
		/// </summary>
		public ChartDataSeries()
		{
			Initialize(null);
		}

		/// <summary>
		/// Constructs a new ChartDataSeries.
		/// </summary>
		/// <param name="parent">Parent data object.</param>
		public ChartDataSeries(ChartData parent)
		{
			Initialize(parent);
		}


		/// <summary> 
		/// Occurs when the value of the DataSeries property changes.
		/// </summary>
		public event ChartDataSeriesEventHandler DataSeriesChanged;

		/// <summary>
		/// Marks the cached range stale and clears DataStore.isChecked.
		/// </summary>
		internal void ResetCache()
		{
			RangeCached = false;
			if (DataStore != null)
			{
				DataStore.isChecked = false;
			}
		}

		/// <summary>
		/// Raises the DataSeriesChanged event if it is not suspended. 
		/// </summary>
		[EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public virtual void OnDataSeriesChanged(ChartDataSeriesEventArgs e)
		{
			// Caches are cleared before any handler runs. A handler that reads MaxX, Length or
			// HasIntervalBins therefore sees values computed from the current data.
			ResetCache();
			ResetPointCache();
			ResetRenderer();

			if (BinsValue != null)
			{
				BinsValue = null;
			}
			if (DataSeriesChanged != null)
			{
				DataSeriesChanged(this, e);
			}
			if (_data != null)
			{
				_data.NotifyChanges(); // This just tells parent object (ChartDataCollection) to fire it's own change notificaton.
			}
		}

		/// <summary>
		/// Notifies that a property has changed. 
		/// </summary>
		[EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public virtual void NotifyChanges()
		{
			// OnDataSeriesChanged runs only when something can observe it: a DataSeriesChanged
			// handler or a parent data object. A detached series with no handlers therefore also
			// skips the cache resets.
			if (DataSeriesChanged != null ||
				_data != null)
			{
				ChartDataSeriesEventArgs args = new ChartDataSeriesEventArgs();
				OnDataSeriesChanged(args);
			}

		}

		/// <summary>
		/// Clears the statistics held by all six array views.
		/// </summary>
		private void ResetRenderer()
		{
			this.XArray.ResetStatistics();
			this.YArray.ResetStatistics();
			this.Y1Array.ResetStatistics();
			this.Y2Array.ResetStatistics();
			this.Y3Array.ResetStatistics();
			this.PointDataArray.ResetStatistics();
		}

		/// <summary>
		/// Assigning a parent does not raise a change notification.
		/// </summary>
		internal ChartData ParentData
		{
			get
			{
				return _data;
			}
			set
			{
				_data = value;
			}
		}
		/// <summary>
		/// A series reaches its group only through its parent data; a detached series has no group.
		/// </summary>
		internal ChartGroup OwnerGroup
		{
			get
			{
				if (_data == null)
				{
					return null;
				}
				return _data.Group;
			}
		}

		/// <summary> 
		/// Occurs when the series is drawing.
		/// </summary>
		[LocalizedDescription("Occurs when the series is drawing.")]
		public event DrawSeriesEventHandler Draw;

		/// <summary> 
		/// Occurs after the series was drawn.
		/// </summary>
		[LocalizedDescription("Occurs after the series was drawn.")]
		public event PostDrawSeriesEventHandler PostDraw;

		/// <summary>
		/// Tells callers whether Draw has subscribers. RaiseDraw invokes the event directly, so
		/// callers test this first.
		/// </summary>
		internal bool HasDrawHandlers
		{
			get
			{
				return Draw != null;
			}
		}
		/// <summary>
		/// Same check for PostDraw before RaisePostDraw.
		/// </summary>
		internal bool HasPostDrawHandlers
		{
			get
			{
				return PostDraw != null;
			}
		}

		/// <summary>
		/// Calls CompleteRenderer on the chart, runs the handlers, then decrements the chart's
		/// _renderBorrow. The return value is the Cancel flag as the handlers left it.
		/// </summary>
		internal bool RaiseDraw(DrawSeriesEventArgs e)
		{
			C1Chart chart = OwnerGroup.Chart;
			chart.CompleteRenderer();
			Draw(this, e);
			chart._renderBorrow--;
			return e.Cancel;
		}

		/// <summary>
		/// Same sequence as RaiseDraw, with no cancel result.
		/// </summary>
		internal void RaisePostDraw(PostDrawSeriesEventArgs e)
		{
			C1Chart chart = OwnerGroup.Chart;
			chart.CompleteRenderer();
			PostDraw(this, e);
			chart._renderBorrow--;
		}

		/// <summary>
		/// Gets the chart group.
		/// </summary>
		[LocalizedDescription("Gets the chart group.")]
		[Browsable(false)]
		public ChartGroup Group
		{
			get
			{
				return OwnerGroup;
			}
		}

		/// <summary>
		/// Gets or sets the series label.
		/// </summary>
		[LocalizedDescription("Gets or sets the series label.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public string Label
		{
			get
			{
				return LabelText;
			}
			// The parent's legend list is revalidated before the change notification, so the
			// legend sees the new text when the change propagates.
			set
			{
				if (LabelText != value)
				{
					LabelText = value;
					if (_data != null)
					{
						_data.SeriesList.ValidateLegends();
					}
					NotifyChanges();
				}
			}
		}


		internal int OffsetValue = 0;
		/// <summary>
		/// Gets or sets the series offset for appropriate charts
		/// </summary>
		[LocalizedDescription("Gets or sets the series offset for appropriate charts")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public int Offset
		{
			get
			{
				return OffsetValue;
			}
			set
			{
				// Out-of-range values are clamped, not rejected: -5 becomes 0 and 150 becomes 120.
				// A notification is raised only when the clamped value differs from the current
				// one.
				if (value < 0)
				{
					value = 0;
				}
				else if (value > 120)
				{
					value = 120;
				}

				if (value != OffsetValue)
				{
					OffsetValue = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Returns the store's points in sorted order.
		/// </summary>
		internal DataPoint[] GetDataPoints()
		{
			return DataStore.GetSortedPoints();
		}

		internal double[,] GetRawMatrix()
		{
			return DataStore.GetValueMatrix();
		}

		/// <summary>
		/// Y selects one of DataStore's arrays by index; C1ChartDataConverter turns its contents
		/// into a double array.
		/// </summary>
		internal double[] GetValueArray(int Y)
		{
			return new C1ChartDataConverter(DataStore[Y]).DoubleValArray;
		}

		/// <summary>
		/// Gets the number of points in the series
		/// </summary>
		[LocalizedDescription("Gets the number of points in the series")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedCategory("Data")]
		public int Length
		{
			get
			{
				// Taken from DataStore's count, not from the length of any single array view.
				return DataStore.Count;
			}
		}

		/// <summary>
		/// Gets the current series
		/// </summary>
		[LocalizedDescription("Gets the current series")]
		[TypeConverter(typeof(System.ComponentModel.TypeConverter))]
		[Browsable(true)]
		[EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		[LocalizedCategory("Data")]
		public ChartDataSeries SeriesData
		{
			get
			{
				return this;
			}
		}


		/// <summary>
		/// Gets the ChartDataArray object for the PointF data
		/// </summary>
		[LocalizedDescription("Gets the ChartDataArray object for the PointF data")]
		[LocalizedCategory("Data")]
		[RefreshProperties(RefreshProperties.All)]
		// The points are the X and Y arrays seen together; those are saved, so the points are not.
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ChartDataArray PointData
		{
			get
			{
				return PointDataArray;
			}
		}

		/// <summary>
		/// Gets the ChartDataArray object for the X data
		/// </summary>
		[LocalizedDescription("Gets the ChartDataArray object for the X data")]
		[LocalizedCategory("Data")]
		[RefreshProperties(RefreshProperties.All)]
		public ChartDataArray X
		{
			get
			{
				return XArray;
			}
		}

		/// <summary>
		/// Gets the ChartDataArray object for the Y data
		/// </summary>
		[LocalizedDescription("Gets the ChartDataArray object for the Y data")]
		[LocalizedCategory("Data")]
		[RefreshProperties(RefreshProperties.All)]
		public ChartDataArray Y
		{
			get
			{
				return YArray;
			}
		}

		/// <summary>
		/// Gets the ChartDataArray object for the Y1 data
		/// </summary>
		[LocalizedDescription("Gets the ChartDataArray object for the Y1 data")]
		[LocalizedCategory("Data")]
		[RefreshProperties(RefreshProperties.All)]
		public ChartDataArray Y1
		{
			get
			{
				return Y1Array;
			}
		}

		/// <summary>
		/// Gets the ChartDataArray object for the Y2 data
		/// </summary>
		[LocalizedDescription("Gets the ChartDataArray object for the Y2 data")]
		[LocalizedCategory("Data")]
		[RefreshProperties(RefreshProperties.All)]
		public ChartDataArray Y2
		{
			get
			{
				return Y2Array;
			}
		}

		/// <summary>
		/// Gets the ChartDataArray object for the Y3 data
		/// </summary>
		[LocalizedDescription("Gets the ChartDataArray object for the Y3 data")]
		[LocalizedCategory("Data")]
		[RefreshProperties(RefreshProperties.All)]
		public ChartDataArray Y3
		{
			get
			{
				return Y3Array;
			}
		}

		/// <summary>
		/// Returns true if Hole value passed as argument is considered as Hole Code
		/// </summary>
		/// <param name="x">Value to check</param>
		public bool IsHole(double x)
		{
			// NaN and both infinities always count as holes, as does a value equal to the parent's
			// Hole marker. Because it reads _data.Hole directly, the series needs parent data for
			// finite values.
			return (double.IsNaN(x) || double.IsInfinity(x) ||
				x == _data.Hole);
		}

		/// <summary>
		/// Called within MaxX and MaxY to retrieve the maximum X and Y values of the
		/// series for a given data index array
		/// </summary>
		/// <param name="a">Index array</param>
		/// <param name="hole">Hole value</param>
		/// <returns></returns>
		internal double ComputeMax(double[] a, object hole)
		{
			// A series without a store reports NaN. Otherwise the store scans array a and is given
			// the array's hole marker.
			if (DataStore == null)
			{
				return double.NaN;
			}
			return DataStore.GetMaxValue(a, hole);
		}

		/// <summary>
		/// Minimum counterpart of ComputeMax, with the same NaN result when there is no store.
		/// </summary>
		internal double ComputeMin(double[] a, object hole)
		{
			if (DataStore == null)
			{
				return double.NaN;
			}
			return DataStore.GetMinValue(a, hole);
		}

		/// <summary>
		/// Returns the maximum X value of the series point data array
		/// </summary>
		[LocalizedDescription("Returns the maximum X value of the series point data array")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedCategory("Data")]
		public double MaxX
		{
			get
			{
				// For a histogram the X range is the span of the bin edges, not the raw X values.
				if (HasIntervalBins)
				{
					return BinsValue.GetMaxBound();
				}
				return ComputeMax(DataStore.XValues, XArray.Hole);
			}
		}

		/// <summary>
		/// Returns the minimum X value of the series point data array
		/// </summary>
		[LocalizedDescription("Returns the minimum X value of the series point data array")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedCategory("Data")]
		public double MinX
		{
			get
			{
				if (HasIntervalBins)
				{
					return BinsValue.GetMinBound();
				}
				return ComputeMin(DataStore.XValues, XArray.Hole);
			}
		}

		/// <summary>
		/// Returns the maximum Y value of the series point data array
		/// </summary>
		[LocalizedDescription("Returns the maximum Y value of the series point data array")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedCategory("Data")]
		public double MaxY
		{
			get
			{
				if (HasIntervalBins)
				{
					// For a histogram the Y range is the largest bin count.
					return BinsValue.GetMaxCount();
				}
				// The Y1, Y2 and Y3 maxima are folded in by ValuesPerPoint: 2 adds Y1, 3 adds Y2,
				// 4 adds Y3. Example: ValuesPerPoint 3 with maxima Y 10, Y1 12, Y2 8 gives 12. The
				// extra arrays count only when the series has parent data. A NaN from Y stays NaN,
				// because every comparison against NaN is false.
				double result = ComputeMax(DataStore.YValues, YArray.Hole);
				double oldRes;
				if (_data != null)
				{
					int nY = DataStore.ValuesPerPoint;
					if (nY > 1)
					{
						oldRes = ComputeMax(DataStore.Y1Values, Y1Array.Hole);
						if (oldRes > result)
						{
							result = oldRes;
						}
						if (nY > 2)
						{
							oldRes = ComputeMax(DataStore.Y2Values, Y2Array.Hole);
							if (oldRes > result)
							{
								result = oldRes;
							}
							if (nY > 3)
							{
								oldRes = ComputeMax(DataStore.Y3Values, Y3Array.Hole);
								if (oldRes > result)
								{
									result = oldRes;
								}
							}
						}
					}

				}
				return result;
			}
		}

		/// <summary>
		/// Returns the minimum Y value of the series point data array
		/// </summary>
		[LocalizedDescription("Returns the minimum Y value of the series point data array")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedCategory("Data")]
		public double MinY
		{
			get
			{
				if (HasIntervalBins)
				{
					// For a histogram the lower Y bound is the smallest bin count.
					return BinsValue.GetMinCount();
				}
				// Mirrors MaxY. With ValuesPerPoint 2, Y min 3 and Y1 min 1 give 1.
				double result = ComputeMin(DataStore.YValues, YArray.Hole);
				double oldRes;
				if (_data != null)
				{
					int nY = DataStore.ValuesPerPoint;
					if (nY > 1)
					{
						oldRes = ComputeMin(DataStore.Y1Values, Y1Array.Hole);
						if (oldRes < result)
						{
							result = oldRes;
						}
						if (nY > 2)
						{
							oldRes = ComputeMin(DataStore.Y2Values, Y2Array.Hole);
							if (oldRes < result)
							{
								result = oldRes;
							}
							if (nY > 3)
							{
								oldRes = ComputeMin(DataStore.Y3Values, Y3Array.Hole);
								if (oldRes < result)
								{
									result = oldRes;
								}
							}
						}
					}

				}
				return result;
			}
		}

		/// <summary>
		/// Gets or sets the line style
		/// </summary>
		[LocalizedDescription("Gets or sets the line style")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public ChartLineStyle LineStyle
		{
			get
			{
				return LineStyleValue;
			}
			set
			{
				// The old style is detached by clearing its _series field. The new style is
				// attached and its mCalculated flag is reset before the change notification.
				if (LineStyleValue != value)
				{
					if (LineStyleValue != null)
					{
						LineStyleValue._series = null;
					}
					LineStyleValue = value;

					if (LineStyleValue != null)
					{
						LineStyleValue._series = this;
						LineStyleValue.mCalculated = false;
					}
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the symbol style
		/// </summary>
		[LocalizedDescription("Gets or sets the symbol style")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public ChartSymbolStyle SymbolStyle
		{
			get
			{
				return SymbolStyleValue;
			}
			set
			{
				// Same detach-then-attach order as LineStyle.
				if (SymbolStyleValue != value)
				{
					if (SymbolStyleValue != null)
					{
						SymbolStyleValue._series = null;
					}
					SymbolStyleValue = value;
					if (SymbolStyleValue != null)
					{
						SymbolStyleValue._series = this;
					}
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the curve fit type
		/// </summary>
		[LocalizedDescription("Gets or sets the curve fit type")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(FitTypeEnum.Line)]
		public FitTypeEnum FitType
		{
			get
			{
				return FitTypeValue;
			}
			set
			{
				// Unlike most setters here, it notifies even when the value is unchanged, so the
				// caches are cleared on every assignment.
				FitTypeValue = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Get or sets the display of the series
		/// </summary>
		[LocalizedDescription("Get or sets the display of the series")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(SeriesDisplayEnum.Show)]
		public SeriesDisplayEnum Display
		{
			get
			{
				return DisplayValue;
			}
			set
			{
				// Also notifies on every assignment, whether or not the value changed.
				DisplayValue = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets whether the series appears in the legend
		/// </summary>
		[LocalizedDescription("Gets or sets whether the series appears in the legend")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(true)]
		public bool LegendEntry
		{
			get
			{
				return LegendEntryValue;
			}
			set
			{
				// Notifies only on a real change.
				if (LegendEntryValue != value)
				{
					LegendEntryValue = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets user data for the series.
		/// </summary>
		[LocalizedDescription("Gets or sets user data for the series.")]
		[TypeConverter(typeof(StringConverter))]
		[LocalizedCategory("Data")]
		public object Tag
		{
			get
			{
				return TagValue;
			}
			// Stored as-is with no change notification.
			set
			{
				TagValue = value;
			}
		}

		/// <summary>
		/// Called to return a String used as a position holder in the legend when LegendEntry is 
		/// true.
		/// </summary>
		/// <returns></returns>
		public override String ToString()
		{
			// Returns the label for the legend placeholder, or an empty string when the label is
			// null.
			if (LabelText != null)
			{
				return LabelText;
			}
			return String.Empty;
		}

		/// <summary>
		/// Creates a deep copy of an existing ChartDataSeries instance.
		/// </summary>
		/// <returns>Returns a ChartDataSeries.</returns>
		public virtual Object Clone()
		{
			// Copies the line and symbol style values, fit type, label, legend flag, offset,
			// display, auto-enumeration and fill style into a new detached series. Data values,
			// tag, tooltips, data label, plot filter settings and histogram options are not
			// copied, and the clone has no parent data.
			ChartDataSeries cloneSeries = new ChartDataSeries();
			// The line color goes through the public Color setter, then isActualColor is set true
			// and mCalculated false directly on the copy.
			cloneSeries.LineStyleValue.Color = this.LineStyleValue.color;
			cloneSeries.LineStyleValue.mPattern = this.LineStyleValue.mPattern;
			cloneSeries.LineStyleValue.mThickness = this.LineStyleValue.mThickness;
			cloneSeries.LineStyleValue.isActualColor = true;
			cloneSeries.LineStyleValue.mCalculated = false;
			cloneSeries.LineStyleValue.mVisible = this.LineStyleValue.mVisible;
			cloneSeries.LineStyleValue.mJoin = this.LineStyleValue.mJoin;
			cloneSeries.SymbolStyleValue.Color = this.SymbolStyleValue.Color;
			cloneSeries.SymbolStyleValue.Shape = this.SymbolStyleValue.Shape;
			cloneSeries.SymbolStyleValue.Size = this.SymbolStyleValue.Size;
			cloneSeries.SymbolStyleValue.OutlineColor = this.SymbolStyleValue.OutlineColor;
			cloneSeries.SymbolStyleValue.OutlineWidth = this.SymbolStyleValue.OutlineWidth;
			cloneSeries.FitTypeValue = this.FitTypeValue;
			cloneSeries.LabelText = this.LabelText;
			cloneSeries.LegendEntryValue = this.LegendEntryValue;
			cloneSeries.OffsetValue = this.OffsetValue;
			cloneSeries.DisplayValue = this.DisplayValue;
			cloneSeries.AutoEnumerateValue = this.AutoEnumerateValue;
			// CopyFrom fills the clone's own fill style object, created by its constructor, rather
			// than sharing this series' instance.
			cloneSeries.FillStyleValue.CopyFrom(this.FillStyleValue);
			return cloneSeries;
		}

		/// <summary>
		/// Gets or sets whether the X values of the series are automatically set to their index value
		/// </summary>
		[LocalizedDescription("Gets or sets whether the X values of the series are automatically set to their index value")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(false)]
		public bool AutoEnumerate
		{
			get
			{
				return AutoEnumerateValue;
			}
			set
			{
				if (AutoEnumerateValue != value)
				{
					AutoEnumerateValue = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Wraps the series in a DataSeriesSerializer, writes it to a memory stream, rewinds, and
		/// reads the whole stream back as a string.
		/// </summary>
		internal String SerializeToXml()
		{
			DataSeriesSerializer obj = new DataSeriesSerializer(this);

			MemoryStream m = new MemoryStream();
			ObjectXmlSerializer s = new ObjectXmlSerializer();
			XmlTextWriter xmlWriter;
			String res = "";
			s.WriteToStreamWithWriter(m, obj, null, out xmlWriter);
			// The writer leaves the stream position at the end, so it must be rewound before
			// reading.
			m.Seek(0, SeekOrigin.Begin);
			StreamReader stremReader = new StreamReader(m);
			res = stremReader.ReadToEnd();
			stremReader.Close();
			xmlWriter.Close();
			return res;
		}

		/// <summary>
		/// Null or empty input is ignored. Otherwise the text is written into a memory stream,
		/// flushed, rewound and parsed. A non-null result copies its settings onto this series
		/// through SetChartDataSeries.
		/// </summary>
		internal void DeserializeFromXml(String src)
		{
			if (src != null && src.Length > 0)
			{
				MemoryStream m = new MemoryStream();
				StreamWriter stremWriter = new StreamWriter(m);

				stremWriter.Write(src);
				// Without the flush, the text could still sit in the writer's buffer and the
				// stream would be read empty.
				stremWriter.Flush();
				m.Seek(0, SeekOrigin.Begin);

				ObjectXmlSerializer s = new ObjectXmlSerializer();
				DataSeriesSerializer ser = (DataSeriesSerializer)s.ReadFromStream(m, typeof(DataSeriesSerializer));

				stremWriter.Close();
				m.Close();
				if (ser != null)
				{
					ser.SetChartDataSeries(this);
				}
			}
		}

		internal bool IsParentLinear
		{
			get
			{
				// Linear: the X axis the series is drawn against is not logarithmic.
				return (ParentData != null && ParentData.ChartControl != null && !ParentData.ChartControl.ChartArea.AxisX.IsLogarithmic);
			}
		}

		/// <summary>
		/// Invalidates the fit points/values and recalculates upon next draw
		/// </summary>
		internal void ResetPointCache()
		{
			// Both caches are cleared together, because RenderSeries may use either, depending on
			// symbols, holes and plot filter method.
			mFitPoints = null;
			mFitValues = null;
		}

		/// <summary>
		/// Filters the double value passed in according to the appropriate min/max values of the 
		/// axis passed in.
		/// </summary>
		/// <param name="dArray">Array of double values to convert</param>
		/// <param name="axX">Transform for the X axis to look at for min/max values</param>
		/// <returns>double</returns>
		internal double[] ApplyAxisScale(double[] dArray, ChartAxis axX)
		{
			// Works in place and returns the same array, so callers clone DataStore arrays before
			// passing them in. It acts only when the axis is logarithmic; then any hole or any
			// value of 0 or below becomes DataHole. Example: on a log axis, -3 and 0 both become
			// the hole marker.
			for (int i = 0; i < dArray.Length; i++)
			{
				if (axX.LogScale)
				{
					if (!IsHole(dArray[i]) && (dArray[i] > 0))
					{
						dArray[i] = axX.ToLogScale(dArray[i]);
					}
					else
					{
						dArray[i] = DataHole;
					}
				}
			}
			return dArray;
		}

		/// <summary>
		/// Builds and draws a pixel polyline for the visible part of the series. Each value maps to
		/// pixels as scale * value + offset. When the mapper IsSwapped, Y data feeds pixel X and X
		/// data feeds pixel Y. Holes are skipped, and a point is kept only when it moves at least
		/// PlotFilter pixels on either axis from the last kept point. The result is cached in
		/// mFitPoints and needs two or more points to draw.
		/// </summary>
		private void DrawFit(Graphics g, Pen p, CoordinateMapper ax)
		{
			if (mFitPoints == null)
			{
				if (m_sysa == null)
				{
					m_sysa = new ArrayList(1000);
				}
				m_sysa.Clear();

				double sc_x = ax.ScaleX;
				double ct_x = ax.OffsetX;
				double sc_y = ax.ScaleY;
				double ct_y = ax.OffsetY;
				float filter = this.PlotFilterValue;

				double[] dataX = DataStore.xValues;
				double[] dataY = DataStore.yValues;
				int xlen = Math.Min(dataX.Length, dataY.Length);
				if (xlen == 0)
				{
					return;
				}
				int startIndex;
				int lastIndex;

				startIndex = 0;
				lastIndex = xlen - 1;
				// With sorted X values, the index range is narrowed to the X scale's visible
				// minimum and maximum. A -1 from either search, or an inverted range, means
				// nothing is visible.
				if (DataStore.isXSorted)
				{
					startIndex = ChartMath.FindFloorIndex(dataX, ax.XScale.Minimum);
					lastIndex = ChartMath.FindCeilIndex(dataX, ax.XScale.Maximum);

					if (startIndex == -1 || lastIndex == -1 || lastIndex < startIndex)
					{
						return;
					}
				}
				else if (DataStore.isYSorted)
				{
					startIndex = ChartMath.FindFloorIndex(dataY, ax.YScale.Minimum);
					lastIndex = ChartMath.FindCeilIndex(dataY, ax.YScale.Maximum);

					if (startIndex == -1 || lastIndex == -1 || lastIndex < startIndex)
					{
						return;
					}
				}

				// The array is cloned before log conversion because ApplyAxisScale writes in place
				// and DataStore's arrays must keep raw values.
				if (ax.XScale.LogScale)
				{
					dataX = dataX.Clone() as double[];
					dataX = ApplyAxisScale(dataX, ax.XScale);
				}
				if (ax.YScale.LogScale)
				{
					dataY = dataY.Clone() as double[];
					dataY = ApplyAxisScale(dataY, ax.YScale);
				}

				// Leading holes are skipped so that the first kept point is a real value.
				while (startIndex <= lastIndex)
				{
					if (!(IsHole(dataX[startIndex]) || IsHole(dataY[startIndex])))
					{
						break;
					}
					startIndex++;
				}
				if (startIndex > lastIndex)
				{
					return;
				}

				if (ax.IsSwapped)
				{
					int tempx = (int)Math.Round(sc_x * dataY[startIndex] + ct_x);
					int tempy = (int)Math.Round(sc_y * dataX[startIndex] + ct_y);
					Point lastPoint = new Point(tempx, tempy);
					m_sysa.Add(lastPoint);
					for (int i = startIndex + 1; i <= lastIndex; i++)
					{
						if (!(IsHole(dataX[i]) || IsHole(dataY[i])))
						{
							tempx = (int)Math.Round(sc_x * dataY[i] + ct_x);
							tempy = (int)Math.Round(sc_y * dataX[i] + ct_y);

							int cx = tempx - lastPoint.X;
							if (cx < 0) { cx = -cx; }
							int cy = tempy - lastPoint.Y;
							if (cy < 0) { cy = -cy; }

							// Example with filter 2 and last kept point (100,50): (101,51) moves 1
							// on each axis and is dropped; (102,50) moves 2 in X, so it is kept
							// and becomes the new reference.
							if ((cx >= filter) || (cy >= filter))
							{
								lastPoint = new Point(tempx, tempy);
								m_sysa.Add(lastPoint);
							}
						}
					}
				}
				else
				{
					int tempx = (int)Math.Round(sc_x * dataX[startIndex] + ct_x);
					int tempy = (int)Math.Round(sc_y * dataY[startIndex] + ct_y);
					Point lastPoint = new Point(tempx, tempy);
					m_sysa.Add(lastPoint);
					for (int i = startIndex + 1; i <= lastIndex; i++)
					{
						if (!(IsHole(dataX[i]) || IsHole(dataY[i])))
						{
							tempx = (int)Math.Round(sc_x * dataX[i] + ct_x);
							tempy = (int)Math.Round(sc_y * dataY[i] + ct_y);

							int cx = tempx - lastPoint.X;
							if (cx < 0) { cx = -cx; }
							int cy = tempy - lastPoint.Y;
							if (cy < 0) { cy = -cy; }

							if ((cx >= filter) || (cy >= filter))
							{
								lastPoint = new Point(tempx, tempy);
								m_sysa.Add(lastPoint);
							}
						}
					}
				}
				// A single-point result leaves mFitPoints null, so the next call recomputes it.
				if (m_sysa.Count > 1)
				{
					mFitPoints = new Point[m_sysa.Count];
					m_sysa.CopyTo(mFitPoints);
				}
			}

			if ((mFitPoints != null) && (mFitPoints.Length > 1) && p != null)
			{
				g.DrawLines(p, mFitPoints);
			}
		}

		/// <summary>
		/// Uses the same windowing and PlotFilter thinning as DrawFit, but returns the original
		/// data values of the kept points. Pixel positions serve only to measure the thinning
		/// distance. Holes are not tested here: every index in range takes part in the distance
		/// check. The result is cached in mFitValues even when it holds one point.
		/// </summary>
		private DataPoint[] DrawFitCollection(CoordinateMapper ax)
		{
			if (mFitValues == null)
			{
				if (m_sysa == null)
				{
					m_sysa = new ArrayList(1000);
				}
				m_sysa.Clear();

				double sc_x = ax.ScaleX;
				double ct_x = ax.OffsetX;
				double sc_y = ax.ScaleY;
				double ct_y = ax.OffsetY;
				float filter = this.PlotFilterValue;

				double[] dataX = DataStore.xValues;
				double[] dataY = DataStore.yValues;
				int xlen = Math.Min(dataX.Length, dataY.Length);
				if (xlen == 0)
				{
					// An empty array, not null, signals that there is nothing to show.
					return new DataPoint[0];
				}
				int startIndex;
				int lastIndex;

				startIndex = 0;
				lastIndex = xlen - 1;
				if (DataStore.isXSorted)
				{
					startIndex = ChartMath.FindFloorIndex(dataX, ax.XScale.Minimum);
					lastIndex = ChartMath.FindCeilIndex(dataX, ax.XScale.Maximum);

					if (startIndex == -1 || lastIndex == -1 || lastIndex < startIndex)
					{
						return new DataPoint[0];
					}
				}
				else if (DataStore.isYSorted)
				{
					startIndex = ChartMath.FindFloorIndex(dataY, ax.YScale.Minimum);
					lastIndex = ChartMath.FindCeilIndex(dataY, ax.YScale.Maximum);

					if (startIndex == -1 || lastIndex == -1 || lastIndex < startIndex)
					{
						return new DataPoint[0];
					}
				}

				// px and py are the pixel-mapping inputs; dataX and dataY stay raw so the returned
				// points hold the stored values.
				double[] px = dataX;
				double[] py = dataY;
				if (ax.XScale.LogScale)
				{
					px = dataX.Clone() as double[];
					px = ApplyAxisScale(px, ax.XScale);
				}
				if (ax.YScale.LogScale)
				{
					py = dataY.Clone() as double[];
					py = ApplyAxisScale(py, ax.YScale);
				}

				if (ax.IsSwapped)
				{
					int tempx = (int)Math.Round(sc_x * py[startIndex] + ct_x);
					int tempy = (int)Math.Round(sc_y * px[startIndex] + ct_y);
					Point lastPoint = new Point(tempx, tempy);
					m_sysa.Add(new DataPoint(dataX[startIndex], dataY[startIndex]));
					for (int i = startIndex + 1; i <= lastIndex; i++)
					{
						tempx = (int)Math.Round(sc_x * py[i] + ct_x);
						tempy = (int)Math.Round(sc_y * px[i] + ct_y);

						int cx = tempx - lastPoint.X;
						if (cx < 0) { cx = -cx; }
						int cy = tempy - lastPoint.Y;
						if (cy < 0) { cy = -cy; }

						if ((cx >= filter) || (cy >= filter))
						{
							lastPoint = new Point(tempx, tempy);
							m_sysa.Add(new DataPoint(dataX[i], dataY[i]));
						}
					}
				}
				else
				{
					int tempx = (int)Math.Round(sc_x * px[startIndex] + ct_x);
					int tempy = (int)Math.Round(sc_y * py[startIndex] + ct_y);
					Point lastPoint = new Point(tempx, tempy);
					m_sysa.Add(new DataPoint(dataX[startIndex], dataY[startIndex]));
					for (int i = startIndex + 1; i <= lastIndex; i++)
					{
						tempx = (int)Math.Round(sc_x * px[i] + ct_x);
						tempy = (int)Math.Round(sc_y * py[i] + ct_y);

						int cx = tempx - lastPoint.X;
						if (cx < 0) { cx = -cx; }
						int cy = tempy - lastPoint.Y;
						if (cy < 0) { cy = -cy; }

						if ((cx >= filter) || (cy >= filter))
						{
							lastPoint = new Point(tempx, tempy);
							m_sysa.Add(new DataPoint(dataX[i], dataY[i]));
						}
					}
				}
				mFitValues = new DataPoint[m_sysa.Count];
				m_sysa.CopyTo(mFitValues);
			}
			return mFitValues;
		}

		/// <summary>
		/// Alternative drawing for dense sorted data that merges points closer than one pixel.
		/// verticalDraw is true when X is sorted and not swapped, or unsorted and swapped. In
		/// vertical mode, z and w track the lowest and highest pixel Y within the current pixel
		/// column. When X moves more than one pixel, the routine emits the column as a vertical run
		/// through z, w and the previous point's Y, then adds the new point. Horizontal mode swaps
		/// the roles.
		/// </summary>
		private void DrawFitHistogram(Graphics g, Pen p, CoordinateMapper ax)
		{
			if (mFitPoints == null)
			{
				if (m_sysa == null)
				{
					m_sysa = new ArrayList(1000);
				}
				else
				{
					m_sysa.Clear();
				}
				// True exactly when isXSorted and IsSwapped differ: sorted and not swapped, or
				// unsorted and swapped.
				bool verticalDraw = (DataStore.isXSorted && !ax.IsSwapped) || (!DataStore.isXSorted && ax.IsSwapped);
				double sc_x = ax.ScaleX;
				double ct_x = ax.OffsetX;
				double sc_y = ax.ScaleY;
				double ct_y = ax.OffsetY;

				double[] dataX = DataStore.xValues;
				double[] dataY = DataStore.yValues;

				int xlen = Math.Min(dataX.Length, dataY.Length);

				if (xlen == 0)
				{
					return;
				}

				int startIndex = 0;
				int lastIndex = xlen - 1;
				if (DataStore.isXSorted)
				{
					startIndex = ChartMath.FindFloorIndex(dataX, ax.XScale.Minimum);
					lastIndex = ChartMath.FindCeilIndex(dataX, ax.XScale.Maximum);

					if (startIndex == -1 || lastIndex == -1 || lastIndex < startIndex)
					{
						return;
					}
				}
				else
				{
					startIndex = ChartMath.FindFloorIndex(dataY, ax.YScale.Minimum);
					lastIndex = ChartMath.FindCeilIndex(dataY, ax.YScale.Maximum);

					if (startIndex == -1 || lastIndex == -1 || lastIndex < startIndex)
					{
						return;
					}
				}

				if (ax.XScale.LogScale)
				{
					dataX = dataX.Clone() as double[];
					dataX = ApplyAxisScale(dataX, ax.XScale);
				}
				if (ax.YScale.LogScale)
				{
					dataY = dataY.Clone() as double[];
					dataY = ApplyAxisScale(dataY, ax.YScale);
				}
				// After the swap, dataX holds the values that map to pixel X, so the rest of the
				// routine works in pixel-axis terms.
				if (ax.IsSwapped)
				{
					double[] hold = dataX;
					dataX = dataY;
					dataY = hold;
				}

				// find first point that can be displayed
				while (startIndex <= lastIndex)
				{
					if (!(IsHole(dataX[startIndex]) || IsHole(dataY[startIndex])))
					{
						break;
					}
					startIndex++;
				}
				if (startIndex > lastIndex)
				{
					return;
				}

				double lastX = sc_x * dataX[startIndex] + ct_x;
				double lastY = sc_y * dataY[startIndex] + ct_y;

				Point lastPoint = new Point((int)Math.Round(lastX), (int)Math.Round(lastY));
				m_sysa.Add(lastPoint);

				double xUpdate = lastX;
				double yUpdate = lastY;
				// z and w start at the first point's coordinate on the merge axis: Y for vertical
				// drawing, X for horizontal.
				double z = lastY;
				double w = lastY;
				if (verticalDraw)
				{
					z = lastY;
					w = lastY;
				}
				else
				{
					z = lastX;
					w = lastX;
				}

				double lastDataX = lastX;
				double lastDataY = lastY;
				// The merge threshold is fixed at one pixel; PlotFilter is not used here.
				float good = 1;

				for (int i = startIndex + 1; i <= lastIndex; i++)
				{
					if (!(IsHole(dataX[i]) || IsHole(dataY[i])))
					{
						lastX = sc_x * dataX[i] + ct_x;
						lastY = sc_y * dataY[i] + ct_y;

						if (verticalDraw)
						{
							// Example: column started at pixel X 10.0. A point at 10.6 only widens
							// z..w. A point at 11.3 emits (10,z), (10,w), (10, previous Y) and
							// (11, its own Y), then starts a new column at 11.3.
							if (Math.Abs(lastX - xUpdate) > good) // Are we far enough from the last draw?
							{// If so then draw
								int intX = (int)Math.Round(xUpdate);
								m_sysa.Add(new Point(intX, (int)Math.Round(z)));
								m_sysa.Add(new Point(intX, (int)Math.Round(w)));
								m_sysa.Add(new Point(intX, (int)Math.Round(lastDataY)));
								m_sysa.Add(new Point((int)Math.Round(lastX), (int)Math.Round(lastY)));
								xUpdate = lastX;
								yUpdate = lastY;
								z = lastY;
								w = lastY;
							}
							else
							{
								if (lastY > w)
								{
									w = lastY;
								}
								else if (lastY < z)
								{
									z = lastY;
								}
							}
						}
						else
						{
							if (Math.Abs(lastY - yUpdate) > good) // Are we far enough from the last draw?
							{// If so then draw
								int intY = (int)(Math.Round(yUpdate));
								m_sysa.Add(new Point((int)Math.Round(z), intY));
								m_sysa.Add(new Point((int)Math.Round(w), intY));
								m_sysa.Add(new Point((int)Math.Round(lastDataX), intY));
								m_sysa.Add(new Point((int)Math.Round(lastX), (int)Math.Round(lastY)));
								xUpdate = lastX;
								yUpdate = lastY;
								z = lastX;
								w = lastX;
							}
							else
							{
								if (lastX > w)
								{
									w = lastX;
								}
								else if (lastX < z)
								{
									z = lastX;
								}
							}

						}

						// lastDataX and lastDataY remember the previous pixel position; it becomes
						// the exit point when the column is closed.
						lastDataX = lastX;
						lastDataY = lastY;
					}
				} // end loop
				if (m_sysa.Count > 1)
				{
					mFitPoints = new Point[m_sysa.Count];
					m_sysa.CopyTo(mFitPoints);
				}
			} // endif
			if ((mFitPoints != null) && (mFitPoints.Length > 1) && p != null)
			{
				g.DrawLines(p, mFitPoints);
			}
		}

		/// <summary>
		/// Data-space counterpart of DrawFitHistogram. It uses the same pixel-distance column
		/// merging, but z, w and the emitted points hold raw data values. Holes are not tested. The
		/// result is cached in mFitValues only when more than one point was collected.
		/// </summary>
		private DataPoint[] DrawFitCollectionHistogram(CoordinateMapper ax)
		{
			if (mFitValues == null)
			{
				if (m_sysa == null)
				{
					m_sysa = new ArrayList(1000);
				}
				m_sysa.Clear();
				bool verticalDraw = (DataStore.isXSorted && !ax.IsSwapped) || (!DataStore.isXSorted && ax.IsSwapped);
				double sc_x = ax.ScaleX;
				double ct_x = ax.OffsetX;
				double sc_y = ax.ScaleY;
				double ct_y = ax.OffsetY;

				double[] dataX = DataStore.xValues;
				double[] dataY = DataStore.yValues;

				int xlen = Math.Min(dataX.Length, dataY.Length);

				if (xlen == 0)
				{
					return new DataPoint[0];
				}

				int startIndex = 0;
				int lastIndex = xlen - 1;
				if (DataStore.isXSorted)
				{
					startIndex = ChartMath.FindFloorIndex(dataX, ax.XScale.Minimum);
					lastIndex = ChartMath.FindCeilIndex(dataX, ax.XScale.Maximum);

					if (startIndex == -1 || lastIndex == -1 || lastIndex < startIndex)
					{
						return new DataPoint[0];
					}
				}
				else
				{
					startIndex = ChartMath.FindFloorIndex(dataY, ax.YScale.Minimum);
					lastIndex = ChartMath.FindCeilIndex(dataY, ax.YScale.Maximum);

					if (startIndex == -1 || lastIndex == -1 || lastIndex < startIndex)
					{
						return new DataPoint[0];
					}
				}

				double[] px = dataX;
				double[] py = dataY;
				if (ax.XScale.LogScale)
				{
					px = dataX.Clone() as double[];
					px = ApplyAxisScale(px, ax.XScale);
				}
				if (ax.YScale.LogScale)
				{
					py = dataY.Clone() as double[];
					py = ApplyAxisScale(py, ax.YScale);
				}


				double lastX;
				double lastY;
				if (ax.IsSwapped)
				{
					lastX = sc_x * py[startIndex] + ct_x;
					lastY = sc_y * px[startIndex] + ct_y;
				}
				else
				{
					lastX = sc_x * px[startIndex] + ct_x;
					lastY = sc_y * py[startIndex] + ct_y;
				}

				// The first collected point is the raw data pair, not its pixel position.
				DataPoint lastPoint = new DataPoint(dataX[startIndex], dataY[startIndex]);
				m_sysa.Add(lastPoint);

				double xUpdate = lastX;
				double yUpdate = lastY;
				double updateDataX = dataX[startIndex];
				double updateDataY = dataY[startIndex];
				double z;
				double w;
				if (verticalDraw)
				{
					z = dataY[startIndex];
					w = dataY[startIndex];
				}
				else
				{
					z = dataX[startIndex];
					w = dataX[startIndex];
				}
				double lastDataX = dataX[startIndex];
				double lastDataY = dataY[startIndex];
				float good = 1;

				for (int i = startIndex + 1; i <= lastIndex; i++)
				{
					if (ax.IsSwapped)
					{
						lastX = sc_x * py[i] + ct_x;
						lastY = sc_y * px[i] + ct_y;
					}
					else
					{
						lastX = sc_x * px[i] + ct_x;
						lastY = sc_y * py[i] + ct_y;
					}

					if (verticalDraw)
					{
						if (Math.Abs(lastX - xUpdate) > good) // Are we far enough from the last draw?
						{// If so then draw
							// The column is emitted at the raw X of the point that opened it
							// (updateDataX), spanning the raw minimum z and maximum w, and ends at
							// the previous point's Y.
							m_sysa.Add(new DataPoint(updateDataX, z));
							m_sysa.Add(new DataPoint(updateDataX, w));
							m_sysa.Add(new DataPoint(updateDataX, lastDataY));
							m_sysa.Add(new DataPoint(dataX[i], dataY[i]));
							xUpdate = lastX;
							yUpdate = lastY;
							updateDataX = dataX[i];
							updateDataY = dataY[i];
							z = dataY[i];
							w = dataY[i];
						}
						else
						{
							if (dataY[i] > w)
							{
								w = dataY[i];
							}
							else if (dataY[i] < z)
							{
								z = dataY[i];
							}
						}
					}
					else
					{
						if (Math.Abs(lastY - yUpdate) > good) // Are we far enough from the last draw?
						{// If so then draw
							m_sysa.Add(new DataPoint(z, updateDataY));
							m_sysa.Add(new DataPoint(w, updateDataY));
							m_sysa.Add(new DataPoint(lastDataX, updateDataY));
							m_sysa.Add(new DataPoint(dataX[i], dataY[i]));
							xUpdate = lastX;
							yUpdate = lastY;
							updateDataX = dataX[i];
							updateDataY = dataY[i];
							z = dataX[i];
							w = dataX[i];
						}
						else
						{
							if (dataX[i] > w)
							{
								w = dataX[i];
							}
							else if (dataX[i] < z)
							{
								z = dataX[i];
							}
						}

					}

					lastDataX = dataX[i];
					lastDataY = dataY[i];
				}
				if (m_sysa.Count > 1)
				{
					mFitValues = new DataPoint[m_sysa.Count];
					m_sysa.CopyTo(mFitValues);
				}
			}
			return mFitValues;
		}

		/// <summary>
		/// Drawing entry point. A missing store or array view yields an empty result. Without
		/// symbols and without holes, the line is drawn directly with p and an empty array is
		/// returned. Otherwise thinned data points are returned for the caller to draw. The
		/// Alternative plot filter method is used only when X is sorted.
		/// </summary>
		internal DataPoint[] RenderSeries(Graphics g, Pen p, CoordinateMapper ax)
		{
			if (DataStore == null || DataStore.xValues == null || DataStore.yValues == null || XArray == null || YArray == null)
			{
				return new DataPoint[0];
			}

			// Checks the data against the current X and Y hole markers and sets the hole and sort
			// flags the branches below rely on.
			DataStore.ValidateData(XArray.Hole, YArray.Hole);
			if (SymbolStyle.Shape == SymbolShapeEnum.None && !DataStore.hasHoles)
			{ // If we have no symbols then try to speed it up depending on the type
				if (PlotFilterMethod == PlotFilterMethodEnum.Alternative && DataStore.isXSorted)
				{
					this.DrawFitHistogram(g, p, ax);
				}
				else
				{
					this.DrawFit(g, p, ax);
				}
				return new DataPoint[0];
			}

			if (PlotFilterMethod == PlotFilterMethodEnum.Alternative && DataStore.isXSorted)
			{
				return this.DrawFitCollectionHistogram(ax);
			}

			return this.DrawFitCollection(ax);
		}

		#region ChartElement Members

		/// <summary>
		/// Gets the hidden property array.
		/// </summary>
		/// <returns>Returns an array of string.</returns>
		public string[] GetHiddenProperties()
		{
			// Lists the property names to hide for the owning group's chart type; it reads
			// OwnerGroup, so the series must belong to a group. The default branch covers every
			// other type and keeps PlotFilter and PlotFilterMethod visible. When the chart has
			// m_webChart set, the two tooltip properties are appended; for Bar that gives 10 + 2 =
			// 12 names.
			Chart2DTypeEnum type = this.OwnerGroup.ChartType;
			string[] hiddenNames = null;
			switch (type)
			{
				case Chart2DTypeEnum.Area:
					hiddenNames = new string[9] { "LineStyle", "SymbolStyle", "Offset", "Y1", "Y2", "Y3", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.Bar:
					hiddenNames = new string[10] { "LineStyle", "FitType", "SymbolStyle", "Offset", "Y1", "Y2", "Y3", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.Bubble:
					hiddenNames = new string[7] { "FillStyle", "Offset", "Y2", "Y3", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.HiLo:
					hiddenNames = new string[9] { "FillStyle", "FitType", "Offset", "SymbolStyle", "Y2", "Y3", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.Candle:
					hiddenNames = new string[6] { "FillStyle", "FitType", "Offset", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.HiLoOpenClose:
					hiddenNames = new string[6] { "FillStyle", "FitType", "Offset", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.Pie:
					hiddenNames = new string[9] { "LineStyle", "FitType", "SymbolStyle", "Y1", "Y2", "Y3", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.Polar:
					hiddenNames = new string[8] { "FillStyle", "Offset", "Y1", "Y2", "Y3", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.Radar:
					hiddenNames = new string[7] { "Offset", "Y1", "Y2", "Y3", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.Gantt:
					hiddenNames = new string[9] { "LineStyle", "FitType", "Offset", "X", "Y2", "Y3", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				case Chart2DTypeEnum.Histogram:
					hiddenNames = new string[8] { "LineStyle", "SymbolStyle", "Offset", "Y1", "Y2", "Y3", "PlotFilter", "PlotFilterMethod" };
					break;
				case Chart2DTypeEnum.Step:
					hiddenNames = new string[8] { "FillStyle", "Offset", "Y1", "Y2", "Y3", "PlotFilter", "PlotFilterMethod", "Histogram" };
					break;
				default:
					hiddenNames = new string[6] { "FillStyle", "Offset", "Y1", "Y2", "Y3", "Histogram" };
					break;
			}

			if (this.OwnerGroup.Chart.m_webChart != null)
			{
				String[] hiddenNamesWebChart = new String[2] { "TooltipText", "TooltipTextLegend" };
				// A new array is built, since the per-type arrays are fixed-size; the type's names
				// come first and the tooltip names follow.
				String[] hiddenNamesAll = new String[hiddenNames.Length + hiddenNamesWebChart.Length];
				Array.Copy(hiddenNames, hiddenNamesAll, hiddenNames.Length);
				Array.Copy(hiddenNamesWebChart, 0, hiddenNamesAll, hiddenNames.Length, hiddenNamesWebChart.Length);
				hiddenNames = hiddenNamesAll;
			}

			return hiddenNames;
		}

		#endregion
	}
}
