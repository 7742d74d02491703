/*
 * Resolves the built-in functions and constants of report scripts by case-insensitive name.
 * Callers test a name with IsFunction or TryGetConstant, then run it through Call, which turns any
 * failure into a ScriptException prefixed with the function name. Each function receives the
 * evaluated argument array and the report culture, and reads its arguments through A, D and S.
 * Those helpers turn DBNull into null, reject a missing index and convert through ScriptRuntime.
 * Numbers come back as double, dates as DateTime and text as string, and longer functions delegate
 * to the helpers at the bottom.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace C1.Win.FlexReport.ScriptEngine
{
	/// <summary>
	/// The built-in functions and constants of report scripts (a VBScript subset).
	/// </summary>
	internal static class ScriptFunctions
	{
		/// <summary>
		/// Arity is not checked before a call; a function that reads an index past the end of the
		/// array fails in A instead.
		/// </summary>
		private delegate object Function(object[] a, CultureInfo c);

		/// <summary>
		/// Whole-number results such as CInt, Len and Asc are cast to double, so callers see one
		/// numeric type. DateSerial rolls overflowing months and days forward, so month 14 of year
		/// y lands in February of y+1. Weekday maps DayOfWeek 0 (Sunday) to 1, and WeekdayName maps
		/// 1 back to Sunday through (1 - 1) % 7 = 0.
		/// </summary>
		private static readonly Dictionary<string, Function> functions = new Dictionary<string, Function>(StringComparer.OrdinalIgnoreCase)
		{
			{ "Abs", (a, c) => Math.Abs(D(a, 0, c)) },
			{ "Asc", (a, c) => { string s = S(a, 0, c); return s.Length == 0 ? 0d : s[0]; } },
			{ "AscW", (a, c) => { string s = S(a, 0, c); return s.Length == 0 ? 0d : s[0]; } },
			{ "Atn", (a, c) => Math.Atan(D(a, 0, c)) },
			{ "CBool", (a, c) => ScriptRuntime.ToBool(A(a, 0), c) },
			{ "CByte", (a, c) => (double)(byte)ScriptRuntime.ToLong(A(a, 0), c) },
			{ "CCur", (a, c) => Math.Round(D(a, 0, c), 4) },
			{ "CDate", (a, c) => ToDate(A(a, 0), c) },
			{ "CDbl", (a, c) => D(a, 0, c) },
			{ "Chr", (a, c) => ((char)ScriptRuntime.ToLong(A(a, 0), c)).ToString() },
			{ "ChrW", (a, c) => ((char)ScriptRuntime.ToLong(A(a, 0), c)).ToString() },
			{ "CInt", (a, c) => (double)ScriptRuntime.ToLong(A(a, 0), c) },
			{ "CLng", (a, c) => (double)ScriptRuntime.ToLong(A(a, 0), c) },
			{ "Cos", (a, c) => Math.Cos(D(a, 0, c)) },
			{ "CSng", (a, c) => (double)(float)D(a, 0, c) },
			{ "CStr", (a, c) => S(a, 0, c) },
			{ "Date", (a, c) => DateTime.Today },
			{ "DateAdd", (a, c) => DateAdd(S(a, 0, c), D(a, 1, c), ToDate(A(a, 2), c)) },
			{ "DateDiff", (a, c) => DateDiff(S(a, 0, c), ToDate(A(a, 1), c), ToDate(A(a, 2), c)) },
			{ "DateSerial", (a, c) => new DateTime((int)D(a, 0, c), 1, 1).AddMonths((int)D(a, 1, c) - 1).AddDays(D(a, 2, c) - 1) },
			{ "Day", (a, c) => (double)ToDate(A(a, 0), c).Day },
			{ "Exp", (a, c) => Math.Exp(D(a, 0, c)) },
			{ "Fix", (a, c) => Math.Truncate(D(a, 0, c)) },
			{ "Format", (a, c) => Format(A(a, 0), a.Length > 1 ? S(a, 1, c) : null, c) },
			{ "FormatCurrency", (a, c) => D(a, 0, c).ToString("C", c) },
			{ "FormatDateTime", (a, c) => ToDate(A(a, 0), c).ToString(a.Length > 1 && D(a, 1, c) == 2 ? "d" : a.Length > 1 && D(a, 1, c) == 1 ? "D" : a.Length > 1 && D(a, 1, c) == 4 ? "t" : "G", c) },
			{ "FormatNumber", (a, c) => D(a, 0, c).ToString("N" + (a.Length > 1 ? ((int)D(a, 1, c)).ToString(CultureInfo.InvariantCulture) : "2"), c) },
			{ "FormatPercent", (a, c) => D(a, 0, c).ToString("P" + (a.Length > 1 ? ((int)D(a, 1, c)).ToString(CultureInfo.InvariantCulture) : "2"), c) },
			{ "Hex", (a, c) => ScriptRuntime.ToLong(A(a, 0), c).ToString("X", CultureInfo.InvariantCulture) },
			{ "Hour", (a, c) => (double)ToDate(A(a, 0), c).Hour },
			{ "IIf", (a, c) => ScriptRuntime.ToBool(A(a, 0), c) ? A(a, 1) : A(a, 2) },
			{ "InStr", (a, c) => InStr(a, c) },
			{ "InStrRev", (a, c) => (double)(S(a, 0, c).LastIndexOf(S(a, 1, c), StringComparison.Ordinal) + 1) },
			{ "Int", (a, c) => Math.Floor(D(a, 0, c)) },
			{ "IsDate", (a, c) => A(a, 0) is DateTime || DateTime.TryParse(S(a, 0, c), c, DateTimeStyles.None, out _) },
			{ "IsEmpty", (a, c) => A(a, 0) == null || (A(a, 0) is string s && s.Length == 0) },
			{ "IsNull", (a, c) => A(a, 0) == null || A(a, 0) is DBNull },
			{ "IsNumeric", (a, c) => ScriptRuntime.IsNumber(A(a, 0)) || double.TryParse(S(a, 0, c), NumberStyles.Float, c, out _) },
			{ "LCase", (a, c) => S(a, 0, c).ToLower(c) },
			{ "Left", (a, c) => { string s = S(a, 0, c); int n = (int)D(a, 1, c); return s.Substring(0, Math.Max(0, Math.Min(n, s.Length))); } },
			{ "Len", (a, c) => (double)S(a, 0, c).Length },
			{ "Log", (a, c) => Math.Log(D(a, 0, c)) },
			{ "LTrim", (a, c) => S(a, 0, c).TrimStart() },
			{ "Mid", (a, c) => Mid(a, c) },
			{ "Minute", (a, c) => (double)ToDate(A(a, 0), c).Minute },
			{ "Month", (a, c) => (double)ToDate(A(a, 0), c).Month },
			{ "MonthName", (a, c) => c.DateTimeFormat.GetMonthName((int)D(a, 0, c)) },
			{ "Now", (a, c) => DateTime.Now },
			{ "Nz", (a, c) => A(a, 0) ?? (a.Length > 1 ? A(a, 1) : 0d) },
			{ "Oct", (a, c) => Convert.ToString(ScriptRuntime.ToLong(A(a, 0), c), 8) },
			{ "Replace", (a, c) => S(a, 0, c).Replace(S(a, 1, c), S(a, 2, c)) },
			{ "Right", (a, c) => { string s = S(a, 0, c); int n = Math.Max(0, Math.Min((int)D(a, 1, c), s.Length)); return s.Substring(s.Length - n); } },
			{ "Rnd", (a, c) => random.NextDouble() },
			{ "Round", (a, c) => Math.Round(D(a, 0, c), a.Length > 1 ? (int)D(a, 1, c) : 0) },
			{ "RTrim", (a, c) => S(a, 0, c).TrimEnd() },
			{ "Second", (a, c) => (double)ToDate(A(a, 0), c).Second },
			{ "Sgn", (a, c) => (double)Math.Sign(D(a, 0, c)) },
			{ "Sin", (a, c) => Math.Sin(D(a, 0, c)) },
			{ "Space", (a, c) => new string(' ', Math.Max(0, (int)D(a, 0, c))) },
			{ "Sqr", (a, c) => Math.Sqrt(D(a, 0, c)) },
			{ "StrComp", (a, c) => (double)Math.Sign(string.Compare(S(a, 0, c), S(a, 1, c), a.Length > 2 && D(a, 2, c) == 1 ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal)) },
			{ "String", (a, c) => new string(S(a, 1, c).Length > 0 ? S(a, 1, c)[0] : ' ', Math.Max(0, (int)D(a, 0, c))) },
			{ "StrReverse", (a, c) => { char[] ch = S(a, 0, c).ToCharArray(); Array.Reverse(ch); return new string(ch); } },
			{ "Tan", (a, c) => Math.Tan(D(a, 0, c)) },
			{ "Time", (a, c) => DateTime.Now.TimeOfDay.ToString() },
			{ "Timer", (a, c) => DateTime.Now.TimeOfDay.TotalSeconds },
			{ "Trim", (a, c) => S(a, 0, c).Trim() },
			{ "TypeName", (a, c) => A(a, 0)?.GetType().Name ?? "Null" },
			{ "UCase", (a, c) => S(a, 0, c).ToUpper(c) },
			{ "Val", (a, c) => Val(S(a, 0, c)) },
			{ "Weekday", (a, c) => (double)((int)ToDate(A(a, 0), c).DayOfWeek + 1) },
			{ "WeekdayName", (a, c) => c.DateTimeFormat.GetDayName((DayOfWeek)(((int)D(a, 0, c) - 1) % 7)) },
			{ "Year", (a, c) => (double)ToDate(A(a, 0), c).Year },
		};

		/// <summary>
		/// Numeric constants are stored as doubles to match function results, and vbTrue is -1
		/// rather than 1.
		/// </summary>
		private static readonly Dictionary<string, object> constants = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
		{
			{ "vbCrLf", "\r\n" }, { "vbCr", "\r" }, { "vbLf", "\n" }, { "vbTab", "\t" }, { "vbNewLine", "\r\n" },
			{ "vbNullString", string.Empty }, { "vbTrue", -1d }, { "vbFalse", 0d },
			{ "vbBlack", 0d }, { "vbRed", 255d }, { "vbGreen", 65280d }, { "vbYellow", 65535d },
			{ "vbBlue", 16711680d }, { "vbMagenta", 16711935d }, { "vbCyan", 16776960d }, { "vbWhite", 16777215d },
		};

		/// <summary>
		/// One generator is shared by every Rnd call for the life of the process.
		/// </summary>
		private static readonly Random random = new Random();

		/// <summary>
		/// Uses the same OrdinalIgnoreCase lookup as Call, so a name that passes here will resolve
		/// there.
		/// </summary>
		public static bool IsFunction(string name) => functions.ContainsKey(name);

		public static bool TryGetConstant(string name, out object value) => constants.TryGetValue(name, out value);

		/// <summary>
		/// An unknown name makes the indexer throw KeyNotFoundException inside the try, so it also
		/// surfaces as a ScriptException.
		/// </summary>
		public static object Call(string name, object[] args, CultureInfo culture)
		{
			try
			{
				return functions[name](args, culture);
			}
			catch (ScriptException)
			{
				// A ScriptException is rethrown unchanged, so errors such as the arity message
				// from A are not prefixed twice.
				throw;
			}
			catch (Exception ex)
			{
				// Any other failure, such as a parse error, an out-of-range Substring or an
				// invalid DateTime, is prefixed with the function name and kept as the inner
				// exception.
				throw new ScriptException(name + ": " + ex.Message, ex);
			}
		}

		private static object A(object[] a, int i)
		{
			if (i >= a.Length)
				throw new ScriptException("Wrong number of arguments.");
			// DBNull from data fields is normalized to null, so every conversion downstream
			// handles only one kind of missing value.
			return a[i] is DBNull ? null : a[i];
		}

		private static double D(object[] a, int i, CultureInfo c) => ScriptRuntime.ToDouble(A(a, i), c);

		private static string S(object[] a, int i, CultureInfo c) => ScriptRuntime.ToText(A(a, i), c);

		private static DateTime ToDate(object v, CultureInfo c)
		{
			switch (v)
			{
				case DateTime d: return d;
				// Culture-specific parsing; unparseable text throws, and Call wraps the exception.
				case string s: return DateTime.Parse(s, c);
				case null: return DateTime.MinValue;
			}
			// Any other value is read as an OLE Automation date, where the whole part counts days
			// and the fraction gives the time of day.
			return DateTime.FromOADate(ScriptRuntime.ToDouble(v, c));
		}

		/// <summary>
		/// With three or more arguments, the first is a 1-based start position. For example,
		/// InStr(4, "abcabc", "c") searches from index 3, finds index 5 and returns 6. A miss gives
		/// -1 + 1 = 0.
		/// </summary>
		private static object InStr(object[] a, CultureInfo c)
		{
			int start = 1;
			int i = 0;
			if (a.Length > 2)
			{
				start = (int)D(a, 0, c);
				i = 1;
			}
			string s = S(a, i, c), find = S(a, i + 1, c);
			// A start beyond the end returns 0 here instead of letting IndexOf throw. A start
			// below 1 still throws and is wrapped by Call.
			if (start > s.Length + 1)
				return 0d;
			return (double)(s.IndexOf(find, start - 1, StringComparison.Ordinal) + 1);
		}

		private static object Mid(object[] a, CultureInfo c)
		{
			string s = S(a, 0, c);
			// Clamps the start to 1 and converts it to a 0-based index. For example, Mid("hello",
			// 2, 3) gives start 1, length 3 and returns "ell".
			int start = Math.Max(1, (int)D(a, 1, c)) - 1;
			if (start >= s.Length)
				return string.Empty;
			// With no length, the rest of the string is taken; the Min below keeps any length
			// within the remaining characters.
			int len = a.Length > 2 ? Math.Max(0, (int)D(a, 2, c)) : s.Length;
			return s.Substring(start, Math.Min(len, s.Length - start));
		}

		private static double Val(string s)
		{
			int i = 0;
			s = s.TrimStart();
			// Accepts digits and dots anywhere, but a sign only as the first character after
			// trimming. For example, "  12.5kg" keeps "12.5".
			while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.' || (i == 0 && (s[i] == '-' || s[i] == '+'))))
				i++;
			// Parsing uses invariant culture, so the decimal separator is always a dot. A failed
			// parse, such as "1.2.3" or an empty prefix, leaves r at 0.
			double.TryParse(s.Substring(0, i), NumberStyles.Float, CultureInfo.InvariantCulture, out double r);
			return r;
		}

		private static object DateAdd(string interval, double n, DateTime d)
		{
			// Year, quarter and month counts are truncated to whole numbers, while the other
			// intervals accept fractions. Any unlisted interval, "d" included, adds days.
			switch (interval.ToLowerInvariant())
			{
				case "yyyy": return d.AddYears((int)n);
				case "q": return d.AddMonths(3 * (int)n);
				case "m": return d.AddMonths((int)n);
				case "ww": return d.AddDays(7 * n);
				case "h": return d.AddHours(n);
				case "n": return d.AddMinutes(n);
				case "s": return d.AddSeconds(n);
				default: return d.AddDays(n);
			}
		}

		private static object DateDiff(string interval, DateTime a, DateTime b)
		{
			switch (interval.ToLowerInvariant())
			{
				// Year, quarter and month differences count calendar boundaries and ignore the
				// day. For example, quarter between months 3 and 4 of the same year gives 1 - 0 =
				// 1.
				case "yyyy": return (double)(b.Year - a.Year);
				case "q": return (double)((b.Year - a.Year) * 4 + (b.Month - 1) / 3 - (a.Month - 1) / 3);
				case "m": return (double)((b.Year - a.Year) * 12 + b.Month - a.Month);
				// Floor rounds negative spans downward, so a span of minus half a week gives -1.
				case "ww": return Math.Floor((b - a).TotalDays / 7);
				case "h": return Math.Floor((b - a).TotalHours);
				case "n": return Math.Floor((b - a).TotalMinutes);
				case "s": return Math.Floor((b - a).TotalSeconds);
				// Compares date parts only, so the times of day never affect the day count.
				default: return Math.Floor((b.Date - a.Date).TotalDays);
			}
		}

		/// <summary>
		/// Formats a value with a .NET format string; the named formats of the script language are mapped first.
		/// </summary>
		public static string Format(object value, string format, CultureInfo c)
		{
			// A null value, including DBNull mapped by A, formats as empty text.
			if (value == null)
				return string.Empty;
			if (string.IsNullOrEmpty(format))
				return ScriptRuntime.ToText(value, c);
			// Named formats are matched case-insensitively. Any other string passes through as a
			// .NET format string.
			switch (format.ToLowerInvariant())
			{
				case "general number": format = "G"; break;
				case "currency": format = "C"; break;
				case "fixed": format = "F2"; break;
				case "standard": format = "N2"; break;
				case "percent": format = "P2"; break;
				case "scientific": format = "E2"; break;
				// The boolean formats return at once and ignore the numeric and date conversion
				// below.
				case "yes/no": return ScriptRuntime.ToBool(value, c) ? "Yes" : "No";
				case "true/false": return ScriptRuntime.ToBool(value, c) ? "True" : "False";
				case "on/off": return ScriptRuntime.ToBool(value, c) ? "On" : "Off";
				case "general date": format = "G"; break;
				case "long date": format = "D"; break;
				case "short date": format = "d"; break;
				case "long time": format = "T"; break;
				case "short time": format = "t"; break;
			}
			// Text is reparsed as a number first, then as a date, so numeric formats also apply to
			// numeric strings. For example, "3.14159" with "Fixed" gives "3.14" in a culture whose
			// decimal separator is a dot.
			if (value is string s)
			{
				if (double.TryParse(s, NumberStyles.Float, c, out double d))
					value = d;
				else if (DateTime.TryParse(s, c, DateTimeStyles.None, out DateTime dt))
					value = dt;
				else
					return s;
			}
			// Values that are not IFormattable ignore the format entirely.
			return value is IFormattable f ? f.ToString(format, c) : value.ToString();
		}
	}
}
