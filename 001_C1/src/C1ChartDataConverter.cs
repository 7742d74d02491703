using System;
using System.Globalization;

/// <summary>
/// Converts chart data between the types a caller gives (numbers, dates, strings, arrays of
/// them) and the doubles the chart stores. Dates are stored as OLE Automation dates. The hole
/// value, float.MaxValue, marks a missing value and keeps its meaning through the conversions
/// between double and float.
/// </summary>
internal class C1ChartDataConverter
{
	private const double Hole = float.MaxValue;
	private object m_value;

	internal C1ChartDataConverter(object value)
	{
		m_value = value;
	}

	#region scalar and array values

	/// <summary>
	/// The value as a double; a value that cannot be converted gives the hole.
	/// </summary>
	internal double DoubleVal
	{
		get { return ConvertToDouble(m_value, true, false); }
	}

	/// <summary>
	/// The value as a date.
	/// </summary>
	internal DateTime DateVal
	{
		get
		{
			if (m_value is DateTime)
				return (DateTime)m_value;
			return (DateTime)FromDouble(DoubleVal, typeof(DateTime));
		}
	}

	/// <summary>
	/// The elements of an array value as doubles.
	/// </summary>
	internal double[] DoubleValArray
	{
		get
		{
			Array array = m_value as Array;
			if (array == null)
				return m_value == null ? null : new double[] { DoubleVal };
			double[] result = new double[array.Length];
			int i = 0;
			foreach (object o in array)
				result[i++] = ConvertToDouble(o, true, false);
			return result;
		}
	}

	/// <summary>
	/// Takes a value of the caller's type as the value to convert.
	/// </summary>
	internal void FromDataType(object value)
	{
		m_value = value;
	}

	/// <summary>
	/// The value converted to the given type; an array value becomes an array of that element
	/// type (t may name the element type or the array type).
	/// </summary>
	internal object ToNewDataType(Type t)
	{
		Array array = m_value as Array;
		if (array != null)
		{
			Type element = t.IsArray ? t.GetElementType() : t;
			Array result = Array.CreateInstance(element, array.Length);
			int i = 0;
			foreach (object o in array)
				result.SetValue(FromDouble(ConvertToDouble(o, true, false), element), i++);
			return result;
		}
		return FromDouble(DoubleVal, t.IsArray ? t.GetElementType() : t);
	}

	/// <summary>
	/// A stored double in the given type.
	/// </summary>
	private static object FromDouble(double d, Type t)
	{
		if (t == typeof(double) || t == typeof(object))
			return d;
		if (t == typeof(float))
			return ToFloat(d, true, true);
		if (t == typeof(DateTime))
		{
			if (d >= Hole || double.IsNaN(d) || d < -657434 || d > 2958465)
				return DateTime.MaxValue;
			return DateTime.FromOADate(d);
		}
		if (t == typeof(string))
			return d.ToString(CultureInfo.CurrentCulture);
		if (t == typeof(decimal))
		{
			if (d >= (double)decimal.MaxValue || double.IsNaN(d)) return decimal.MaxValue;
			if (d <= (double)decimal.MinValue) return decimal.MinValue;
			return (decimal)d;
		}
		if (t.IsPrimitive)
		{
			// Integers keep the hole as their largest value.
			double max = Convert.ToDouble(t.GetField("MaxValue").GetValue(null), CultureInfo.InvariantCulture);
			double min = Convert.ToDouble(t.GetField("MinValue").GetValue(null), CultureInfo.InvariantCulture);
			if (d >= Hole || double.IsNaN(d) || d > max)
				d = max;
			else if (d < min)
				d = min;
			return Convert.ChangeType(Math.Round(d), t, CultureInfo.InvariantCulture);
		}
		return d;
	}

	#endregion

	#region static conversions

	/// <summary>
	/// Converts a value of any type to the double the chart stores. With nullIsHole, null and
	/// DBNull give the hole; with parse, a string is read as a number or a date in the current
	/// culture (otherwise as a number in the invariant culture). Anything else unreadable gives
	/// the hole.
	/// </summary>
	internal static double ConvertToDouble(object value, bool nullIsHole, bool parse)
	{
		if (value == null || value == DBNull.Value)
			return nullIsHole ? Hole : 0;
		if (value is double)
			return (double)value;
		if (value is float)
			return ToDouble((float)value, true, false);
		if (value is DateTime)
			return ((DateTime)value).ToOADate();
		if (value is TimeSpan)
			return ((TimeSpan)value).TotalDays;
		if (value is bool)
			return (bool)value ? 1 : 0;
		string s = value as string;
		if (s != null)
		{
			double d;
			if (double.TryParse(s, NumberStyles.Any, parse ? CultureInfo.CurrentCulture : CultureInfo.InvariantCulture, out d))
				return d;
			DateTime dt;
			if (parse && DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, out dt))
				return dt.ToOADate();
			return Hole;
		}
		IConvertible c = value as IConvertible;
		if (c != null)
		{
			try
			{
				return c.ToDouble(CultureInfo.InvariantCulture);
			}
			catch (Exception)
			{
			}
		}
		return Hole;
	}

	/// <summary>
	/// A double as a float. The hole and values beyond the float range stay the hole (or the
	/// float limit with clamp); NaN stays NaN.
	/// </summary>
	internal static float ToFloat(double value, bool keepHole, bool clamp)
	{
		if (double.IsNaN(value))
			return float.NaN;
		if (keepHole && value >= Hole)
			return float.MaxValue;
		if (value > float.MaxValue)
			return clamp ? float.MaxValue : float.PositiveInfinity;
		if (value < -float.MaxValue)
			return clamp ? -float.MaxValue : float.NegativeInfinity;
		return (float)value;
	}

	/// <summary>
	/// A value as the double the chart stores; the float hole stays the hole.
	/// </summary>
	internal static double ToDouble(double value, bool keepHole, bool clamp)
	{
		if (keepHole && value >= Hole)
			return Hole;
		return value;
	}

	/// <summary>
	/// A value as the double the chart stores for data of the given type: float data keeps the
	/// precision of a float.
	/// </summary>
	internal static double ToDouble(double value, Type dataType)
	{
		return dataType == typeof(float) ? RoundToFloat(value) : value;
	}

	/// <summary>
	/// A double rounded to the precision of a float, as data of type float is stored.
	/// </summary>
	internal static double RoundToFloat(double value)
	{
		if (value >= Hole || double.IsNaN(value))
			return value;
		return (double)(float)value;
	}

	#endregion
}
