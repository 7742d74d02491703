/*
 * Evaluates a curve through a set of data points, either piecewise linearly or with a natural
 * cubic spline. SetPoints copies the data into InterpolationPoint objects sorted by X and decides
 * whether a spline may be used. Evaluate then dispatches to EvaluateLinear or EvaluateSpline,
 * which share a forward-moving cursor, so calls with rising x walk the segments once. ResetCursor
 * restarts the cursor, and ResetCache also drops the cached spline second derivatives. Left of the
 * first point results are 0 unless extrapolate is set.
 */
using System;

/// <summary>
/// Interpolates values between data points, linearly or with a cubic spline.
/// </summary>
internal class Interpolator
{
	#region public data
	internal InterpolationPoint[] points;
	internal bool useSpline;
	internal bool isMonotonic;
	internal bool extrapolate;
	internal double[] secondDerivatives;
	#endregion

	#region private data
	/// <summary>
	/// Start index of the segment last used; -1 means no search has begun, so the next call starts
	/// from the first point.
	/// </summary>
	private int m_lastIndex = -1;
	#endregion

	/// <summary>
	/// The flag set here ends true when there are fewer than two points, when the first two X
	/// values are equal, or when the X values stop moving strictly one way. For example, X = 1, 2,
	/// 3 runs the loop to the end and leaves it false, while X = 1, 3, 2 breaks at i = 2 and sets
	/// it true. A true flag turns the spline off.
	/// </summary>
	internal void SetPoints(DataPoint[] data)
	{
		int num = data.Length;
		int i = 0;
		points = new InterpolationPoint[num];
		isMonotonic = num <= 1 || data[0].X == data[1].X;
		if (!isMonotonic)
		{
			if (data[0].X < data[1].X)
			{
				for (i = 2; i < num; ++i)
					if (data[i - 1].X >= data[i].X)
						break;
			}
			else
			{
				for (i = 2; i < num; ++i)
					if (data[i - 1].X <= data[i].X)
						break;
			}
			isMonotonic = (i != num);
		}
		if (useSpline && isMonotonic)
			useSpline = false;

		if (useSpline)
		{
			for (i = 0; i < num; ++i)
				points[i] = new InterpolationPoint(data[i]);
		}
		else
		{
			// Linear points keep their input position, so points sharing an X stay in input order
			// after sorting; spline points, whose X values are all distinct, need none.
			for (i = 0; i < num; ++i)
				points[i] = new InterpolationPoint(data[i], i);
		}
		Array.Sort(points);
	}

	internal Interpolator(DataPoint[] data)
	{
		SetPoints(data);
	}

	internal Interpolator(DataPoint[] data, bool spline)
	{
		// Set before SetPoints, because SetPoints reads it and may clear it.
		useSpline = spline;
		SetPoints(data);
	}

	internal Interpolator(DataPoint[] data, bool spline, bool extrapolateValues)
	{
		useSpline = spline;
		SetPoints(data);
		extrapolate = extrapolateValues;
	}

	internal bool IsSpline
	{
		get { return useSpline; }
	}

	internal bool IsMonotonicSeries
	{
		get { return isMonotonic; }
	}

	#region public methods
	internal double[] GetXValues()
	{
		int num = points.Length;
		double[] values = new double[num];
		for (int i = 0; i < num; ++i)
			values[i] = points[i].X;
		return values;
	}

	internal DataPoint[] GetPoints()
	{
		int num = points.Length;
		DataPoint[] values = new DataPoint[num];
		for (int i = 0; i < num; ++i)
			values[i] = points[i].ToPoint();
		return values;
	}

	internal void ResetCursor()
	{
		m_lastIndex = -1;
	}

	internal void ResetCache()
	{
		m_lastIndex = -1;
		secondDerivatives = null;
	}

	public double Evaluate(double x)
	{
		double retval;
		if (useSpline)
			retval = EvaluateSpline(x); //	restore cubic spline
		else
			retval = EvaluateLinear(x); //	restore linear function
		return retval;
	}
	#endregion

	#region private methods
	private void GetLineFactors(InterpolationPoint a, InterpolationPoint b, out double m, out double k)
	{
		m = (b.Y - a.Y) / (b.X - a.X);
		k = a.Y - m * a.X;
	}

	/// <summary>
	/// Moves the cursor forward past every point with X &lt;= x, then evaluates the line through
	/// that segment's two ends. For points (0,0) and (2,4), x = 1 stays on segment 0 and gives
	/// slope 2, intercept 0 and result 2. A lone point answers only at its own X; otherwise fewer
	/// than two points give 0. The cursor never moves back, so a smaller x after a larger one is
	/// computed on the later segment's line unless ResetCursor is called first.
	/// </summary>
	private double EvaluateLinear(double x)
	{
		if (points.Length != 0)
		{
			int NumPoints = points.Length;
			if (NumPoints == 1 && x == points[0].X)
				return points[0].Y;
			if (NumPoints < 2)
				return 0;
			double m = 1, k = 0;
			if (m_lastIndex == -1)
			{
				if (x > points[0].X)
					m_lastIndex = 0;
				else if (x == points[0].X)
				{
					m_lastIndex = 0;
					return points[0].Y;
				}
				else
				{
					// Left of the first point the cursor stays at -1, and the line through the
					// first two points is used only when extrapolating.
					if (!extrapolate)
						return 0;
					GetLineFactors(points[0], points[1], out m, out k);
				}
			}
			// calculate function
			if (m_lastIndex >= 0)
			{
				while (m_lastIndex < NumPoints - 1)
				{
					if (points[m_lastIndex + 1].X <= x)
					{
						if (x == points[m_lastIndex + 1].X &&
							m_lastIndex < NumPoints - 3 &&
							x == points[m_lastIndex + 1].X)
						{
							++m_lastIndex;
							return points[m_lastIndex].Y;
						}
						++m_lastIndex;
					}
					else
						break;
				}
				if (x == points[m_lastIndex].X)
					return points[m_lastIndex].Y;
				int index = m_lastIndex;
				// Past the last point, the last segment's line is reused when extrapolating.
				if (index >= NumPoints - 1)
				{
					if (!extrapolate)
						return 0;
					index = NumPoints - 2;
				}
				GetLineFactors(points[index], points[index + 1], out m, out k);
			}
			return m * x + k;
		}
		else
			return 0;
	}

	/// <summary>
	/// On first use, builds the second derivatives of a spline that is zero at both ends, using a
	/// forward sweep and back substitution over the tridiagonal system, and caches them until
	/// ResetCache. With three or fewer points no cache is made and every call goes linear.
	/// </summary>
	private double EvaluateSpline(double x)
	{
		int NumPoints = 0;
		// calculate second derivatives of f(x)
		if (secondDerivatives == null && points.Length != 0)
		{
			NumPoints = points.Length;
			if (NumPoints <= 3)
				return EvaluateLinear(x);

			double[] u = new double[NumPoints - 1];
			double[] d2y = new double[NumPoints];
			InterpolationPoint[] p = points;
			u[0] = 0;
			d2y[0] = 0;
			d2y[NumPoints - 1] = 0;
			int i;
			for (i = 1; i < NumPoints - 1; ++i)
			{
				double h0 = p[i].X - p[i - 1].X;
				double y0 = p[i].Y - p[i - 1].Y;
				double h1 = p[i + 1].X - p[i].X;
				double y1 = p[i + 1].Y - p[i].Y;
				double s = h1 + h0;
				double q = h0 / s;
				double r = q * d2y[i - 1] + 2;
				d2y[i] = (q - 1) / r;
				u[i] = (6 * (y1 / h1 - y0 / h0) / s - q * u[i - 1]) / r;
			}
			for (i = NumPoints - 2; i >= 0; --i)
				d2y[i] = d2y[i] * d2y[i + 1] + u[i];
			secondDerivatives = d2y;
		}
		if (secondDerivatives != null)
		{
			if (m_lastIndex == -1)
			{
				if (x < points[0].X)
					return EvaluateLinear(x);
				m_lastIndex = 0;
			}
			NumPoints = points.Length;
			while ((m_lastIndex < NumPoints - 1) && points[m_lastIndex + 1].X <= x)
				++m_lastIndex;

			// The last interval, and anything right of it, is evaluated linearly.
			if (m_lastIndex >= NumPoints - 2)
				return EvaluateLinear(x);

			int loIndex = m_lastIndex,
				hiIndex = m_lastIndex + 1;

			double h = points[hiIndex].X - points[loIndex].X;
			double A = (points[hiIndex].X - x) / h;
			double B = (x - points[loIndex].X) / h;

			// A and B weight the interval's ends. At x equal to the low end, A = 1 and B = 0, both
			// cubic terms vanish, and the result is the low point's Y.
			return A * points[loIndex].Y + B * points[hiIndex].Y + 
				((A * A * A - A) * secondDerivatives[loIndex] + 
				(B * B * B - B) * secondDerivatives[hiIndex]) * 
				(h * h) / 6;
		}
		else
			return 0;
	}
	#endregion

	#region internal class InterpolationPoint
	internal class InterpolationPoint : IComparable
	{
		#region public members
		public double X;
		public double Y;

		public InterpolationPoint(double x, double y)
		{
			X = x;
			Y = y;
		}

		public InterpolationPoint(double x, double y, int _index)
		{
			X = x;
			Y = y;
			index = _index;
		}

		public InterpolationPoint(DataPoint p)
		{
			X = p.X;
			Y = p.Y;
		}

		public InterpolationPoint(DataPoint p, int _index)
		{
			X = p.X;
			Y = p.Y;
			index = _index;
		}
		#endregion

		#region public methods of the IComparable interface
		/// <summary>
		/// Orders by X. For equal X it falls back to the stored position, or to Y when the
		/// positions match, as with spline points that all keep position 0.
		/// </summary>
		public int CompareTo(object o)
		{
			int retval = 0;
			InterpolationPoint p = (InterpolationPoint)o;
			if (X < p.X)
				retval = -1;
			else if (X > p.X)
				retval = 1;
			else if (index == p.index)
				retval = (Y < p.Y) ? -1 : ((Y > p.Y) ? 1 : 0);
			else
				retval = (index < p.index) ? -1 : ((index > p.index) ? 1 : 0);
			return retval;
		}
		#endregion

		#region private data
		private int index;
		#endregion

		public DataPoint ToPoint()
		{
			return new DataPoint(X, Y);
		}
	}
	#endregion
}
