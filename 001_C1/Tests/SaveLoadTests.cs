using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using C1.Win.C1Chart;
using Xunit;

namespace C1.Win.C1Chart.Tests
{
	/// <summary>
	/// Pictures of the chart saved as files, the chart XML and templates, and runtime-compiled functions.
	/// </summary>
	public class SaveLoadTests
	{
		[Fact]
		public void APictureSavedAsPngOrJpegOpensAtTheChartsSize()
		{
			C1Chart chart = TestCharts.New();
			TestCharts.AddSeries(chart, 0, new double[] { 1, 2, 3 }, new double[] { 1, 3, 2 }).LineStyle.Color = Color.Red;
			chart.ChartGroups[0].ChartData.SeriesList[0].LineStyle.Thickness = 3;
			string file = Path.GetTempFileName();
			try
			{
				foreach (ImageFormat format in new ImageFormat[] { ImageFormat.Png, ImageFormat.Jpeg })
				{
					chart.SaveImage(file, format);
					byte[] bytes = null;
					chart.SaveImage(ref bytes, format);
					foreach (Image img in new Image[] { Image.FromStream(new MemoryStream(File.ReadAllBytes(file))), Image.FromStream(new MemoryStream(bytes)) })
						using (Bitmap bmp = new Bitmap(img))
						{
							Assert.Equal(format.Guid, img.RawFormat.Guid);
							Assert.Equal(chart.Size, bmp.Size);
							Assert.True(TestCharts.Count(bmp, TestCharts.Plot(chart), TestCharts.Red) > 100, format + " shows no series");
						}
				}
			}
			finally
			{
				File.Delete(file);
			}
		}
	}
}
