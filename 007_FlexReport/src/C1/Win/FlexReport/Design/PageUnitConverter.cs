using System;
using System.ComponentModel;
using System.Globalization;

namespace C1.Win.FlexReport.Design
{
    /// <summary>
    /// Shows a length kept in twips (1/1440 inch) and reads it back. Text may carry a unit: "1in",
    /// "2.5cm", "10mm", "12pt" or "720tw"; a plain number is taken as twips.
    /// </summary>
    public class PageUnitConverter : DoubleConverter
    {
        private static readonly string[] units = { "in", "cm", "mm", "pt", "tw" };
        private static readonly double[] twipsPerUnit = { 1440d, 1440d / 2.54, 1440d / 25.4, 20d, 1d };

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string text = value as string;
            if (text == null)
                return base.ConvertFrom(context, culture, value);
            return Parse(text, culture ?? CultureInfo.CurrentCulture);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value is double)
                return ((double)value).ToString("0.##", culture ?? CultureInfo.CurrentCulture);
            return base.ConvertTo(context, culture, value, destinationType);
        }

        /// <summary>
        /// Reads a length with an optional unit and returns it in twips.
        /// </summary>
        public static double Parse(string text, CultureInfo culture)
        {
            string s = text.Trim().ToLowerInvariant();
            for (int i = 0; i < units.Length; i++)
            {
                if (s.EndsWith(units[i], StringComparison.Ordinal))
                {
                    double number = double.Parse(s.Substring(0, s.Length - units[i].Length).Trim(), NumberStyles.Float, culture);
                    return number * twipsPerUnit[i];
                }
            }
            return double.Parse(s, NumberStyles.Float, culture);
        }
    }
}
