/*
 * Builds 600 by 400 white charts with series, renders them to bitmaps and counts the pixels of a
 * colour inside a rectangle, so that tests can compare drawings by pixel counts. OfType fills Y
 * and Y1 to Y3 of one red series, which gives any chart type the values it draws. Count takes a
 * bitmap from Picture and a rectangle such as the one Plot returns.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using C1.Win.C1Chart;

namespace C1.Win.C1Chart.Tests
{
	/// <summary>Charts and pixel counts the tests share.</summary>
	static class TestCharts
	{
		internal static C1Chart New()
		{
			C1Chart chart = new C1Chart();
			chart.Size = new Size(600, 400);
			chart.BackColor = Color.White;
			chart.ChartArea.PlotArea.BackColor = Color.White;
			return chart;
		}

		internal static ChartDataSeries AddSeries(C1Chart chart, int group, double[] x, double[] y)
		{
			// The group index must name an existing chart group, and the new series is appended to
			// that group's series list.
			ChartDataSeries s = chart.ChartGroups[group].ChartData.SeriesList.AddNewSeries();
			s.X.CopyDataIn(x);
			s.Y.CopyDataIn(y);
			return s;
		}

		/// <summary>A chart of the type with one red series of five points and their Y1..Y3 values.</summary>
		internal static C1Chart OfType(Chart2DTypeEnum type)
		{
			C1Chart chart = New();
			chart.ChartGroups[0].ChartType = type;
			ChartDataSeries s = AddSeries(chart, 0, new double[] { 1, 2, 3, 4, 5 }, new double[] { 20, 22, 19, 24, 25 });
			s.Y1.CopyDataIn(new double[] { 8, 12, 10, 12, 15 });
			s.Y2.CopyDataIn(new double[] { 10, 16, 17, 15, 23 });
			s.Y3.CopyDataIn(new double[] { 16, 19, 15, 22, 18 });
			s.LineStyle.Color = Color.Red;
			s.LineStyle.Thickness = 3;
			s.SymbolStyle.Color = Color.Red;
			s.FillStyle.Color1 = Color.Red;
			return chart;
		}

		internal static Bitmap Picture(C1Chart chart)
		{
			return new Bitmap(chart.GetImage(ImageFormat.Png));
		}

		internal static Rectangle Plot(C1Chart chart)
		{
			return new Rectangle(chart.ChartArea.PlotArea.Location, chart.ChartArea.PlotArea.Size);
		}

		internal static int Count(Bitmap bmp, Rectangle r, Func<Color, bool> match)
		{
			int n = 0;
			// The rectangle is clamped to the bitmap, so a rectangle partly outside the image
			// counts only the pixels inside it. If the two do not overlap, the result is 0.
			for (int x = Math.Max(0, r.Left); x < Math.Min(bmp.Width, r.Right); x++)
				for (int y = Math.Max(0, r.Top); y < Math.Min(bmp.Height, r.Bottom); y++)
					if (match(bmp.GetPixel(x, y)))
						n++;
			return n;
		}

		/// <summary>
		/// The thresholds allow for antialiasing: pure red (255, 0, 0) passes Red, and Color.Green
		/// (0, 128, 0) passes Green because 128 &gt; 120.
		/// </summary>
		internal static bool Red(Color c) { return c.R > 200 && c.G < 60 && c.B < 60; }
		internal static bool Green(Color c) { return c.G > 120 && c.R < 60 && c.B < 60; }
	}
}
