/*
 * Converts between Point values and text of the form "X; Y" for property editing. Parsing and
 * formatting go through ParsePair and FormatPair, which the size converter also uses. A missing
 * culture falls back to the current one.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace C1.Win.FlexReport.Design
{
    /// <summary>
    /// Shows a point of a chart part (<see cref="C1.Win.Interop.Point"/>) as "X; Y" and reads it back.
    /// </summary>
    public class PointConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string text = value as string;
            if (text == null)
                return base.ConvertFrom(context, culture, value);
            // Text "1.5; 2" under the invariant culture gives {1.5, 2}, so X=1.5 and Y=2.
            double[] v = ParsePair(text, culture ?? CultureInfo.CurrentCulture);
            return new C1.Win.Interop.Point(v[0], v[1]);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value is C1.Win.Interop.Point p)
                return FormatPair(p.X, p.Y, culture ?? CultureInfo.CurrentCulture);
            return base.ConvertTo(context, culture, value, destinationType);
        }

        /// <summary>
        /// Uses the culture's default number format, so ParsePair with the same culture reads the
        /// result back.
        /// </summary>
        internal static string FormatPair(double a, double b, CultureInfo culture)
        {
            return a.ToString(culture) + "; " + b.ToString(culture);
        }

        /// <summary>
        /// Exactly one semicolon is allowed: "1;2;3" or "1" throws a FormatException whose message
        /// is the whole text. Each half is trimmed and parsed with the given culture, so a bad
        /// number throws as well.
        /// </summary>
        internal static double[] ParsePair(string text, CultureInfo culture)
        {
            string[] parts = text.Split(';');
            if (parts.Length != 2)
                throw new FormatException(text);
            return new[] { double.Parse(parts[0].Trim(), NumberStyles.Float, culture), double.Parse(parts[1].Trim(), NumberStyles.Float, culture) };
        }
    }
}
