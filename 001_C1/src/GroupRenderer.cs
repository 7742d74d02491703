using System;
using System.Drawing;
using System.Collections;
using System.Runtime.CompilerServices;
using C1.Win.C1Chart;

#pragma warning disable 0168
#pragma warning disable 0219
#pragma warning disable 649
#pragma warning disable 169

internal abstract class GroupRenderer
{
	#region class PointList
	public class PointList : ArrayList
	{
	  /// <summary>
	  /// The indexer casts each stored element to PointRecord, so putting any other type into this
	  /// ArrayList makes reading that slot throw InvalidCastException.
	  /// </summary>
	  [IndexerName("Record")]
	  public  PointRecord this[int index]
	  {
		  get
		  {
			return (PointRecord)base[index] ;
		  }
	  }
	}
	#endregion
	#region class PointRecord
	/// <summary>
	/// Every constructor that takes arguments routes through Set, so the three fields are assigned
	/// in one place.
	/// </summary>
	public class PointRecord
	{
		public int SeriesIndex;
		public double X;
		public double Y;
		private void Set(int seriesIndex,double x,double y)
		{
			this.SeriesIndex  = seriesIndex;
			this.X = x;
			this.Y = y;
		}
		public PointRecord() { }
		public PointRecord(int seriesIndex,double x,double y)
		{
			this.Set(seriesIndex,x,y);
		}
		public PointRecord(int seriesIndex,PointF point)
		{
			this.Set(seriesIndex,point.X,point.Y);
		}
		public PointRecord(int seriesIndex,DataPoint point)
		{
			this.Set(seriesIndex,point.X,point.Y);
		}
	}
	#endregion

	#region class PointSet
	public class PointSet
	{
		/// <summary>
		/// Holds the array reference passed to the constructor, so later changes to that array show
		/// through Points.
		/// </summary>
		private PointF[] points;
		private int seriesIndex=-1;
		public PointSet(int seriesIndex, PointF[] points)
		{
			this.seriesIndex = seriesIndex;
			this.points = points;
		}
		public PointF[] Points
		{
			get
			{
				return this.points;
			}
		}
		public int SeriesIndex
		{
			get
			{
				return this.seriesIndex;
			}
		}

	}
	#endregion

	#region field
	/// <summary>
	/// Stays null until the first AddPoint call; HasPoints reports whether that has happened.
	/// </summary>
	protected PointList Points;

	internal ChartGroup ChartGroup;
	internal ChartPanel Context;

	internal ArrayList ExtraSeries;
	internal ChartAxis XScale;
	internal ChartAxis YScale;
	internal ArrayList ExtraItems;

	/// <summary>
	/// Maps a boxed double key to a boxed double running total; null until AccumulateValue first
	/// runs.
	/// </summary>
	internal Hashtable Accumulated;
	#endregion

	#region structor

	internal GroupRenderer(ChartPanel panel, ChartGroup group)
	{
		Context = panel;
		ChartGroup = group;
		XScale = panel.Layout.AxisX;
		// Group1 is plotted against panel.Layout.AxisY2 and every other group against
		// panel.Layout.AxisY, so the two groups can use separate vertical axes.
		if (ChartGroup.Equals(ChartGroup.Chart.ChartGroups.Group1))
		{
			YScale = panel.Layout.AxisY2;
		}
		else
		{
			YScale = panel.Layout.AxisY;
		}
	}

	#endregion

	internal ChartData ChartDataSource
	{
		get
		{
			return ChartGroup.ChartData;
	    }
	}

	internal ChartDataSeriesCollection SeriesCollection
	{
		get
		{
			return ChartDataSource.SeriesList ;
	    }
	}

	internal ChartDataSeries GetSeries(int index)
	{
		return SeriesCollection[index];
	}

	internal bool ContainsPoint(Point point)
	{
		return DataPoint.IsValidPoint(point);
	}

	internal bool IsValidPoint(DataPoint point)
	{
		return DataPoint.IsValidDoublePoint(point);
	}

	internal Point OriginPoint
	{
		get
		{
			return DataPoint.EmptyPoint;
		}
	}

	internal DataPoint EmptyValue
	{
		get
		{
			return DataPoint.Empty;
		}
	}

	internal int SnapIndex(int dividend,int divisor)
	{
		return ChartMath.IntegerDivide(dividend,divisor);
	}

	internal int SnapSingle(float value)
	{
		return ChartMath.FloatToInt(value);
	}

	internal int SnapDouble(double value)
	{
		return ChartMath.DoubleToInt(value);
	}

	internal int SnapInt(int value)
	{
		return ChartMath.HalveInt(value);
	}

	internal PointF ToPointF(Point point)
	{
		return new PointF(point.X,point.Y);
	}

	internal bool IsDisplayed(ChartDataSeries series)
	{
		// Only Show and ExcludeHoles count as visible; for any other Display value GetValueAt
		// returns EmptyValue.
		return series.Display == SeriesDisplayEnum.Show || series.Display == SeriesDisplayEnum.ExcludeHoles;
	}

	protected  virtual bool HasPoints
	{
		get
		{
			return Points != null ;
		}
	}

	public void AddPoint(int seriesIndex,DataPoint point)
	{
		if (Points == null)
		{
			Points = new PointList();
		}
		Points.Add(new PointRecord(seriesIndex,point));
	}
	/// <summary>
	/// Returns EmptyValue when the series index is out of range, the series is hidden, or the point
	/// index is negative or past the end of its data.
	/// </summary>
	public virtual DataPoint GetValueAt(int series, int index)
	{
		DataPoint value = EmptyValue;
		if (series < 0 || series >= SeriesCollection.Count)
		{
            return value;
		}
		ChartDataSeries dataSeries = this.GetSeries(series);
		if (this.IsDisplayed(dataSeries) && index >= 0)
		{
			if (dataSeries.HasIntervalBins)
			{
				double[] counts = dataSeries.Histogram.IntervalCounts;
				if (index < counts.Length)
				{
					double[] bounds = dataSeries.Histogram.IntervalBounds;
					value.Y = counts[index];
					// X is the midpoint of bin index's two bounds, so bounds needs one more entry
					// than counts; bounds 10 and 20 with count 4 give (15, 4).
					value.X = (bounds[index] + bounds[index + 1]) * 0.5;
				}
			}
			else
			{
				if (index < dataSeries.PointData.Length)
				{
					double[] values = dataSeries.GetValueArray(index);
					// Only the first two entries of the value array are used; a hole in either
					// coordinate replaces the whole point with EmptyValue.
					value = new DataPoint(values[0], values[1]);
					if (dataSeries.IsHole(value.X) || dataSeries.IsHole(value.Y))
					{
						value = EmptyValue;
					}
				}
			}
		}
		return value;
	}
	public virtual Point ToScreenPoint(double x, double y)
	{
		return OriginPoint;
	}
	public virtual DataPoint GetDataValue(int series, int index)
	{
		return EmptyValue;
	}
	public virtual Point GetScreenPoint(int series, int index)
	{
		return OriginPoint;
	}
	public virtual DataPoint GetLocalValue(int series, int index)
	{
		return EmptyValue;
	}
	public virtual DataPoint GetRawValue(int series, int index)
	{
		return EmptyValue;
	}
	/// <summary>
	/// The base version reports no hit and sets every output to -1, overwriting any seriesIndex the
	/// caller passed in.
	/// </summary>
	public virtual bool TryFindFocus(int x,int y,CoordinateFocusEnum focus, ref int seriesIndex,out int pointIndex ,out int distance)
	{
		seriesIndex = -1;
		pointIndex = -1;
		distance = -1;
		return false;
	}

	public virtual bool TryFindNearest(int x,int y, ref int seriesIndex,out int distance)
	{
		// Nearest search matches on both coordinates; the found point index is discarded.
		int pointIndex = -1;
		return this.TryFindFocus(x,y,CoordinateFocusEnum.XandYCoord,ref seriesIndex,out pointIndex,out distance);
	}

	public virtual RectangleF GetSymbolBounds(int series,int index)
	{
		RectangleF bounds = Rectangle.Empty;
		Point point = this.GetScreenPoint(series,index);
		if (this.ContainsPoint(point))
		{
			int size = ChartGroup.ChartData.SeriesList[series].SymbolStyle.Size;

			// size / 2 is integer division, so size 5 gives offset 2 and the box spans X-2 to X+3.
			// If the screen point fails ContainsPoint, Rectangle.Empty is returned.
			bounds = new RectangleF(point.X - size / 2,point.Y - size / 2,size,size);
		}

		return bounds;
	}
	public static DataPoint GetUnitDirection(double x1,double y1,double x2,double y2)
	{
		// Example: (0,0) to (3,4) gives length 5 and direction (0.6, 0.8).
		DataPoint direction = new DataPoint(x2 - x1,y2 - y1);
		double length = Math.Sqrt(direction.X * direction.X + direction.Y * direction.Y);

		direction.X = direction.X / length;
		direction.Y = direction.Y / length;

		return direction;
	}
	public virtual DataPoint ToDoubleValue(int series, int index)
	{
		return new DataPoint(this.GetScreenPoint(series, index));
	}
	public double ComputeSegment(double x1, double y1, double x2, double y2, double px, double py)
	{
		return ChartMath.DistanceToSegment(x1, y1, x2, y2, px, py);
	}

	public virtual int GetCount()
	{
		return 0;
	}
	public virtual Point GetPointAt(int index)
	{
		return Point.Empty;
	}

	public virtual PointF[] GetPointsF(int series)
	{
		return null;
	}
	public virtual int GetPointCount(int series)
	{
		return 0;
	}
	public virtual double[] GetValues(int series, int index)
	{
		return null;
	}
	public virtual double[] GetHistogramValues(int series, int index)
	{
        return null;
    }

	/// <summary>
	/// These four helpers pass values through the axes chosen in the constructor, so Y values for
	/// Group1 go through AxisY2.
	/// </summary>
	public double ScaleXValue(double value)
	{
		return this.XScale.ToLogScale(value);
	}

	public double ScaleYValue(double value)
	{
		return this.YScale.ToLogScale(value);
	}
	public double UnscaleX(double value)
	{
		return this.XScale.FromLogScale(value);
	}
	public double UnscaleY(double value)
	{
		return this.YScale.FromLogScale(value);
	}

	public virtual bool IsInRange(double x, double y)
	{
		return true;
	}

	internal virtual void AccumulateValue(double key, double value)
	{
		if (this.Accumulated == null)
		{
			this.Accumulated = new Hashtable();
		}
		// The first value for a key is stored as is, and later ones add to it; adding 2 and then 3
		// under key 1.0 leaves 5. Keys compare as exact doubles, so 1.0 and 1.0000001 keep
		// separate totals.
		if (Accumulated.ContainsKey(key))
		{
			double total = (double)Accumulated[key];
			total += value;
			Accumulated[key] = total;
		}
		else
		{
			Accumulated.Add(key, value);
		}
	}

	public virtual double GetAccumulated(double key)
	{
		// Returns 0 for an unknown key or before anything has been accumulated.
		double total = 0;
		if (Accumulated != null && Accumulated.ContainsKey(key))
		{
			total = (double)(Accumulated[key]);
		}
		return total;
	}


}
