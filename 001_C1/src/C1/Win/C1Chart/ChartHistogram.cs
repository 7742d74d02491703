using System;
using System.Xml.Serialization;
using System.ComponentModel;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Specifies how a data series is displayed as a histogram.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.HiddenPropsTypeConverter)),]
	public class ChartHistogram
	{
		internal ChartDataSeries dataSeries;
		IntervalMethodEnum _intervalMethod = IntervalMethodEnum.Automatic;
		DisplayTypeEnum _presentation = DisplayTypeEnum.Histogram;
		/// <summary>
		/// Seven intervals is the default, matching DefaultValue and the serialize check.
		/// </summary>
		int _intervalNumber = 7;
		double _intervalStart = 0.0;
		double _intervalWidth = 1.0;

		#region protected methods
		internal ChartHistogram()
		{
		}
		internal ChartHistogram(ChartDataSeries series)
		{
			dataSeries = series;
		}
		/// <summary>
		/// True when nothing differs from the defaults, so no histogram settings need to be
		/// written.
		/// </summary>
		internal bool IsDefault
		{
			get
			{
				return (
					ShouldSerializeIntervalNumber() == false
					&& ShouldSerializeIntervalStart() == false
					&& ShouldSerializeIntervalWidth() == false
					&& _presentation == DisplayTypeEnum.Histogram
					&& _intervalMethod == IntervalMethodEnum.Automatic
					);
			}
		}

		#endregion
		#region Public Externals
		/// <summary>
		/// Gets or sets the method used to display the frequency data.
		/// </summary>
		[DefaultValue(DisplayTypeEnum.Histogram)]
		[LocalizedDescription("Gets or sets the method used to display the frequency data.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public DisplayTypeEnum DisplayType
		{
			get
			{
				return _presentation;
			}
			set
			{
				if (_presentation.Equals(value) == false)
				{
					_presentation = value;
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the method used to specify the histogram intervals.
		/// </summary>
		[DefaultValue(IntervalMethodEnum.Automatic)]
		[LocalizedDescription("Gets or sets the method used to specify the histogram intervals.")]
		[RefreshProperties(RefreshProperties.All)]
		[XmlAttribute]
		public IntervalMethodEnum IntervalCreationMethod
		{
			get
			{
				return _intervalMethod;
			}
			set
			{
				_intervalMethod = value;
				NotifyChanges();
				// Changing the method always raises DataSeriesChanged, since aspect 0 skips the
				// adjustment.
				FireDataSeriesChanged(0);
			}
		}

		/// <summary>
		/// Gets or sets the number of intervals in the histogram.
		/// </summary>
		[DefaultValue(7)]
		[LocalizedDescription("Gets or sets the number of intervals in the histogram.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public int IntervalNumber
		{
			get
			{
				return _intervalNumber;
			}
			set
			{
				_intervalNumber = value;
				NotifyChanges();
				FireDataSeriesChanged(1);
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeIntervalNumber()
		{
			// Interval count is not saved when intervals come from X data boundaries, since it is
			// unused there.
			return (_intervalMethod.Equals(IntervalMethodEnum.XDataBoundaries) == false
				&& _intervalNumber != 7);
		}

		/// <summary>
		/// Gets or sets the numeric value of the beginning of the first interval.
		/// </summary>
		[LocalizedDescription("Gets or sets the numeric value of the beginning of the first interval.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public double IntervalStart
		{
			get
			{
				return _intervalStart;
			}
			set
			{
				_intervalStart = value;
				NotifyChanges();
				FireDataSeriesChanged(2);
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeIntervalStart()
		{
			return _intervalMethod.Equals(IntervalMethodEnum.SemiAutomatic);
		}
		/// <summary>
		/// Gets or sets the numeric value of the width of the each interval.
		/// </summary>
		[LocalizedDescription("Gets or sets the numeric value of the width of the each interval.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public double IntervalWidth
		{
			get
			{
				return _intervalWidth;
			}
			set
			{
				_intervalWidth = value;
				NotifyChanges();
				FireDataSeriesChanged(2);
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeIntervalWidth()
		{
			return _intervalMethod.Equals(IntervalMethodEnum.SemiAutomatic);
		}

		/// <summary>
		/// Gets the numeric count of values less than the first interval.
		/// </summary>
		[LocalizedDescription("Gets the numeric count of values less than the first interval.")]
		public double BelowIntervalCount
		{
			get
			{
				if (dataSeries.HasIntervalBins == true)
				{
					// Index 0 of the outside counts holds values below the first interval.
					return dataSeries.BinsValue.GetOutOfRange()[0];
				}
				return 0.0;
			}
		}

		/// <summary>
		/// Gets the boundary values of each interval used for the histogram.
		/// </summary>
		[LocalizedDescription("Gets the boundary values of each interval used for the histogram.")]
		public double[] IntervalBounds
		{
			get
			{
				if (dataSeries.HasIntervalBins == true)
				{
					// A clone is returned so callers cannot change the bin data.
					return (double[])dataSeries.BinsValue.GetBounds().Clone();
				}
				return null;
			}
		}

		/// <summary>
		/// Gets the numeric count of values in each interval.
		/// </summary>
		[LocalizedDescription("Gets the numeric count of values in each interval.")]
		public double[] IntervalCounts
		{
			get
			{
				if (dataSeries.HasIntervalBins == true)
				{
					return (double[])dataSeries.BinsValue.GetCounts().Clone();
				}
				return null;
			}
		}

		/// <summary>
		/// Gets the numeric count of values greater than the last interval.
		/// </summary>
		[LocalizedDescription("Gets the numeric count of values greater than the last interval.")]
		public double AboveIntervalCount
		{
			get
			{
				// Unlike BelowIntervalCount, this also handles a missing series and returns 0.
				if (dataSeries != null && dataSeries.HasIntervalBins == true)
				{
					return dataSeries.BinsValue.GetOutOfRange()[1];
				}
				return 0.0;
			}
		}

		#endregion

		#region Utility routines
		/// <summary>
		/// Aspect 1 is the interval count, 2 start or width. Automatic drops each by one, so only
		/// count changes fire; SemiAutomatic fires for all; XDataBoundaries fires for none.
		/// </summary>
		void FireDataSeriesChanged(int aspect)
		{
			if (aspect != 0)
			{
				switch (_intervalMethod)
				{
					case IntervalMethodEnum.XDataBoundaries:
						break;
					case IntervalMethodEnum.Automatic:
						aspect--;
						break;
					case IntervalMethodEnum.SemiAutomatic:
						aspect = 0;
						break;
				}
			}
			if (aspect == 0 && dataSeries != null)
				dataSeries.OnDataSeriesChanged(new ChartDataSeriesEventArgs());
		}

		internal void CalculateIntervalRange(out double low, out double width)
		{
			StatisticalData statsObj = dataSeries.Y.Statistics;
			double mean = statsObj.Mean;
			double stdDev = statsObj.StdDev;
			double min = statsObj.Minimum;
			double max = statsObj.Maximum;
			// With no data all inputs become 0, which leads to a width-1 range around 0 below.
			if (statsObj.N == 0)
			{
				mean = stdDev = max = min = 0.0;
			}
			if (double.IsNaN(stdDev))
				stdDev = 0.0;
			// The range is mean ± 3.5 standard deviations, limited by the data bounds.
			low = mean - 3.5 * stdDev;
			if (low < min)
			{
				low = min;
			}

			double high = mean + 3.5 * stdDev;
			if (high > max)
			{
				// The top is the bound widened by one interval's share: max 70 with 7 intervals
				// gives 80.
				double hh = max * (_intervalNumber + 1) / _intervalNumber;
				if (hh < high)
					high = hh;

			}
			// Zero-width data is widened to a range of 1 so the width is not zero.
			if (low == high)
			{
				low -= .5;
				high += .5;
			}

			width = (high - low) / _intervalNumber;

			// Rounding to decimal places applies only to a linear X axis.
			if (dataSeries.OwnerGroup.Chart.ChartObject.AxisX.LogScale == false)
			{
				int places = ChartMath.GetOrderOfMagnitude(high - low);
				// Places outside 0..15 are treated as 0, since Math.Round takes no other counts.
				if (places < 0 || places > 15)
					places = 0;
				low = System.Math.Round(low, places);
				places = ChartMath.GetOrderOfMagnitude(width);
				if (places < 0 || places > 15)
					places = 0;
				width = System.Math.Round(width, places);
				
			}
		}
		#endregion
		#region NotifyChanges
		void NotifyChanges()
		{
			if (dataSeries != null)
				dataSeries.NotifyChanges();
		}
		#endregion
		#region IHiddenProperties Members
		/// <summary>
		/// Returns the names of the properties that are hidden for the current interval creation method.
		/// </summary>
		/// <returns>The names of the hidden properties, or null.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] GetHiddenProperties()
		{
			// SemiAutomatic and other methods hide nothing and return null.
			string[] ah = null;
			switch (_intervalMethod)
			{
				case IntervalMethodEnum.Automatic:
					ah = new string[] { "IntervalStart", "IntervalWidth" };
					break;
				case IntervalMethodEnum.XDataBoundaries:
					ah = new string[] { "IntervalStart", "IntervalWidth", "IntervalNumber" };
					break;
			}
			return ah;
		}

		#endregion
	}
}
