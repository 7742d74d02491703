using System;
using C1.Win.C1Chart;

internal class Statistics
{

	
	#region Mean

	public static double ChartMean(ChartDataArray arr)
	{
		if ( arr == null)
		{
			throw new System.ArgumentNullException("arr");
		}

		// The values come from the series' data store at this array's index, and the hole is
		// converted to double so it can be compared against each element.
		double[] aValues = arr.dataSeries.DataStore.GetArray(arr.arrayIndex);
		double dHole = ConvertToDouble(arr.Hole);
		return MeanExcluding(aValues, dHole);
	}

	public static double MeanExcluding(double[] aValues, double dHole)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		double dMean = 0;
		
		int nCount = aValues.Length;
		
		int nValid = 0;

		for ( int i=0; i<nCount; i++)
		{
			double dVal = aValues[i];
		
			// Holes are matched by exact double equality, so a value that differs from the hole
			// only by rounding is still counted, and a NaN hole never matches because NaN is
			// unequal to itself.
			if ( dVal != dHole)
			{
				dMean += dVal;
				nValid++;
			}
		}

		// Reached when every element equals the hole, for example {5, 5} with hole 5; throwing
		// here avoids dividing by zero.
		if ( nValid == 0)
		{
			throw new System.ArgumentException();
		}

		return  dMean / nValid;
	}


	public static double Mean(double[] aValues)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		double dMean = 0;
		
		int nCount = aValues.Length;
		
		
		for ( int i=0; i<nCount; i++)
		{
			dMean += aValues[i];
		}

		// Divides by the full length, for example {1, 2, 6} gives 9 / 3 = 3.
		return  dMean / nCount;
	}


	public static double ArrayMean(System.Array arr)
	{
		if ( arr == null || arr.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		double dMean = 0;
		
		int nCount = arr.Length;
		
		
		for ( int i=0; i<nCount; i++)
		{
			dMean += ConvertToDouble(arr.GetValue(i));
		}

		return  dMean / nCount;
	}


	#endregion //Mean

	#region Min

	public static double ChartMinExcluding(ChartDataArray arr)
	{
		if ( arr == null)
		{
			throw new System.ArgumentNullException("arr");
		}

		double[] aValues = arr.dataSeries.DataStore.GetArray(arr.arrayIndex);
		double dHole = ConvertToDouble(arr.Hole);
		return MinExcluding(aValues, dHole);
	}

	public static double MinExcluding(double[] aValues, double dHole)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		// Seeded with double.MaxValue so the first non-hole value replaces it; if every element is
		// a hole, double.MaxValue itself is returned instead of an exception.
		double dMin = double.MaxValue;
		
		int nCount = aValues.Length;


		for ( int i=0; i<nCount; i++)
		{
			double dVal = aValues[i];

			if ( dVal != dHole)
			{
				if ( dVal< dMin)
				{
					dMin = dVal;
				}
			}
		}

		return dMin;
	}


	public static double Min(double[] aValues)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		// Seeding with the first element lets the loop start at index 1.
		double dMin = aValues[0];
		
		int nCount = aValues.Length;


		for ( int i=1; i<nCount; i++)
		{
			double dVal = aValues[i];

			if ( dVal< dMin)
			{
				dMin = dVal;
			}
		}

		return dMin;
	}


	public static double ArrayMin(System.Array arr)
	{
		if ( arr == null || arr.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		double dMin = ConvertToDouble(arr.GetValue(0));
		
		int nCount = arr.Length;


		for ( int i=1; i<nCount; i++)
		{
			double dVal = ConvertToDouble(arr.GetValue(i));

			if ( dVal < dMin)
			{
				dMin = dVal;
			}
		}

		return dMin;
	}

	#endregion

	#region Max

	public static double ChartMaxExcluding(ChartDataArray arr)
	{
		if ( arr == null)
		{
			throw new System.ArgumentNullException("arr");
		}

		double[] aValues = arr.dataSeries.DataStore.GetArray(arr.arrayIndex);
		double dHole = ConvertToDouble(arr.Hole);
		return MaxExcluding(aValues, dHole);
	}

	public static double MaxExcluding(double[] aValues, double dHole)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		// Seeded with double.MinValue; if every element is a hole, that value is returned
		// unchanged.
		double dMax = double.MinValue;
		
		int nCount = aValues.Length;


		for ( int i=0; i<nCount; i++)
		{
			double dVal = aValues[i];

			if ( dVal != dHole)
			{
				if ( dVal> dMax)
				{
					dMax = dVal;
				}
			}
		}

		return dMax;
	}


	public static double Max(double[] aValues)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		double dMax = aValues[0];
		
		int nCount = aValues.Length;


		for ( int i=1; i<nCount; i++)
		{
			double dVal = aValues[i];

			if ( dVal> dMax)
			{
				dMax = dVal;
			}
		}

		return dMax;
	}


	public static double ArrayMax(System.Array arr)
	{
		if ( arr == null || arr.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		double dMax = ConvertToDouble(arr.GetValue(0));
		
		int nCount = arr.Length;


		for ( int i=1; i<nCount; i++)
		{
			double dVal = ConvertToDouble(arr.GetValue(i));

			if ( dVal > dMax)
			{
				dMax = dVal;
			}
		}

		return dMax;
	}

	#endregion

	#region Var

	public static double ChartVarianceExcluding(ChartDataArray arr)
	{
		if ( arr == null)
		{
			throw new System.ArgumentNullException("arr");
		}

		double[] aValues = arr.dataSeries.DataStore.GetArray(arr.arrayIndex);
		double dHole = ConvertToDouble(arr.Hole);
		return VarianceExcluding(aValues, dHole);
	}

	public static double Variance(double[] aValues)
	{
		// Passing null means the sample's own mean is used for every element.
		return VarianceAgainst(aValues, null);
	}

	public static double VarianceAgainst(double[] aValues, double[] aMeans)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}

		if ( aMeans != null)
		{
			// A means array must line up with the values index by index, one mean per value.
			if ( aValues.Length != aMeans.Length)
			{
				throw new System.ArgumentException();
			}
		}

		// Without a means array the mean is computed once before the loop; with one, dMean is
		// replaced on each pass, so every value is measured against its own mean.
		double dMean = ( aMeans == null)? Mean(aValues) : 0;
		double dResult  = 0;
		int nCount = aValues.Length;
		double dDiff = 0;			

		for ( int i=0; i<nCount; i++)
		{
			if ( aMeans!=null)
			{
				dMean = aMeans[i];
			}
			dDiff = dMean - aValues[i];
			dResult += dDiff * dDiff;
		}

		// Divides by n - 1, the sample variance: {1, 2, 3} has mean 2, squared differences 1 + 0 +
		// 1 = 2, and 2 / 2 = 1. A single element makes the divisor zero, so 0 / 0 yields NaN
		// rather than an exception.
		dResult /= (nCount - 1);

		return dResult;
	}

	public static double VarianceExcluding(double[] aValues, double dHole)
	{
		return VarianceExcludingAgainst(aValues, null, dHole);
	}

	public static double VarianceExcludingAgainst(double[] aValues, double[] aMeans, double dHole)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		if ( aMeans != null)
		{
			if ( aValues.Length != aMeans.Length)
			{
				throw new System.ArgumentException();
			}
		}

		// MeanExcluding throws when every element is a hole; when means are given, holes are still
		// skipped by index, so values and means stay paired.
		double dMean = ( aMeans == null)? MeanExcluding(aValues, dHole) : 0;
		double dResult  = 0;
		int nCount = aValues.Length;
		double dDiff = 0;			
		double dVal = 0;


		int nValid = 0;
		for ( int i=0; i<nCount; i++)
		{
			dVal = aValues[i];

			if ( dVal != dHole)
			{
				if ( aMeans!=null)
				{
					dMean = aMeans[i];
				}
				dDiff = dMean - dVal;
				dResult += dDiff * dDiff;
				nValid++;
			}
		}

		// The divisor counts only non-hole values: {2, hole, 4} has mean 3, squared differences 1
		// + 1 = 2, nValid 2, so the result is 2 / 1 = 2.
		dResult /= (nValid - 1);

		return dResult;
	}

	public static double ArrayVariance(System.Array aValues)
	{
		return ArrayVarianceAgainst(aValues, null);
	}

	public static double ArrayVarianceAgainst(System.Array aValues, System.Array aMeans)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}

		if ( aMeans != null)
		{
			if ( aValues.Length != aMeans.Length)
			{
				throw new System.ArgumentException();
			}
		}

		double dMean = ( aMeans == null)? ArrayMean(aValues) : 0;
		double dResult  = 0;
		int nCount = aValues.Length;
		double dDiff = 0;			
		double dVal = 0;

		for ( int i=0; i<nCount; i++)
		{
			if ( aMeans != null)
			{
				dMean = ConvertToDouble(aMeans.GetValue(i));
			}
			dVal = ConvertToDouble(aValues.GetValue(i));
			dDiff = dMean - dVal;
			dResult += dDiff * dDiff;
		}

		dResult /= (nCount - 1);

		return dResult;
	}

	#endregion


	#region Std

	public static double ChartStdDevExcluding(ChartDataArray arr)
	{
		if ( arr == null)
		{
			throw new System.ArgumentNullException("arr");
		}

		double[] aValues = arr.dataSeries.DataStore.GetArray(arr.arrayIndex);
		double dHole = ConvertToDouble(arr.Hole);
		return StdDevExcluding(aValues, dHole);
	}

	public static double StdDev(double[] aValues)
	{
		return StdDevAgainst(aValues, null);
	}

	public static double StdDevAgainst(double[] aValues, double[] aMeans)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}

		// Takes the square root of the sample variance; a NaN from a single-element input passes
		// straight through.
		return System.Math.Sqrt(VarianceAgainst(aValues, aMeans));
	}

	public static double StdDevExcluding(double[] aValues, double dHole)
	{
		return StdDevExcludingAgainst(aValues, null, dHole);
	}

	public static double StdDevExcludingAgainst(double[] aValues, double[] aMeans, double dHole)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		return System.Math.Sqrt(VarianceExcludingAgainst(aValues, aMeans, dHole));

	}

	public static double ArrayStdDev(System.Array aValues)
	{
		return ArrayStdDevAgainst(aValues, null);
	}

	public static double ArrayStdDevAgainst(System.Array aValues, System.Array aMeans)
	{
		if ( aValues == null || aValues.Length == 0)
		{
			throw new System.ArgumentException();
		}

		return System.Math.Sqrt(ArrayVarianceAgainst(aValues, aMeans));
	}

	#endregion

	/// <summary>
	/// Every untyped element and every chart hole goes through this one conversion.
	/// </summary>
	private static double ConvertToDouble(object obj)
	{
		return System.Convert.ToDouble(obj);
	}


	public static double Slope(System.Array values, System.Array tvalues)
	{
		double dXBar = 0;
		double dYBar = 0;
		// The averages are discarded; only the slope is returned.
		return LinearFit( values,  tvalues, ref dXBar,  ref  dYBar);
	}

	public static double LinearFit(System.Array values, System.Array tvalues, ref double xBar, ref double yBar)
	{
		if ( values == null || values.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		if ( tvalues == null || values.Length != tvalues.Length)
		{
			throw new System.ArgumentException();
		}

		int n = values.Length;
		double dSumX = 0;
		double dSumY = 0;
		double dSumXSq = 0;
		double dSumXY = 0;
	
		for ( int i=0; i<n; i++)
		{
			double dValueX = ConvertToDouble(values.GetValue(i));
			double dValueY = ConvertToDouble(tvalues.GetValue(i));
			dSumX += dValueX;
			dSumY += dValueY;
			dSumXSq += dValueX * dValueX;
			dSumXY += dValueX * dValueY;
		}

		// n·Σx² − (Σx)² is zero when all x are equal, for example x = {2, 2, 2}, where no slope
		// exists, so it throws with a localized message.
		double dRelation = n * dSumXSq - dSumX * dSumX;

		if ( dRelation == 0)
		{
			throw new System.ArgumentException( LocalizationManager.GetString( "Solution does not exist.") );

		}

		// The averages are written only after the check, so a throw leaves the caller's ref values
		// untouched.
		xBar = dSumX/n;
		yBar = dSumY/n;

		// Least-squares slope: x = {1, 2, 3}, y = {2, 4, 6} gives Σx = 6, Σy = 12, Σx² = 14, Σxy =
		// 28, denominator 42 − 36 = 6, numerator 84 − 72 = 12, slope 2.
		return (n * dSumXY - dSumX * dSumY) / dRelation;
	}

	public static double Intercept(System.Array values, System.Array tvalues)
	{
		double dXBar = 0;
		double dYBar = 0;
		double dA = Statistics.LinearFit(values,  tvalues,  ref dXBar,  ref  dYBar);

		// The fitted line passes through the point of averages, so the intercept is ȳ − slope·x̄;
		// the example above gives 4 − 2·2 = 0.
		return dYBar - dA * dXBar;
	}


	
	public static double RSquared(System.Array values, System.Array tvalues)
	{
		if ( values == null || values.Length == 0)
		{
			throw new System.ArgumentException();
		}
		
		if ( tvalues == null || values.Length != tvalues.Length)
		{
			throw new System.ArgumentException();
		}
		int n = values.Length;
		double dSumX = 0;
		double dSumY = 0;
		double dSumXSq = 0;
		double dSumYSq = 0;
		double dSumXY = 0;
	
		for ( int i=0; i<n; i++)
		{
			double dValueX = ConvertToDouble(values.GetValue(i));
			double dValueY = ConvertToDouble(tvalues.GetValue(i));
			dSumX += dValueX;
			dSumY += dValueY;
			dSumXSq += dValueX * dValueX;
			dSumYSq += dValueY * dValueY;
			dSumXY += dValueX * dValueY;
		}

		// Computes the squared correlation: for the slope example dRel = 12, and the denominator
		// is 6 · (3·56 − 144) = 144, so R² = 1. Unlike LinearFit nothing throws when all x or all
		// y are equal; dRel is then 0 and 0 / 0 returns NaN.
		double dRel = n * dSumXY - dSumX * dSumY;


		return dRel * dRel / ((n * dSumXSq - dSumX * dSumX) * (n * dSumYSq - dSumY * dSumY));
	}

}
