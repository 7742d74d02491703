using System;
using System.ComponentModel;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// StatisticalData provides classes and types for computing the statistical characteristics of data series.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.HiddenPropsTypeConverter))]
	public class StatisticalData
	{ 
		internal StatisticalData()
		{ Init(); }

		#region methods for derived classes

		/// <summary>
		/// Two-sided normal critical values, indexed by the Level enum; the order must match Level
		/// so that (int)p selects the right entry.
		/// </summary>
		internal double[] zValues = new double[]
			{
				2.57583, // 0.99
				2.32635, // 0.98
				1.95996, // 0.95
				1.644854, // 0.90
				1.281552, // 0.80
				0.842, // 0.60
				0.67449, // 0.50
				0.524, // 0.40
				0.253347, // 0.20
				0.126 // 0.10
			};

		/// <summary>
		/// Caches one computed statistic; IsSet distinguishes a stored result, including a stored
		/// NaN, from one still to be computed.
		/// </summary>
		internal struct StatValue
		{
			double value;
			bool isSet;

			public StatValue(double value)
			{
				this.value = value;
				isSet = true;
			}

			public void Invalidate()
			{ isSet = false; }
			public bool IsSet
			{ get { return isSet; } }
			public double Value
			{ get { return value; } }
		}

		/// <summary>
		/// This resets all statistical calculations to be recomputed on next call.
		/// </summary>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		public void Reset()
		{
			fm_cN = -1;
			_mean.Invalidate();
			_median.Invalidate();
			_stddev.Invalidate();
			_variance.Invalidate();
			_max.Invalidate();
			_min.Invalidate();
			_rsq.Invalidate();
		}

		/// <summary>
		/// Delegate for acquiring associated data.
		/// </summary>
		public delegate double[] GetDoubleArray();
		/// <summary>
		/// Delegate for acquiring associated x and y data.
		/// </summary>
		public delegate double[][] GetDoubleArrayXY();
		/// <summary>
		/// Returns DoubleArray data series of chart type ChartGeneric,
		/// in this case associated x and y data is needed.
		/// </summary>
		public GetDoubleArrayXY ReturnsDoubleArrayXY;
		/// <summary>
		/// Returns DoubleArray data series values.
		/// </summary>
		public GetDoubleArray ReturnsDoubleArray;
		#endregion

		private double[] returnsDoubleArray()
		{
			// Setting the count here keeps N cached; Reset puts it back to -1 so the next N read
			// recounts from the delegate.
			fm_cN = 0;
			if (ReturnsDoubleArray != null)
			{
				double[] n = ReturnsDoubleArray();
				if (n != null)
				{	// count non-holes
					fm_cN = n.Length;
					initIsHole();
					for (int i = 0; i < n.Length; i++)
						if (fmIsHole(n[i]))	fm_cN--;
				}
				return n;
			}
			else if (ReturnsDoubleArrayXY != null)
			{
				double[][] n = ReturnsDoubleArrayXY();
				if ((n != null) && (n[0] != null) && (n[1] != null))
				{
					// Only indices present in both x and y count; a point is dropped when either
					// its x or its y is a hole, so N can be below both lengths.
					fm_cN = Math.Min(n[0].Length, n[1].Length);	// hole or not, will either way need corresponding x and y
					int cn = fm_cN;
					initIsHole();
					for (int i = 0; i < cn; i++)
						if (fmIsHole(n[0][i]) || fmIsHole(n[1][i]))	fm_cN--;
				}
				// Statistics other than Rsq use only the y values when the XY delegate is the
				// source.
				return (n != null) ? n[1] : null;
			}
			return null;
		}

		#region public

		/// <summary>
		/// Specifies the confidence probability used for calculations.
		/// </summary>
		public enum Level
		{
			/// <summary>
			/// Ninety-Nine percent
			/// </summary>
			P99 = 0,
			/// <summary>
			/// Ninety-Eight percent
			/// </summary>
			P98,
			/// <summary>
			/// Ninety-Five percent
			/// </summary>
			P95,
			/// <summary>
			/// Ninety percent
			/// </summary>
			P90,
			/// <summary>
			/// Eighty percent
			/// </summary>
			P80,
			/// <summary>
			/// Sixty percent
			/// </summary>
			P60,
			/// <summary>
			/// Fifty percent
			/// </summary>
			P50,
			/// <summary>
			/// Forty percent
			/// </summary>
			P40,
			/// <summary>
			/// Twenty percent
			/// </summary>
			P20,
			/// <summary>
			/// Ten percent
			/// </summary>
			P10
		};

		/// <summary>
		/// Object representing a confidence interval.
		/// </summary>
		[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
		public class ConfidenceInterval
		{
			internal StatisticalData owner;
			Level p = Level.P95;
			internal ConfidenceInterval(StatisticalData sd)
			{ owner = sd; }

			/// <summary>
			/// the desired percent confidence level used to calculate the confidence interval for the referenced data
			/// </summary>
			[LocalizedDescription("Gets or sets the desired percent confidence level used to calculate the confidence interval for the associated data.")]
			[DefaultValue(Level.P95)]
			[RefreshProperties(RefreshProperties.Repaint)]
			public Level Probability
			{
				get { return p; }
				set
				{ p = value; }
			}
			/// <summary>
			///  the default confidence interval for the specified confidence level of probability
			/// </summary>
			[LocalizedDescription("Gets the confidence interval for the associated data for the specified confidence level of probability.")]
			public double Interval
			{
				get
				{
					// Needs at least two valid points, since the standard deviation uses n − 1.
					if (owner.N > 1)
						return owner.zValues[(int)p] * owner.StdDev / Math.Sqrt((double)owner.N);
					else
						return double.NaN; // can't mean anything with only one data point
				}
			}
			/// <summary>
			/// Returns the string representation of the object.
			/// </summary>
			/// <returns>String representation of the Confidence Interval.</returns>
			public override string ToString()
			{
				return Enum.GetName(typeof(Level), p) + "," + Interval.ToString();
			}
		}

		StatValue _max;
		StatValue _min;

		/// <summary>
		/// Represents the mean of the associated data.
		/// </summary>
		[LocalizedDescription("Gets the mean value of the associated data.")]
		public double Mean
		{
			get
			{
				if (_mean.IsSet) return _mean.Value;
				double[] dt = returnsDoubleArray();
				if (dt == null || dt.Length == 0)
				{
					// Empty data caches NaN for mean, max and min together so later reads do not
					// refetch.
					_mean = _max = _min = new StatValue(double.NaN);
					return _mean.Value;
				}
				// Max and min start at the opposite extremes so the first valid point replaces
				// both.
				double a = 0, max = double.MinValue, min = double.MaxValue;
				initIsHole();
				int n = 0;
				for (int i = 0; i < dt.Length; i++)
					if (!fmIsHole(dt[i]))
					{
						a += dt[i];
						if (max < dt[i])
							max = dt[i];
						if (min > dt[i])
							min = dt[i];
						n++;
					}
				if (n > 0)
				{
					_mean = new StatValue(a / n);
					_max = new StatValue(max);
					_min = new StatValue(min);
				}
				else
					_mean = _max = _min = new StatValue(double.NaN);
                
				return _mean.Value;
			}
		}

		/// <summary>
		/// The median of the associated data.
		/// </summary>
		[LocalizedDescription("Gets the median value of the associated data.")]
		public double Median
		{
			get
			{
				if (_median.IsSet) return _median.Value;
				double[] dt = returnsDoubleArray();
				if (dt == null || dt.Length == 0)
				{
					_median = new StatValue(double.NaN);
					return _median.Value;
				}
				initIsHole();
				int hl = 0;
				for (int i = 0; i < dt.Length; i++)
					if (fmIsHole(dt[i]))	hl++;
				if (hl != 0)
				{
					int ln = dt.Length - hl;
					// All points are holes; NaN is returned without being cached, so the data is
					// fetched again on the next read.
					if (ln == 0) return double.NaN;
					double[] j = new double[ln];
					int fc = 0, co = 0;
					for (; fc < dt.Length; fc++)
						if(!fmIsHole(dt[fc]))
						{
							j[co++] = dt[fc];
						}
					dt = j;
				}
				else
					dt = (double[])dt.Clone();
				Array.Sort(dt);
				int mid = (dt.Length) / 2;
			
				// An even count averages the two middle values: for 1, 3, 5, 7 mid is 2 and the
				// median is (5 + 3)/2 = 4.
				if ((dt.Length & 1) == 0)
					_median = new StatValue((dt[mid] + dt[mid - 1]) / 2);
				else
					_median = new StatValue(dt[mid]);

				return _median.Value;
			}
		}

		/// <summary>
		/// Returns R squared statistic of the associated XY data.
		/// </summary>
		[LocalizedDescription("Gets the R-Squared statistic of the associated XY data.")]
		public double Rsq
		{
			get
			{
				if (_rsq.IsSet) return _rsq.Value;
				double[][] dt = ReturnsDoubleArrayXY != null ? ReturnsDoubleArrayXY() : null;
				if (dt == null || dt[0] == null || dt[0].Length == 0)
				{
					_rsq = new StatValue(double.NaN);
					return _rsq.Value;
				}
				initIsHole();
				// Points beyond the end of the y array are counted as holes, so only pairs present
				// in both arrays enter the sums.
				int h = 0, cN = dt[0].Length;
				double Xsum = 0, Ysum = 0, XSqrdsum = 0, YSqrdsum = 0, XYsum = 0;
				for (int i = 0; i < cN; i++)
				{
					double X = dt[0][i];
					if (i >= dt[1].Length)
						h++;
					else
					{
						double Y = dt[1][i];
						if (!fmIsHole(X) && !fmIsHole(Y))
						{
							Xsum += X;
							Ysum += Y;
							XSqrdsum += X * X;
							YSqrdsum += Y * Y;
							XYsum += X * Y;
						}
						else
						{
							h++;
						}
					}
				}
				cN -= h;
				if (cN <= 0)
				{
					_rsq = new StatValue(double.NaN);
				}
				else
				{
					// Squared Pearson correlation from raw sums: (nΣxy − ΣxΣy)² / ((nΣx² −
					// (Σx)²)(nΣy² − (Σy)²)). For x = 1,2,3 and y = 2,4,6 this gives 36/(6·24) = 1.
					// Constant x or y makes the denominator zero, giving NaN or infinity.
					double XYsumDiff = cN * XYsum - Xsum * Ysum;
					_rsq = new StatValue(
						( XYsumDiff * XYsumDiff ) / 
						((cN * XSqrdsum - Xsum * Xsum) * (cN * YSqrdsum - Ysum * Ysum)));
				}
				return _rsq.Value;
			}
		}

		/// <summary>
		/// Standard Deviation of the associated data
		/// </summary>
		[LocalizedDescription("Gets the standard deviation of the associated data.")]
		public double StdDev
		{
			get
			{
				if (_stddev.IsSet) return _stddev.Value;
				double vr = Variance;
				// A hole variance such as NaN is passed through unchanged rather than
				// square-rooted; fmIsHole is null until some calculation has called initIsHole.
				if (
					(fmIsHole != null && fmIsHole(vr))
					|| this.isHole(vr)
					)
					_stddev = new StatValue(vr);
				else
					_stddev = new StatValue(Math.Sqrt(vr));
				return _stddev.Value;
			}
		}
		
		/// <summary>
		/// Variance of the associated data
		/// </summary>
		[LocalizedDescription("Gets the Variance of the associated data.")]
		public double Variance
		{
			get
			{
				if (_variance.IsSet) return _variance.Value;
				double[] dt = returnsDoubleArray();
				if (dt == null || dt.Length == 0)
				{
					_variance = new StatValue(double.NaN);
					return _variance.Value;
				}
				// Reading Mean first also fills the max and min caches and sets fmIsHole for the
				// loop below.
				double av = Mean, vr = 0;
				int h = 0, cN = dt.Length;
				double diff = 0;
				for (int i = 0; i < cN; i++)
					if (!fmIsHole(dt[i]))
					{
						diff = av - dt[i];
						vr += diff * diff;
					}
					else
						h++;
				cN -= h;
				// Sample variance divides by n − 1, so fewer than two valid points yields NaN; for
				// 2, 4, 6 the squared deviations sum to 8 and the variance is 4.
				if (cN > 1)
					vr /= cN - 1;
				else
					vr = double.NaN;
				_variance = new StatValue(vr);
				return _variance.Value;
			}
		}

		/// <summary>
		/// Indicates whether this instance can be used for statistical calculations.
		/// </summary>
		[LocalizedDescription("Gets a string indicating whether data is available for statistical calculations.")]
		public string DataStatus
		{
			get
			{
				if (ReturnsDoubleArray != null && N > 0)
					return LocalizationManager.GetString("Available");
				else if (ReturnsDoubleArrayXY != null && N > 0)
					return LocalizationManager.GetString("XY available");
				else
					return LocalizationManager.GetString("Not available");
			}
		}

		/// <summary>
		/// Specifies whether to show the statistical calculations in property grids, this will also affect reporting through reflection.
		/// </summary>
		[DefaultValue(false)]
		[LocalizedDescription("Gets or sets whether statistic calculations are reported in property grids and by reflection.")]
		[RefreshProperties(RefreshProperties.All)]
		public bool PropertyGridEnabled
		{
			get { return fm_f; }
			set { fm_f = value; }
		}

		/// <summary>
		/// Returns the count of the number of data elements used to compute the statistics.
		/// </summary>
		[LocalizedDescription("Gets the number of data elements used to compute the statistics.")]
		public int N
		{
			get
			{
				if (fm_cN < 0)	returnsDoubleArray();
				return fm_cN;
			}
		}

		/// <summary>
		/// Returns the confidence interval for the associated data for the default 95% confidence level of probability.
		/// </summary>
		[LocalizedDescription("Gets an object reporting the confidence interval for the associated data.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ConfidenceInterval Confidence
		{
			get
			{ return _confidenceInterval; }
		}

		internal double Maximum
		{
			// Returns the cached largest value, because Mean stores the running max in _max; it is
			// only set after Mean has been read since the last Reset.
			get { return _max.Value; }
		}

		internal double Minimum
		{
			// Returns the cached smallest value from _min, set by Mean; before Mean is read it
			// holds the default, not a computed value.
			get { return _min.Value; }
		}

		#endregion

		#region internal

		/// <summary>
		/// This determines which hidden properties are available to property grids and reflection via GetHidenProperties
		/// </summary>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		public string[] GetHiddenProperties()
		{
			bool doublearray = (ReturnsDoubleArray != null);
			bool doublearrayXY = (ReturnsDoubleArrayXY != null);

			// Hidden names are returned only when the user enables the grid and a data source
			// exists; Rsq stays hidden without XY data because it reads only the XY delegate.
			if (fm_f && (doublearray || doublearrayXY))	// user wants to see the calculations and its possible
			{
				if (doublearrayXY)	return null;	// everything will be available
				else											return new string[] { "Rsq" };
			}
			else
				return new string[] { "N", "Mean", "Median", "StdDev", "Variance", "Rsq", "Confidence" };		//don't support anything
		}

		#endregion

		

		#region delegates

		/// <summary>
		/// Delegate hole test
		/// </summary>
		public delegate bool IsHole(double x);
		IsHole fmIsHole;
		
		bool isHole(double value)
		{
			return double.IsInfinity(value) || double.IsNaN(value);
		}
		
		void initIsHole()
		{
			// A user hole test replaces, not adds to, the default test for infinity and NaN; it is
			// reselected before each scan so later changes to TestForDataHole take effect.
			fmIsHole = (this.TestForDataHole == null) ? new IsHole(this.isHole) : this.TestForDataHole;
		}

		/// <summary>
		/// A delegate that is invoked when data must be checked if it is a hole.
		/// </summary>
		public IsHole TestForDataHole;

		#endregion

		#region private

		ConfidenceInterval _confidenceInterval;

		#endregion

		void Init()
		{
			// Reset must run before the interval object exists so that every cache starts unset.
			Reset();
			_confidenceInterval = new ConfidenceInterval(this);
		}

		bool fm_f = false;

		StatValue _mean;
		StatValue _median;
		StatValue _stddev;
		StatValue _variance;
		StatValue _rsq;

		int fm_cN = -1;

	}
}
