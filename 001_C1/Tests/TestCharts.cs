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
			ChartDataSeries s = chart.ChartGroups[group].ChartData.SeriesList.AddNewSeries();
			s.X.CopyDataIn(x);
			s.Y.CopyDataIn(y);
			return s;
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
			for (int x = Math.Max(0, r.Left); x < Math.Min(bmp.Width, r.Right); x++)
				for (int y = Math.Max(0, r.Top); y < Math.Min(bmp.Height, r.Bottom); y++)
					if (match(bmp.GetPixel(x, y)))
						n++;
			return n;
		}

		internal static bool Red(Color c) { return c.R > 200 && c.G < 60 && c.B < 60; }
		internal static bool Green(Color c) { return c.G > 120 && c.R < 60 && c.B < 60; }
	}
}
