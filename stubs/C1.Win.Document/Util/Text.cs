// Stand-in for the document engine's text services (C1.Win.Document.Util): GDI+ measurement contexts, a line-breaking
// text layout, the graphics wrappers the pages paint through, and an RTF box measured and drawn as plain text.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;
using C1.Win.Interop;

namespace C1.Win.Document.Util
{
    /// <summary>A text format: the font and colour of a run of text.</summary>
    public interface IC1TextFormat
    {
        Font Font { get; }
        Color ForeColor { get; }
    }

    public struct C1TextFormat : IC1TextFormat
    {
        public C1TextFormat(Font font, Color foreColor)
        {
            Font = font;
            ForeColor = foreColor;
        }

        public Font Font { get; }
        public Color ForeColor { get; }
    }

    /// <summary>Measures text in pixels of a given resolution and converts lengths to and from those pixels.</summary>
    public interface IC1TextMeasurementContext
    {
        C1TextLayout TextLayout { get; }
        double DpiX { get; }
        double DpiY { get; }
        double ToPixelsX(double value, UnitTypeEnum unit);
        double ToPixelsY(double value, UnitTypeEnum unit);
        double FromPixelsX(double pixels, UnitTypeEnum unit);
        double FromPixelsY(double pixels, UnitTypeEnum unit);
    }

    public static class C1TextMeasurementContextExt
    {
        public static double ToPixelsX(IC1TextMeasurementContext c, double value, UnitTypeEnum unit) => c.ToPixelsX(value, unit);
        public static double ToPixelsY(IC1TextMeasurementContext c, double value, UnitTypeEnum unit) => c.ToPixelsY(value, unit);
        public static double FromPixelsX(IC1TextMeasurementContext c, double pixels, UnitTypeEnum unit) => c.FromPixelsX(pixels, unit);
        public static double FromPixelsY(IC1TextMeasurementContext c, double pixels, UnitTypeEnum unit) => c.FromPixelsY(pixels, unit);
    }

    /// <summary>
    /// Measurement context over GDI+ (the engine's DirectX context is not rebuilt): text is measured on a bitmap at
    /// 96 dpi.
    /// </summary>
    public class C1DXTextMeasurementContext : IC1TextMeasurementContext, IDisposable
    {
        private readonly Bitmap bitmap;
        private readonly Graphics graphics;

        public C1DXTextMeasurementContext() : this(96) { }

        public C1DXTextMeasurementContext(double dpi)
        {
            DpiX = DpiY = dpi;
            bitmap = new Bitmap(1, 1);
            graphics = Graphics.FromImage(bitmap);
            graphics.PageUnit = GraphicsUnit.Pixel;
            graphics.TextRenderingHint = TextRenderingHint.AntiAlias;
            TextLayout = new C1TextLayout(graphics, dpi);
        }

        public C1TextLayout TextLayout { get; }
        public double DpiX { get; }
        public double DpiY { get; }

        public double ToPixelsX(double value, UnitTypeEnum unit) => Unit.Convert(value, unit, DpiX);
        public double ToPixelsY(double value, UnitTypeEnum unit) => Unit.Convert(value, unit, DpiY);
        public double FromPixelsX(double pixels, UnitTypeEnum unit) => pixels / Unit.Convert(1, unit, DpiX);
        public double FromPixelsY(double pixels, UnitTypeEnum unit) => pixels / Unit.Convert(1, unit, DpiY);

        public void Dispose()
        {
            graphics.Dispose();
            bitmap.Dispose();
        }

        private static C1DXTextMeasurementContext twips;

        /// <summary>A shared context whose pixels are twips: pages lay out their text with it when they paint.</summary>
        public static C1DXTextMeasurementContext Twips => twips ?? (twips = new C1DXTextMeasurementContext(1440));
    }


    /// <summary>The graphics a page paints on. The page sets up twips as world units.</summary>
    public class C1GdiGraphics : IDisposable
    {
        public C1GdiGraphics(Graphics graphics)
        {
            Graphics = graphics;
        }

        public Graphics Graphics { get; }

        public void Dispose()
        {
        }
    }

    /// <summary>Text broken into lines. Sizes are in pixels of the measurement context that made the layout.</summary>
    public class C1TextLayout
    {
        private readonly Graphics graphics;
        private readonly double dpi;
        private readonly List<Run> runs = new List<Run>();
        private readonly List<TextLine> lines = new List<TextLine>();

        private static readonly StringFormat measureFormat = CreateMeasureFormat();

        private static StringFormat CreateMeasureFormat()
        {
            var f = (StringFormat)StringFormat.GenericTypographic.Clone();
            f.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces | StringFormatFlags.NoWrap;
            return f;
        }

        public C1TextLayout(Graphics graphics, double dpi)
        {
            this.graphics = graphics;
            this.dpi = dpi;
            Clear();
        }

        public double? MaxWidth { get; set; }
        public double? MaxHeight { get; set; }
        public bool GdiCompatible { get; set; }
        public bool WordWrap { get; set; }
        public bool RightToLeft { get; set; }
        public bool NewParagraph { get; set; }
        public bool JustifyLastLine { get; set; }
        public AlignVertEnum LinesAlign { get; set; }
        public double LineSpacing { get; set; }
        public AlignHorzEnum TextAlign { get; set; }
        public float TextAngle { get; set; }
        public double TextIndent { get; set; }
        public WritingMode WritingMode { get; set; }

        public double Width { get; private set; }
        public double Height { get; private set; }
        public IList<TextLine> Lines => lines;
        public TextFlowDirectionEnum LinesFlowDirection => TextFlowDirectionEnum.Horizontal;
        public int TextLength { get; private set; }

        public void Clear()
        {
            runs.Clear();
            lines.Clear();
            MaxWidth = MaxHeight = null;
            WordWrap = true;
            LineSpacing = 1;
            TextAlign = AlignHorzEnum.Left;
            LinesAlign = AlignVertEnum.Top;
            TextAngle = 0;
            TextIndent = 0;
            Width = Height = 0;
            TextLength = 0;
        }

        public void AddText(string text, IC1TextFormat format)
        {
            if (string.IsNullOrEmpty(text))
                return;
            Font f = format?.Font ?? SystemFonts.DefaultFont;
            runs.Add(new Run
            {
                Text = text,
                Font = new Font(f.FontFamily, (float)(f.SizeInPoints * dpi / 72.0), f.Style, GraphicsUnit.World),
                Color = format?.ForeColor ?? Color.Black,
                Start = TextLength,
            });
            TextLength += text.Length;
        }

        public void AddText(string text, C1TextFormat format) => AddText(text, (IC1TextFormat)format);

        private double MeasureWidth(string s, Font font)
        {
            if (s.Length == 0)
                return 0;
            return graphics.MeasureString(s, font, PointF.Empty, measureFormat).Width;
        }

        private double LineHeight(Font font) => font.GetHeight(graphics) * LineSpacing;

        /// <summary>Breaks the text into lines at MaxWidth (words first, characters when a word is too long).</summary>
        public void MeasureAutoSize()
        {
            lines.Clear();
            double max = WordWrap && MaxWidth.HasValue ? Math.Max(1, MaxWidth.Value) : double.PositiveInfinity;
            TextLine line = NewLine(0);
            foreach (Run run in runs)
            {
                int i = 0;
                string t = run.Text;
                while (i < t.Length)
                {
                    if (t[i] == '\r' && i + 1 < t.Length && t[i + 1] == '\n')
                    {
                        i++;
                        continue;
                    }
                    if (t[i] == '\n' || t[i] == '\r')
                    {
                        line.Height = Math.Max(line.Height, LineHeight(run.Font));
                        line.CharCount = run.Start + i + 1 - line.FirstChar;
                        line = NewLine(run.Start + i + 1);
                        i++;
                        continue;
                    }
                    // A word with the spaces after it.
                    int j = i;
                    while (j < t.Length && !char.IsWhiteSpace(t[j]))
                        j++;
                    while (j < t.Length && t[j] == ' ')
                        j++;
                    if (j == i)
                        j = i + 1;
                    string word = t.Substring(i, j - i);
                    double w = MeasureWidth(word, run.Font);
                    double wTrim = MeasureWidth(word.TrimEnd(' '), run.Font);
                    if (line.Width + wTrim > max && line.Segments.Count > 0)
                    {
                        line.CharCount = run.Start + i - line.FirstChar;
                        line = NewLine(run.Start + i);
                    }
                    if (wTrim > max && line.Segments.Count == 0)
                    {
                        // Break a long word by characters.
                        int k = i + 1;
                        while (k < j && MeasureWidth(t.Substring(i, k + 1 - i), run.Font) <= max)
                            k++;
                        word = t.Substring(i, k - i);
                        w = MeasureWidth(word, run.Font);
                        j = k;
                    }
                    line.Segments.Add(new Segment { Text = word, Run = run, X = line.Width, Width = w, Start = run.Start + i });
                    line.Width += w;
                    line.Height = Math.Max(line.Height, LineHeight(run.Font));
                    i = j;
                }
            }
            line.CharCount = TextLength - line.FirstChar;
            if (line.Segments.Count == 0 && lines.Count > 1)
                lines.Remove(line);
            double y = 0, width = 0;
            foreach (TextLine l in lines)
            {
                if (l.Height == 0)
                    l.Height = runs.Count > 0 ? LineHeight(runs[0].Font) : 0;
                l.Y = y;
                y += l.Height;
                double trimmed = l.Width;
                if (l.Segments.Count > 0)
                {
                    Segment last = l.Segments[l.Segments.Count - 1];
                    trimmed = last.X + MeasureWidth(last.Text.TrimEnd(' '), last.Run.Font);
                }
                l.Width = trimmed;
                width = Math.Max(width, trimmed);
            }
            Width = Math.Ceiling(width);
            Height = Math.Ceiling(y);
        }

        private TextLine NewLine(int firstChar)
        {
            var l = new TextLine { FirstChar = firstChar };
            lines.Add(l);
            return l;
        }

        public struct SplitPart
        {
            public int FirstCharIndex;
            /// <summary>Number of characters; -1 for an empty position.</summary>
            public int Length;
            public double Size;
        }

        public struct SplitPositionInfo
        {
            public SplitPart Before;
            public SplitPart After;
        }

        /// <summary>
        /// Finds the last line break that fits in <paramref name="extent"/> pixels, leaving at least
        /// <paramref name="minLines"/> lines on each side.
        /// </summary>
        public bool GetSplitPosition(double extent, int minLines, ref SplitPositionInfo info)
        {
            int fit = 0;
            while (fit < lines.Count && lines[fit].Y + lines[fit].Height <= extent + 0.5)
                fit++;
            minLines = Math.Max(minLines, 1);
            if (fit >= lines.Count)
                return false;
            if (fit < minLines || lines.Count - fit < minLines)
                return false;
            int chars = lines[fit].FirstChar;
            info.Before = new SplitPart { FirstCharIndex = 0, Length = chars, Size = lines[fit].Y };
            info.After = new SplitPart { FirstCharIndex = chars, Length = TextLength - chars, Size = Height - lines[fit].Y };
            return true;
        }

        /// <summary>Draws the lines in <paramref name="box"/> (layout pixels) with the layout's alignment.</summary>
        public void Draw(Graphics g, RectangleF box)
        {
            float y = box.Y;
            if (LinesAlign == AlignVertEnum.Center)
                y += (float)(box.Height - Height) / 2;
            else if (LinesAlign == AlignVertEnum.Bottom)
                y += (float)(box.Height - Height);
            for (int i = 0; i < lines.Count; i++)
            {
                TextLine l = lines[i];
                float x = box.X;
                bool last = i == lines.Count - 1;
                double extra = 0;
                switch (TextAlign)
                {
                    case AlignHorzEnum.Center: x += (float)(box.Width - l.Width) / 2; break;
                    case AlignHorzEnum.Right:
                    case AlignHorzEnum.Far: x += (float)(box.Width - l.Width); break;
                    case AlignHorzEnum.Justify:
                    case AlignHorzEnum.JustifyChars:
                        if ((!last || JustifyLastLine) && l.Segments.Count > 1)
                            extra = (box.Width - l.Width) / (l.Segments.Count - 1);
                        break;
                }
                for (int s = 0; s < l.Segments.Count; s++)
                {
                    Segment seg = l.Segments[s];
                    using (var brush = new SolidBrush(seg.Run.Color))
                        g.DrawString(seg.Text.TrimEnd(' '), seg.Run.Font, brush, x + (float)(seg.X + extra * s), (float)(y + l.Y), StringFormat.GenericTypographic);
                }
            }
        }

        internal class Run
        {
            public string Text;
            public Font Font;
            public Color Color;
            public int Start;
        }

        internal class Segment
        {
            public string Text;
            public Run Run;
            public double X;
            public double Width;
            public int Start;
        }

        public class TextLine
        {
            internal readonly List<Segment> Segments = new List<Segment>();
            public int FirstChar;
            public int CharCount;
            public double Y;
            public double Width;
            public double Height;
        }
    }

    /// <summary>
    /// An RTF text: the plain text read from it (through a RichTextBox) is measured and drawn with the style's font.
    /// </summary>
    public class C1RichText : IDisposable
    {
        private string text = string.Empty;

        public bool DetectUrls { get; set; }

        public void SetRtf(string rtf)
        {
            text = ToPlainText(rtf);
        }

        public static string ToPlainText(string rtf)
        {
            if (string.IsNullOrEmpty(rtf))
                return string.Empty;
            if (!rtf.TrimStart().StartsWith("{\\rtf", StringComparison.Ordinal))
                return rtf;
            try
            {
                using (var box = new RichTextBox())
                {
                    box.Rtf = rtf;
                    return box.Text;
                }
            }
            catch (Exception)
            {
                return rtf;
            }
        }

        public struct MeasureInfo
        {
            public int FittedCharsCount;
            public bool AllCharsFitted;
            /// <summary>Bounds of the fitted text, in twips.</summary>
            public Rect BoundsRectTw;
        }

        /// <summary>
        /// Lays out the characters from <paramref name="first"/> (<paramref name="length"/> -1 for all) in
        /// <paramref name="boundsTw"/> (twips), drawing them unless <paramref name="measureOnly"/>.
        /// </summary>
        public MeasureInfo DrawOrMeasure(Graphics target, Graphics measure, Rect boundsTw, int first, int length, bool measureOnly)
        {
            return DrawOrMeasure(target, boundsTw, first, length, measureOnly, new Font("Arial", 10f), Color.Black);
        }

        public MeasureInfo DrawOrMeasure(Graphics target, Rect boundsTw, int first, int length, bool measureOnly, Font font, Color color)
        {
            first = Math.Max(0, Math.Min(first, text.Length));
            string part = length < 0 || first + length > text.Length ? text.Substring(first) : text.Substring(first, length);
            C1TextLayout layout = C1DXTextMeasurementContext.Twips.TextLayout;
            layout.Clear();
            layout.MaxWidth = boundsTw.Width;
            layout.AddText(part, new C1TextFormat(font, color));
            layout.MeasureAutoSize();
            var info = new MeasureInfo { FittedCharsCount = part.Length, AllCharsFitted = true };
            double height = layout.Height;
            if (!double.IsInfinity(boundsTw.Height) && layout.Height > boundsTw.Height)
            {
                int fit = 0;
                while (fit < layout.Lines.Count && layout.Lines[fit].Y + layout.Lines[fit].Height <= boundsTw.Height)
                    fit++;
                info.AllCharsFitted = false;
                info.FittedCharsCount = fit < layout.Lines.Count ? layout.Lines[fit].FirstChar : part.Length;
                height = fit < layout.Lines.Count ? layout.Lines[fit].Y : layout.Height;
            }
            info.BoundsRectTw = new Rect(boundsTw.X, boundsTw.Y, layout.Width, height);
            if (!measureOnly && target != null)
            {
                GraphicsState state = target.Save();
                target.IntersectClip(new RectangleF((float)boundsTw.X, (float)boundsTw.Y, (float)boundsTw.Width, (float)height));
                layout.Draw(target, new RectangleF((float)boundsTw.X, (float)boundsTw.Y, (float)boundsTw.Width, (float)height));
                target.Restore(state);
            }
            return info;
        }

        public void Dispose()
        {
        }
    }
}

namespace C1.Win.Document
{
    /// <summary>A graphics object to measure on, taken from a device.</summary>
    public class GraphicsHolder : IDisposable
    {
        private readonly Image image;

        private GraphicsHolder(Graphics graphics, Image image)
        {
            Graphics = graphics;
            this.image = image;
        }

        public Graphics Graphics { get; }

        /// <summary>
        /// A printer's graphics when that printer exists, else the screen's; the device and printer actually used
        /// are returned.
        /// </summary>
        public static GraphicsHolder FromDevice(MeasurementDevice device, string printerName, ref MeasurementDevice actualDevice, ref string actualPrinterName)
        {
            if (device == MeasurementDevice.Printer)
            {
                try
                {
                    var settings = new System.Drawing.Printing.PrinterSettings();
                    if (!string.IsNullOrEmpty(printerName))
                        settings.PrinterName = printerName;
                    if (settings.IsValid && System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 0)
                    {
                        actualDevice = MeasurementDevice.Printer;
                        actualPrinterName = settings.PrinterName;
                        return new GraphicsHolder(settings.CreateMeasurementGraphics(), null);
                    }
                }
                catch (Exception)
                {
                }
            }
            actualDevice = MeasurementDevice.Screen;
            actualPrinterName = null;
            return FromImage(new Bitmap(1, 1));
        }

        public static GraphicsHolder FromImage(Image image)
        {
            return new GraphicsHolder(Graphics.FromImage(image), image);
        }

        public void Dispose()
        {
            Graphics.Dispose();
            image?.Dispose();
        }
    }
}
