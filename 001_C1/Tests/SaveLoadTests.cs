/*
 * Checks what the chart writes out and reads back: PNG and JPEG pictures through a file and a byte
 * array, the chart XML with its extras, templates, the compiling of function text, and which types
 * named in the XML are taken. ChartWithTrendFunctionAndLabel builds the chart that the round-trip
 * and template tests share.
 */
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
				// Each format is saved both to a temporary file and to a byte array, and both are
				// decoded and checked the same way.
				foreach (ImageFormat format in new ImageFormat[] { ImageFormat.Png, ImageFormat.Jpeg })
				{
					chart.SaveImage(file, format);
					byte[] bytes = null;
					chart.SaveImage(ref bytes, format);
					// Images are decoded from memory copies of the bytes, not from the file, so
					// the file is not held open and can be deleted in the finally block.
					foreach (Image img in new Image[] { Image.FromStream(new MemoryStream(File.ReadAllBytes(file))), Image.FromStream(new MemoryStream(bytes)) })
						using (Bitmap bmp = new Bitmap(img))
						{
							// The decoded image's raw format must be the format that was asked
							// for.
							Assert.Equal(format.Guid, img.RawFormat.Guid);
							Assert.Equal(chart.Size, bmp.Size);
							Assert.True(TestCharts.Count(bmp, TestCharts.Plot(chart), TestCharts.Red) > 100, format + " shows no series");
						}
				}
			}
			finally
			{
				// Runs even when an assertion fails, so the temporary file is always removed.
				File.Delete(file);
			}
		}

		/// <summary>
		/// Builds one series with a default trend line, the function x²/4, a large lime symbol on
		/// point 3 and a yellow label at pixel (300, 100).
		/// </summary>
		static C1Chart ChartWithTrendFunctionAndLabel()
		{
			C1Chart chart = TestCharts.New();
			ChartDataSeries s = TestCharts.AddSeries(chart, 0, new double[] { 0, 1, 2, 3, 4 }, new double[] { 1, 4, 2, 5, 3 });
			s.LineStyle.Color = Color.Black;
			ChartData data = chart.ChartGroups[0].ChartData;
			TrendLine trend = data.TrendsList.AddNewTrendLine();
			trend.LineStyle.Color = Color.Red;
			trend.LineStyle.Thickness = 3;
			YFunction f = new YFunction();
			f.CodeText = "x*x/4";
			f.LineStyle.Color = Color.Blue;
			f.LineStyle.Thickness = 3;
			data.FunctionsList.Add(f);
			PointStyle point = data.PointStylesList.AddNewPointStyle();
			point.SeriesIndex = 0;
			point.PointIndex = 3;
			point.SymbolStyle.Color = Color.Lime;
			point.SymbolStyle.Size = 15;
			C1.Win.C1Chart.Label label = chart.ChartLabels.LabelsCollection.AddNewLabel();
			label.Text = "note";
			label.Style.BackColor = Color.Yellow;
			label.AttachMethod = AttachMethodEnum.Coordinate;
			label.AttachMethodData.X = 300;
			label.AttachMethodData.Y = 100;
			label.Visible = true;
			return chart;
		}

		[Fact]
		public void AChartWithATrendAFunctionPointStylesAndLabelsLoadsBackToTheSamePicture()
		{
			C1Chart chart = ChartWithTrendFunctionAndLabel();
			C1Chart loaded = TestCharts.New();
			loaded.LoadChartFromString(chart.SaveChartToString());
			Bitmap before = TestCharts.Picture(chart), after = TestCharts.Picture(loaded);
			int differ = 0;
			// Compares every pixel of the two pictures. A single difference fails the test.
			for (int x = 0; x < before.Width; x++)
				for (int y = 0; y < before.Height; y++)
					if (before.GetPixel(x, y) != after.GetPixel(x, y))
						differ++;
			Assert.Equal(0, differ);
			// Counts yellow pixels inside the plot area to show that the loaded label kept its
			// back colour.
			Assert.True(TestCharts.Count(after, TestCharts.Plot(loaded), c => c.R > 200 && c.G > 200 && c.B < 60) > 100, "label back colour");
		}

		[Fact]
		public void AnUnknownEmptyElementInTheChartXmlIsSkippedAlone()
		{
			C1Chart chart = TestCharts.New();
			TestCharts.AddSeries(chart, 0, new double[] { 1, 2, 3 }, new double[] { 4, 5, 6 }).Label = "Sand";
			chart.Header.Text = "Saved";
			C1Chart loaded = TestCharts.New();
			// Replace inserts the unknown empty element before every Label element. Each must be
			// skipped on its own, leaving the series label, data and header intact.
			loaded.LoadChartFromString(chart.SaveChartToString().Replace("<Label>", "<Unknown /><Label>"));
			ChartDataSeries s = loaded.ChartGroups[0].ChartData.SeriesList[0];
			Assert.Equal("Sand", s.Label);
			Assert.Equal(new double[] { 4, 5, 6 }, (double[])s.Y.CopyDataOut(typeof(double[])));
			Assert.Equal("Saved", loaded.Header.Text);
		}

		[Fact]
		public void ATemplateAppliedKeepsTheChartsDataAndTakesTheTemplatesSettings()
		{
			C1Chart look = ChartWithTrendFunctionAndLabel();
			look.ChartGroups[0].ChartType = Chart2DTypeEnum.Bar;
			look.Header.Text = "Template";
			look.ChartArea.AxisY.GridMajor.Visible = true;
			string template = look.SaveChartTemplateToString();
			C1Chart bare = TestCharts.New();
			bare.LoadChartFromString(template);
			// Loading the template as a whole chart yields no series and no trend lines, so the
			// template carries no data.
			Assert.Equal(0, bare.ChartGroups[0].ChartData.SeriesList.Count + bare.ChartGroups[0].ChartData.TrendsList.Count);

			C1Chart chart = TestCharts.New();
			TestCharts.AddSeries(chart, 0, new double[] { 1, 2, 3 }, new double[] { 10, 20, 30 });
			// Applying the template keeps this chart's one series and values and takes the type,
			// header, grid and label style. It adds no trends, functions or point styles.
			chart.LoadChartTemplateFromString(template);
			Assert.Equal(Chart2DTypeEnum.Bar, chart.ChartGroups[0].ChartType);
			Assert.Equal("Template", chart.Header.Text);
			Assert.True(chart.ChartArea.AxisY.GridMajor.Visible);
			ChartData data = chart.ChartGroups[0].ChartData;
			Assert.Equal(1, data.SeriesList.Count);
			Assert.Equal(new double[] { 10, 20, 30 }, (double[])data.SeriesList[0].Y.CopyDataOut(typeof(double[])));
			Assert.Equal(0, data.TrendsList.Count + data.FunctionsList.Count + data.PointStylesList.Count);
			Assert.Equal(Color.Yellow.ToArgb(), chart.ChartLabels.LabelsCollection[0].Style.BackColor.ToArgb());
		}

		[Fact]
		public void AFunctionThatDoesNotCompileReportsItsErrors()
		{
			YFunction f = new YFunction();
			// "x*" lacks its right operand, so it must not compile and must report errors.
			f.CodeText = "x*";
			Assert.False(f.CodeValid);
			Assert.NotEmpty(f.CodeErrors);
			f.CodeText = "x*2";
			Assert.True(f.CodeValid);
			// After a valid text the error list is null rather than empty.
			Assert.Null(f.CodeErrors);
		}

		[Fact]
		public void ATypeNamedInTheXmlIsTakenForTheChartsOwnTypesAndPlainValuesOnly()
		{
			// The Int32 value and the nested ObjectPair named with its assembly are both taken.
			// The StringBuilder type is not, so the inner First stays null.
			ObjectPair pair = (ObjectPair)new ObjectXmlSerializer().DeserializeFromString("<ObjectPair>"
				+ "<First type=\"System.Int32\">5</First><Second type=\"ObjectPair,C1.Win.C1Chart\">"
				+ "<First type=\"System.Text.StringBuilder\"><Capacity>32</Capacity></First></Second></ObjectPair>", typeof(ObjectPair));
			Assert.Equal(5, pair.First);
			Assert.Null(((ObjectPair)pair.Second).First);
		}
	}
}
