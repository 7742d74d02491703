/*
 * Converts between Size values and text "Width; Height". It shares the point converter's pair
 * parsing and formatting, so both converters read and write the same "a; b" form.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace C1.Win.FlexReport.Design
{
    /// <summary>
    /// Shows a size of a chart part (<see cref="C1.Win.Interop.Size"/>) as "Width; Height" and reads it back.
    /// </summary>
    public class SizeConverter : TypeConverter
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
            // The first number becomes Width and the second Height, so "100; 50" gives a 100 by 50
            // size. Text without exactly one semicolon throws FormatException.
            double[] v = PointConverter.ParsePair(text, culture ?? CultureInfo.CurrentCulture);
            return new C1.Win.Interop.Size(v[0], v[1]);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // Other values or target types fall through to the base converter.
            if (destinationType == typeof(string) && value is C1.Win.Interop.Size s)
                return PointConverter.FormatPair(s.Width, s.Height, culture ?? CultureInfo.CurrentCulture);
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
