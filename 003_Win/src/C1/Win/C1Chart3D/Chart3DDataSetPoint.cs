/*
 * Keeps a flat array of grid points (arrPoints) built from the point arrays of an ordered series
 * collection, and answers extrema and point lookups from it. Each flat point stores its series
 * position in HashValue and its position within that series in ColumnIndex, so style lookups and
 * row/column queries map back to a series. The data set, its collection and its series link to
 * each other through owner fields and share the suppressRebuild flag, which lets InsertSeries
 * patch arrPoints itself instead of having the collection rebuild it. Mutations mark the cached
 * extrema stale, and SyncProps recomputes them lazily when a Min or Max getter is read.
 */
using System;
using System.Drawing;
using System.ComponentModel;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Defines the component for internal representation of point data in the Point type chart.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DDataSetPoint : Chart3DDataSet
	{
		/// <summary>
		/// While true, the collection's insert, add-range, remove-range and remove-complete hooks
		/// skip RebuildPoints and NotifyChanges; InsertSeries sets it only around its own insert.
		/// </summary>
		internal bool suppressRebuild = false;
		internal Chart3DPointSeriesCollection seriesCollection = new Chart3DPointSeriesCollection();

		/// <summary>
		/// Creates instance of <see cref="Chart3DDataSetPoint"/> object.
		/// </summary>
		public Chart3DDataSetPoint(): base(DataLayoutEnum.PointData)
		{
			seriesCollection.owner = this;
		}
		/// <summary>
		/// Gets the collection of point series.
		/// </summary>
		[LocalizedDescription("Gets point series collection")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[SerializedType(typeof(Chart3DPointSeries))]
		[Editor(typeof(Chart3DPointSeriesCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public Chart3DPointSeriesCollection SeriesCollection
		{
			get {return seriesCollection;}
		}

		/// <summary>
		/// Two passes: the first counts points so the array is sized exactly and re-attaches each
		/// series to this owner, the second copies. For example, series of 3 and 2 points give
		/// offsets 0 and 3 and five entries with HashValue 0,0,0,1,1.
		/// </summary>
		internal void ReindexPoints()
		{
			int count = 0;
			foreach (Chart3DPointSeries series in SeriesCollection)
			{
				series.owner = this;
				if (series.pointValues != null)
					count += series.pointValues.Length;
			}
			arrPoints = (GridPoint[])Array.CreateInstance(typeof(GridPoint), count);
			int filled = 0;
			for (int i=0; i<SeriesCollection.Count; i++)
			{
				Chart3DPointSeries series = SeriesCollection[i];
				series.pointOffset = filled;
				if (series.pointValues != null)
				{
					for (int j=0; j<series.pointValues.Length; j++)
					{
						arrPoints[filled] = new GridPoint(series.pointValues[j]);
						arrPoints[filled].HashValue = i;
						arrPoints[filled].ColumnIndex = j;
						filled++;
					}
				}
			}

			_fExtremaIsCorrect = false;
		}
		/// <summary>
		/// Same layout as ReindexPoints, but it also records each series' position in cachedIndex
		/// and leaves the owner links untouched.
		/// </summary>
		internal void RebuildPoints()
		{
			int count = 0;

			foreach (Chart3DPointSeries series in SeriesCollection)
				if (series.pointValues != null)
					count += series.pointValues.Length;
			
			arrPoints = (GridPoint[])Array.CreateInstance(typeof(GridPoint), count);
			int filled = 0;
			for (int i=0; i<SeriesCollection.Count; i++)
			{
				Chart3DPointSeries series = SeriesCollection[i];
				series.pointOffset = filled;
				if (series.pointValues != null)
				{
					for (int j=0; j<series.pointValues.Length; j++)
					{
						arrPoints[filled] = new GridPoint(series.pointValues[j]);
						arrPoints[filled].HashValue = i;
						arrPoints[filled].ColumnIndex = j;
						filled++;
					}
				}
				series.cachedIndex = i;
			}

			_fExtremaIsCorrect = false;
		}
		
		///<exclude/>
		protected internal override void Refresh()
		{
			// The flat array is rebuilt from the series first, so the base refresh works on
			// current points.
			ReindexPoints();
			base.Refresh();
		}

		/// <summary>
		/// Adds a new point series.
		/// </summary>
		/// <param name="points">Array of points to add.</param>
		public int AddSeries(Chart3DPoint[] points)
		{
			int index = SeriesCollection.Count;
			InsertSeries(index, points);
			NotifyChanges();
			return index;
		}

		/// <summary>
		/// Points of the other series keep their relative order and the new points are appended
		/// after them, so the replaced series moves to the end of the flat array. The size uses the
		/// series' current PointCount: with 5 points in total, a series of 2 replaced by 4 gives 5
		/// - 2 + 4 = 7.
		/// </summary>
		internal void ReplaceSeriesPoints(int serIndex, Chart3DPoint[] points)
		{
			int i, filled = 0, countPoints = 0;
			if (arrPoints != null) 
				countPoints = arrPoints.Length;
			Chart3DPointSeries series = SeriesCollection[serIndex];
			int n = countPoints - series.PointCount + points.Length;
			GridPoint[]  tmp = (GridPoint[])Array.CreateInstance(typeof(GridPoint), n);
			if (arrPoints != null)
			{
				for (i=0; i<countPoints; i++)
					if (arrPoints[i].HashValue != serIndex)
					{
						tmp[filled] = arrPoints[i];
						filled++;
					}
			}
			// The loop runs over every one of the new points.
			for (i=0; i<points.Length; i++)
			{
				tmp[i+filled] = new GridPoint(points[i]);
				tmp[i+filled].HashValue = serIndex;
				tmp[i+filled].ColumnIndex = i;
			}
			arrPoints = tmp;
			_fExtremaIsCorrect = false;
		}
		/// <summary>
		/// The new points always go at the end of arrPoints, whatever the insert index, and the
		/// series' pointOffset is the old array length.
		/// </summary>
		internal void InsertSeries(int index, Chart3DPoint[] points)
		{
			int i;
			Chart3DPointSeries series = new Chart3DPointSeries(this);
			series.pointOffset = 0;
			series.pointValues = points;
			if (arrPoints != null) 
				series.pointOffset = arrPoints.Length;
			GridPoint[]  tmp = (GridPoint[])Array.CreateInstance(typeof(GridPoint), series.pointOffset + series.PointCount);
			if (arrPoints != null)
				for (i=0; i<series.pointOffset; i++)
					tmp[i] = arrPoints[i];
			arrPoints = tmp;
			// Without the flag, OnInsertComplete would rebuild arrPoints in collection order, and
			// the HashValue shift and offset-based copy below would then act on a different
			// layout.
			suppressRebuild = true;
			seriesCollection.Insert(index, series);
			suppressRebuild = false;
			// Series at or after the insert index move up by one. Inserting at 1 when series 0 and
			// 1 exist turns the old HashValue 1 points into 2, and the new points take 1.
			for (i=0; i<series.pointOffset; i++)
				if (arrPoints[i].HashValue >= index)
					arrPoints[i].HashValue++;
			for (i=0; i<series.PointCount; i++)
			{
				arrPoints[i + series.pointOffset] = new GridPoint(points[i]);
				arrPoints[i + series.pointOffset].HashValue = index;
				arrPoints[i + series.pointOffset].ColumnIndex = i;
			}
			_fExtremaIsCorrect = false;
		}

		/// <summary>
		/// Removes the point series from the <see cref="Chart3DDataSetPoint"/>.
		/// </summary>
		/// <param name="index">Index of series to be removed.</param>
		public void RemoveSeries(int index)
		{
			// An empty collection returns quietly; RemoveAt goes through the collection's remove
			// hooks, which clear the series owner and rebuild the flat array.
			if (SeriesCollection.Count == 0)
				return;
			if (SeriesCollection[index] == null)
				return;
			SeriesCollection.RemoveAt(index);

			this._fExtremaIsCorrect = false;
			
			NotifyChanges();
		}

		///<exclude/>
		protected internal override Chart3DSymbolStyle GetSStyleByHash(int hashvalue)
		{
			// HashValue equals the series position, so it indexes the collection directly.
			return SeriesCollection[hashvalue].ResolvedSymbolStyle;
		}
		///<exclude/>
		protected internal override Chart3DLineStyle GetLStyleByHash(int hashvalue)
		{
			return SeriesCollection[hashvalue].ResolvedLineStyle;
		}
		///<exclude/>
		protected internal override int GetColumnByPointIndex(int pointIndex)
		{
			return arrPoints[pointIndex].ColumnIndex;
		}
		///<exclude/>
		protected internal override int GetRowByPointIndex(int pointIndex)
		{
			return arrPoints[pointIndex].HashValue;
		}

		///<exclude/>
		protected internal override void SyncProps()
		{
			if (!_fExtremaIsCorrect)
			{
				// With no points the previous bounds stay and the flag stays false, so the scan is
				// retried on the next read.
				if(arrPoints != null && arrPoints.Length != 0)
				{
					// Bounds are reset before the scan so values from an earlier point set do not
					// survive.
					dMinX = double.NaN; dMinY = double.NaN; dMinZ = double.NaN;
					dMaxX = double.NaN; dMaxY = double.NaN; dMaxZ = double.NaN;

					foreach(GridPoint p in arrPoints)
					{
						if (p != null)
						{
							AdaptMinMax (p.X, ref dMinX, ref dMaxX);
							AdaptMinMax (p.Y, ref dMinY, ref dMaxY);
							AdaptMinMax (p.Z, ref dMinZ, ref dMaxZ);
						}
					}
					_fExtremaIsCorrect = true;
				}
			}
		}
	
		///<exclude/>
		public override double MinX
		{
			get { SyncProps(); return dMinX; }
		}
		///<exclude/>
		public override double MinY
		{
			get { SyncProps(); return dMinY; }
		}
		///<exclude/>
		public override double MinZ
		{
			get { SyncProps(); return dMinZ; }
		}
		///<exclude/>
		public override double MaxX
		{
			get { SyncProps(); return dMaxX; }
		}
		///<exclude/>
		public override double MaxY
		{
			get { SyncProps(); return dMaxY; }
		}
		///<exclude/>
		public override double MaxZ
		{
			get { SyncProps(); return dMaxZ; }
		}
		internal Chart3DPointSeries FindSeries(string name)
		{
			foreach(Chart3DPointSeries pSeries in SeriesCollection)
				if (pSeries.Label == name)
					return pSeries;
			return null;
		}
		///<exclude/>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Chart3DPoint this[int ser, int num]
		{
			get
			{
				// The getter returns a new Chart3DPoint, so changing it does not touch the data;
				// the setter writes into the stored GridPoint.
				GridPoint point = TryGetPoint(ser, num);
				return new Chart3DPoint(point.X, point.Y, point.Z);
			}
			set
			{
				GridPoint point = TryGetPoint(ser, num);
				point.X = value.X;
				point.Y = value.Y;
				point.Z = value.Z;
				_fExtremaIsCorrect = false;
				NotifyChanges();
			}
		}

		///<exclude/>
		protected internal override object GetPointInternal(int serIndex, int num)
		{
			// Out-of-range indexes give null. The linear search matches on series and column
			// rather than on an offset, so it also finds points that are not contiguous, for
			// example after ReplaceSeriesPoints.
			if (serIndex < 0 || serIndex >= seriesCollection.Count) 
				return null;
			if (num < 0 || num >= seriesCollection[serIndex].Count)
				return null;

			int nSerIndex = serIndex;
			
			for (int i=0; i<arrPoints.Length; i++)
			{
				if (nSerIndex == arrPoints[i].HashValue && arrPoints[i].ColumnIndex == num)
					return arrPoints[i];
			}
			throw new IndexOutOfRangeException();
		}

		/// <summary>
		/// Adds the counts of all earlier series to nNum: counts 3 and 2 with (1, 1) give 3 + 1 =
		/// 4, which matches the order RebuildPoints uses.
		/// </summary>
		internal int ComputeFlatIndex(int nSer, int nNum)
		{
			int ret = nNum;
			for(int i = 0; i < nSer; i++)
				ret = ret + seriesCollection[i].Count;
			return ret;
		}

        internal override Chart3DData Data
		{
			get
			{
				return base.Data;
			}
			set
			{	
				if(value == null && fParent != null)
					// переносим стиль каждой серии, если это сожержимое коллекции стилей перекачивается в новую коллекцию, т.к. графика становится не связанной
					foreach(Chart3DPointSeries ppcs in seriesCollection)
					{
						ppcs.ownStyle = ppcs.Style;						
						ppcs.StyleIndex = -1;
					}
									
				base.Data = value;

				// After reattaching, a series that kept its own style reuses that style's slot in
				// the chart's styles or adds it, and then drops the private copy; the others get a
				// free slot from EnsureStyleIndex.
				if(fParent != null)
					foreach (Chart3DPointSeries ppcs in seriesCollection)
					{
						if(ppcs.ownStyle != null)
						{
							Chart3DStylesCollection cs = fParent.Chart.ChartGroups.ChartStyles;
							ppcs.styleSlot = cs.IndexOf(ppcs.ownStyle);
							if(ppcs.styleSlot == -1)
								ppcs.styleSlot = fParent.Chart.ChartGroups.ChartStyles.Add(ppcs.ownStyle);
							ppcs.ownStyle = null;							
						}
						else
						{
							// синхронизация индекса стиля серии с кол. стилей
							ppcs.EnsureStyleIndex();							
						}						
					}
			}
		}

	}
}
