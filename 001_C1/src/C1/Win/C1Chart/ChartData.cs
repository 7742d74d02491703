/*
 * Holds a chart group's data series together with its trend lines, functions, point styles and
 * highlight settings, and binds each of these collections back to itself as owner. Data changes go
 * through NotifyChanges to OnDataChanged, which raises DataChanged, recalculates the trend lines
 * and tells the owning control to lay out and repaint again. The range methods work out axis
 * bounds from the series: stacked groups merge the first fitted segment of each series in turn,
 * while other groups use each series' cached extremes. Every range method skips holes, which are
 * NaN, infinities and values equal to the Hole setting. Snapshots of series state, sample data for
 * an empty chart, and XML save and load to a file are also handled here.
 */
using System;
using System.ComponentModel;
using System.Xml;
using System.IO;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Describes a ChartData event
	/// </summary>
	public class ChartDataEventArgs : System.EventArgs 
	{
	
	}

	/// <summary>
	/// The ChartData class is the data structure container for a ChartGroup object.  It
	/// provides properties which access the datapoint containers as well as the data
	/// trends, functions, point styles.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
	public class ChartData
	{
		/// <summary>
		/// Owning group, set by the public constructor or by SetGroup. ChartControl,
		/// CreateSampleData and the stacked checks read through it, so it must be set before any of
		/// them run.
		/// </summary>
		private ChartGroup m_ChartGroup;
		internal Chart2DLayoutEnum LayoutMode;
		
		/// <summary>
		/// Set once CreateSampleData has filled an empty list, so the sample set is not added again
		/// while the flag stays true.
		/// </summary>
		internal bool SampleDataLoaded;
		private ChartDataSeriesCollection seriesList;
		/// <summary>
		/// Mapper values seen by the last UpdateLayoutCache call. They start at zero and false, so
		/// the first call reports a change unless the mapper is also all zero and unswapped.
		/// </summary>
		private double lastScaleX;
		private double lastOffsetX;
		private double lastScaleY;
		private double lastOffsetY;
		private bool lastSwapped;
		/// <summary>
		/// Values equal to this count as missing, together with NaN and infinities. The default is
		/// float.MaxValue widened to double.
		/// </summary>
		internal double hole = float.MaxValue;
		/// <summary>
		/// The SeriesWidth setter keeps this between 10 and 100, but CopyFrom assigns it directly.
		/// </summary>
		internal int SeriesWidthPercent = 100;
		/// <summary>
		/// These four stores are created with the object. The constructors and the Set methods
		/// point each one back to this ChartData.
		/// </summary>
		internal TrendLinesCollection TrendLinesStore = new TrendLinesCollection();
		internal FunctionsCollection FunctionsStore = new FunctionsCollection();
		internal PointStylesCollection PointStylesStore = new PointStylesCollection();
		internal DataHighlight HighlightStore = new DataHighlight();

		/// <summary>
		/// Gets the DataHighlight object which controls data highlighting.
		/// </summary>
		[LocalizedDescription("Gets the DataHighlight object which controls data highlighting.")]
		public DataHighlight HighLight
		{
			get { return HighlightStore; }
		}
		/// <summary>
		/// Returns true and stores the new values when any scale, offset or the swap flag differs
		/// from the last call. The doubles are compared exactly, so any change at all counts,
		/// however small.
		/// </summary>
		internal bool UpdateLayoutCache(CoordinateMapper mapper)
		{
			if (lastScaleX != mapper.ScaleX || lastOffsetX != mapper.OffsetX || lastScaleY != mapper.ScaleY || lastOffsetY != mapper.OffsetY || lastSwapped != mapper.IsSwapped)
			{
				lastScaleX = mapper.ScaleX;
				lastOffsetX = mapper.OffsetX;
				lastScaleY = mapper.ScaleY;
				lastOffsetY = mapper.OffsetY;
				lastSwapped = mapper.IsSwapped;
				return true;
			}
			return false;
		}

		/// <summary>
		/// Used to access the group of Trend objects for this ChartGroup
		/// </summary>
		[LocalizedDescription("Gets the TrendLinesCollection object for the current ChartGroup")]
		[Editor(typeof(TrendLinesCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public TrendLinesCollection TrendsList
		{
			get {	return TrendLinesStore;}
		}
		/// <summary>
		/// Used to access the ChartFunction objects for this ChartGroup
		/// </summary>
		[LocalizedDescription("Gets the FunctionsCollection object for the current ChartGroup")]
		[Editor(typeof(FunctionsCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public FunctionsCollection FunctionsList
		{
			get {	return FunctionsStore;}
		}
		/// <summary>
		/// Used to access the PointStyle objects for this ChartGroup
		/// </summary>
		[LocalizedDescription("Gets the PointStylesCollection object for the current ChartGroup")]
		[Editor(typeof(PointStylesCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public PointStylesCollection PointStylesList
		{
			get {	return PointStylesStore;}
		}

		/// <summary>
		/// Adopts the given collection as it is, not a copy, and points its owner here. The
		/// collection it replaces keeps its old owner link.
		/// </summary>
		internal void SetTrendLines(TrendLinesCollection col)
		{
			TrendLinesStore = col;
			TrendLinesStore.OwnerData = this;
		}
		internal void SetFunctions(FunctionsCollection col)
		{
			FunctionsStore = col;
			FunctionsStore.Data = this;
		}

		internal void SetPointStyles(PointStylesCollection col)
		{
			PointStylesStore = col;
			PointStylesStore.OwnerChartData = this;
		}
		
		/// <summary>
		/// A null highlight is ignored and the current one stays. Otherwise the old highlight is
		/// disabled before the new one is bound to this ChartData.
		/// </summary>
		internal void SetHighlight(DataHighlight col)
		{
			if (col == null)
				return;
			if (HighlightStore != null)
			{
				HighlightStore.Activation = HighlightActivationEnum.Disabled;
			}
			HighlightStore = col;
			HighlightStore.BindChartData = this;
			// An active new highlight is switched to Disabled and back to its own setting, so its
			// activation runs again now that it is bound here.
			if (HighlightStore.Activation != HighlightActivationEnum.Disabled)
			{
				HighlightActivationEnum activation = HighlightStore.Activation;
				HighlightStore.Activation = HighlightActivationEnum.Disabled;
				HighlightStore.Activation = activation;
			}
		}
		/// <summary> 
		/// Used internally
		/// </summary>
		private ChartData()
		{
			// Leaves m_ChartGroup null. SetGroup has to supply a group before ChartControl or any
			// group-dependent method is used.
			seriesList = new ChartDataSeriesCollection(this);
			TrendLinesStore.OwnerData = this;
			FunctionsStore.Data = this;
			PointStylesStore.OwnerChartData = this;
			HighlightStore.BindChartData = this;
		}
		/// <summary> 
		/// Used internally
		/// </summary>
		public ChartData(ChartGroup group)
		{
			seriesList = new ChartDataSeriesCollection(this);
			m_ChartGroup = group;
			TrendLinesStore.OwnerData = this;
			FunctionsStore.Data = this;
			PointStylesStore.OwnerChartData = this;
			HighlightStore.BindChartData = this;
		}

		/// <summary>
		/// While set, <see cref="OnUpdate"/> does not pass changes on.
		/// </summary>
		internal bool HoldUpdate;

		/// <summary>
		/// Passes a change of the data on (to the chart), unless updates are held.
		/// </summary>
		internal void OnUpdate()
		{
			// NotifyChanges does not check HoldUpdate itself, so only callers that go through this
			// method are held back.
			if (!HoldUpdate)
				NotifyChanges();
		}

		/// <summary>
		/// Takes the settings, series and series collections of another ChartData (one read from
		/// XML) over.
		/// </summary>
		internal void CopyFrom(ChartData source)
		{
			hole = source.hole;
			LayoutMode = source.LayoutMode;
			SeriesWidthPercent = source.SeriesWidthPercent;
			// The series are copied into an array before the list is cleared, so clearing cannot
			// lose them. The series objects are moved here, not duplicated, and the Set calls
			// below adopt the source's own collections.
			ChartDataSeries[] series = new ChartDataSeries[source.seriesList.Count];
			((System.Collections.ICollection)source.seriesList).CopyTo(series, 0);
			seriesList.Clear();
			foreach (ChartDataSeries s in series)
			{
				s.ParentData = this;
				// Add runs each series through the collection's initialisation, which fills in a
				// label, a symbol shape and colours only where the series has none yet.
				seriesList.Add(s);
			}
			SetTrendLines(source.TrendLinesStore);
			SetFunctions(source.FunctionsStore);
			SetPointStyles(source.PointStylesStore);
			SetHighlight(source.HighlightStore);
		}

		internal C1Chart ChartControl
		{
			get{return m_ChartGroup.Chart;}
		}

		internal ChartGroup Group
		{
			get{return m_ChartGroup;}
		}

		internal bool HasSampleData
		{
			get { return SampleDataLoaded;}
			set { SampleDataLoaded = value; }
		}

		/// <summary>
		/// Adds sample data only when there are no series and none was loaded before, then notifies
		/// and returns true; otherwise it returns false and changes nothing.
		/// </summary>
		internal bool CreateSampleData()
		{
			if (seriesList.Count == 0 && !SampleDataLoaded) //create some temp data
			{
				SampleDataLoaded = true;
				// Gantt gets seven one-point series. Series i has X = i+1, Y from y and Y1 from
				// y1; for example, series 0 is X 1, Y 1, Y1 23.
				if (m_ChartGroup.ChartType == Chart2DTypeEnum.Gantt)
				{
					float[] y = new float[] {1,3,7,9,9,13,15};
					float[] y1 = new float[] {23,6,11,13,19,19,21};
					for(int i = 0;i<y.Length;i++)
					{
						ChartDataSeries ser = seriesList.AddNewSeries();
						ser.X.CopyDataIn(new float[] {i+1});
						ser.Y.CopyDataIn(new float[] {y[i]});
						ser.Y1.CopyDataIn(new float[] {y1[i]});
					}
				}
				else
				{
					float[] x = new float[] {1,2,3,4,5};
					float[] y = new float[] {20,22,19,24,25};
					float[] y1 = new float[] {8,12,10,12,15};
					float[] y2 = new float[] {10,16,17,15,23};
					float[] y3 = new float[] {16,19,15,22,18};
					ChartDataSeries ser = seriesList.AddNewSeries();
					ser.X.CopyDataIn(x);
					ser.Y.CopyDataIn(y);
					// Bubble and HiLo get two series, each with Y and Y1. HiLoOpenClose and Candle
					// get one series with Y to Y3. Every other type gets four Y-only series over X
					// 1 to 5.
					if (m_ChartGroup.ChartType == Chart2DTypeEnum.Bubble || m_ChartGroup.ChartType == Chart2DTypeEnum.HiLo)
					{
						ser.Y1.CopyDataIn(y1);
						ser = seriesList.AddNewSeries();
						ser.X.CopyDataIn(x);
						ser.Y.CopyDataIn(y2);
						ser.Y1.CopyDataIn(y3);
					}
					else if (m_ChartGroup.ChartType == Chart2DTypeEnum.HiLoOpenClose || m_ChartGroup.ChartType == Chart2DTypeEnum.Candle)
					{
						ser.Y1.CopyDataIn(y1);
						ser.Y2.CopyDataIn(y2);
						ser.Y3.CopyDataIn(y3);
					}
					else
					{
						ser = seriesList.AddNewSeries();
						ser.X.CopyDataIn(x);
						ser.Y.CopyDataIn(y1);
						ser = seriesList.AddNewSeries();
						ser.X.CopyDataIn(x);
						ser.Y.CopyDataIn(y2);
						ser = seriesList.AddNewSeries();
						ser.X.CopyDataIn(x);
						ser.Y.CopyDataIn(y3);
					}
				}
				NotifyChanges();
				return true;
			}
			return false;
		}
		/// <summary>
		/// Returns this, so the call can be used inline where a ChartData is expected.
		/// </summary>
		internal ChartData SetGroup(ChartGroup from)
		{
			m_ChartGroup = from;
			return this;
		}
		/// <summary>
		/// Occurs when the data stored by the ChartData changes due to data manipulations
		/// </summary>
		public event ChartDataEventHandler DataChanged;
		/// <summary>
		/// Fires the DataChanged event
		/// </summary>
		protected virtual void OnDataChanged(ChartDataEventArgs e)
		{
			// Handlers run before the trend lines are recalculated. When the group has no chart
			// control, only the event and the trend recalculation happen.
			if (DataChanged != null)
			{
				DataChanged(this, e);
			}
			TrendLinesStore.RecalculateAll();
			C1Chart ctrl = this.ChartControl;
			if (ctrl != null)
			{
				ctrl.autoSizeRequired = true;
				// The axes work their ranges out from the data again at the next layout.
				ctrl.IsLayoutChanged = true;
				if (ctrl.ChartLabels != null)
					ctrl.ChartLabels.InvalidateArrangement();
				ctrl.Invalidate();
			}
		}
		internal virtual void NotifyChanges()
		{
			ChartDataEventArgs e = new ChartDataEventArgs();
			OnDataChanged(e);
		}

		private float GetVal(double d)
		{
			return C1ChartDataConverter.ToFloat(d,true, false);
		}
		private double GetDouble(float val)
		{
			return C1ChartDataConverter.ToDouble(val, true, false);
		}

		/// <summary>
		/// Returns a ChartSeriesData[] holding one clone of each series' DataStore, in list order,
		/// typed as object. SetSeriesStates reads the same array back.
		/// </summary>
		internal object GetSeriesStates()
		{
			ChartSeriesData[] pds = new ChartSeriesData[seriesList.Count];
			for (int i = 0; i < seriesList.Count;i++)
			{
				pds[i] = seriesList[i].DataStore.Clone();
			}
			return pds;
		}
		internal void SetSeriesStates(object points)
		{
			// Anything that is not a ChartSeriesData[] is ignored. Series are matched by index,
			// and missing ones are added: with 3 series and a 5-entry snapshot, 2 new series are
			// created. Series beyond the snapshot's length are left as they are.
			ChartSeriesData[] pd = points as ChartSeriesData[];
			if (pd != null)
			{
				for (int i = 0; i < pd.Length; i++)
				{
					ChartDataSeries ser = i < seriesList.Count ? seriesList[i] : seriesList.AddNewSeries();
					ser.DataStore.CopyFrom(pd[i]);
				}
			}
		}

		/// <summary>
		/// Gets or sets the data array layout (Currently not implemented)
		/// </summary>
		[LocalizedDescription("Gets or sets the type of data layout.  (Currently not implemented)"),
		Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		RefreshProperties(RefreshProperties.Repaint)]
		public Chart2DLayoutEnum Layout
		{
			get{ return LayoutMode; }
			// The setter notifies even when the value is unchanged.
			set{LayoutMode = value; NotifyChanges();}
		}

		internal int GetPlotCount()
		{
			// Without a control, the count is 0.
			if (ChartControl != null)
				return ChartControl.CalculateSeriesAmount();
			return 0;
		}
		internal int GetMaxPointCount()
		{
			// Largest DataStore.Count over all series, including excluded ones, and 0 for an empty
			// list.
			int mx = 0;
			foreach(ChartDataSeries d in seriesList)
			{
				if(mx < d.DataStore.Count) mx = d.DataStore.Count;
			}
			return mx;
		}

		/// <summary>
		/// Returns true if the given parameter is equal to the current hole value of this ChartData object
		/// to the comparison.
		///</summary>
		public bool IsHole(float x)
		{
			// NaN and infinities always count as holes, whatever Hole is set to. Here x is widened
			// to double before the comparison, so the default hole float.MaxValue matches a
			// float.MaxValue input.
			return float.IsNaN(x) || float.IsInfinity(x) || this.hole == x;
		}
		/// <summary>
		/// Returns true if the given parameter is equal to the current hole value of this ChartData object
		/// to the comparison.
		///</summary>
		public bool IsHole(double x)
		{
			// With the default hole, double.MaxValue is not a hole, because the hole holds
			// float.MaxValue.
			return double.IsNaN(x) || double.IsInfinity(x) || x == this.hole;
		}
		/// <summary>
		/// Returns true if the given parameter is equal to the current hole value of this ChartData object
		/// to the comparison.
		///</summary>
		public bool IsHole(object o)
		{
			// The object is converted to double first, so it is tested through the double
			// overload.
			C1ChartDataConverter conv = new C1ChartDataConverter(o);
			return IsHole(conv.DoubleVal);
		}
		/// <summary>
		/// Sets the Hole to the value of the object provided
		/// </summary>
		public void SetHole(object o)
		{
			C1ChartDataConverter conv = new C1ChartDataConverter(o);
			// Goes through the Hole setter, so series caches are reset and listeners are notified
			// only when the value actually changes.
			this.Hole = conv.DoubleVal;
		}
		/// <summary>
		/// Gets or sets the data hole value
		/// </summary>
		[LocalizedDescription("Gets or sets the data hole value"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		DefaultValue(float.MaxValue),
		RefreshProperties(RefreshProperties.Repaint)]
		public double Hole
		{
			get{ return hole; }
			set{ 
				// Setting the same value again does nothing. On a change, every series cache is
				// reset before the notification, so the refresh that follows works with the new
				// hole value.
				if(hole != value)
				{	
					hole = value;
					foreach(object o in seriesList)((ChartDataSeries)o).ResetCache();
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Used to access the ChartDataSeriesCollection object for this ChartGroup
		/// </summary>
		[LocalizedDescription("Gets the ChartDataSeriesCollection object for the current ChartGroup"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		SerializedType(typeof(ChartDataSeries))]
		[Editor(typeof(ChartDataSeriesCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public ChartDataSeriesCollection SeriesList
		{
			get {	return seriesList;}
		}

		/// <summary>
		/// Writes the combined bounds into the four ref arguments, then lets the function
		/// collection adjust them through ComputeRangeFallback.
		/// </summary>
		internal void ComputeBounds(ref double maxX, ref double minX, ref double maxY, ref double minY)
		{
			double serMaxX = double.MinValue;
			double serMinX = double.MaxValue;
			double serMaxY = double.MinValue;
			double serMinY = double.MaxValue;
			// Stacked groups take bounds from the merged, fitted first segment of each series
			// rather than from the cached ranges.
			if (m_ChartGroup.Stacked)
			{
				maxY = double.MinValue;
				maxX = maxY;
				minY = double.MaxValue;
				minX = minY;
				SeriesMerger merger = new SeriesMerger();
				foreach(ChartDataSeries ser in seriesList)
				{
					// The same merger is passed for every series, so each series is merged onto
					// the ones before it. Its range can exceed the series' own values: for
					// example, Y 2 over Y 3 gives 5.
					if (GetFittedRange(ref merger, ser, ref serMaxX, ref serMinX, ref serMaxY, ref serMinY))
					{
						if (serMaxX > maxX) maxX = serMaxX;
						if (serMinX < minX) minX = serMinX;
						if (serMaxY > maxY) maxY = serMaxY;
						if (serMinY < minY) minY = serMinY;
					}
				}
			}
			else
			{
				// X starts at NaN, which is a hole, so the first non-hole series value replaces
				// it; if no series has one, X stays NaN. Y starts at the extreme sentinels. With
				// cached X ranges 1 to 5 and 2 to 8, the result is minX 1 and maxX 8.
				maxX = double.NaN;
				minX = double.NaN;
				maxY = double.MinValue;
				minY = double.MaxValue;
				foreach(ChartDataSeries ser in seriesList)
				{
					if (GetSeriesRange(ser, ref serMaxX, ref serMinX, ref serMaxY, ref serMinY))
					{
						if (!IsHole(serMaxX))
						{
							if (IsHole(maxX) || serMaxX > maxX)
								maxX = serMaxX;
						}
						if (!IsHole(serMinX))
						{
							if (IsHole(minX) || serMinX < minX)
								minX = serMinX;
						}
						if (!IsHole(serMaxY))
						{
							if (IsHole(maxY) || serMaxY > maxY)
								maxY = serMaxY;
						}
						if (!IsHole(serMinY))
						{
							if (IsHole(minY) || serMinY < minY)
								minY = serMinY;
						}
					}
				}
			}
			FunctionsList.ComputeRangeFallback(ref minX, ref minY, ref maxX, ref maxY);
		}

		/// <summary>
		/// Like ComputeBounds, but it scans the point data directly. When positiveX or positiveY is
		/// set, values of 0 or less are left out of that axis: with Y values -2, 3 and 7 and
		/// positiveY set, the Y range is 3 to 7.
		/// </summary>
		internal void ComputeFitBounds(ref double maxX, ref double minX, ref double maxY, ref double minY, bool positiveX, bool positiveY)
		{
			minX = double.MaxValue;
			maxX = double.MinValue;
			minY = double.MaxValue;
			maxY = double.MinValue;
			if (m_ChartGroup.Stacked)
			{
				SeriesMerger merger = new SeriesMerger();
				foreach (ChartDataSeries ser in seriesList)
				{
					FitTypeEnum ft = ser.FitType;
					// Excluded, empty and Bezier-fitted series are skipped. Only the first segment
					// of each series is used, after splitting at holes with invalid Y ignored.
					if (ser.Display != SeriesDisplayEnum.Exclude && ser.Length > 0 && ft != FitTypeEnum.Beziers)
					{
						PointSegments segments = new PointSegments(hole, ser.PointData.GetPoints());
						segments.IgnoreYInvalid = true;
						segments.SplitSegments();
						DataPoint[] pts = segments[0];
						if (pts.Length != 0)
						{
							merger.Update(pts, ft == FitTypeEnum.Spline);
							pts = merger.Points;
							for (int i = 0; i < pts.Length; i++)
							{
								if (!positiveX || pts[i].X > 0)
								{
									if (pts[i].X < minX) minX = pts[i].X;
									if (pts[i].X > maxX) maxX = pts[i].X;
								}
								if (!positiveY || pts[i].Y > 0)
								{
									if (pts[i].Y < minY) minY = pts[i].Y;
									if (pts[i].Y > maxY) maxY = pts[i].Y;
								}
							}
						}
					}
				}
			}
			else
			{
				foreach(ChartDataSeries ser in seriesList)
				{
					if (ser.Display != SeriesDisplayEnum.Exclude && ser.Length > 0)
					{
						DataPoint[] pts = ser.PointData.GetPoints();
						double[] ay1 = null;
						double[] ay2 = null;
						double[] ay3 = null;
						// HiLo adds Y1 to the Y range, and Candle and HiLoOpenClose add Y2 and Y3.
						// Y1 is not read for those two types.
						if (this.Group.ChartType == Chart2DTypeEnum.HiLo)
							ay1 = (double[])ser.Y1.CopyDataOut(typeof(double[]));
						if (this.Group.ChartType == Chart2DTypeEnum.Candle || this.Group.ChartType == Chart2DTypeEnum.HiLoOpenClose)
						{
							ay2 = (double[])ser.Y2.CopyDataOut(typeof(double[]));
							ay3 = (double[])ser.Y3.CopyDataOut(typeof(double[]));
						}

						for (int i = 0; i < pts.Length; i++)
						{
							if (!IsHole(pts[i].X))
							{
								if (!positiveX || pts[i].X > 0)
								{
									if (pts[i].X < minX) minX = pts[i].X;
									if (pts[i].X > maxX) maxX = pts[i].X;
								}
							}
							if (!IsHole(pts[i].Y))
							{
								if (!positiveY || pts[i].Y > 0)
								{
									if (pts[i].Y < minY) minY = pts[i].Y;
									if (pts[i].Y > maxY) maxY = pts[i].Y;
								}
							}
							if (ay1 != null && !IsHole(ay1[i]))
							{
								if (!positiveY || ay1[i] > 0)
								{
									if (ay1[i] < minY) minY = ay1[i];
									if (ay1[i] > maxY) maxY = ay1[i];
								}
							}
							if (ay2 != null && !IsHole(ay2[i]))
							{
								if (!positiveY || ay2[i] > 0)
								{
									if (ay2[i] < minY) minY = ay2[i];
									if (ay2[i] > maxY) maxY = ay2[i];
								}
							}
							if (ay3 != null && !IsHole(ay3[i]))
							{
								if (!positiveY || ay3[i] > 0)
								{
									if (ay3[i] < minY) minY = ay3[i];
									if (ay3[i] > maxY) maxY = ay3[i];
								}
							}
						}
					}
				}
			}
			// The function collection widens the range first. Any bound still at its sentinel
			// afterwards, because nothing qualified, becomes 0.
			FunctionsList.ComputeRange(ref minX, ref minY, ref maxX, ref maxY);
			if (minX == Double.MaxValue)
				minX = 0;
			if (maxX == Double.MinValue)
				maxX = 0;
			if (minY == Double.MaxValue)
				minY = 0;
			if (maxY == Double.MinValue)
				maxY = 0;
		}
		
		/// <summary>
		/// An excluded series returns false with NaN bounds. Any other series, hidden ones
		/// included, returns its cached extremes, which may themselves be holes.
		/// </summary>
		internal bool GetSeriesRange(ChartDataSeries ser, ref double maxX, ref double minX, ref double maxY, ref double minY)
		{
			maxX = double.NaN;
			minX = double.NaN;
			maxY = double.NaN;
			minY = double.NaN;
			if (ser.Display == SeriesDisplayEnum.Exclude)
			{
				return false;
			}

			maxX = ser.CachedMaxX;
			minX = ser.CachedMinX;
			maxY = ser.CachedMaxY;
			minY = ser.CachedMinY;
			return true;
		}
		
		/// <summary>
		/// Returns false for excluded, empty or Bezier-fitted series, or when no first segment is
		/// left. Otherwise it updates the shared merger and scans the merged points, so the range
		/// reflects this series stacked on the earlier ones.
		/// </summary>
		internal bool GetFittedRange(ref SeriesMerger merger, ChartDataSeries ser, ref double maxX, 
			ref double minX, ref double maxY, ref double minY)
		{
			maxX = double.MinValue;
			minX = double.MaxValue;
			maxY = double.MinValue;
			minY = double.MaxValue;
	
			if (ser.Display == SeriesDisplayEnum.Exclude || ser.Length == 0)
			{
				return false;
			}
			FitTypeEnum ft = ser.FitType;
			if (ft == FitTypeEnum.Beziers)
			{
				return false;
			}
			PointSegments segments = new PointSegments(hole, ser.PointData.GetPoints());
			segments.IgnoreYInvalid = true;
			segments.SplitSegments();
			DataPoint[] pts = segments[0];
			if (pts.Length == 0) // no data..
			{
				return false;
			}
			merger.Update(pts, ft == FitTypeEnum.Spline);
			pts = merger.Points;
			int ln = pts.Length;
			if (ln == 0)
				return false;
			else
			{
				for (int i = 0; i < ln; i++)
				{
					DataPoint fp = pts[i];
					if (fp.X > maxX)
						maxX = fp.X;
					if (fp.X < minX)
						minX = fp.X;
					if (fp.Y > maxY)
						maxY = fp.Y;
					if (fp.Y < minY)
						minY = fp.Y;
				}
			}
			
			return true;
		}

		/// <summary>
		/// With useHide set, hidden series are also left out. The result starts as NaN, so the
		/// first non-hole value replaces it: cached maxima 4, NaN and 9 give 9. If no series
		/// qualifies, NaN is returned.
		/// </summary>
		internal double ComputeMaxX(bool useHide)
		{
			double res = double.NaN;
			foreach(ChartDataSeries ser in seriesList)
			{
				if(ser.Display != SeriesDisplayEnum.Exclude && (!useHide || ser.Display != SeriesDisplayEnum.Hide))
				{
					double val = ser.CachedMaxX;
					if(!IsHole(val))
						if(IsHole(res))
							res = val;
						else if(val > res)
							res = val;
				}
			}
			return res;
		}
		/// <summary>
		/// Gets the maximum X value of all series
		/// </summary>
		[LocalizedDescription("Gets the maximum X value of all series"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public double MaxX
		{
			get
			{
				return ComputeMaxX(false);
			}
		}

		/// <summary>
		/// Mirrors ComputeMaxX with the smallest cached minimum, and also returns NaN when no
		/// series qualifies.
		/// </summary>
		internal double ComputeMinX(bool useHide)
		{
			double res = double.NaN;
			foreach(ChartDataSeries ser in seriesList)
			{
				if(ser.Display != SeriesDisplayEnum.Exclude && (!useHide || ser.Display != SeriesDisplayEnum.Hide))
				{
					double val = ser.CachedMinX;
					if(!IsHole(val))
						if(IsHole(res))
							res = val;
						else if(val < res)
							res = val;
				}
			}
			return res;
		}
		/// <summary>
		/// Gets the minimum X value of all series
		/// </summary>
		[LocalizedDescription("Gets the minimum X value of all series"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public double MinX
		{
			get
			{
				return ComputeMinX(false);
			}
		}

		internal double ComputeMaxY(bool useHide)
		{
			double res = double.NaN;
			// In stacked groups useHide is ignored and fitted points are used. With no qualifying
			// series the result is double.MinValue, not NaN.
			if (m_ChartGroup.Stacked)
			{
				res = double.MinValue;
				SeriesMerger merger = new SeriesMerger();
				foreach (ChartDataSeries ser in seriesList)
				{
					double topX = 0.0;
					double topY = 0.0;
					double botX = 0.0;
					double botY = 0.0;
					// The arguments fill maxX, minX, maxY and minY in that order. So botX receives
					// the series' fitted maximum Y, and botY receives its minimum Y.
					if (this.GetFittedRange(ref merger, ser, ref topX, ref topY, ref botX, ref botY))
					{
						if (botX > res)
						{
							res = botX;
						}
					}

				}	
			}
			else
			{
				// Non-stacked groups use cached maxima in the same way as ComputeMaxX.
				foreach(ChartDataSeries ser in seriesList)
				{
					if(ser.Display != SeriesDisplayEnum.Exclude && (!useHide || ser.Display != SeriesDisplayEnum.Hide))
					{
						double val =  ser.CachedMaxY;
						if(!IsHole(val))
							if(IsHole(res))
								res = val;
							else if(val > res)
								res = val;
					}
				}
			}
			return res;
		}

		/// <summary>
		/// Gets the maximum Y value of all series
		/// </summary>
		[LocalizedDescription("Gets the maximum Y value of all series"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public double MaxY
		{
			get
			{
				return ComputeMaxY(false);
			}
		}
	
		/// <summary>
		/// In stacked groups useHide is ignored and the result starts at double.MaxValue, which is
		/// also what comes back when no series qualifies. Other groups return NaN in that case.
		/// </summary>
		internal double ComputeMinY(bool useHide)
		{
			double res = double.NaN;
			if (m_ChartGroup.Stacked)
			{
				res = double.MaxValue;
				SeriesMerger merger = new SeriesMerger();
				foreach (ChartDataSeries ser in seriesList)
				{
					double topX = 0.0;
					double topY = 0.0;
					double botX = 0.0;
					double botY = 0.0;
					// As in ComputeMaxY, botY receives the fitted minimum Y from the fourth
					// argument.
					if (this.GetFittedRange(ref merger, ser, ref topX, ref topY, ref botX, ref botY))
					{
						if (botY < res)
						{
							res = botY;
						}
					}

				}	
			}
			else
			{
				foreach(ChartDataSeries ser in seriesList)
				{
					if(ser.Display != SeriesDisplayEnum.Exclude && (!useHide || ser.Display != SeriesDisplayEnum.Hide))
					{
						double val =  ser.CachedMinY;
						if(!IsHole(val))
							if(IsHole(res))
								res = val;
							else if(val < res)
								res = val;
					}
				}
			}
			return res;
		}
		/// <summary>
		/// Gets the minimum Y value of all series
		/// </summary>
		[LocalizedDescription("Gets the minimum Y value of all series"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public double MinY
		{
			get
			{
				return ComputeMinY(false);
			}
		}

		/// <summary>
		/// Get or sets the percentage of the full width to be drawn of each series of 3D effect charts.
		/// </summary>
		[LocalizedDescription("Get or sets the percentage of the full width to be drawn of each series of 3D effect charts."),
		RefreshProperties(RefreshProperties.Repaint),
		DefaultValue(100)]
		public int SeriesWidth
		{
			get
			{
				return SeriesWidthPercent;
			}
			set
			{
				// The change check runs before clamping: 5 becomes 10 and 150 becomes 100. Setting
				// 5 when the width is already 10 still stores 10 and notifies.
				if(value != SeriesWidthPercent)
				{
					if(value < 10) 
						value = 10;
					else if (value > 100) 
						value = 100;
					SeriesWidthPercent = value;
					NotifyChanges();
				}
			}
		}
		/// <summary>
		/// Gets the specified ChartDataSeries by numeric index
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint),
		LocalizedDescription("Gets the specified ChartDataSeries by numeric index")]
		public ChartDataSeries this[int index]
		{
			// An index outside the list throws from the underlying collection.
			get{ return (ChartDataSeries)seriesList[index]; }
		}

		/// <summary>
		/// Used to save the ChartData to a file.
		/// </summary>
		public void SaveDataToFile (string Filename)
		{
			// File.Create replaces any existing file. The serializer hands back the XmlTextWriter
			// it created, and that writer is what gets closed here.
			ChartDataFile data = new ChartDataFile (this);
			Stream stream = File.Create(Filename);
			XmlTextWriter tw = null;
			ObjectXmlSerializer xsm = new ObjectXmlSerializer();
			xsm.OutputFormatting = Formatting.Indented;
			xsm.Indentation = 2;
			xsm.WriteToStreamWithWriter (stream, data, null, out tw);
			tw.Close();
		}

		
		/// <summary>
		/// Used to load ChartData from a file.
		/// </summary>
		public void LoadDataFromFile (string Filename)
		{
			// FileMode.Open throws if the file does not exist. The current series are cleared only
			// after the file has been read, so a read that throws leaves them in place.
			Stream stream = File.Open(Filename, FileMode.Open);
			ObjectXmlSerializer xsm = new ObjectXmlSerializer();
			ChartDataFile data = (ChartDataFile) xsm.ReadFromStream(stream, typeof(ChartDataFile));
			stream.Close();

			this.SeriesList.Clear();
			data.SavedToControl(this);
		}

		internal double GetAverageY()
		{
			double res = 0;
			int cnt = 0;
			foreach (ChartDataSeries s in seriesList)
			{
				// Only Show and ExcludeHoles series count. A point is skipped when its X or Y is a
				// hole. For Y values 20 and 22 the result is 21. With no points counted it returns
				// 0.
				if (s.Display == SeriesDisplayEnum.Show || s.Display == SeriesDisplayEnum.ExcludeHoles)
				{
					ChartDataArray cxa = s.X;
					ChartDataArray cya = s.Y;
					for (int i = 0; i < cxa.Length; i++)
					{
						if (!(this.IsHole(cxa[i]) || this.IsHole(cya[i])))
						{
							// Y is converted to double before it is added. Points are indexed over
							// X's length, and the same index is used for Y.
							double p = C1ChartDataConverter.ConvertToDouble(cya[i], false, false);
							res += p;
							cnt++;
						}
					}
				}
			}
			if (cnt != 0)
				res /= cnt;
			return res;
		}
	}
}
