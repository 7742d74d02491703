/*
 * Static numeric, geometric and GDI+ helpers for chart layout. They cover tick generation and
 * rounding, joining and parsing number lists, hit testing and distance, arc polygons, line
 * clipping, sorted-array search, form placement and gradient brushes. Tick generation runs
 * GetTicks → GetTicksWithMode → BuildTicks, and the power-of-ten rounders pass their results
 * through RoundToSignificantDigits. Both clippers share the same GetOutCode region codes. The
 * float overloads widen to double, delegate, and narrow the result; the only shared values are the
 * two angle conversion fields used by BuildArcPoints.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using C1.Util.Styles;

internal partial class ChartMath
{
            /// <summary>
            /// Integer division truncates toward zero, so -7 / 2 gives -3; a zero divisor throws
            /// DivideByZeroException.
            /// </summary>
            public static int IntegerDivide(int dividend, int divisor) {
                return dividend / divisor;
            }
            /// <summary>
            /// The arithmetic shift rounds toward negative infinity, unlike IntegerDivide: -3
            /// &gt;&gt; 1 is -2 while -3 / 2 is -1.
            /// </summary>
            public static int HalveInt(int value){
                return value >> 1;
            }

            /// <summary>
            /// The cast drops the fraction toward zero, so 2.9f gives 2 and -2.9f gives -2.
            /// </summary>
            public static int FloatToInt(float value) {
                return (int)value;
            }

            /// <summary>
            /// Used by the arc and log-tick code below; like FloatToInt, the cast truncates toward
            /// zero.
            /// </summary>
            public static int DoubleToInt(double value) {
                return (int)value;
            }

            public static int BitwiseAnd(int left, int right) {
                return left & right;
            }
            public static int BitwiseOr(int left, int right) {
                return left | right;
            }

            /// <summary>
            /// Drops the fraction toward zero: -2.7 gives -2 and 2.7 gives 2.
            /// </summary>
            public static double Truncate(double value)
            {
                if (value < 0)
                    return Math.Ceiling(value);
                else
                    return Math.Floor(value);
            }

            /// <summary>
            /// Moves any fractional value to the next whole number away from zero: -2.3 gives -3
            /// and 2.3 gives 3, while whole numbers come back unchanged.
            /// </summary>
            public static double RoundAwayFromZero(double value)
            {
                if (value < 0)
                    return Math.Floor(value);
                else
                    return Math.Ceiling(value);
            }

            public static int GetOrderOfMagnitudeFloat(float value)
            {
                return GetOrderOfMagnitude(value);
            }

            public static int GetOrderOfMagnitude(double value)
            {
                // Zero, negative and NaN inputs all report an order of 0 and never reach Log10.
                if (value <= 0 || Double.IsNaN(value))
                    return 0;
                // Truncating the logarithm gives the exponent of the leading digit for values of 1
                // and above; for example, 500 gives 2.
                int G = (int)Truncate(System.Math.Log10(value));
                if ((((value / Math.Pow(10, G)))) < 3)
                    G = -(G) + 1;
                return G;
            }

            /// <summary>
            /// Rounds to a count of significant digits by scaling with 10^(digits-1-log), rounding,
            /// and scaling back. For 1234.5678 with 3 digits: log 3, scale 10^-1,
            /// Math.Round(123.45678) = 123, result 1230.
            /// </summary>
            private static double RoundToSignificantDigits(double value, int digits)
            {
                // Zero and NaN pass through untouched because Log10 of them has no finite floor.
                if (value == 0 || double.IsNaN(value))
                    return value;
                double orig = value;
                bool negative = value < 0;
                // The sign is removed so Log10 works on the magnitude, and it is restored after
                // rounding.
                if (negative) value = -value;
                double log = Math.Log10(value);
                // The log is rounded toward zero, so all values between 0.1 and 1 share log 0, and
                // 0.05 (log -1.3) uses -1.
                log = log > 0 ? Math.Floor(log) : Math.Ceiling(log);
                int idigits = digits - 1 - (int)log;
                value = Math.Round(value * Math.Pow(10, idigits)) * Math.Pow(10, -idigits);
                if (negative) value = -value;
                // If the scale factor overflowed to infinity or produced NaN, the unrounded input
                // is returned instead.
                if (!double.IsInfinity(value) && !double.IsNaN(value))
                    return value;
                return orig;
            }

            public static float CeilToPowerOfTenFloat(int exponent, float value)
            {
                return (float)CeilToPowerOfTen(exponent, value);
            }

            /// <summary>
            /// Rounds up to a multiple of 10^exponent: exponent 1 and value 23 give p = 10,
            /// Math.Ceiling(2.3) = 3, result 30. The 14-digit pass trims floating-point noise left
            /// by the divide and multiply.
            /// </summary>
            public static double CeilToPowerOfTen(int exponent, double value)
            {
                double p = Math.Pow(10, exponent);
                return RoundToSignificantDigits(Math.Ceiling(value / p) * p, 14);
            }

            public static float FloorToPowerOfTenFloat(int exponent, float value)
            {
                return (float)FloorToPowerOfTen(exponent, value);
            }

            /// <summary>
            /// Rounds down to a multiple of 10^exponent: exponent 1 and value 23 give 20, and -23
            /// gives -30 because Math.Floor moves toward negative infinity.
            /// </summary>
            public static double FloorToPowerOfTen(int exponent, double value)
            {
                double p = Math.Pow(10, exponent);
                return RoundToSignificantDigits(Math.Floor(value / p) * p, 14);
            }

            /// <summary>
            /// Returns the larger of places and the most digits any of min, max, min+step, max-step
            /// or step shows after the decimal separator when formatted with format in the current
            /// culture.
            /// </summary>
            public static int GetMaxDecimalPlaces(int places, double min, double max, double step, string format)
            {
                // A null format is treated as empty, which ToString handles as the general format.
                if (format == null)
                    format = "";
                // If ToString rejects the format, the exception is swallowed by the empty catch
                // and places stays unchanged for that value.
                foreach (double value in new double[] { min, max, min + step, max - step, step })
                    try
                    {
                        string text = value.ToString(format);
                        // Values that format in exponent notation are skipped, since their digits
                        // after the separator say nothing about fixed decimals.
                        if (text.IndexOf("E", System.StringComparison.OrdinalIgnoreCase) >= 0)
                            continue;
                        NumberFormatInfo f1 = CultureInfo.CurrentCulture.NumberFormat;
                        // Sign and group separators are stripped so the text is digits plus at
                        // most one decimal separator; with a period as separator, 0.25 becomes
                        // 0.25.
                        text = value.ToString(format).Replace(f1.NegativeSign, "").Replace(f1.PositiveSign, "").Replace(f1.NumberGroupSeparator, "");
                        int decimals = text.IndexOf(f1.NumberDecimalSeparator);
                        if (decimals >= 0)
                        {
                            // Digits after the separator are the characters following it: for
                            // 0.25, length 4 minus index 1 minus 1 gives 2.
                            decimals = text.Length - decimals - 1;
                            if (places < decimals)
                                places = decimals;
                        }
                    }
                    catch
                    {
                    }
                return places;
            }

            public static float NiceStepFloat(float value, int exponent, bool rounded)
            {
                return (float)NiceStep(value, exponent, rounded);
            }

            /// <summary>
            /// Picks a step of 1, 2, 5 or 10 times 10^exponent from the value's mantissa at the
            /// exponent the caller supplies. Any mantissa above the last threshold gives 10 ×
            /// 10^exponent.
            /// </summary>
            public static double NiceStep(double value, int exponent, bool rounded)
            {
                if (value == 0)
                    return value;
                if (value < 0)
                    value = -value;
                // The mantissa is the magnitude scaled by the caller's exponent: 0.37 with
                // exponent -1 gives 3.7.
                double mantissa = System.Math.Abs(value / System.Math.Pow(10, exponent));
                double nice = 10.0d;
                if (rounded)
                {
                    // Rounded mode picks the nearest nice value using the midpoints 1.5, 3 and 7,
                    // so mantissa 2.5 gives 2 and 3.7 gives 5.
                    if (mantissa < 1.5)
                        nice = 1.0d;
                    else if (mantissa < 3)
                        nice = 2.0d;
                    else if (mantissa < 7)
                        nice = 5.0d;
                }
                else
                {
                    // Unrounded mode takes the smallest nice value not below the mantissa, so 2.5
                    // gives 5 while exactly 2 stays 2.
                    if (mantissa <= 1)
                        nice = 1.0d;
                    else if (mantissa <= 2)
                        nice = 2.0d;
                    else if (mantissa <= 5)
                        nice = 5.0d;
                }
                return nice * System.Math.Pow(10, exponent);
            }

            public static float NiceNumberFloat(float value)
            {
                return (float)NiceNumber(value);
            }

            /// <summary>
            /// Works like unrounded NiceStep but derives the exponent from the truncated base-10
            /// log. 37 gives exponent 1, mantissa 3.7, nice 5, result 50; 200 gives mantissa 2 and
            /// stays 200.
            /// </summary>
            public static double NiceNumber(double value)
            {
                if (value == 0)
                    return value;
                if (value < 0)
                    value = -value;
                int exponent = (int)Truncate(System.Math.Log10(value));
                double mantissa = value / System.Math.Pow(10, exponent);
                double nice = 10.0d;
                if (mantissa <= 1)
                    nice = 1.0d;
                else if (mantissa <= 2)
                    nice = 2.0d;
                else if (mantissa <= 5)
                    nice = 5.0d;
                return nice * System.Math.Pow(10, exponent);
            }

            /// <summary>
            /// Computes the ticks in double and narrows each one to float.
            /// </summary>
            public static float[] GetTicksFloat(float max, float min, float step, int decimals)
            {
                double[] ticks = GetTicks(max, min, step, decimals);
                float[] result = new float[ticks.Length];
                for (int i = 0; i < ticks.Length; i++)
                    result[i] = (float)ticks[i];
                return result;
            }

            /// <summary>
            /// Uses rounded tick positions and the trimmed (non-exact) tick count.
            /// </summary>
            public static double[] GetTicks(double max, double min, double step, int decimals)
            {
                return GetTicksWithMode(max, min, step, decimals, true);
            }

            public static double[] GetTicksWithMode(double max, double min, double step, int decimals, bool round)
            {
                return BuildTicks(max, min, step, decimals, round, false);
            }

            /// <summary>
            /// Builds evenly spaced ticks: min may be snapped to a step multiple, the count comes
            /// from the step indices of max and min, and the count is trimmed so ticks stay inside
            /// the range. Trace with max 10, min 0.3, step 2, decimals 0, round on: min snaps to 2,
            /// indices 5 and 1 give size 5, result 2, 4, 6, 8, 10.
            /// </summary>
            public static double[] BuildTicks(double max, double min, double step, int decimals, bool round, bool exact)
            {
                double[] v = null;
                // Kept for the fallback that returns just the two original ends when no tick fits.
                double originalMin = min;
                try
                {
                    // A zero step cannot be divided by, so the result is just the pair {max, min}.
                    if (step == 0)
                        v = new double[] { max, min };
                    else
                    {
                        // Math.Round accepts only 0 to 15 digits, so decimals is clamped to keep
                        // decimals + 1 in that range.
                        if (decimals + 1 < 0)
                            decimals = -(1);
                        else if (decimals + 1 > 15)
                            decimals = 14;
                        if (round)
                        {
                            // RoundAwayFromZero of min/step gives the multiple count past min away
                            // from zero: 0.3 / 2 = 0.15 becomes 1, i.e. the value 2.
                            double amin1 = RoundAwayFromZero(min / step);
                            // For min above 1e-5 the snapped product is rounded to decimals+1
                            // places; otherwise the count is rounded before multiplying by step.
                            if (min > 1e-5)
                                amin1 = System.Math.Round(amin1 * step, decimals + 1);
                            else
                                amin1 = System.Math.Round(amin1, decimals + 1) * step;
                            // The snapped value replaces min only while it stays below max, so a
                            // range narrower than one step keeps its own min.
                            if (amin1 < max)
                                min = amin1;
                        }

                        // imin holds the step index of max and imax that of min. Rounding to 5
                        // places before the cast makes a quotient like 4.9999999 count as 5
                        // instead of truncating to 4.
                        long imin = (long)Math.Round(max / step, 5);
                        long imax = (long)Math.Round(min / step, 5);
                        // Both ends count inclusively: indices 5 and 1 give 5 ticks.
                        int size = (int)((imin - imax) + 1);
                        // Exact mode keeps this count unchanged; otherwise the first and last
                        // ticks are checked against the range.
                        if (size > 1 && !exact)
                        {
                            // If the start index lands below min, the start advances one step and
                            // one tick is dropped.
                            if (imax * step < min)
                            {
                                --size;
                                min += step;
                            }

                            // The last tick, min + (size-1)·step, must not pass max; if it does,
                            // one tick is dropped.
                            if (min + (size - 1) * step > max)
                            {
                                --size;
                            }
                        }

                        // With no tick left, the result falls back to the original min and max by
                        // making the step the whole span.
                        if (size < 1)
                        {
                            size = 2;
                            min = originalMin;
                            step = max - min;
                        }

                        v = new double[size];
                        // Rounded mode applies the same two rounding rules as the snap above to
                        // each tick. Exact mode with steps up to 1 uses
                        // RoundingHelper.RoundToStep, and otherwise ticks are plain min +
                        // idx·step.
                        for (int idx = 0; idx < size; ++idx)
                            if (round)
                                if (min > 1e-5)
                                    v[idx] = System.Math.Round(min + idx * step, decimals + 1);
                                else
                                    v[idx] = System.Math.Round((min + idx * step) / step, decimals + 1) * step;
                            else
                            if (exact && step <= 1.0)
                            v[idx] = RoundingHelper.RoundToStep(min + idx * step, step, false);
                        else
                            v[idx] = min + idx * step;
                    }
                }
                catch
                {
                }
                // An exception is swallowed and v is returned as it stands, which is null if the
                // failure came before allocation.
                return v;
            }

            /// <summary>
            /// Returns the whole powers of logBase inside [min, max]: base 10 with min 5 and max
            /// 2000 gives exponents 1 to 3, i.e. 10, 100, 1000.
            /// </summary>
            public static double[] GetLogTicks(double max, double min, double logBase)
            {
                double[] ticks = new double[] { max, min };
                try
                {
                    // Bases of 1 or below, and e itself, use natural logarithms and powers of e.
                    bool isNat = logBase <= 1.0 || logBase == System.Math.E;
                    int imin = (int)System.Math.Ceiling(isNat ? System.Math.Log(min) : System.Math.Log(min, logBase));
                    int imax = (int)System.Math.Floor(isNat ? System.Math.Log(max) : System.Math.Log(max, logBase));
                    // When no power fits, size is 0 and an empty array results. A negative size
                    // makes the allocation throw, and the catch keeps the initial {max, min} pair.
                    int size = imax - imin + 1;
                    ticks = new double[size];
                    for (int i = imin; i <= imax; i++)
                        ticks[i - imin] = isNat ? System.Math.Exp(i) : System.Math.Pow(logBase, i);
                }
                catch
                {
                }
                return ticks;
            }

            /// <summary>
            /// Reports whether value is a positive integer power of baseValue, including baseValue
            /// itself. For 100 and base 10 the quotient reduces 10 → 1, giving true; for 20 and
            /// base 10 it reduces to 0.2, giving false.
            /// </summary>
            private static bool IsPowerOf(double value, double baseValue)
            {
                // Values not divisible by the base, such as 5 for base 10, are rejected before
                // dividing; zero passes this test but ends at quotient 0 and returns false.
                if (value % baseValue == 0)
                {
                    double quotient = value / baseValue;
                    while (quotient > 1)
                        quotient /= baseValue;
                    return quotient == 1;
                }

                return false;
            }

            /// <summary>
            /// Like GetLogTicks, but it rounds the exponent range outward and adds ticks bd·(1 +
            /// j·step) within each power for integer bases. Trace with base 10, step 1, min 20, max
            /// 500: exponents 1 to 3, ticks 20, 30, …, 90, 100, 200, 300, 400, 500.
            /// </summary>
            public static double[] GetLogTicksExtended(double max, double min, double step, double logBase)
            {
                double[] v = null;
                try
                {
                    int imin, imax;
                    // Natural and non-integer bases get only whole powers, including one at or
                    // below min and one at or above max.
                    if (logBase <= 1.0 || logBase == System.Math.E)
                    {
                        imin = (int)System.Math.Floor(System.Math.Log(min));
                        imax = (int)System.Math.Ceiling(System.Math.Log(max));
                        int size1 = imax - imin + 1;
                        v = new double[size1];
                        for (int idx = 0; idx < size1; ++idx)
                            v[idx] = System.Math.Exp(imin + idx);
                        return v;
                    }

                    imin = (int)System.Math.Floor(System.Math.Log(min, logBase));
                    imax = (int)System.Math.Ceiling(System.Math.Log(max, logBase));
                    if (logBase != System.Math.Round(logBase))
                    {
                        int size2 = imax - imin + 1;
                        v = new double[size2];
                        for (int idx = 0; idx < size2; ++idx)
                            v[idx] = System.Math.Pow(logBase, imin + idx);
                        return v;
                    }

                    // maxsize estimates the tick count as powers × logBase / step. Above 128 the
                    // step becomes base/10 for powers of 10, base/5 for powers of 5, otherwise
                    // base/16, and if still too many, one tick per power. For example, base 10
                    // with step 0.1 over 3 powers estimates 300, so step becomes 1 and the
                    // estimate 30.
                    int maxsize = DoubleToInt((imax - imin + 1) * logBase / step);
                    if (maxsize > 128)
                    {
                        if (IsPowerOf(logBase, 10))
                            step = logBase / 10;
                        else if (IsPowerOf(logBase, 5))
                            step = logBase / 5;
                        else
                            step = logBase / 16;
                        maxsize = DoubleToInt((imax - imin + 1) * logBase / step);
                        if (maxsize > 128)
                        {
                            step = logBase;
                        }
                    }

                    // temp holds up to logBase/step + 1 candidates per power and is sized before
                    // step is clamped to logBase below; only the first k filled slots are copied
                    // out.
                    double[] temp = new double[(imax - imin + 1) * (DoubleToInt(logBase / step) + 1)];
                    int k = 0;
                    if (step > logBase)
                        step = logBase;
                    // With a zero or negative step, j·step would stay below logBase − 1 forever,
                    // so null is returned instead.
                    if (step <= 0)
                        return null;
                    for (int i = imin; i <= imax; i++)
                    {
                        double bd = logBase < 2.0 ? System.Math.Exp(i) : System.Math.Pow(logBase, i);
                        int j = 0;
                        // j runs while j·step < logBase − 1, so step 1 gives multipliers 1 to
                        // logBase−1 (1 to 9 for base 10); the next power comes from the next i.
                        for (j = 0; j * step < logBase - 1; j++)
                        {
                            double val = bd * (1 + j * step);
                            // Candidates outside [min, max] are dropped, which trims the
                            // outward-rounded first and last powers.
                            if (val >= min && val <= max)
                            {
                                temp[k] = val;
                                k++;
                            }
                        }
                    }

                    v = new double[k];
                    Array.Copy(temp, v, k);
                }
                catch
                {
                }
                // Any exception is swallowed, and null is returned unless v had already been
                // built.
                return v;
            }

            /// <summary>
            /// Grows target in place to the bounding box of target and source, and source is never
            /// written. Widening by the leftward shift before moving X keeps Right fixed, so the
            /// right-edge test compares the old right edge.
            /// </summary>
            public static void ExpandToIncludeF(ref RectangleF target, ref RectangleF source)
            {
                if (source.X < target.X)
                {
                    target.Width += (target.X - source.X);
                    target.X = source.X;
                }

                if (source.Right > target.Right)
                    target.Width += (source.Right - target.Right);

                if (source.Y < target.Y)
                {
                    target.Height += (target.Y - source.Y);
                    target.Y = source.Y;
                }

                if (source.Bottom > target.Bottom)
                    target.Height += (source.Bottom - target.Bottom);
            }

            /// <summary>
            /// Integer version of ExpandToIncludeF, with the same order of steps.
            /// </summary>
            public static void ExpandToInclude(ref Rectangle target, ref Rectangle source)
            {
                if (source.X < target.X)
                {
                    target.Width += (target.X - source.X);
                    target.X = source.X;
                }

                if (source.Right > target.Right)
                    target.Width += (source.Right - target.Right);

                if (source.Y < target.Y)
                {
                    target.Height += (target.Y - source.Y);
                    target.Y = source.Y;
                }

                if (source.Bottom > target.Bottom)
                    target.Height += (source.Bottom - target.Bottom);
            }

            /// <summary>
            /// The r round-trip format with the invariant culture lets ParseFloats read the text
            /// back to the same values whatever the user's locale.
            /// </summary>
            public static string JoinFloats(float[] values, char separator)
            {
                return JoinFloatsWithFormat(values, separator, "r");
            }

            /// <summary>
            /// The separator is written only between items; null or empty input gives an empty
            /// string.
            /// </summary>
            public static string JoinFloatsWithFormat(float[] values, char separator, string format)
            {
                StringBuilder builder = new StringBuilder();
                int len;
                if (values != null && (len = values.Length) != 0)
                {
                    builder.Append(values[0].ToString(format, CultureInfo.InvariantCulture));
                    for (int i = 1; i < len; i++)
                    {
                        builder.Append(separator);
                        builder.Append(values[i].ToString(format, CultureInfo.InvariantCulture));
                    }
                }

                return builder.ToString();
            }

            /// <summary>
            /// Returns null for null or empty text; otherwise one entry per separator-delimited
            /// piece. Pieces float.Parse rejects stay 0, so 1,,2 split on commas yields {1, 0, 2}.
            /// </summary>
            public static float[] ParseFloats(string text, char separator)
            {
                float[] v = null;
                if (text != null && text.Length > 0)
                {
                    string[] pts = text.Split(separator);
                    int count = pts.Length;
                    v = new float[count];
                    for (int i = 0; i < count; i++)
                        try
                        {
                            v[i] = float.Parse(pts[i], CultureInfo.InvariantCulture);
                        }
                        catch
                        {
                        }
                }

                return v;
            }

            public static string JoinDoubles(double[] values, char separator)
            {
                return JoinDoublesWithFormat(values, separator, "r");
            }

            /// <summary>
            /// Double counterpart of JoinFloatsWithFormat, with the same handling of null and empty
            /// input.
            /// </summary>
            public static string JoinDoublesWithFormat(double[] values, char separator, string format)
            {
                StringBuilder builder = new StringBuilder();
                int len;
                if (values != null && (len = values.Length) != 0)
                {
                    builder.Append(values[0].ToString(format, CultureInfo.InvariantCulture));
                    for (int i = 1; i < len; i++)
                    {
                        builder.Append(separator);
                        builder.Append(values[i].ToString(format, CultureInfo.InvariantCulture));
                    }
                }

                return builder.ToString();
            }

            /// <summary>
            /// Double counterpart of ParseFloats; TryParse writes 0 for pieces it cannot read, so
            /// bad entries become 0 without an exception.
            /// </summary>
            public static double[] ParseDoubles(string text, char separator)
            {
                double[] v = null;
                if (text != null && text.Length > 0)
                {
                    string[] pts = text.Split(separator);
                    int count = pts.Length;
                    v = new double[count];
                    for (int i = 0; i < count; i++)
                    {
                        double.TryParse(pts[i], NumberStyles.Float, CultureInfo.InvariantCulture, out v[i]);
                    }
                }

                return v;
            }

            /// <summary>
            /// Tests whether point (x, y) lies on the same side of every edge points[i] →
            /// points[i+1]. f1 is the signed double area of the triangle formed by the edge and the
            /// point, and every sign must equal the first. The closing edge back to points[0] is
            /// not tested, and a count below 2 returns true.
            /// </summary>
            public static bool IsConvexPolygon(int count, PointF[] points, float x, float y)
            {
                int ca = 0;
                for (int i = 0; i < count - 1; i++)
                {
                    float f1 = points[i].X * y + x * points[i + 1].Y + points[i + 1].X * points[i].Y -
                               points[i + 1].X * y - x * points[i].Y - points[i].X * points[i + 1].Y;
                    if (i == 0)
                        ca = System.Math.Sign(f1);
                    else if (ca != System.Math.Sign(f1))
                        return false;
                }
                return true;
            }

            /// <summary>
            /// Even-odd ray test: a ray from (x, y) toward +X flips result at each edge it crosses,
            /// so an odd number of crossings means inside.
            /// </summary>
            public static bool IsPointInPolygon(int count, PointF[] points, float x, float y)
            {
                if (count < 3)
                    return false;
                // An explicit closing point equal to the first is dropped, since pairing j =
                // count-1 with i = 0 already closes the ring; this only happens for more than four
                // points.
                if (count > 4 && points[0].X == points[count - 1].X && points[0].Y == points[count - 1].Y)
                    count--;
                bool result = false;
                for (int i = 0, j = count - 1; i < count; j = i++)
                {
                    // The half-open test (one end ≤ y, the other end > y) skips horizontal edges,
                    // so the division never sees equal Y values, and a vertex shared by two edges
                    // is counted once.
                    if (((points[i].Y <= y && y < points[j].Y)
                         || (points[j].Y <= y && y < points[i].Y))
                        && (x < (points[j].X - points[i].X) * (y - points[i].Y) / (points[j].Y - points[i].Y) + points[i].X))
                    {
                        result = !result;
                    }
                }
                return result;
            }

            /// <summary>
            /// Returns the distance from (px, py) to the segment: to the perpendicular foot when it
            /// falls within the segment, otherwise to the nearer endpoint.
            /// </summary>
            public static double DistanceToSegment(double x1, double y1, double x2, double y2, double px, double py)
            {
                double v1 = 0, v2 = 0;
                // Differences below 1e-323 are treated as zero, selecting point-like, vertical or
                // horizontal segments before any slope is divided out.
                if (System.Math.Abs(x2 - x1) < 1e-323)
                {
                    if (System.Math.Abs(y2 - y1) < 1e-323)
                    {
                        // Both ends coincide, so the distance is to that single point.
                        v1 = (x1 - px);
                        v2 = (y1 - py);
                    }
                    else
                    {
                        v1 = System.Math.Abs(x1 - px);
                        // For a vertical segment, a point whose y lies between the ends is at
                        // horizontal distance |x1 − px|; otherwise the nearer end's vertical gap
                        // is combined with it.
                        if ((y1 <= py && py <= y2) || (y1 >= py && py >= y2))
                            return v1;
                        v2 = System.Math.Abs(y1 - py);
                        double alt = System.Math.Abs(y2 - py);
                        if (alt < v2)
                            v2 = alt;
                    }
                }
                else if (System.Math.Abs(y2 - y1) < 1e-323)
                {
                    v2 = System.Math.Abs(y1 - py);
                    // Horizontal counterpart: inside the x range only the vertical gap counts;
                    // otherwise it is combined with the nearer end's horizontal gap.
                    if ((x1 <= px && px <= x2) || (x1 >= px && px >= x2))
                        return v2;
                    v1 = System.Math.Abs(x1 - px);
                    double alt = System.Math.Abs(x2 - px);
                    if (alt < v1)
                        v1 = alt;
                }
                else
                {
                    // l1 and l2 are the slope and intercept of the segment's line, and l1p and l2p
                    // those of the perpendicular through the point. int_x, int_y is their
                    // intersection; segment (0,0)-(2,2) and point (0,2) give foot (1,1) and
                    // distance √2.
                    double l1 = (y2 - y1) / (x2 - x1);
                    double l2 = y1 - l1 * x1;
                    double l1p = -1 / l1;
                    double l2p = py - l1p * px;
                    double int_x = (l2p - l2) / (l1 - l1p);
                    double int_y = l1p * int_x + l2p;
                    // The foot counts only if its x lies between x1 and x2 in either order;
                    // otherwise the smaller of the two endpoint distances is returned.
                    if ((x1 <= int_x && int_x <= x2) || (x1 >= int_x && int_x >= x2))
                    {
                        v1 = int_x - px;
                        v2 = int_y - py;
                    }
                    else
                    {
                        v1 = (x1 - px);
                        v2 = (y1 - py);
                        double d1 = System.Math.Sqrt(v1 * v1 + v2 * v2);
                        v1 = (x2 - px);
                        v2 = (y2 - py);
                        double d2 = System.Math.Sqrt(v1 * v1 + v2 * v2);
                        if (d1 < d2)
                            d2 = d1;
                        return d2;
                    }
                }

                return System.Math.Sqrt(v1 * v1 + v2 * v2);
            }

            /// <summary>
            /// Circular arc with one vertex at most every 15 degrees.
            /// </summary>
            public static Point[] GetArcPoints(Point center, int startAngle, int endAngle, int radius)
            {
                return BuildArcPoints(center, startAngle, endAngle, radius, radius, 15);
            }

            public static Point[] GetEllipseArcPoints(Point center, int startAngle, int endAngle, int radiusX, int radiusY)
            {
                return BuildArcPoints(center, startAngle, endAngle, radiusX, radiusY, 15);
            }

            /// <summary>
            /// Builds a polygon for a pie wedge or full ellipse. Wedges start with the center, then
            /// vertices run from startAngle to endAngle in span/count steps, where count = span /
            /// minAngle. Trace with 0 to 90 and minAngle 15: count 6, 8 slots, the center plus
            /// vertices at 0, 15, …, 90.
            /// </summary>
            public static Point[] BuildArcPoints(Point center, int startAngle, int endAngle, int radiusX, int radiusY, int minAngle)
            {
                if (minAngle <= 0)
                    throw new ArgumentException(LocalizationManager.GetString("Minimal angle should be positive"));
                bool full = false;
                int extra = 2;
                // A nonzero span that is a multiple of 360 means a full ellipse: angles reset to
                // 0–360, no center point, and one slot fewer.
                if (startAngle != endAngle && (endAngle - startAngle) % 360 == 0)
                {
                    startAngle = 0;
                    endAngle = 360;
                    full = true;
                    extra = 1;
                }
                else if (endAngle < startAngle)
                {
                    // A reversed arc is swapped so it always runs upward from the smaller angle.
                    int swapTemp = endAngle;
                    endAngle = startAngle;
                    startAngle = swapTemp;
                }

                if (!full)
                    endAngle = startAngle + (endAngle - startAngle) % 360;
                int count = (endAngle - startAngle) / minAngle;
                // A span narrower than minAngle still gets one segment; 10 degrees gives count 1
                // and a single 10-degree step.
                if (count == 0)
                    count++;
                Point[] points = new Point[count + extra];
                double degs = (double)(endAngle - startAngle) / (double)count;
                int j = 0;
                /* first point (arcs only) */
                if (!full)
                {
                    points[0] = center;
                    j++;
                }

                /* remaining points */
                if (radiusX != radiusY)
                {
                    // For ellipses, the angles are mapped through EccentricAngle so vertices land
                    // on the rays at the requested angles; the mapped angles are truncated to
                    // whole degrees, and steps under 1 degree are raised to 1.
                    double ratio = (double)radiusX / (double)radiusY;
                    startAngle = DoubleToInt(EccentricAngle(startAngle * DegreesToRadians, ratio) * RadiansToDegrees);
                    endAngle = DoubleToInt(EccentricAngle(endAngle * DegreesToRadians, ratio) * RadiansToDegrees);
                    // Mapping can carry the end past 360 back below the start, so one turn is
                    // added.
                    if (endAngle < startAngle)
                        endAngle += 360;
                    degs = (double)(endAngle - startAngle) / (double)count;
                    if (degs < 1)
                        degs = 1;
                }

                // The j check stops writing once the array is full, which also ends the loop when
                // degs is 0 because start equals end.
                for (double alpha = startAngle; alpha <= endAngle; alpha += degs)
                {
                    if (j >= points.Length)
                        break;
                    points[j].X = center.X + DoubleToInt(radiusX * System.Math.Cos(alpha * DegreesToRadians));
                    points[j].Y = center.Y + DoubleToInt(radiusY * System.Math.Sin(alpha * DegreesToRadians));
                    j++;
                }

                /* last point */
                if (j == points.Length - 1)
                {
                    // Accumulating alpha in floating point can stop one step short of endAngle;
                    // the one free slot then gets the exact end vertex.
                    points[j].X = center.X + DoubleToInt(radiusX * System.Math.Cos(endAngle * DegreesToRadians));
                    points[j].Y = center.Y + DoubleToInt(radiusY * System.Math.Sin(endAngle * DegreesToRadians));
                }

                return points;
            }

            /// <summary>
            /// Converts a polar angle in radians to the ellipse parameter t, with tan t = ratio·tan
            /// angle and ratio = radiusX/radiusY, so (rx cos t, ry sin t) lies on the ray at that
            /// angle. The angle is first wrapped into [0, 2π].
            /// </summary>
            private static double EccentricAngle(double angle, double ratio)
            {
                for (; angle < 0; angle += 2 * System.Math.PI) ;
                for (; angle > 2 * System.Math.PI; angle -= 2 * System.Math.PI) ;
                double u = System.Math.Atan(ratio * System.Math.Tan(angle));
                // Atan returns only −π/2 to π/2, so angles in the left half-plane get π added to
                // reach the right quadrant, and negative results are shifted into [0, 2π).
                if (angle > System.Math.PI / 2 && angle <= 3 * System.Math.PI / 2)
                    u += System.Math.PI;
                if (u < 0)
                    u += 2 * System.Math.PI;
                return u;
            }

            /// <summary>
            /// NaN fails both comparisons and comes back unchanged.
            /// </summary>
            public static double ClampDouble(double value, double min, double max)
            {
                if (value < min)
                    return min;
                if (value > max)
                    return max;
                return value;
            }

            /// <summary>
            /// Float version of ClampDouble; NaN likewise passes through.
            /// </summary>
            public static float ClampFloat(float value, float min, float max)
            {
                if (value < min)
                    return min;
                if (value > max)
                    return max;
                return value;
            }

            /// <summary>
            /// A font larger than 10000 units is replaced by an otherwise identical font at 10000,
            /// and the passed font is disposed, so callers must keep only the returned Font.
            /// </summary>
            public static Font LimitFontSize(Font font)
            {
                if (font != null && font.Size > 10000.0f)
                {
                    Font newFont = new Font(font.FontFamily, 10000.0f, font.Style, font.Unit,
                        font.GdiCharSet, font.GdiVerticalFont);
                    font.Dispose();
                    font = newFont;
                }

                return font;
            }

            /// <summary>
            /// Cohen–Sutherland region code: 1 left of rect, 2 right, 4 below Bottom (larger Y), 8
            /// above Top; 0 means inside or on an edge.
            /// </summary>
            private static int GetOutCode(RectangleF rect, PointF point)
            {
                int result = 0;
                if (point.X < rect.Left)
                    result++;
                else if (point.X > rect.Right)
                    result += 2;
                if (point.Y > rect.Bottom)
                    result += 4;
                else if (point.Y < rect.Top)
                    result += 8;
                return result;
            }

            /// <summary>
            /// Clips the segment points[0]–points[1] to rect, reading only those two points, and
            /// returns the visible part or null when nothing is visible. For rect (0,0,10,10) and
            /// (-5,5)–(5,5), the first point has code 1, moves to x = 0 along slope 0, and
            /// (0,5)–(5,5) is returned.
            /// </summary>
            public static PointF[] ClipLineSegment(RectangleF rect, PointF[] points)
            {
                int classPoint1, classPoint2;
                float lengthX, lengthY;
                float factorX = 0, factorY = 0;
                float cx;
                bool good = false;
                PointF point1 = points[0];
                PointF point2 = points[1];
                classPoint1 = GetOutCode(rect, point1);
                classPoint2 = GetOutCode(rect, point2);
                lengthX = point2.X - point1.X;
                lengthY = point2.Y - point1.Y;
                // factorY is dy/dx for moving along X and factorX is dx/dy for moving along Y; a
                // zero-length segment is kept only when its point is inside.
                if (lengthX != 0.0f)
                    factorY = lengthY / lengthX;
                else if (lengthY == 0.0f)
                {
                    if (classPoint1 == 0 && classPoint2 == 0)
                        return new PointF[] { point1, point2 };
                    return null;
                }

                if (lengthY != 0.0f)
                    factorX = lengthX / lengthY;
                // The loop allows five passes: each pass moves one endpoint onto one boundary
                // line, and each endpoint may need two such moves.
                for (int i = 4; i >= 0; --i)
                {
                    if ((classPoint1 & classPoint2) > 0)
                        break;
                    if (classPoint1 == 0 && classPoint2 == 0)
                    {
                        good = true;
                        break;
                    }

                    // Swapping keeps the outside point in point1, so the returned pair may come
                    // back in reverse order.
                    if (classPoint1 == 0)
                    {
                        int swap = classPoint1;
                        classPoint1 = classPoint2;
                        classPoint2 = swap;
                        cx = point1.X;
                        point1.X = point2.X;
                        point2.X = cx;
                        cx = point1.Y;
                        point1.Y = point2.Y;
                        point2.Y = cx;
                    }

                    // point1 slides along the line to the first boundary its code names, testing
                    // left and right before bottom and top, and its code is then recomputed.
                    if ((classPoint1 & 1) > 0)
                    {
                        point1.Y += factorY * (rect.Left - point1.X);
                        point1.X = rect.Left;
                    }
                    else if ((classPoint1 & 2) > 0)
                    {
                        point1.Y += factorY * (rect.Right - point1.X);
                        point1.X = rect.Right;
                    }
                    else if ((classPoint1 & 4) > 0)
                    {
                        point1.X += factorX * (rect.Bottom - point1.Y);
                        point1.Y = rect.Bottom;
                    }
                    else if ((classPoint1 & 8) > 0)
                    {
                        point1.X += factorX * (rect.Top - point1.Y);
                        point1.Y = rect.Top;
                    }

                    classPoint1 = GetOutCode(rect, point1);
                }

                return good ? new PointF[] { point1, point2 } : null;
            }

            /// <summary>
            /// Double-coordinate overload using the same codes as the PointF version.
            /// </summary>
            private static int GetOutCode(RectangleF rect, double x, double y)
            {
                int result = 0;
                if (x < rect.Left)
                    result++;
                else if (x > rect.Right)
                    result += 2;
                if (y > rect.Bottom)
                    result += 4;
                else if (y < rect.Top)
                    result += 8;
                return result;
            }

            /// <summary>
            /// Double-precision clipper with the same steps as ClipLineSegment. On success it
            /// writes the clipped ends, possibly swapped, back through the ref arguments; on
            /// failure it leaves them untouched.
            /// </summary>
            public static bool ClipLineSegmentInPlace(RectangleF rect, ref double x1, ref double y1, ref double x2, ref double y2)
            {
                int classPoint1, classPoint2;
                double lengthX, lengthY;
                double factorX = 0, factorY = 0;
                bool good = false;
                double point1x = x1;
                double point1y = y1;
                double point2x = x2;
                double point2y = y2;
                classPoint1 = GetOutCode(rect, point1x, point1y);
                classPoint2 = GetOutCode(rect, point2x, point2y);
                lengthX = point2x - point1x;
                lengthY = point2y - point1y;
                if (lengthX != 0.0)
                    factorY = lengthY / lengthX;
                else if (lengthY == 0.0)
                {
                    if (classPoint1 == 0 && classPoint2 == 0)
                    {
                        x1 = point1x;
                        y1 = point1y;
                        x2 = point2x;
                        y2 = point2y;
                        return true;
                    }

                    return false;
                }

                if (lengthY != 0.0)
                    factorX = lengthX / lengthY;
                for (int i = 4; i >= 0; --i)
                {
                    /* if both clip points are on the same exterior, no line can connect them to the window */
                    if ((classPoint1 & classPoint2) > 0)
                        break;
                    if (classPoint1 == 0 && classPoint2 == 0)
                    {
                        good = true;
                        break;
                    }

                    /* if the first point is inside, swap the points so that P1 is the one outside */
                    if (classPoint1 == 0)
                    {
                        int temp = classPoint1;
                        classPoint1 = classPoint2;
                        classPoint2 = temp;
                        double tempd = point1x;
                        point1x = point2x;
                        point2x = tempd;
                        tempd = point1y;
                        point1y = point2y;
                        point2y = tempd;
                    }

                    /* calculate the value to be added to clip the least visible portion of the line */
                    if ((classPoint1 & 1) > 0)
                    {
                        point1y += factorY * (rect.Left - point1x);
                        point1x = rect.Left;
                    }
                    else if ((classPoint1 & 2) > 0)
                    {
                        point1y += factorY * (rect.Right - point1x);
                        point1x = rect.Right;
                    }
                    else if ((classPoint1 & 4) > 0)
                    {
                        point1x += factorX * (rect.Bottom - point1y);
                        point1y = rect.Bottom;
                    }
                    else if ((classPoint1 & 8) > 0)
                    {
                        point1x += factorX * (rect.Top - point1y);
                        point1y = rect.Top;
                    }

                    classPoint1 = GetOutCode(rect, point1x, point1y);
                }

                if (good)
                {
                    x1 = point1x;
                    y1 = point1y;
                    x2 = point2x;
                    y2 = point2y;
                    return true;
                }

                return false;
            }

            /// <summary>
            /// Returns the last index whose entry is below value, or 0 when none is; values must be
            /// sorted ascending and non-empty. With {1, 3, 5} and 4, the search returns 2 and
            /// stepping down past 5 gives 1.
            /// </summary>
            public static int FindFloorIndex(double[] values, double value)
            {
                int index = BinarySearchIndex(values, value);
                while (true)
                {
                    if (values[index] >= value && index != 0)
                        --index;
                    else
                        break;
                }

                return index;
            }

            /// <summary>
            /// Steps up past entries ≤ value, so {1, 3, 5} and 4 gives 2, and a value at or beyond
            /// the last entry gives the last index.
            /// </summary>
            public static int FindCeilIndex(double[] values, double value)
            {
                int index = BinarySearchIndex(values, value);

                while (true)
                {
                    if (values[index] <= value && index != values.Length - 1)
                        ++index;
                    else
                        break;
                }

                return index;
            }

            /// <summary>
            /// Returns the index of an exact match, otherwise the last midpoint probed, which sits
            /// next to where value would be inserted. {1, 3, 5} and 4 probe 1 then 2 and return 2;
            /// an empty array returns 0.
            /// </summary>
            public static int BinarySearchIndex(double[] values, double value)
            {
                int low = 0, high = values.Length - 1, mid = 0;
                while (low <= high)
                {
                    mid = (low + high) >> 1;
                    if (value == values[mid])
                        return mid;
                    if (value < values[mid])
                        high = mid - 1;
                    else
                        low = mid + 1;
                }

                return mid;
            }

            /// <summary>
            /// Outlines rect clockwise from the top-left, using quarter-circle corners of diameter
            /// 2·radius joined by straight edges. It fills with brush and strokes with pen when
            /// each is non-null, then restores the caller's smoothing mode.
            /// </summary>
            public static void DrawRoundedRectangle(Graphics graphics, Brush brush, Pen pen, RectangleF rect, int radius)
            {
                GraphicsPath path = new GraphicsPath();
                int diameter = radius << 1;
                path.AddArc(rect.Left, rect.Top, diameter, diameter, 180, 90);
                path.AddLine(rect.Left + radius, rect.Top, rect.Right - radius, rect.Top);
                path.AddArc(rect.Right - diameter, rect.Top, diameter, diameter, 270, 90);
                path.AddLine(rect.Right, rect.Top + radius, rect.Right, rect.Bottom - radius);
                path.AddArc(rect.Right - diameter, rect.Bottom - diameter, diameter, diameter, 0, 90);
                path.AddLine(rect.Right - radius, rect.Bottom, rect.Left + radius, rect.Bottom);
                path.AddArc(rect.Left, rect.Bottom - diameter, diameter, diameter, 90, 90);
                path.AddLine(rect.Left, rect.Bottom - radius, rect.Left, rect.Top + radius);
                SmoothingMode oldMode = graphics.SmoothingMode;
                graphics.SmoothingMode = SmoothingMode.AntiAlias;
                if (null != brush)
                    graphics.FillPath(brush, path);
                if (null != pen)
                    graphics.DrawPath(pen, path);
                graphics.SmoothingMode = oldMode;
                path.Dispose();
            }

            /// <summary>
            /// Clamps form to the working area of the screen holding control. Left is clamped
            /// before right and top before bottom, so a form larger than the area ends aligned to
            /// the right and bottom edges.
            /// </summary>
            public static void KeepFormOnScreen(Control control, Form form)
            {
                Rectangle rect = Screen.GetWorkingArea(control);
                if (form.Location.X < rect.Left)
                    form.Location = new Point(rect.Left, form.Location.Y);
                if ((form.Location.X + form.Size.Width) > rect.Right)
                    form.Location = new Point(rect.Right - form.Size.Width, form.Location.Y);
                if (form.Location.Y < rect.Top)
                    form.Location = new Point(form.Location.X, rect.Top);
                if ((form.Location.Y + form.Size.Height) > rect.Bottom)
                    form.Location = new Point(form.Location.X, rect.Bottom - form.Size.Height);
            }

            /// <summary>
            /// Places form at the control's bottom-left corner in screen coordinates and clamps it
            /// horizontally. If it would run off the bottom, it is flipped so its bottom edge meets
            /// the control's top; a null control leaves it untouched.
            /// </summary>
            public static void PositionFormBelowControl(Control control, Form form)
            {
                if (control != null)
                {
                    form.Location = control.PointToScreen(new Point(0, control.Height));
                    Rectangle rect = Screen.GetWorkingArea(control);

                    if (form.Location.X < rect.Left)
                        form.Location = new Point(rect.Left, form.Location.Y);
                    if ((form.Location.X + form.Size.Width) > rect.Right)
                        form.Location = new Point(rect.Right - form.Size.Width, form.Location.Y);
                    if ((form.Location.Y + form.Size.Height) > rect.Bottom)
                    {
                        Point pt = control.PointToScreen(new Point(0, 0));
                        form.Location = new Point(form.Location.X, pt.Y - form.Size.Height);
                    }
                }
            }

            /// <summary>
            /// Returns a new brush the caller must dispose, or null for an empty color, a rect 1
            /// pixel or less in either direction, or an unknown style. Linear styles only set start
            /// and end and build the LinearGradientBrush after the switch; center styles return a
            /// PathGradientBrush directly.
            /// </summary>
            public static Brush CreateGradientBrush(Color color1, Color color2, Rectangle rect, C1.Util.Styles.GradientStyleEnum style)
            {
                Point start = Point.Empty, end = Point.Empty;
                if (color1.IsEmpty || color2.IsEmpty || rect.Width <= 1 || rect.Height <= 1)
                return null; 
                switch (style)
                {
                    // Horizontal runs left to right along the top edge, Vertical top to bottom,
                    // Diagonal bottom-left to top-right, and DiagonalBack top-left to
                    // bottom-right.
                    case GradientStyleEnum.Horizontal:
                        start.X = rect.Left;
                        start.Y = rect.Top;
                        end.X = rect.Right;
                        end.Y = rect.Top;
                        break;
                    case C1.Util.Styles.GradientStyleEnum.Vertical:
                        start.X = rect.Left;
                        start.Y = rect.Top;
                        end.X = rect.Left;
                        end.Y = rect.Bottom;
                        break;
                    case GradientStyleEnum.Diagonal:
                        start.X = rect.Left;
                        start.Y = rect.Bottom;
                        end.X = rect.Right;
                        end.Y = rect.Top;
                        break;
                    case GradientStyleEnum.DiagonalBack:
                        start.X = rect.Left;
                        start.Y = rect.Top;
                        end.X = rect.Right;
                        end.Y = rect.Bottom;
                        break;
                    case GradientStyleEnum.Radial:
                        {
// The ellipse keeps the rect's aspect ratio (kx is the squared width/height ratio) and passes just
// outside its corners, making each semi-axis about √2 times half the side. For 200 × 100: kwSquare
// = √(10000 + 4·2500) + 1 = 142 and khSquare = √(10000/4 + 2500) + 1 = 71.
int midX = (rect.Left + rect.Right) / 2;
int midY = (rect.Top + rect.Bottom) / 2;
GraphicsPath path = new GraphicsPath();
double kx = rect.Width / (double)rect.Height;
kx *= kx;
double halfW = rect.Width / 2;
double sq1 = halfW * halfW;
double sq2 = rect.Height / 2;
sq2 *= sq2;
            int kwSquare = (int)System.Math.Sqrt(sq1 + kx * sq2) + 1;
                            int khSquare = (int)System.Math.Sqrt(sq1 / kx + sq2) + 1;
                            path.AddEllipse(midX - kwSquare, midY - khSquare, kwSquare * 2, khSquare * 2);
                            PathGradientBrush radialBrush = new PathGradientBrush(path);
                            // color1 sits at the center and color2 all around the ellipse.
                            radialBrush.CenterPoint = new PointF(midX, midY);
                            radialBrush.CenterColor = color1;
                            radialBrush.SurroundColors = new Color[] { color2 };
                            return radialBrush;
                        }
                    case GradientStyleEnum.FromCenter:
                        {
                            // Blends from color1 at the rect's center to color2 at all four
                            // corners.
                            PathGradientBrush centerBrush = new PathGradientBrush(new Point[]
                            {
                                new Point(rect.Left, rect.Top),
                                new Point(rect.Left, rect.Bottom),
                                new Point(rect.Right, rect.Bottom),
                                new Point(rect.Right, rect.Top)
                            });
                            centerBrush.CenterPoint = new PointF((rect.Left + rect.Right) / 2, (rect.Top + rect.Bottom) / 2);
                            centerBrush.CenterColor = color1;
                            centerBrush.SurroundColors = new Color[] { color2, color2, color2, color2 };
                            return centerBrush;
                        }
                    case GradientStyleEnum.VerticalCenter:
                        {
int midY = (rect.Top + rect.Bottom) / 2;
                // Surround colors follow point order, so color1 sits at the midpoints of the left
                // and right edges, while color2 sits at the corners.
                PathGradientBrush verticalBrush = new PathGradientBrush(new Point[]
                {
                    new Point(rect.Left, rect.Top),
                    new Point(rect.Left, midY),
                    new Point(rect.Left, rect.Bottom),
                    new Point(rect.Right, rect.Bottom),
                    new Point(rect.Right, midY),
                    new Point(rect.Right, rect.Top)
                }
            );
            verticalBrush.CenterColor = color1;
            verticalBrush.SurroundColors = new Color[] { color2, color1, color2, color2, color1, color2 };
            return verticalBrush;
        }
    case GradientStyleEnum.HorizontalCenter:
        {
            int midX = (rect.Left + rect.Right) / 2;
            // Here color1 sits at the midpoints of the bottom and top edges, following the same
            // point order.
            PathGradientBrush horizontalBrush = new PathGradientBrush(new Point[]
            {
                new Point(rect.Left, rect.Top),
                new Point(rect.Left, rect.Bottom),
                new Point(midX, rect.Bottom),
                new Point(rect.Right, rect.Bottom),
                new Point(rect.Right, rect.Top),
                new Point(midX, rect.Top)
            }
            );
            horizontalBrush.CenterColor = color1;
            horizontalBrush.SurroundColors = new Color[] { color2, color2, color1, color2, color2, color1 };
            return horizontalBrush;
        }
    case GradientStyleEnum.DiagonalCenter:
        {
            // Corners are listed top-left, bottom-left, bottom-right, top-right, so color1 falls
            // on the top-left and bottom-right corners.
            PathGradientBrush diagonalBrush = new PathGradientBrush(new Point[]
            {
                new Point(rect.Left, rect.Top),
                new Point(rect.Left, rect.Bottom),
                new Point(rect.Right, rect.Bottom),
                new Point(rect.Right, rect.Top)
            }
            );
            diagonalBrush.CenterColor = color1;
            diagonalBrush.SurroundColors = new Color[] { color1, color2, color1, color2 };
            return diagonalBrush;
        }
    case GradientStyleEnum.DiagonalBackCenter:
        {
// Same corner order as DiagonalCenter, so color1 falls on the bottom-left and top-right corners.
PathGradientBrush diagonalBackBrush = new PathGradientBrush(new Point[]
            {
                new Point(rect.Left, rect.Top),
                new Point(rect.Left, rect.Bottom),
                new Point(rect.Right, rect.Bottom),
                new Point(rect.Right, rect.Top)
            }
            );
diagonalBackBrush.CenterColor = color1;
            diagonalBackBrush.SurroundColors = new Color[] { color2, color1, color2, color1 };
            return diagonalBackBrush;
        }
// Unknown styles yield no brush.
default: return null;
}
// Reached only by the four linear styles, whose start and end points were set in the switch.
return new LinearGradientBrush(start, end, color1, color2);
}

            /// <summary>
            /// π/180 and 180/π, used by BuildArcPoints to convert between degrees and the radians
            /// that Math.Cos, Math.Sin and EccentricAngle work in.
            /// </summary>
            public static double DegreesToRadians = 0.017453292519943295;
            public static double RadiansToDegrees = 57.29577951308232;
}
