using System;
using System.Drawing;
using System.Drawing.Imaging;
using C1.Win.C1Chart;
using Xunit;

namespace C1.Win.C1Chart.Tests
{
	/// <summary>
	/// The chart of a soil parameter as the program draws it: measurements as an XY series on
	/// group 0 and a band as an area on group 1 against the Y2 axis, then the picture of the chart.
	/// </summary>
	public class ParameterChartTests
	{
		internal static C1Chart MakeChart(out Bitmap picture)
		{
			C1Chart chart = new C1Chart();
			chart.Size = new Size(600, 400);
			double[] x = { 1, 2, 3, 4, 5, 6 };
			double[] y = { 10, 14, 12, 18, 16, 20 };
			double[] band = { 9, 12, 13, 15, 17, 19 };

			chart.ChartGroups[0].ChartType = Chart2DTypeEnum.XYPlot;
			ChartDataSeries points = chart.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
			points.X.CopyDataIn(x);
			points.Y.CopyDataIn(y);
			points.LineStyle.Color = Color.Red;
			points.LineStyle.Thickness = 1;
			points.SymbolStyle.Shape = SymbolShapeEnum.Box;
			points.SymbolStyle.Color = Color.Red;
			points.SymbolStyle.Size = 6;

			chart.ChartGroups.Group1.ChartType = Chart2DTypeEnum.Area;
			ChartDataSeries area = chart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries();
			area.X.CopyDataIn(x);
			area.Y.CopyDataIn(band);
			area.LineStyle.Color = Color.Blue;
			area.FillStyle.Color1 = Color.Blue;

			chart.ChartArea.PlotArea.BackColor = Color.White;
			chart.BackColor = Color.White;
			chart.ChartArea.Style.GradientStyle = GradientStyleEnum.DiagonalDown;
			chart.ChartArea.Style.BackColor = Color.AliceBlue;
			chart.ChartArea.Style.BackColor2 = Color.White;
			chart.ChartArea.AxisX.Text = "X";
			chart.ChartArea.AxisY.Text = "Y";
			chart.ChartArea.AxisY.AutoMin = true;
			chart.ChartArea.AxisY.Min = 8;
			chart.ChartArea.AxisY.Max = 22;
			chart.ChartArea.AxisY.AnnoFormat = FormatEnum.NumericGeneral;
			chart.ChartArea.AxisY.AnnoFormatString = "f2";
			chart.ChartArea.AxisY2.Min = chart.ChartArea.AxisY.Min;
			chart.ChartArea.AxisY2.Max = chart.ChartArea.AxisY.Max;
			chart.ChartArea.AxisY2.Visible = false;
			chart.Header.Visible = true;
			chart.Header.Text = "Parameter";
			chart.Legend.Visible = true;

			picture = new Bitmap(chart.GetImage(ImageFormat.Png));
			return chart;
		}

		static bool Reddish(Color c) { return c.R > 180 && c.G < 90 && c.B < 90; }
		static bool Bluish(Color c) { return c.B > 180 && c.R < 90 && c.G < 90; }

		[Fact]
		public void ThePictureShowsTheLineAndTheBandInThePlotArea()
		{
			Bitmap picture;
			C1Chart chart = MakeChart(out picture);
			Assert.Equal(600, picture.Width);
			Assert.Equal(400, picture.Height);
			Rectangle plot = new Rectangle(chart.ChartArea.PlotArea.Location, chart.ChartArea.PlotArea.Size);
			Assert.True(plot.Width > 300 && plot.Height > 200, "plot area " + plot);
			// The line is drawn over the band, both inside the plot area and nowhere else.
			Assert.True(TestCharts.Count(picture, plot, Reddish) > 100, "line pixels");
			Assert.True(TestCharts.Count(picture, plot, Bluish) > 1000, "band pixels");
			Rectangle above = new Rectangle(plot.Left, 0, plot.Width, plot.Top - 30);
			Assert.Equal(0, TestCharts.Count(picture, above, Bluish));
			// The band lies under the line: its top at x = 4 (15 on Y2) is below the line's
			// point there (18 on Y).
			int px = 0, inBand = 0, overBand = 0;
			Assert.True(chart.ChartGroups[1].DataCoordToCoord(4, 14, ref px, ref inBand));
			Assert.True(chart.ChartGroups[1].DataCoordToCoord(4, 17, ref px, ref overBand));
			Assert.True(Bluish(picture.GetPixel(px, inBand)));
			Assert.False(Bluish(picture.GetPixel(px, overBand)));

			// GetImage() without a format, as the program saves and copies the chart: the same
			// picture (a metafile where metafiles draw back, else a bitmap)
			using (Image image = chart.GetImage())
			using (Bitmap copy = new Bitmap(image.Width, image.Height))
			{
				using (Graphics g = Graphics.FromImage(copy))
					g.DrawImage(image, 0, 0, image.Width, image.Height);
				Assert.Equal(picture.Size, copy.Size);
				Assert.True(TestCharts.Count(copy, plot, Reddish) > 100, "line pixels of GetImage()");
			}
		}
	}
}
