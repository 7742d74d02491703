using System;
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// Class that takes an array of data and counts the values falling into bins.
/// The bins are given either by an array of boundaries or by a start value,
/// a bin width and a number of bins.
/// </summary>
internal class HistogramBins
{
	/// <summary>
	/// This array is kept as given, not copied, so later changes by the caller affect counts that
	/// have not been computed yet.
	/// </summary>
	private readonly double[] mData;
	private double[] mBounds;
	private double mStart;
	private double mBinWidth;
	private int mBinCount;
	private double[] mCounts;
	private double[] mOutOfRange;
	private BinMode mMode = BinMode.None;
	private double mStepSize=1.0;

	private double mMin = Double.MaxValue;
	private double mMax = Double.MinValue;

	private HistogramBins() {}
	
	// two different ways of calling this constructor
	internal HistogramBins(double[] data, double[] ranges, double stepsize)
	{			
		mData = data;
		// The boundaries are copied, sorted and stripped of duplicates, so the caller's array is
		// left untouched.
		setRanges(ranges);
		this.mStepSize=stepsize;
		this.mMode = BinMode.ExplicitBounds;
	}

	internal HistogramBins(double[] data, double start, double delta, int width, double stepsize)
	{
		mData = data;
		mStart = start;
		this.mBinWidth=delta;
		this.mBinCount=width;
		this.mMode = BinMode.EqualWidth;
		this.mStepSize=stepsize;
	}

	// counts, boundaries and out of range counts for explicit boundaries
	public static double[][] ComputeByBoundaries(double[] data, double[] ranges, double step)
	{
		HistogramBins b = new HistogramBins(data, ranges, step);
		return new double[][]{b.GetCounts(), b.GetBounds(), b.GetOutOfRange()};
	}

	// counts, boundaries and out of range counts for bins of equal width
	public static double[][] ComputeByWidth(double[] data, double start, double delta, int width, 
		double step)
	{
		HistogramBins b = new HistogramBins(data, start, delta, width, step);
		return new double[][]{b.GetCounts(), b.GetBounds(), b.GetOutOfRange()};
	}

	// when calculating percentages and such, make sure everything is reset
	internal void ResetCache()
	{
		this.mCounts = null;
		this.mMin=Double.MaxValue;
		this.mMax=Double.MinValue;
	}

	private void setRanges(double[] ranges)
	{
		if(ranges == null)
			this.mBounds =null;
		else
		{
			// For example, {3, 1, 3, 2} becomes {1, 2, 3}. Each time a value is larger than the
			// last kept one, it is compacted forward.
			double[] sd = (double[]) ranges.Clone();
			Array.Sort(sd);
			int j = 1;
			int k = 0;

			for(; j < sd.Length; j++)
				if(sd[j] > sd[k])if(++k != j)sd[k] = sd[j];
			if(k == sd.Length - 1)
				this.mBounds = sd;
			else
			{
				double[] sd1 = new double[k+1];
				Array.Copy(sd,0,sd1,0,k+1);
				this.mBounds = sd1;
			}
		}
	}

	// gets the ranges
	internal double[] GetBounds()
	{
		// In equal-width mode the bounds are built by the counting pass, so the counts are
		// computed first.
		if(mMode == BinMode.EqualWidth && this.mCounts == null)
			this.mCounts = this.calc_autoval();
		return this.mBounds;
	}

	// gets the counts per bin
	internal double[] GetCounts()
	{
		if(mMode == BinMode.EqualWidth)
		{
			if(this.mCounts == null)
				this.mCounts = this.calc_autoval();
		}
		else if(mMode == BinMode.ExplicitBounds && this.mCounts == null)
			this.mCounts = this.calc_val();
		return this.mCounts;
	}

	// if ranges exist, this returns the lowest one
	internal double GetMinBound()
	{
		double[] d = this.GetBounds();
		if(d!=null)return d[0];
		// When there are no bounds, MaxValue is returned, and GetMaxBound returns MinValue, so any
		// real bound compares past them.
		return Double.MaxValue;
	}

	// if ranges exist, this returns the max one
	internal double GetMaxBound()
	{
		double[] d = this.GetBounds();
		if(d!=null)return d[d.Length-1];
		return Double.MinValue;
	}

	internal double GetMinCount()
	{
		// MaxValue marks "not yet computed". It stays at MaxValue when the counts are null, and
		// then it is recomputed on every call.
		if(mMin ==Double.MaxValue)
		{
			double[] d = this.GetCounts();
			if(d != null)
			{
				foreach(double d1 in d)
					if(d1 < this.mMin)
						this.mMin = d1;
			}
		}
		return mMin;
	}

	internal double GetMaxCount()
	{
		if(mMax == Double.MinValue )
		{
			double[] d = this.GetCounts();
			if(d != null)
			{
				foreach(double d1 in d)
					if(d1 > this.mMax)
						this.mMax = d1;
			}
		}
		return mMax;
	}

	// number of values below the first and above the last boundary
	internal double[] GetOutOfRange()
	{
		// The out-of-range counts are filled only as a side effect of computing the counts.
		this.GetCounts();
		return this.mOutOfRange;
	}

	// counts the values within the specified ranges
	private double[] calc_val()
	{
		// At least two boundaries and one data value are needed, otherwise the result is null.
		if(mBounds == null || mData == null || mData.Length < 1)return null;
		mBinCount = mBounds.Length - 1;
		double[] counts = new double[mBinCount];
		mOutOfRange = new double[2];

		int i = 0;
		for(; i < mBinCount; i++)
			counts[i] = 0; // fill it with zeros
		
		for(int n = 0, count = mData.Length; n < count; ++n)
		{
			double d = mData[n];
			// Bins are half-open [r[i], r[i+1]), so a value equal to the last boundary counts as
			// above the range.
			if(d < mBounds[0])
				mOutOfRange[0]++;
			else if(d >= mBounds[mBinCount])
				mOutOfRange[1]++;
			else
			{
				int j = 0;
				int jmax = mBinCount, j2 = mBinCount / 2;
				
				// Binary search narrows [j, jmax) to a single bin.
				while(jmax - j > 1)
				{
					if(d < mBounds[j2])
						jmax = j2;
					else
						j = j2;
					j2 = (j + jmax) / 2;
				}
				if(d >= mBounds[j])
					i = j;
				else
					i = jmax;
				counts[i]++;
			}
		}

		// Counts are scaled to the step size, not to the bin width. For example, with step 1, a
		// bin of width 2 holding 4 values gives 2.
		if(mStepSize > 0)
		{
			double step_size = this.mStepSize;
			for(i = 0; i < mBinCount; i++)
			{
				double v = mBounds[i+1] - mBounds[i];
				if(step_size != v)
					counts[i] *= step_size/v;
			}
		}

		return counts;
	}

	// counts the values within ranges of equal width
	private double[] calc_autoval()
	{
		if(this.mBinCount < 0 || mData == null || mData.Length < 1)return null;

		double[] counts = new double[mBinCount];
		double d = this.mBinWidth;

		// A negative delta makes the start the upper edge. For example, start 10, delta -2 and 3
		// bins become start 4 with bounds 4, 6, 8, 10.
		if(d < 0)
		{ // if it is < than 0, flip it
			mStart +=  mBinCount*d;
			d=-d;
			this.mBinWidth = d;
		}
		mOutOfRange = new double[2];
		mBounds = new double[mBinCount + 1];
		mBounds[0] = mStart;
		int i =1;
		for(; i <= mBinCount; i++)
		{
			counts[i-1]=0;
			mBounds[i] = mBounds[i-1] + d;
		}
		
		for(int k = 0, n = mData.Length; k < n; ++k)
		{
			// The bin index comes from division, and the comparisons below correct a value that
			// floating-point rounding placed one bin off.
			double d1 =  (mData[k]- mStart)/d;

			// too low
			if(d1 < 0)
			{
				if(mData[k] >= mBounds[0])
				{ 
					// in the array
					counts[0]++; // add to first one
				} 
				else
				{
					mOutOfRange[0]+=1;
				}
			}
			// too high
			else if(d1 >= mBinCount)
			{
				if(mData[k] < mBounds[mBinCount])
				{
					// in the array
					counts[mBinCount-1]++; // add it to the last
				} 
				else
				{
					mOutOfRange[1]+=1;
				}
			}
			// good
			else
			{
				i=(int)d1;
				if(mData[k] < mBounds[i])
				{
					if(i == 0) // too low
						mOutOfRange[0]+=1;
					else
					{
						counts[i-1]++;
					}
				} 
				else if(mData[k] >= mBounds[i+1]) 
				{
					if(i == mBinCount ||
						mData[k] >= mBounds[mBinCount]) // too high
						mOutOfRange[1]+=1;
					else
					{
						counts[i+1]++;
					}
				} 
				else
				{
					counts[i]++;
				}
			}
		}
		
		if(mStepSize > 0)
		{
			double step_size = this.mStepSize;
			for(i = 0; i < mBinCount; i++)
			{
				double v = mBounds[i+1] - mBounds[i];
				if(step_size != v)
					counts[i] *= step_size/v;
			}
		}
		return counts;
	}

	/// <summary>
	/// Draws a normal density curve that fills the given rectangle.
	/// Bit 1 of flags draws the curve vertically, bit 2 draws it from the opposite side.
	/// </summary>
	public static void DrawDensity(Pen pen, Brush brush, Graphics g, Rectangle rect, bool antiAlias, int flags)
	{
		if(pen == null && brush == null)return;

		bool vertical = (flags & 1) != 0;
		bool reversed = (flags & 2) != 0;
		Point[] points = null;
		int count = 0;
		int baseLine = 0;
		int start = 0;
		int end = 0;
		// The normal density peaks at 1/sqrt(2π), so multiplying by 2.5 makes the peak about 0.997
		// of the available extent.
		double scale = 2.5 / Math.Sqrt(2 * Math.PI);

		if(vertical)
		{
			scale *= rect.Width;
			count = rect.Height;
			baseLine = reversed ? rect.Right : rect.Left;
			start = rect.Top;
			end = start + count;
			points = new Point[count];
			// The first and last points sit on the baseline, so the filled polygon closes along
			// that edge.
			points[0] = new Point(baseLine, start);
			points[count - 1] = new Point(baseLine, --end);
		}
		else
		{
			scale *= rect.Height;
			count = rect.Width;
			baseLine = reversed ? rect.Top : rect.Bottom;
			start = rect.Left;
			end = start + count;
			points = new Point[count];
			points[0] = new Point(start, baseLine);
			points[count - 1] = new Point(--end, baseLine);
		}

		// The curve runs over x from -4 to +4 standard deviations, spread across the pixel count.
		double step = 8.0 / count;
		double x = -4.0;
		int pos = 0;
		int first = 1;
		int last = count - 2;
		// Each pass fills one point from each end toward the middle, and both ends share the same
		// height because the curve is symmetric.
		while(end > start)
		{
			x += step;
			double h = scale * Math.Exp(-0.5 * x * x);
			// When reversed, the curve grows away from the opposite edge.
			if(reversed)
				h = -h;
			if(vertical)
			{
				pos = baseLine + (int)h;
				points[first] = new Point(pos, ++start);
				points[last] = new Point(pos, --end);
			}
			else
			{
				pos = baseLine - (int)h;
				points[first] = new Point(++start, pos);
				points[last] = new Point(--end, pos);
			}
			first++;
			last--;
		}

		// The caller's smoothing mode is restored after drawing.
		SmoothingMode oldMode = g.SmoothingMode;
		if(antiAlias && oldMode != SmoothingMode.AntiAlias)
			g.SmoothingMode = SmoothingMode.AntiAlias;
		if(brush != null)
			g.FillPolygon(brush, points);
		if(pen != null)
			g.DrawLines(pen, points);
		if(g.SmoothingMode != oldMode)
			g.SmoothingMode = oldMode;
	}

	/// <summary>
	/// The way the bins are defined.
	/// </summary>
	private enum BinMode
	{
		/// <summary>
		/// No bins defined.
		/// </summary>
		None = 0,
		/// <summary>
		/// Bins of equal width from a start value.
		/// </summary>
		EqualWidth = 1,
		/// <summary>
		/// Bins given by an array of boundaries.
		/// </summary>
		ExplicitBounds = 2
	}
}
