using System;
using System.Drawing;
using System.Globalization;
using System.Text;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// The rich-text helpers the legacy <see cref="Field"/> uses for its RTF content: plain text
    /// wrapped as RTF, and the height rich text takes at a width.
    /// </summary>
    internal static class RtfField
    {
        /// <summary>
        /// Returns the text as RTF: RTF text is returned as is, plain text is wrapped in an RTF
        /// document with the given font, colour and alignment.
        /// </summary>
        internal static string GetRichTextString(string text, Font font, Color color, FieldAlignEnum align)
        {
            if (text == null)
                text = string.Empty;
            if (text.TrimStart().StartsWith("{\\rtf", StringComparison.Ordinal))
                return text;
            if (font == null)
                font = FontHolder.DefaultFont;
            var sb = new StringBuilder();
            sb.Append("{\\rtf1\\ansi\\deff0{\\fonttbl{\\f0 ").Append(font.Name).Append(";}}");
            sb.AppendFormat(CultureInfo.InvariantCulture, "{{\\colortbl;\\red{0}\\green{1}\\blue{2};}}", color.R, color.G, color.B);
            sb.Append("\\pard");
            switch (align)
            {
                case FieldAlignEnum.CenterTop:
                case FieldAlignEnum.CenterMiddle:
                case FieldAlignEnum.CenterBottom:
                    sb.Append("\\qc");
                    break;
                case FieldAlignEnum.RightTop:
                case FieldAlignEnum.RightMiddle:
                case FieldAlignEnum.RightBottom:
                    sb.Append("\\qr");
                    break;
                case FieldAlignEnum.JustTop:
                case FieldAlignEnum.JustMiddle:
                case FieldAlignEnum.JustBottom:
                    sb.Append("\\qj");
                    break;
            }
            sb.AppendFormat(CultureInfo.InvariantCulture, "\\f0\\fs{0}\\cf1", (int)Math.Round(font.SizeInPoints * 2));
            if (font.Bold) sb.Append("\\b");
            if (font.Italic) sb.Append("\\i");
            if (font.Underline) sb.Append("\\ul");
            sb.Append(' ');
            foreach (char c in text)
            {
                switch (c)
                {
                    case '\\': sb.Append("\\\\"); break;
                    case '{': sb.Append("\\{"); break;
                    case '}': sb.Append("\\}"); break;
                    case '\n': sb.Append("\\par "); break;
                    case '\r': break;
                    default:
                        if (c > 127)
                            sb.AppendFormat(CultureInfo.InvariantCulture, "\\u{0}?", (int)(short)c);
                        else
                            sb.Append(c);
                        break;
                }
            }
            sb.Append("\\par}");
            return sb.ToString();
        }

        /// <summary>
        /// The height (in twips) the rich text takes at the given width (in twips).
        /// </summary>
        internal static double MeasureRtfHeight(string rtf, double width, GraphicsHolder graphics, bool plainTextAsRtf, Font font, Color color, FieldAlignEnum align)
        {
            string text = C1.Win.Document.Util.C1RichText.ToPlainText(rtf);
            if (string.IsNullOrEmpty(text))
                return 0;
            if (font == null)
                font = FontHolder.DefaultFont;
            Graphics g = graphics != null ? graphics.Graphics : null;
            if (g == null)
                return font.GetHeight() * 20;
            int widthPx = Math.Max(1, (int)(width / 1440.0 * g.DpiX));
            SizeF size = g.MeasureString(text, font, widthPx);
            return size.Height * 1440.0 / g.DpiY;
        }
    }
}
