/*
 * Checks the report chart field in two ways. The pixel tests build a small products report with a
 * chart in its header, render it, and count red pixels on the first page drawn at 96 pixels per
 * inch. The XML tests write the chart definition out and read it back, and also load a chart from
 * an older XML layout. ChartReport is the shared builder: each test gets the report and the chart
 * through the out parameter, then sets the chart type before rendering or saving. The pixel checks
 * rely on ChartArea to place the chart in pixel space, and on Pixels and IsRed to measure it.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml;
using C1.Win.Document;
using C1.Win.FlexReport;
using C1.Win.FlexReport.Chart;
using Xunit;

namespace C1.Win.FlexReport.Tests
{
    /// <summary>The 2D/3D chart field: its chart drawn on the page, and its definition in XML.</summary>
    public class ChartFieldTests
    {
        /// <summary>A report of the products whose header holds a chart of the price by category.</summary>
        private static BraneLia ChartReport(out ChartField chart)
        {
            // Hiding the detail section means the data rows are not printed as text and only feed
            // the chart in the header.
            BraneLia rep = TestReports.Simple(TestReports.Products());
            rep.Sections.Detail.Visible = false;
            Section header = rep.Sections.Header;
            header.Visible = true;
            // Sizes are in twips, 1440 to the inch. The 4320 height is three inches, the same as
            // the chart's height, and the chart's 7200 width is five inches.
            header.Height = 4320;
            chart = new ChartField { Name = "Chart", Left = 0, Top = 0, Width = 7200, Height = 4320 };
            // Rows are grouped into categories by the Category expression, and the series plots
            // the Price expression. Its red line colour is what IsRed later looks for on the page.
            chart.ChartData.CategoryGroups.AddNewValue("Category");
            chart.ChartData.SeriesValues.AddNewSeries("Price").LineStyle.Color = Color.Red;
            chart.Header.Text = "Prices";
            header.Fields.Add(chart);
            return rep;
        }

        /// <summary>The chart's area on the first page: the report header comes first, below the one-inch margin.</summary>
        private static readonly Rectangle ChartArea = new Rectangle(96, 96, 7200 * 96 / 1440, 4320 * 96 / 1440);

        /// <summary>
        /// Counts the pixels in area for which test holds, scanning row by row. The area must lie
        /// inside the bitmap, because GetPixel throws for points outside it.
        /// </summary>
        private static int Pixels(Bitmap bmp, Rectangle area, Func<Color, bool> test)
        {
            int n = 0;
            for (int y = area.Top; y < area.Bottom; y++)
                for (int x = area.Left; x < area.Right; x++)
                    if (test(bmp.GetPixel(x, y)))
                        n++;
            return n;
        }

        /// <summary>
        /// The loose thresholds let antialiased edges of a red shape count. Pure red (255,0,0)
        /// passes, while black text, grey lines and the white background fail.
        /// </summary>
        private static bool IsRed(Color c) => c.R > 200 && c.G < 80 && c.B < 80;

        [Fact]
        public void BarChartShowsTheSumOfEachCategory()
        {
            ChartField chart;
            BraneLia rep = ChartReport(out chart);
            chart.ChartGroup2D.ChartType = Chart2DType.Bar;
            rep.Render();

            // The chart is rendered as a single image object. At 96 pixels per inch its twip size
            // becomes 7200*96/1440 = 480 by 4320*96/1440 = 288.
            RenderImage image = TestReports.RenderObjects<RenderImage>(rep).Single();
            Assert.Equal(new Size(480, 288), image.Image.Image.Size);
            using (Bitmap bmp = rep.GetLoadedPage(0).ToBitmap(96))
            {
                // The assertions below read the bitmap in memory, not this file in the temp
                // folder.
                bmp.Save(Path.Combine(Path.GetTempPath(), "chartfield-bar.png"));
                // Two red bars: Fruit (7.5) is about 3.75 times as tall as Vegetable (2.0).
                int[] columns = Enumerable.Range(ChartArea.Left, ChartArea.Width)
                    .Select(x => Pixels(bmp, new Rectangle(x, ChartArea.Top, 1, ChartArea.Height), IsRed)).ToArray();
                // Each entry of columns is the count of red pixels in one pixel column of the
                // chart area, so the maximum is the height of the taller bar.
                int tall = columns.Max();
                // Keeping only columns under two thirds of tall drops the Fruit bar and keeps the
                // Vegetable bar; with tall at 150, a Vegetable bar of 40 gives a ratio of 3.75. If
                // no second bar is found, DefaultIfEmpty yields 0, the ratio becomes infinite and
                // the range check fails.
                int low = columns.Where(h => h > 0 && h < tall * 2 / 3).DefaultIfEmpty(0).Max();
                Assert.True(tall > 100, "the Fruit bar");
                Assert.InRange((double)tall / low, 3.0, 4.5);
                // Nothing red outside the chart.
                Assert.Equal(0, Pixels(bmp, new Rectangle(ChartArea.Right + 5, ChartArea.Top, 100, ChartArea.Height), IsRed));
            }
        }

        [Fact]
        public void ThreeDChartDrawsTheGridOfSeriesAndCategories()
        {
            ChartField chart;
            BraneLia rep = ChartReport(out chart);
            // Adding a series group by Name splits each category into one bar per product, which
            // gives the 3D grid of series by categories.
            chart.ChartData.SeriesGroups.AddNewValue("Name");
            chart.Is3D = true;
            chart.ChartGroup3D.ChartType = Chart3DType.Bar;
            // A colour entry applies to a single row of bars, so only that row is expected to be
            // drawn red.
            Chart3DBarColor cherry = chart.ChartGroup3D.Bar.Colors.AddNewColor();
            cherry.Row = 4;
            cherry.Color = Color.Red;
            rep.Render();

            using (Bitmap bmp = rep.GetLoadedPage(0).ToBitmap(96))
            {
                bmp.Save(Path.Combine(Path.GetTempPath(), "chartfield-3d.png"));
                // The Cherry bar (row 4) of the Fruit column is red, and the tallest bar.
                Assert.True(Pixels(bmp, ChartArea, IsRed) > 1000);
                Assert.True(TestReports.InkPixels(bmp, ChartArea) > 500);
            }
        }

        [Fact]
        public void ChartDefinitionIsSavedAndLoadedBack()
        {
            ChartField chart;
            BraneLia rep = ChartReport(out chart);
            chart.ChartGroup2D.ChartType = Chart2DType.Bar;
            chart.ChartGroup2D.Bar.ClusterWidth = 80;
            chart.Legend.Visible = true;
            chart.ChartArea.AxisY.Text = "Price";
            chart.ChartArea.PlotArea.AlarmZones.AddNewAlarmZone().UpperExtent = 3;
            // This series holds fixed Y values rather than expressions, so its array has to
            // survive the round trip element by element.
            chart.SeriesList.AddNewSeries().Y = new[] { 1.0, 2.5 };
            var stream = new MemoryStream();
            rep.Save(stream, false, false);

            var loaded = new BraneLia();
            // The saved bytes are wrapped in a new stream so that Load reads them from the start,
            // since Save leaves the original stream positioned at its end.
            loaded.Load(new MemoryStream(stream.ToArray()), "Simple");
            // The field is found by the name that ChartReport gave it, so renaming it there would
            // break this lookup.
            var copy = (ChartField)loaded.Fields.FindByName("Chart");
            Assert.Equal(Chart2DType.Bar, copy.ChartGroup2D.ChartType);
            Assert.Equal(80, copy.ChartGroup2D.Bar.ClusterWidth);
            Assert.True(copy.Legend.Visible);
            Assert.Equal("Prices", copy.Header.Text);
            Assert.Equal("Price", copy.ChartArea.AxisY.Text);
            Assert.Equal(3, copy.ChartArea.PlotArea.AlarmZones[0].UpperExtent);
            Assert.Equal("Category", copy.ChartData.CategoryGroups[0].ValueExpression);
            Assert.Equal("Price", copy.ChartData.SeriesValues[0].DataValues[0].ValueExpression);
            // Colours are compared through ToArgb because Color.Equals also compares whether a
            // colour is named. A colour read back from XML can hold the same value as Color.Red
            // and still not be equal to it.
            Assert.Equal(Color.Red.ToArgb(), copy.ChartData.SeriesValues[0].LineStyle.Color.ToArgb());
            Assert.Equal(new[] { 1.0, 2.5 }, copy.SeriesList[0].Y);
        }

        /// <summary>A chart field of the older format: a custom field of the chart class, its chart in the CustomField element.</summary>
        private const string LegacyXml = @"<Reports>
  <Report version='2.6.20093.53207'>
    <Name>Old</Name>
    <Sections>
      <Section><Name>Detail</Name><Type>0</Type><Height>300</Height></Section>
      <Section><Name>Header</Name><Type>1</Type><Height>3000</Height></Section>
    </Sections>
    <Fields>
      <Field><Name>Sales</Name><Section>1</Section><Left>100</Left><Top>0</Top><Width>6000</Width><Height>3000</Height>
        <CustomField asm='C1.Win.C1Report.CustomFields.2' class='C1.Win.C1Report.CustomFields.Chart'>
          <ChartGroup2D><ChartType>Pie</ChartType></ChartGroup2D>
          <ChartData><SeriesValues><ChartDataSeries type='C1.Win.FlexReport.Chart.ChartDataSeries'><DataValues><ChartDataValue type='C1.Win.FlexReport.Chart.ChartDataValue'><ValueExpression>Price</ValueExpression></ChartDataValue></DataValues></ChartDataSeries></SeriesValues></ChartData>
        </CustomField>
      </Field>
    </Fields>
  </Report>
</Reports>";

        [Fact]
        public void OlderFormatChartFieldIsReadAsAChartField()
        {
            var doc = new XmlDocument();
            doc.LoadXml(LegacyXml);
            var rep = new BraneLia();
            bool converted;
            // Load reads the report named Old from the document. The converted flag is set by Load
            // but is not checked here.
            rep.Load(doc, "Old", out converted);
            // Single also asserts that the loaded report holds exactly one field, the old chart
            // turned into a ChartField.
            var chart = Assert.IsType<ChartField>(rep.Fields.Single());
            Assert.Equal("Sales", chart.Name);
            Assert.Equal(6000, chart.Width);
            Assert.Equal(Chart2DType.Pie, chart.ChartGroup2D.ChartType);
            Assert.Equal("Price", chart.ChartData.SeriesValues[0].DataValues[0].ValueExpression);
        }
    }
}
