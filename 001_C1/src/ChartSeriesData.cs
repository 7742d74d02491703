/*
 * Holds the value columns of one chart data series (X, Y, Y1, Y2, Y3) as double arrays that may be
 * null or of different lengths, plus a type for each column. Count is the longest of X, Y and the
 * Y1–Y3 columns that the chart type uses (DimensionCount); positions past a short array, or in a
 * null one, read as the series hole value (FillValue). When X is null and the series
 * auto-enumerates, X is built on read as 0, 1, 2, and so on. Readers fill gaps with the hole,
 * while writers extend an array with holes only when they must. ValidateData caches hole and sort
 * flags, and CopyFrom clears isChecked so they are worked out again.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartToStringTypeConverter))]
internal class ChartSeriesData
{
	//Declarations
	private ChartDataSeries _series;
	/// <summary>
	/// Each column may be null or shorter than Count; a null X with AutoEnumerateValue reads as its
	/// own indices.
	/// </summary>
	internal //friend class.
		double[] xValues;
	internal //friend class
		double[] yValues;
	internal //friend class
		double[] y1Values;
	internal //friend class
		double[] y2Values;
	internal //friend class
		double[] y3Values;
	/// <summary>
	/// Set by ValidateData so that its scan runs only once; CopyFrom clears it.
	/// </summary>
	internal //friend
		bool isChecked = false;
	/// <summary>
	/// Set by ValidateData when it finds a hole in the shared X/Y range, or when X or Y is null or
	/// empty.
	/// </summary>
	internal //friend
		bool hasHoles = false;
	/// <summary>
	/// Indexed by _arrayIndexEnum, so entries 0 to 4 are the columns and entry 5 is PointData;
	/// SetArrayType replaces entries.
	/// </summary>
	internal //friend
		Type[] arrayTypes = new Type[]{
										typeof(double)//X
										, typeof(double) //Y
										, typeof(double) //Y1
										, typeof(double) //Y2
										, typeof(double) //Y3
										, typeof(PointF)};//Point

	internal bool isXSorted = true;
	internal bool isYSorted = true;

	//Ctors
	private ChartSeriesData()
	{}
	//
	internal ChartSeriesData(ChartDataSeries series)
	{
		_series = series;
	}

	#region only friend functions

	private float ConvDoubleToFloat( //friend function
		double val)
	{
		return (float)C1ChartDataConverter.ToFloat(val,true,false);
	}

	private double ConvFloatToDouble( //friend function - unused
		float val)
	{
		return C1ChartDataConverter.ToDouble(val,true,false);
	}

	/// <summary>
	/// The series' DataHole, used as the filler for every missing cell.
	/// </summary>
	internal double FillValue { //friend
		get
		{
			return _series.DataHole;
		}
	}

	internal bool IsHoleValue( //friend
		double val)
	{
		return _series.IsHole(val);
	}
	
	/// <summary>
	/// Gives the number of Y-type columns in use: 2 (Y, Y1) for Bubble, HiLo and Gantt, 4 (Y to Y3)
	/// for HiLoOpenClose and Candle, and 1 otherwise or with no series or group.
	/// </summary>
	internal int DimensionCount { //friend
		get
		{
			int dim = 1;
			if(_series != null && _series.OwnerGroup != null) {
				switch(_series.OwnerGroup.ChartType) {
					case Chart2DTypeEnum.Bubble:
					case Chart2DTypeEnum.HiLo:
					case Chart2DTypeEnum.Gantt:
						dim = 2;
						break;
					case Chart2DTypeEnum.HiLoOpenClose:
					case Chart2DTypeEnum.Candle:
						dim = 4;
						break;
				}
			}
			return dim;
		}
	}

	/// <summary>
	/// Equals DimensionCount except for Bubble, which gives 2 − 1 = 1.
	/// </summary>
	internal int ValuesPerPoint { //friend
		get
		{
			int hints = DimensionCount;
			if(_series.OwnerGroup.ChartType == Chart2DTypeEnum.Bubble)
				hints--;
			return hints;
		}
	}

	/// <summary>
	/// Only shrinks: for a non-empty array and 0 ≤ size &lt; Length, a new array holding the first
	/// size items replaces it through ref, so other holders keep the old one. For example, length 5
	/// with size 3 keeps three items, while size 7 changes nothing.
	/// </summary>
	internal void ResizeArray(
		ref double[] array, 
		int size)
	{
		if(array != null 
			&& array.Length != 0
			&& size >= 0 
			&& size < array.Length)
		{
			double[] newA = new double[size];
			for(int i = 0; i < size; i++)
				newA[i] = array[i];
			array = newA;
		}
	}
	#endregion

	#region *** new semantix ***
	#region ByRow

	/// <summary>
	/// For example, with X of length 3, Y of 5 and Y1 of 8 under DimensionCount 1, the result is 5,
	/// since Y1 is not counted.
	/// </summary>
	internal int Count
	{
		get
		{
			int cx = 0, cy = 0;
			if (xValues != null) cx = xValues.Length;
			if (yValues != null) cy = yValues.Length;
			if (cy > cx) cx = cy;

			int hints = DimensionCount;
			if (hints > 1)
			{
				int y1 = 0;
				if (y1Values != null) y1 = y1Values.Length;
				if (y1 > cx) cx = y1;
				if (hints > 2)
				{
					int y2 = 0;
					if (y2Values != null)	y2 = y2Values.Length;
					if (y2 > cx) cx = y2;
					if (hints > 3)
					{
						int y3 = 0;
						if (y3Values != null)	y3 = y3Values.Length;
						if (y3 > cx) cx = y3;
					}
				}
			}
			return cx;
		}
		set
		{
			// At 0, ResizeArray turns every non-empty array into an empty one rather than null.
			if (value < 0) value = 0;

			double[] newA = null;
			// Growing only extends X, filled with the hole value; shorter Y arrays stay short and
			// read as holes past their end. A null X stays null.
			if (xValues != null && value > xValues.Length)
			{
				newA = ExtendArrayOrNull(xValues, value, FillValue);
				xValues = newA;
			}

			// Longer arrays are cut, all five, including those outside DimensionCount.
			ResizeArray(ref xValues, value);
			ResizeArray(ref yValues, value);
			ResizeArray(ref y1Values, value);
			ResizeArray(ref y2Values, value);
			ResizeArray(ref y3Values, value);
		}
	}

	/// <summary>
	/// For example, 3 gives {0, 1, 2}; a count of 0 or less gives null.
	/// </summary>
	internal static double[] CreateIndexed(int count)
	{
		if (count <= 0) return null;
		double[] newA = new double[count];
		for (int runner = 0; runner < count; ++runner)
			newA[runner] = runner;
		return newA;
	}
	#endregion ByRow
	#region FillArray

	/// <summary>
	/// Always returns a new array and never truncates: an array longer than count is copied whole.
	/// For example, {1, 2} with count 4 and hole h gives {1, 2, h, h}, and null with count 2 gives
	/// {h, h}.
	/// </summary>
	internal static double[] ExtendArray(
		double[] array,
		int count,
		double val)
	{
		if (array != null && array.Length > count)
			count = array.Length;
		
		double[] newA = new double[count];
		int filled = 0;
		if (array != null)
		{
			filled = array.Length;
			array.CopyTo(newA, 0);
		}
		for (int runner = filled; runner < count; ++runner)
			newA[runner] = val;
		return newA;
	}

	/// <summary>
	/// A missing column stays missing instead of being created full of holes.
	/// </summary>
	internal static double[] ExtendArrayOrNull(
		double[] array,
		int count,
		double val)
	{
		if (array == null)
			return null;
		return ExtendArray(array, count, val);
	}
	#endregion FillArray	
	#region GetPoint, SetPoint
	/// <summary>
	/// Returns stored values as they are; unlike the indexer, it does not turn a column's own Hole
	/// into FillValue. X falls back to the index only when X is null and the series
	/// auto-enumerates.
	/// </summary>
	public DataPoint GetPoint(int ndx)
	{
		int count = Count;
		if (ndx < 0 || ndx >= count)
			throw new ArgumentOutOfRangeException();

		double x;
		if (xValues != null && ndx < xValues.Length)
			x = xValues[ndx];
		else if (xValues == null && _series.AutoEnumerateValue)
			x = ndx;
		else
			x = FillValue;

		double y;
		if (yValues != null && ndx < yValues.Length)
			y = yValues[ndx];
		else
			y = FillValue;

		return new DataPoint(x, y);
	}

	/// <summary>
	/// The index must be below Count, so this never lengthens the series past Count.
	/// </summary>
	public void SetPoint(
		DataPoint val,
		int ndx)
	{
		int count = Count;
		if (ndx < 0 || ndx >= count)
			throw new ArgumentOutOfRangeException();
		double holeVal = FillValue;
		// Building the index X first keeps the implied X of the other points; with Count 3, for
		// example, {0, 1, 2} is stored and then one item is replaced.
		if (xValues == null && _series.AutoEnumerateValue)
			xValues = CreateIndexed(count);
		// The array is extended only for a non-hole value; a hole past the end is not written, as
		// it already reads as the hole there.
		if ((xValues == null || ndx >= xValues.Length) && !_series.IsHole(val.X))
			xValues = ExtendArray(xValues, count, holeVal);
		// When a hole was skipped past the end, the array is still short and the write is left
		// out.
		if (xValues != null && ndx < xValues.Length)
			xValues[ndx] = val.X;

		if ((yValues == null || ndx >= yValues.Length) && !_series.IsHole(val.Y))
			yValues = ExtendArray(yValues, count, holeVal);
		if (yValues != null && ndx < yValues.Length)
			yValues[ndx] = val.Y;
	}		
	#endregion GetPoint, SetPoint

	#region Type ChartDataType
	/// <summary>
	/// PointData (5) returns the PointF entry.
	/// </summary>
	internal Type GetArrayType(
		_arrayIndexEnum indexEnum)
	{
		return arrayTypes[(int)indexEnum];
	}
	/// <summary>
	/// Reads the hole of the matching X–Y3 ChartDataArray as a double before and after the new type
	/// is stored. If the value changes, cells holding the old hole are rewritten with the new one
	/// so they stay holes; other cells are not converted.
	/// </summary>
	internal void SetArrayType(
		_arrayIndexEnum indexEnum,
		Type type)
	{
		ChartDataArray AT = null;
		switch (indexEnum)
		{
			case _arrayIndexEnum.X:
				AT = _series.XArray;
				break;
			case _arrayIndexEnum.Y:
				AT = _series.YArray;
				break;
			case _arrayIndexEnum.Y1:
				AT = _series.Y1Array;
				break;
			case _arrayIndexEnum.Y2:
				AT = _series.Y2Array;
				break;
			case _arrayIndexEnum.Y3:
				AT = _series.Y3Array;
				break;
		}
		C1ChartDataConverter converter = new C1ChartDataConverter(AT.Hole);
		double holeVal = converter.DoubleVal;
		arrayTypes[(int)indexEnum] = type;
		C1ChartDataConverter converter2 = new C1ChartDataConverter(AT.Hole);
		double newHoleVal = converter2.DoubleVal;
		if (holeVal != newHoleVal)
		{
			double[] array = GetArray(indexEnum);
			if (array != null)
			{
				for (int i = 0; i < array.Length; ++i)
					if (array[i] == holeVal)
						array[i] = newHoleVal;
			}
		}
	}
	#endregion Type ChartDataType

	#region Arrays
	#region array - one dim
	/// <summary>
	/// Returns the stored array itself, so writes into it change the series. An auto-enumerated X
	/// is a new array, and PointData gives null.
	/// </summary>
	internal double[] GetArray(
		_arrayIndexEnum indexEnum)
	{
		double[] array = null;
		switch (indexEnum) 
		{
			case _arrayIndexEnum.X:
				array = xValues;
				// Auto-enumerated X is built fresh on every call, so writes to it are kept only where it
				// is stored back, as TrySetValue does.
				if (array == null && _series.AutoEnumerateValue)
					array = CreateIndexed(Count);
				break;
			case _arrayIndexEnum.Y:
				array = yValues;
				break;
			case _arrayIndexEnum.Y1:
				array = y1Values;
				break;
			case _arrayIndexEnum.Y2:
				array = y2Values;
				break;
			case _arrayIndexEnum.Y3:
				array = y3Values;
				break;
		}
		return array;
	}

	/// <summary>
	/// Stores the reference as it is, without a copy; PointData has no column, so nothing is stored
	/// for it.
	/// </summary>
	internal void SetArray(
		_arrayIndexEnum indexEnum,
		double[] array)
	{
		switch (indexEnum) 
		{
			case _arrayIndexEnum.X:
				xValues = array;
				break;
			case _arrayIndexEnum.Y:
				yValues = array;
				break;
			case _arrayIndexEnum.Y1:
				y1Values = array;
				break;
			case _arrayIndexEnum.Y2:
				y2Values = array;
				break;
			case _arrayIndexEnum.Y3:
				y3Values = array;
				break;
		}
	}
	/// <summary>
	/// The length of the stored or auto-enumerated array, which can differ from Count.
	/// </summary>
	internal int GetArrayLength(
		_arrayIndexEnum indexEnum)
	{
		double[] array = GetArray(indexEnum);
		if (array == null)
			return 0;
		return array.Length;
	}
	/// <summary>
	/// A count of 0 or less sets the column to null. A null column becomes count holes, a shorter
	/// one is extended with holes, and a longer one is cut, while an equal length returns without
	/// storing. An auto-enumerated X is stored as its index array resized to count.
	/// </summary>
	internal void SetArrayLength(
		_arrayIndexEnum indexEnum,
		int count)
	{
		double[] dim = null;
		if (count > 0)
		{
			dim = GetArray(indexEnum);
			if (dim == null)
				dim = ExtendArray(dim, count, FillValue);
			else if (dim.Length < count)
				dim = ExtendArrayOrNull(dim, count, FillValue);
			else if (dim != null && (dim.Length > count))
				ResizeArray(ref dim, count);
			else
				return;
		}
		SetArray(indexEnum, dim);
	}
	public bool TryGetValue(
		_arrayIndexEnum indexEnum,
		int index,
		ref double v)
	{
		double[] array = GetArray(indexEnum);
		// && binds tighter than ||, so an index passes if it is below Count or within this array,
		// which can be longer than Count when the column lies outside DimensionCount.
		if (index < 0 || index >= Count && (array == null || index >= array.Length))
			return false;
		v = GetValueOrDefault(array, index, FillValue);
		return true;
	}

	/// <summary>
	/// Unlike SetPoint, extension stops at index + 1, not at Count. For example, with Count 4, a Y
	/// of length 2 and index 3, Y becomes {y0, y1, h, v}.
	/// </summary>
	public bool TrySetValue(
		_arrayIndexEnum indexEnum,
		int index,
		double v)
	{
		double[] array = GetArray(indexEnum);
		// For X, GetArray may return a newly built index array; comparing it with the field makes
		// that array get stored back.
		double[] origArray = indexEnum == _arrayIndexEnum.X ? xValues : array;
		if (index < 0 || index >= Count && (array == null || index >= array.Length))
			return false;
		// Writing past the end, or to a missing array, extends with holes up to index+1 and stores
		// the new array back, since ExtendArray returns a new array.
		if (array == null || index >= array.Length)
			array = ExtendArray(array, index + 1, FillValue);
		array[index] = v;
		if (array != origArray)
			SetArray(indexEnum, array);
		return true;
	}

	/// <summary>
	/// The index must not be negative; callers check this before calling.
	/// </summary>
	internal static double GetValueOrDefault(double[] array, int index, double defVal)
	{
		if (array != null && index < array.Length)
			defVal = array[index];
		return defVal;
	}

	#endregion array - one dim
	#region array - arrangements
	public double[] this[int index]
	{
		// Returns DimensionCount + 1 values, ordered X, Y, Y1, and so on (5 for Candle). Any value
		// equal to its own ChartDataArray's Hole, read as a double, is replaced with FillValue, so
		// every kind of hole comes out as the series hole.
		get
		{
			int count = Count;
			if (index < 0 || index >= count)
				throw new ArgumentOutOfRangeException();
			int dim = DimensionCount;
			double defVal = FillValue;
			double[] val = new double[dim + 1];
			if (xValues == null && _series.AutoEnumerateValue)
				val[0] = index;
			else
				val[0] = GetValueOrDefault(xValues, index, defVal);
			C1ChartDataConverter converter = new C1ChartDataConverter(_series.XArray.Hole);
			double holeVal = converter.DoubleVal;
			if (val[0] == holeVal)
				val[0] = defVal;
			val[1] = GetValueOrDefault(yValues, index, defVal);
			C1ChartDataConverter converter2 = new C1ChartDataConverter(_series.YArray.Hole);
			double holeVal2 = converter2.DoubleVal;
			if (val[1] == holeVal2)
				val[1] = defVal;
			if (dim > 1)
			{
				val[2] = GetValueOrDefault(y1Values, index, defVal);
				C1ChartDataConverter converter3 = new C1ChartDataConverter(_series.Y1Array.Hole);
				double holeVal3 = converter3.DoubleVal;
				if (val[2] == holeVal3)
					val[2] = defVal;
				if (dim > 2)
				{
					val[3] = GetValueOrDefault(y2Values, index, defVal);
					C1ChartDataConverter converter4 = new C1ChartDataConverter(_series.Y2Array.Hole);
					double holeVal4 = converter4.DoubleVal;
					if (val[3] == holeVal4)
						val[3] = defVal;
					if (dim > 3)
					{
						val[4] = GetValueOrDefault(y3Values, index, defVal);
						C1ChartDataConverter converter5 = new C1ChartDataConverter(_series.Y3Array.Hole);
						double holeVal5 = converter5.DoubleVal;
						if (val[4] == holeVal5)
							val[4] = defVal;
					}
				}
			}
			return val;
		}
		set
		{
			int count = Count;
			if (index < 0 || index >= count)
				throw new ArgumentOutOfRangeException();
			int dim = DimensionCount;
			// A short value limits how many Y columns are written; for example, Candle with a
			// 3-item value writes only X, Y and Y1. At least two items are needed for X and Y.
			if (dim > value.Length - 1)
				dim = value.Length - 1;
			double holeVal = FillValue;
			// X and Y are stored as a point. As there, a missing array is made for a value, and a
			// hole past the end is not written, as it already reads as the hole there.
			SetPoint(new DataPoint(value[0], value[1]), index);

			if (dim > 1)
			{
				// Follows the same rule as SetPoint: the array is extended to Count only for a
				// value that is not a hole.
				if ((y1Values == null || index >= y1Values.Length) && !_series.IsHole(value[2]))
					y1Values = ExtendArray(y1Values, count, holeVal);
				if (y1Values != null && index < y1Values.Length)
					y1Values[index] = value[2];
				if (dim > 2)
				{
					if ((y2Values == null || index >= y2Values.Length) && !_series.IsHole(value[3]))
						y2Values = ExtendArray(y2Values, count, holeVal);
					if (y2Values != null && index < y2Values.Length)
						y2Values[index] = value[3];
					if (dim > 3)
					{
						if ((y3Values == null || index >= y3Values.Length) && !_series.IsHole(value[4]))
							y3Values = ExtendArray(y3Values, count, holeVal);
						if (y3Values != null && index < y3Values.Length)
							y3Values[index] = value[4];
					}
				}
			}
		}
	}

	/// <summary>
	/// Replaces X and Y with new arrays made from the points, and null clears both. Y1–Y3 are left
	/// as they are, so they can still make Count longer.
	/// </summary>
	public void SetPoints(
		DataPoint[] arr)
	{
		if (arr == null)
		{
			xValues = null;
			yValues = null;
			return;
		}
		int count = arr.Length;
		double[] newX = new double[count];
		double[] newY = new double[count];
		for (int runner = 0; runner < count; ++runner)
		{
			newX[runner] = arr[runner].X;
			newY[runner] = arr[runner].Y;
		}
		xValues = newX;
		yValues = newY;
	}

	/// <summary>
	/// Does the same for PointF, widening each float to double.
	/// </summary>
	public void SetPoints(
		System.Drawing.PointF[] arr)
	{
		if (arr == null)
		{
			xValues = null;
			yValues = null;
			return;
		}
		int count = arr.Length;
		double[] newX = new double[count];
		double[] newY = new double[count];
		for (int runner = 0; runner < count; ++runner)
		{
			newX[runner] = arr[runner].X;
			newY[runner] = arr[runner].Y;
		}
		xValues = newX;
		yValues = newY;
	}

	/// <summary>
	/// Gives Count points. A cell past the end of its array, or equal to that array's own Hole read
	/// as a double, becomes FillValue, and an auto-enumerated X is used when X is null.
	/// </summary>
	public DataPoint[] GetPoints()
	{
		C1ChartDataConverter converter = new C1ChartDataConverter(_series.XArray.Hole);
		double holeValX = converter.DoubleVal;
		C1ChartDataConverter converter2 = new C1ChartDataConverter(_series.YArray.Hole);
		double holeValY = converter2.DoubleVal;
		int count = Count;
		double defVal = FillValue;
		double[] valX = xValues;
		double[] valY = yValues;
		int xCount = 0;
		int yCount = 0;
		if (valX == null && _series.AutoEnumerateValue && count > 0)
			valX = CreateIndexed(count);
		if (valX != null)
			xCount = valX.Length;
		if (valY != null)
			yCount = valY.Length;
		DataPoint[] arr = new DataPoint[count];
		for (int runner = 0; runner < count; ++runner)
		{
			if (runner < xCount && valX[runner] != holeValX)
				arr[runner].X = valX[runner];
			else
				arr[runner].X = defVal;
			if (runner < yCount && valY[runner] != holeValY)
				arr[runner].Y = valY[runner];
			else
				arr[runner].Y = defVal;
		}
		return arr;
	}

	/// <summary>
	/// Unlike GetPoints, it does not check each column's own Hole; stored values and FillValue pass
	/// through ConvDoubleToFloat.
	/// </summary>
	public System.Drawing.PointF[] GetPointFArray()
	{
		int count = Count;
		float defVal = ConvDoubleToFloat(FillValue);
		double[] valX = xValues;
		double[] valY = yValues;
		int xCount = 0;
		int yCount = 0;
		if (valX == null && _series.AutoEnumerateValue && count > 0)
			valX = CreateIndexed(count);
		if (valX != null)
			xCount = valX.Length;
		if (valY != null)
			yCount = valY.Length;
		System.Drawing.PointF[] arr = new System.Drawing.PointF[count];
		for (int runner = 0; runner < count; ++runner)
		{
			if (runner < xCount)
				arr[runner].X = ConvDoubleToFloat(valX[runner]);
			else
				arr[runner].X = defVal;
			if (runner < yCount)
				arr[runner].Y = ConvDoubleToFloat(valY[runner]);
			else
				arr[runner].Y = defVal;
		}
		return arr;
	}

	/// <summary>
	/// Rows are X, then Y, Y1, and so on, with one column per point; gaps hold FillValue, but each
	/// column's own holes are left as they are. HiLo with 3 points, for example, gives a 3×3
	/// matrix.
	/// </summary>
	public double [,] GetValueMatrix()
	{
		int count = Count;
		double defVal = FillValue;
		int dim = DimensionCount;
		double [,] arr = new double [dim + 1, count];
		double[] xArr = xValues;
		double[] yArr = yValues;
		double[] y1Arr = y1Values;
		double[] y2Arr = y2Values;
		double[] y3Arr = y3Values;
		if (xArr == null && _series.AutoEnumerateValue)
			xArr = CreateIndexed(count);
		for (int runner = 0; runner < count; ++runner)
		{
			arr[0, runner] = GetValueOrDefault(xArr, runner, defVal);
			arr[1, runner] = GetValueOrDefault(yArr, runner, defVal);
			if (dim > 1)
			{
				arr[2, runner] = GetValueOrDefault(y1Arr, runner, defVal);
				if (dim > 2)
				{
					arr[3, runner] = GetValueOrDefault(y2Arr, runner, defVal);
					if (dim > 3)
					{
						arr[4, runner] = GetValueOrDefault(y3Arr, runner, defVal);
					}
				}
			}
		}
		return arr;
	}

	/// <summary>
	/// Columns are ordered by ascending X, with ties kept in index order and NaN X dropped; each
	/// row is read through the indexer, so holes become FillValue. Only positions inside X are
	/// included. The result is null when X is empty or all NaN.
	/// </summary>
	internal double[,] GetSortedValueMatrix()
	{
		double[,] arr = null;
		double[] xArr = xValues;
		if (xArr == null && _series.AutoEnumerateValue)
			xArr = CreateIndexed(Count);
		int maxI = xArr.Length;
		if (maxI > 0)
		{
			int[] rowArray = IndexedValue.GetSortedIndices(xArr);
			if (rowArray.Length > 0)
			{
				maxI = rowArray.Length;
				int dim = DimensionCount;
				arr = new double[dim + 1, maxI];
				for (int runner = 0; runner < maxI; ++runner)
				{
					double[] v = this[rowArray[runner]];
					arr[0, runner] = v[0];
					arr[1, runner] = v[1];
					if (dim > 1)
					{
						arr[2, runner] = v[2];
						if (dim > 2)
						{
							arr[3, runner] = v[3];
							if (dim > 3)
							{
								arr[4, runner] = v[4];
							}
						}
					}
				}
			}
		}
		return arr;
	}

	/// <summary>
	/// Uses the same X order as GetSortedValueMatrix, with each point read through GetPoint. The
	/// result is null when X is missing, empty or all NaN.
	/// </summary>
	internal DataPoint[] GetSortedPoints()
	{
		DataPoint[] arr = null;
		int maxI = 0;
		double[] xArr = xValues;
		if (xArr == null && _series.AutoEnumerateValue)
			xArr = CreateIndexed(Count);
		if (xArr != null)
			maxI = xArr.Length;
		if (maxI > 0)
		{
			int[] rowArray = IndexedValue.GetSortedIndices(xArr);
			if (rowArray != null && rowArray.Length > 0)
			{
				maxI = rowArray.Length;
				arr = new DataPoint[maxI];
				for (int runner = 0; runner < maxI; ++runner)
				{
					arr[runner] = GetPoint(rowArray[runner]);
				}
			}
		}
		return arr;
	}
	#endregion array - arrangements
	#region arrays by rows

	/// <summary>
	/// Skips values that are the series hole or that equal the given hole converted to a double.
	/// NaN marks that nothing has been found yet, so the result is NaN for a null, empty or
	/// all-hole array.
	/// </summary>
	internal double GetMinValue(
		double[] arr,
		object holeVal)
	{
		C1ChartDataConverter converter = new C1ChartDataConverter(holeVal);
		double holeValue = converter.DoubleVal;
		double valX = double.NaN;
		if (arr != null)
		{
			int nArr2Min = arr.Length;
			if (nArr2Min > 0)
			{
				for (int j2 = 0; j2 < nArr2Min; j2++)
				{
					double v2 = arr[j2];
					if (!IsHoleValue(v2) && holeValue != v2)
					{
						if (double.IsNaN(valX))
							valX = v2;
						else if (v2 < valX)
							valX = v2;
					}
				}
			}
		}
		return valX;
	}

	/// <summary>
	/// Works like GetMinValue, keeping the largest value that is not a hole.
	/// </summary>
	internal double GetMaxValue(
		double[] arr,
		object holeVal)
	{
		C1ChartDataConverter converter = new C1ChartDataConverter(holeVal);
		double holeValue = converter.DoubleVal;
		double valX = double.NaN;
		if (arr != null)
		{
			int nArr2Max = arr.Length;
			if (nArr2Max > 0)
			{
				for (int j2 = 0; j2 < nArr2Max; j2++)
				{
					double v2 = arr[j2];
					if (!IsHoleValue(v2) && holeValue != v2)
					{
						if (double.IsNaN(valX))
							valX = v2;
						else if (v2 > valX)
							valX = v2;
					}
				}
			}
		}
		return valX;
	}
	#endregion arrays by rows
	#endregion Arrays
	#region X,Y,Y1,Y2,Y3 arrays

	public double[] XValues
	{
		get
		{
			// ExtendArray always copies, so the returned array is padded to Count and changes to
			// it do not reach the series. The setter likewise stores a clone.
			if (xValues == null)
			{
				if (_series.AutoEnumerateValue)
					return CreateIndexed(Count);
				else
					return (double[]) null;
			}
			else
				return ExtendArray(xValues, Count, FillValue);
		}
		set
		{
			if (value == null)
			{
				xValues = null;
				return;
			}
			xValues = (double[])value.Clone();
		}
	}

	public double[] YValues
	{
		get
		{
			// A null column stays null. A column longer than Count, which can happen to Y1–Y3
			// outside DimensionCount, is returned whole because ExtendArray does not truncate.
			if (yValues == null)
				return null;
			else
				return ExtendArray(yValues, Count, FillValue);
		}
		set
		{
			if (value == null)
			{
				yValues = null;
				return;
			}
			yValues = (double[])value.Clone();
		}
	}

	public double[] Y1Values
	{
		get
		{
			if (y1Values == null)
				return null;
			else
				return ExtendArray(y1Values, Count, FillValue);
		}
		set
		{
			if (value == null)
			{
				y1Values = null;
				return;
			}
			y1Values = (double[])value.Clone();
		}
	}

	public double[] Y2Values
	{
		get
		{
			if (y2Values == null)
				return null;
			else
				return ExtendArray(y2Values, Count, FillValue);
		}
		set
		{
			if (value == null)
			{
				y2Values = null;
				return;
			}
			y2Values = (double[])value.Clone();
		}
	}

	public double[] Y3Values
	{
		get
		{
			if (y3Values == null)
				return null;
			else
				return ExtendArray(y3Values, Count, FillValue);
		}
		set
		{
			if (value == null)
			{
				y3Values = null;
				return;
			}
			y3Values = (double[])value.Clone();
		}
	}
	#endregion X,Y,Y1,Y2,Y3 arrays
	#endregion

	/// <summary>
	/// Checks only the length that X and Y share. A hole is either the series hole or one of the
	/// given hole values converted to a double. Sorted means non-decreasing, so equal neighbours
	/// still count as sorted.
	/// </summary>
	internal void ValidateData(
		object xHoleValue,
		object yHoleValue)
	{
		if (isChecked)
		{
			return;
		}
		if (xValues == null || yValues == null)
		{
			hasHoles = true;
			isXSorted = false;
			isYSorted = false;
			isChecked = true;
			return;
		}
		int count = Math.Min(xValues.Length, yValues.Length);
		if (count == 0)
		{
			hasHoles = true;
			isXSorted = false;
			isYSorted = false;
			isChecked = true;
			return;
		}
		hasHoles = false;
		isXSorted = true;
		isYSorted = true;
		C1ChartDataConverter converter = new C1ChartDataConverter(xHoleValue);
		double xHoleVal = converter.DoubleVal;
		C1ChartDataConverter converter2 = new C1ChartDataConverter(yHoleValue);
		double yHoleVal = converter2.DoubleVal;
		for (int runner = 0; runner < count; ++runner)
		{
			// Once a hole has been found, the hole tests are skipped.
			if (!hasHoles)
			{
				if (IsHoleValue(xValues[runner]) || xHoleVal == xValues[runner])
					hasHoles = true;
				if (IsHoleValue(yValues[runner]) || yHoleVal == yValues[runner])
					hasHoles = true;
			}
			if (isXSorted && runner > 0 && xValues[runner - 1] > xValues[runner])
				isXSorted = false;
			if (isYSorted && runner > 0 && yValues[runner - 1] > yValues[runner])
				isYSorted = false;
			// The loop stops once a hole has been found and neither column is sorted, since no
			// later item can change the result.
			if (hasHoles && !isXSorted && !isYSorted)
				break;
		}
		isChecked = true;
	}

	internal ChartSeriesData Clone()
	{
		// The clone shares the same arrays and arrayTypes instance, so changing a cell in one
		// shows in the other. _series is left null and the flags stay at their starting values.
		ChartSeriesData clone =
			new ChartSeriesData()
			{
				arrayTypes = arrayTypes,
				xValues = xValues,
				yValues = yValues,
				y1Values = y1Values,
				y2Values = y2Values,
				y3Values = y3Values
			};
		return clone;
	}

	internal void CopyFrom(ChartSeriesData arr)
	{
		// Shares references in the same way as Clone but keeps this object's own series; isChecked
		// is cleared so that the next ValidateData scans again.
		arrayTypes = arr.arrayTypes;
		xValues = arr.xValues;
		yValues = arr.yValues;
		y1Values = arr.y1Values;
		y2Values = arr.y2Values;
		y3Values = arr.y3Values;
		isChecked = false;
	}

	/// <summary>
	/// Pairs a value with its original position so that a sort by value can report positions.
	/// </summary>
	private class IndexedValue : System.IComparable
	{
		private IndexedValue(int ndx, double val)
		{
			_ndx = ndx;
			_val = val;
		}
		private int _ndx;
		private double _val;
		#region IComparable Members
		/// <summary>
		/// Orders by value and then by original index, so equal values keep their input order; for
		/// example, {2, 1, 2} sorts to indices {1, 0, 2}.
		/// </summary>
		public int CompareTo(object obj)
		{
			IndexedValue right = (IndexedValue)obj;
			double d = _val - right._val;

			if(d == 0d)
				if (_ndx < right._ndx)
					return -1;
				else if (_ndx > right._ndx)
					return 1;
				else
					return 0;
			else
				if (d < 0d)
				return -1;
			else
				return 1;
		}
		#endregion
		private static void Sort(IndexedValue[] lst)
		{
			if (lst != null)
				Array.Sort(lst);
		}

		/// <summary>
		/// NaN entries are left out, so the result can be shorter than the input; for example, {3,
		/// NaN, 1} gives {2, 0}. A null input gives null.
		/// </summary>
		internal static int[] GetSortedIndices(double[] a1)
		{
			if (a1 == null)
				return null;
			int count = a1.Length;
			int runner = 0;
			System.Collections.Generic.List<IndexedValue> sortList = new System.Collections.Generic.List<IndexedValue>();
			// fill the array
			for (runner = 0; runner < count; ++runner)
				if (!Double.IsNaN(a1[runner]))
					sortList.Add(new IndexedValue(runner, a1[runner]));
			// sort it
			sortList.Sort();
			count = sortList.Count;
			int[] ret = new int[count];
			// fill the result
			for (runner = 0; runner < count; ++runner)
				ret[runner] = sortList[runner]._ndx;
			return ret;
		}

	}

	/// <summary>
	/// The values are positions in arrayTypes; X to Y3 also choose columns in GetArray and
	/// SetArray, while PointData has only a type entry.
	/// </summary>
	internal enum _arrayIndexEnum
	{
		X = 0,
		Y = 1,
		Y1 = 2,
		Y2 = 3,
		Y3 = 4,
		PointData = 5,
	}
}
