/*
 * Converts double arrays to and from delimited text using the invariant culture, so the text does
 * not depend on the machine's locale.
 */
using System;
using System.Globalization;
using System.Text;

internal static class DoubleArrayCodec
{
	/// <summary>
	/// Null or empty input gives an empty string; for example, {1.5, 2} with ',' and format "G"
	/// gives "1.5,2".
	/// </summary>
	public static string ToStringCore(this double[] x, char sep, string format)
	{
		if (x == null || x.Length == 0)
		{
			return string.Empty;
		}
		StringBuilder stringBuilder = new StringBuilder();
		int num = x.Length;
		stringBuilder.Append(x[0].ToString(format, CultureInfo.InvariantCulture));
		for (int i = 1; i < num; i++)
		{
			stringBuilder.Append(sep);
			stringBuilder.Append(x[i].ToString(format, CultureInfo.InvariantCulture));
		}
		return stringBuilder.ToString();
	}

	public static double[] DoubleArrayFromString(this string x, char sep)
	{
		if (string.IsNullOrEmpty(x))
		{
			return null;
		}
		double[] array = null;
		// Empty tokens are dropped, so "1,,2" yields two values. A token that fails to parse is
		// left as 0, and empty input returns null rather than an empty array.
		string[] array2 = x.Split(new char[1] { sep }, StringSplitOptions.RemoveEmptyEntries);
		int num = array2.Length;
		array = new double[num];
		for (int i = 0; i < num; i++)
		{
			double.TryParse(array2[i], NumberStyles.Float, CultureInfo.InvariantCulture, out array[i]);
		}
		return array;
	}
}
