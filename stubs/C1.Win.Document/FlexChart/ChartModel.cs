// Stand-in for the document engine's FlexChart objects (C1.Win.Document.FlexChart): the chart settings a report's chart
// field copies into its render object, and a plain GDI+ drawing of the chart (title, legend, axes and the series as
// columns, bars, lines, areas or points). The chart engine itself is not rebuilt.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Linq;
using C1.Chart;

namespace C1.Win.Document.FlexChart
{
    public enum HorizontalAlignment
    {
        Left,
        Center,
        Right,
    }

    public class ChartStyle
    {
        public Color? FillColor { get; set; }
        public Color? StrokeColor { get; set; }
        public Font Font { get; set; }
        public double StrokeWidth { get; set; } = 15;
        public double[] StrokePattern { get; set; }
    }

    public class ChartOptions
    {
        public double BubbleMinSize { get; set; } = 5;
        public double BubbleMaxSize { get; set; } = 30;
        public ElementSize ClusterSize { get; } = new ElementSize { SizeType = ElementSizeType.Percentage, Value = 70 };
        public bool InterpolateNulls { get; set; }
        public bool HistogramNormalCurve { get; set; }
        public double HistogramBinWidth { get; set; } = double.NaN;
        public HistogramAppearance HistogramAppearance { get; set; }
        public bool HistogramCumulativeMode { get; set; }
    }

    public class ChartTitle
    {
        public string Content { get; set; }
        public bool Border { get; set; }
        public ChartStyle Style { get; } = new ChartStyle();
        public ChartStyle BorderStyle { get; } = new ChartStyle();
        public HorizontalAlignment HorizontalAlignment { get; set; } = HorizontalAlignment.Center;
    }

    public abstract class DataLabelBase
    {
        public string Content { get; set; }
        public bool Border { get; set; }
        public bool ConnectingLine { get; set; }
        public double Offset { get; set; }
        public ChartStyle Style { get; } = new ChartStyle();
        public ChartStyle BorderStyle { get; } = new ChartStyle();
    }

    public class DataLabel : DataLabelBase
    {
        public LabelPosition Position { get; set; }
    }

    public class Legend
    {
        public Position Position { get; set; } = Position.Right;
        public Orientation Orientation { get; set; }
        public string Title { get; set; }
        public ChartStyle Style { get; } = new ChartStyle();
        public ChartStyle TitleStyle { get; } = new ChartStyle();
    }

    public class Series
    {
        public string Name { get; set; }
        public ChartType? ChartType { get; set; }
        public ChartStyle Style { get; } = new ChartStyle();
        public ChartStyle AltStyle { get; } = new ChartStyle();
        public ChartStyle SymbolStyle { get; } = new ChartStyle();
        public SymbolMarker SymbolMarker { get; set; }
        public double SymbolSize { get; set; } = 150;
        public SeriesVisibility Visibility { get; set; }
        /// <summary>The values, one per category (NaN where there is none).</summary>
        public List<double> Values { get; } = new List<double>();
    }

    /// <summary>A chart to draw: settings, category labels and series.</summary>
    public class ChartModel
    {
        private static readonly Color[] palette =
        {
            Color.FromArgb(0x88, 0xbd, 0xe6), Color.FromArgb(0xfb, 0xb2, 0x58), Color.FromArgb(0x90, 0xcd, 0x97),
            Color.FromArgb(0xf6, 0xaa, 0xc9), Color.FromArgb(0xbf, 0xa5, 0x54), Color.FromArgb(0xbc, 0x99, 0xc7),
            Color.FromArgb(0xed, 0xdd, 0x46), Color.FromArgb(0xf0, 0x7e, 0x6e), Color.FromArgb(0x8c, 0x8c, 0x8c),
        };

        public ChartType ChartType { get; set; }
        public ChartOptions Options { get; } = new ChartOptions();
        public ChartTitle Header { get; } = new ChartTitle();
        public ChartTitle Footer { get; } = new ChartTitle();
        public Legend Legend { get; } = new Legend();
        public DataLabel DataLabel { get; } = new DataLabel();
        public List<string> Categories { get; } = new List<string>();
        public List<Series> Series { get; } = new List<Series>();
        public Font Font { get; set; }

        private static Font Twips(Font f, Font fallback)
        {
            f = f ?? fallback ?? new Font("Arial", 8f);
            return new Font(f.FontFamily, f.SizeInPoints * 20, f.Style, GraphicsUnit.World);
        }

        private static Color SeriesColor(Series s, int index) => s.Style.FillColor ?? s.Style.StrokeColor ?? palette[index % palette.Length];

        /// <summary>Draws the chart in <paramref name="box"/> (twips).</summary>
        public void Draw(Graphics g, RectangleF box)
        {
            // Draw in this stub never reads DataLabel, Legend.Orientation or Legend.Title, so it
            // draws no data labels or legend title, where FlexChart draws them when they are set.
            if (box.Width <= 0 || box.Height <= 0)
                return;
            GraphicsState state = g.Save();
            g.IntersectClip(box);
            using (Font font = Twips(Font, null))
            using (var text = new SolidBrush(Color.Black))
            using (var axisPen = new Pen(Color.Gray, 10))
            {
                var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center };
                float pad = font.GetHeight(g) / 2;
                RectangleF plot = RectangleF.Inflate(box, -pad, -pad);
                plot = DrawTitle(g, Header, plot, true, sf);
                plot = DrawTitle(g, Footer, plot, false, sf);
                List<Series> shown = Series.Where(s => s.Visibility == SeriesVisibility.Visible || s.Visibility == SeriesVisibility.Plot).ToList();
                plot = DrawLegend(g, font, plot, text);
                int n = Math.Max(Categories.Count, shown.Count == 0 ? 0 : shown.Max(s => s.Values.Count));
                if (n == 0)
                {
                    g.Restore(state);
                    return;
                }
                double[] all = shown.SelectMany(s => s.Values).Where(v => !double.IsNaN(v)).DefaultIfEmpty(0).ToArray();
                double min = Math.Min(0, all.Min()), max = Math.Max(0, all.Max());
                if (max == min)
                    max = min + 1;
                double step = NiceStep((max - min) / 5);
                min = Math.Floor(min / step) * step;
                max = Math.Ceiling(max / step) * step;
                // Room for the value labels on the left and the category labels below.
                float labelWidth = g.MeasureString(max.ToString("G6", CultureInfo.CurrentCulture), font).Width + pad;
                float labelHeight = font.GetHeight(g) + pad;
                var area = new RectangleF(plot.X + labelWidth, plot.Y, plot.Width - labelWidth, plot.Height - labelHeight);
                if (area.Width <= 0 || area.Height <= 0)
                {
                    g.Restore(state);
                    return;
                }
                Func<double, float> yOf = v => area.Bottom - (float)((v - min) / (max - min)) * area.Height;
                var right = new StringFormat { Alignment = StringAlignment.Far, LineAlignment = StringAlignment.Center };
                for (double v = min; v <= max + step / 2; v += step)
                {
                    float y = yOf(v);
                    g.DrawLine(Pens.LightGray, area.Left, y, area.Right, y);
                    g.DrawString(v.ToString("G6", CultureInfo.CurrentCulture), font, text, new RectangleF(plot.X, y - labelHeight / 2, labelWidth - pad / 2, labelHeight), right);
                }
                g.DrawLine(axisPen, area.Left, area.Top, area.Left, area.Bottom);
                g.DrawLine(axisPen, area.Left, yOf(0), area.Right, yOf(0));
                float slot = area.Width / n;
                for (int i = 0; i < n && i < Categories.Count; i++)
                    g.DrawString(Categories[i], font, text, new RectangleF(area.Left + i * slot, area.Bottom + pad / 2, slot, labelHeight), sf);
                double cluster = Options.ClusterSize.Value > 0 && Options.ClusterSize.Value <= 100 ? Options.ClusterSize.Value / 100 : 0.7;
                int columnSeries = shown.Count(s => IsColumn(s.ChartType ?? ChartType));
                int c = 0;
                for (int k = 0; k < shown.Count; k++)
                {
                    Series s = shown[k];
                    ChartType type = s.ChartType ?? ChartType;
                    Color color = SeriesColor(s, Series.IndexOf(s));
                    var points = new List<PointF>();
                    for (int i = 0; i < s.Values.Count && i < n; i++)
                    {
                        double v = s.Values[i];
                        if (double.IsNaN(v))
                            continue;
                        float cx = area.Left + (i + 0.5f) * slot;
                        if (IsColumn(type))
                        {
                            float w = (float)(slot * cluster / Math.Max(1, columnSeries));
                            float x = area.Left + i * slot + (float)(slot * (1 - cluster) / 2) + c * w;
                            float y0 = yOf(0), y1 = yOf(v);
                            using (var b = new SolidBrush(color))
                                g.FillRectangle(b, x, Math.Min(y0, y1), w, Math.Abs(y1 - y0));
                        }
                        points.Add(new PointF(cx, yOf(v)));
                    }
                    if (IsColumn(type))
                        c++;
                    else if (points.Count > 0)
                        DrawLineSeries(g, type, s, color, points, yOf(0));
                }
            }
            g.Restore(state);
        }

        /// <summary>
        /// Bar and Histogram series are drawn here as upright columns, just like Column; FlexChart
        /// draws Bar as horizontal bars and builds a Histogram from binned values, and this stub
        /// reads none of the Histogram options.
        /// </summary>
        private static bool IsColumn(ChartType t) => t == ChartType.Column || t == ChartType.Bar || t == ChartType.Histogram;

        private static void DrawLineSeries(Graphics g, ChartType type, Series s, Color color, List<PointF> points, float baseY)
        {
            float width = (float)(s.Style.StrokeWidth > 0 ? s.Style.StrokeWidth : 15);
            if (type == ChartType.Area || type == ChartType.SplineArea || type == ChartType.StepArea)
            {
                var poly = new List<PointF> { new PointF(points[0].X, baseY) };
                poly.AddRange(points);
                poly.Add(new PointF(points[points.Count - 1].X, baseY));
                using (var b = new SolidBrush(Color.FromArgb(160, color)))
                    g.FillPolygon(b, poly.ToArray());
            }
            else if (type != ChartType.Scatter && type != ChartType.Bubble && points.Count > 1)
            {
                using (var pen = new Pen(s.Style.StrokeColor ?? color, width))
                {
                    // Step and StepSymbols lines are joined here with straight segments rather
                    // than steps, and StepArea fills a straight-edged area; FlexChart draws all
                    // three as steps.
                    if (type == ChartType.Spline || type == ChartType.SplineSymbols)
                        g.DrawCurve(pen, points.ToArray());
                    else
                        g.DrawLines(pen, points.ToArray());
                }
            }
            // Each Bubble point gets the one fixed symbol size here, where FlexChart sizes each
            // bubble from a second value between BubbleMinSize and BubbleMaxSize. Scatter and
            // Bubble points also sit at category slots here, rather than at their X values.
            if (type == ChartType.Scatter || type == ChartType.Bubble || type == ChartType.LineSymbols || type == ChartType.SplineSymbols || type == ChartType.StepSymbols)
            {
                float r = (float)(s.SymbolSize > 0 ? s.SymbolSize : 150) / 2;
                using (var b = new SolidBrush(s.SymbolStyle.FillColor ?? color))
                    foreach (PointF p in points)
                    {
                        if (s.SymbolMarker == SymbolMarker.Box)
                            g.FillRectangle(b, p.X - r, p.Y - r, 2 * r, 2 * r);
                        else
                            g.FillEllipse(b, p.X - r, p.Y - r, 2 * r, 2 * r);
                    }
            }
        }

        private static double NiceStep(double raw)
        {
            if (raw <= 0)
                return 1;
            double mag = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double f = raw / mag;
            return (f <= 1 ? 1 : f <= 2 ? 2 : f <= 5 ? 5 : 10) * mag;
        }

        private RectangleF DrawTitle(Graphics g, ChartTitle title, RectangleF plot, bool top, StringFormat sf)
        {
            if (string.IsNullOrEmpty(title.Content))
                return plot;
            using (Font f = Twips(title.Style.Font, Font))
            using (var b = new SolidBrush(title.Style.FillColor ?? Color.Black))
            {
                float h = g.MeasureString(title.Content, f, (int)plot.Width).Height;
                var r = new RectangleF(plot.X, top ? plot.Y : plot.Bottom - h, plot.Width, h);
                var format = (StringFormat)sf.Clone();
                format.Alignment = title.HorizontalAlignment == HorizontalAlignment.Left ? StringAlignment.Near
                    : title.HorizontalAlignment == HorizontalAlignment.Right ? StringAlignment.Far : StringAlignment.Center;
                g.DrawString(title.Content, f, b, r, format);
                return top ? new RectangleF(plot.X, plot.Y + h * 1.2f, plot.Width, plot.Height - h * 1.2f)
                           : new RectangleF(plot.X, plot.Y, plot.Width, plot.Height - h * 1.2f);
            }
        }

        private RectangleF DrawLegend(Graphics g, Font font, RectangleF plot, Brush text)
        {
            List<Series> entries = Series.Where(s => s.Visibility == SeriesVisibility.Visible || s.Visibility == SeriesVisibility.Legend).ToList();
            if (Legend.Position == Position.None || entries.Count == 0)
                return plot;
            float lh = font.GetHeight(g);
            float w = entries.Max(s => g.MeasureString(s.Name ?? string.Empty, font).Width) + lh * 2;
            float h = lh * 1.2f * entries.Count;
            bool side = Legend.Position != Position.Top && Legend.Position != Position.Bottom;
            float x = Legend.Position == Position.Left ? plot.X : side ? plot.Right - w : plot.X + (plot.Width - w) / 2;
            float y = Legend.Position == Position.Top ? plot.Y : Legend.Position == Position.Bottom ? plot.Bottom - h : plot.Y + (plot.Height - h) / 2;
            for (int i = 0; i < entries.Count; i++)
            {
                using (var b = new SolidBrush(SeriesColor(entries[i], Series.IndexOf(entries[i]))))
                    g.FillRectangle(b, x, y + i * lh * 1.2f + lh * 0.2f, lh * 0.8f, lh * 0.8f);
                g.DrawString(entries[i].Name ?? string.Empty, font, text, x + lh * 1.2f, y + i * lh * 1.2f);
            }
            switch (Legend.Position)
            {
                case Position.Left: return new RectangleF(plot.X + w, plot.Y, plot.Width - w, plot.Height);
                case Position.Top: return new RectangleF(plot.X, plot.Y + h, plot.Width, plot.Height - h);
                case Position.Bottom: return new RectangleF(plot.X, plot.Y, plot.Width, plot.Height - h);
                default: return new RectangleF(plot.X, plot.Y, plot.Width - w, plot.Height);
            }
        }
    }
}
