// Stand-in for the document engine's unit conversion, value helpers and messages (C1.Win.Document).
using System;
using System.Drawing;
using System.Globalization;
using C1.Win.Interop;

namespace C1.Win.Document
{
    /// <summary>A length with its unit.</summary>
    public class Unit
    {
        public Unit(double value, UnitTypeEnum units)
        {
            Value = value;
            Units = units;
        }

        public double Value { get; }
        public UnitTypeEnum Units { get; }

        /// <summary>Twips per unit; the document unit is the twip.</summary>
        private static double TwipsPer(UnitTypeEnum unit, double dpi = 96)
        {
            switch (unit)
            {
                case UnitTypeEnum.Pixel: return 1440.0 / dpi;
                case UnitTypeEnum.Point: return 20.0;
                case UnitTypeEnum.Inch: return 1440.0;
                case UnitTypeEnum.Mm: return 1440.0 / 25.4;
                case UnitTypeEnum.Cm: return 1440.0 / 2.54;
                default: return 1.0;
            }
        }

        public static double Convert(double value, UnitTypeEnum from, UnitTypeEnum to)
        {
            if (from == to)
                return value;
            return value * TwipsPer(from) / TwipsPer(to);
        }

        /// <summary>Converts to device pixels at <paramref name="dpi"/>.</summary>
        public static double Convert(double value, UnitTypeEnum from, double dpi)
        {
            return value * TwipsPer(from, dpi) / (1440.0 / dpi);
        }

        /// <summary>This length in <paramref name="to"/> units.</summary>
        public double Convert(UnitTypeEnum to) => Convert(Value, Units, to);

        public override string ToString() => Value.ToString(CultureInfo.InvariantCulture) + Units;
    }

    /// <summary>Value, flag and geometry helpers.</summary>
    public static class Utils
    {
        public static readonly C1.Win.Interop.Point ZeroPoint = new C1.Win.Interop.Point(0, 0);
        public static readonly C1.Win.Interop.Size ZeroSize = new C1.Win.Interop.Size(0, 0);
        public static readonly Rect ZeroRect = new Rect(0, 0, 0, 0);

        public static bool GetFlag(int flags, int flag) => (flags & flag) != 0;

        public static void SetFlag(ref int flags, int flag, bool value)
        {
            if (value)
                flags |= flag;
            else
                flags &= ~flag;
        }

        public static void Swap<T>(ref T a, ref T b)
        {
            T t = a;
            a = b;
            b = t;
        }

        public static bool IsNull(object value) => value == null || value is DBNull;

        public static bool IsEmpty(object value) => IsNull(value) || (value is string s && s.Length == 0);

        public static bool IsNumber(object value)
        {
            switch (Type.GetTypeCode(value?.GetType()))
            {
                case TypeCode.Byte:
                case TypeCode.SByte:
                case TypeCode.Int16:
                case TypeCode.UInt16:
                case TypeCode.Int32:
                case TypeCode.UInt32:
                case TypeCode.Int64:
                case TypeCode.UInt64:
                case TypeCode.Single:
                case TypeCode.Double:
                case TypeCode.Decimal:
                    return true;
            }
            return false;
        }

        public static bool AreObjectsEqual(object a, object b)
        {
            if (IsNull(a) || IsNull(b))
                return IsNull(a) && IsNull(b);
            if (IsNumber(a) && IsNumber(b))
                return System.Convert.ToDouble(a, CultureInfo.InvariantCulture) == System.Convert.ToDouble(b, CultureInfo.InvariantCulture);
            return a.Equals(b);
        }

        public static bool IsCulturesSame(CultureInfo a, CultureInfo b)
        {
            if (a == null || b == null)
                return a == b;
            return a.Name == b.Name;
        }

        /// <summary>Takes a number from a numeric value (not from text).</summary>
        public static bool TryAsNumber(object value, out double number)
        {
            if (IsNumber(value))
            {
                number = System.Convert.ToDouble(value, CultureInfo.InvariantCulture);
                return true;
            }
            number = 0;
            return false;
        }

        /// <summary>Takes a number from a numeric value or from text in the given culture.</summary>
        public static bool TryObjectAsDouble(object value, CultureInfo culture, out double number)
        {
            if (TryAsNumber(value, out number))
                return true;
            if (value is string s)
                return double.TryParse(s, NumberStyles.Float | NumberStyles.AllowThousands, culture ?? CultureInfo.CurrentCulture, out number);
            if (value is DateTime d)
            {
                number = d.ToOADate();
                return true;
            }
            if (value is bool b)
            {
                number = b ? -1 : 0;
                return true;
            }
            return false;
        }

        public static string ValueToString(object value) => ValueToString(value, CultureInfo.InvariantCulture);

        public static string ValueToString(object value, CultureInfo culture)
        {
            if (IsNull(value))
                return string.Empty;
            if (value is IFormattable f)
                return f.ToString(null, culture);
            return value.ToString();
        }

        /// <summary>
        /// Formats a value with a format of up to four sections, "POSITIVE;NEGATIVE;ZERO;NULL": a null or empty value
        /// shows the NULL section, numbers pick the section by their sign, any other value uses the first section.
        /// </summary>
        public static string FormatValueC1Report(string format, CultureInfo culture, object value)
        {
            culture = culture ?? CultureInfo.CurrentCulture;
            string[] sections = string.IsNullOrEmpty(format) ? new string[0] : SplitSections(format);
            if (IsEmpty(value))
                return sections.Length > 3 ? Unquote(sections[3]) : string.Empty;
            if (sections.Length == 0)
                return ValueToString(value, culture);
            try
            {
                if (TryAsNumber(value, out double number))
                {
                    if (number < 0 && sections.Length > 1 && sections[1].Length > 0)
                        return Math.Abs(number).ToString(sections[1], culture);
                    if (number == 0 && sections.Length > 2 && sections[2].Length > 0)
                        return number.ToString(sections[2], culture);
                    return number.ToString(sections[0], culture);
                }
                if (value is IFormattable f)
                    return f.ToString(sections[0], culture);
            }
            catch (FormatException)
            {
            }
            return ValueToString(value, culture);
        }

        private static string[] SplitSections(string format)
        {
            var parts = new System.Collections.Generic.List<string>();
            var current = new System.Text.StringBuilder();
            char quote = '\0';
            foreach (char c in format)
            {
                if (quote != '\0')
                {
                    if (c == quote)
                        quote = '\0';
                }
                else if (c == '\'' || c == '"')
                    quote = c;
                else if (c == ';')
                {
                    parts.Add(current.ToString());
                    current.Clear();
                    continue;
                }
                current.Append(c);
            }
            parts.Add(current.ToString());
            return parts.ToArray();
        }

        private static string Unquote(string s) => s.Replace("'", string.Empty).Replace("\"", string.Empty);

        public static double ToTwips(double pixels, double dpi) => pixels * 1440.0 / dpi;

        public static void GetScreenLogicalDpi(out float dpiX, out float dpiY)
        {
            using (var bmp = new Bitmap(1, 1))
            using (var g = Graphics.FromImage(bmp))
            {
                dpiX = g.DpiX;
                dpiY = g.DpiY;
            }
        }

        /// <summary>The screen resolution relative to 96 DPI.</summary>
        public static void GetSystemResolutionScaleFactors(out float horzScale, out float vertScale)
        {
            GetScreenLogicalDpi(out float x, out float y);
            horzScale = x / 96f;
            vertScale = y / 96f;
        }

        /// <summary>An image kept as an embedded resource of an assembly (null when missing).</summary>
        public static Image GetImageEmbeddedResource(System.Reflection.Assembly assembly, string resourceName)
        {
            using (var stream = assembly.GetManifestResourceStream(resourceName))
            {
                if (stream == null)
                    return null;
                using (var image = Image.FromStream(stream))
                {
                    var copy = new Bitmap(image);
                    // The copy keeps the resolution of the stored image (it gives the image's size in twips).
                    copy.SetResolution(image.HorizontalResolution > 0 ? image.HorizontalResolution : 96, image.VerticalResolution > 0 ? image.VerticalResolution : 96);
                    return copy;
                }
            }
        }
    }

    /// <summary>Messages of the document engine.</summary>
    public static class Strings
    {
        public const string Null = "(null)";
        public const string InvalidString = "The string \"{0}\" is not a valid {1}.";
        public const string ItemAlreadyHasOwner = "The item already belongs to another collection.";
        public const string NameAlreadyExists = "A {0} named \"{1}\" already exists.";
        public const string NameCantBeNullOrEmpty = "The name of a {0} cannot be null or empty.";
        public const string ParameterCanNotBeEmpty = "The parameter \"{0}\" cannot be empty.";
        public const string ParameterCanNotBeNull = "The parameter \"{0}\" cannot be null.";
    }
}
