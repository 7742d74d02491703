/*
 * Exercises the library's jobs beyond the parameter chart. Most tests draw a chart and check
 * pixels in its plot rectangle, using TestCharts counts of colour matches. Others round-trip XML,
 * drive printing through a non-public renderer found by reflection, and feed mouse events through
 * a subclass. The rest check data binding, the rules of the data stores, regression, clipping and
 * label arrangement directly.
 */
using System;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Reflection;
using System.Windows.Forms;
using C1.Win.C1Chart;
using Xunit;

namespace C1.Win.C1Chart.Tests
{
	/// <summary>
	/// The jobs the library offers a caller besides the parameter chart: each chart type,
	/// functions, trend lines and statistics, labels and zones, XML, printing, interaction and
	/// data binding.
	/// </summary>
	public class JobsTests
	{
		/// <summary>
		/// Runs once for each listed chart type. More than 150 red pixels inside the plot rectangle
		/// count as the series having been drawn, and the failure message names the type.
		/// </summary>
		[Theory]
		[InlineData(Chart2DTypeEnum.XYPlot)]
		[InlineData(Chart2DTypeEnum.Bubble)]
		[InlineData(Chart2DTypeEnum.Step)]
		[InlineData(Chart2DTypeEnum.Area)]
		[InlineData(Chart2DTypeEnum.Histogram)]
		[InlineData(Chart2DTypeEnum.Bar)]
		[InlineData(Chart2DTypeEnum.HiLo)]
		[InlineData(Chart2DTypeEnum.HiLoOpenClose)]
		[InlineData(Chart2DTypeEnum.Candle)]
		[InlineData(Chart2DTypeEnum.Pie)]
		[InlineData(Chart2DTypeEnum.Polar)]
		[InlineData(Chart2DTypeEnum.Radar)]
		[InlineData(Chart2DTypeEnum.Gantt)]
		public void EachChartTypeDrawsItsSeriesInThePlotArea(Chart2DTypeEnum type)
		{
			C1Chart chart = TestCharts.OfType(type);
			Bitmap picture = TestCharts.Picture(chart);
			Assert.True(TestCharts.Count(picture, TestCharts.Plot(chart), TestCharts.Red) > 150, type + " draws no series");
		}

		[Fact]
		public void AFillStyleDisposedLeavesTheCallersImage()
		{
			// Reading Width on a disposed Bitmap throws. The assert therefore proves that
			// disposing the FillStyle left the caller's bitmap alive.
			using (Bitmap texture = new Bitmap(8, 8))
			{
				FillStyle fill = new FillStyle();
				fill.Image = texture;
				fill.Dispose();
				Assert.Equal(8, texture.Width);
			}
		}

		[Fact]
		public void AChartSavedAsXmlLoadsBackWithItsSeriesAndSettings()
		{
			// Sets one value of each kind (group type, stacking, cluster width, series label,
			// colour and data, axis minimum, grid and header). Each must come back after a save to
			// a string and a load.
			C1Chart chart = TestCharts.New();
			chart.ChartGroups[0].ChartType = Chart2DTypeEnum.Bar;
			chart.ChartGroups[0].Stacked = true;
			chart.ChartGroups[0].Bar.ClusterWidth = 70;
			ChartDataSeries s = TestCharts.AddSeries(chart, 0, new double[] { 1, 2, 3 }, new double[] { 4, 5, 6 });
			s.Label = "Sand";
			s.LineStyle.Color = Color.Green;
			chart.ChartArea.AxisY.Min = -1;
			chart.ChartArea.AxisY.GridMajor.Visible = true;
			chart.Header.Text = "Saved";

			C1Chart loaded = TestCharts.New();
			loaded.LoadChartFromString(chart.SaveChartToString());
			Assert.Equal(Chart2DTypeEnum.Bar, loaded.ChartGroups[0].ChartType);
			Assert.True(loaded.ChartGroups[0].Stacked);
			Assert.Equal(70, loaded.ChartGroups[0].Bar.ClusterWidth);
			ChartDataSeries r = loaded.ChartGroups[0].ChartData.SeriesList[0];
			Assert.Equal("Sand", r.Label);
			// Colours are compared through ToArgb, because Color equality also compares names and
			// a loaded colour need not keep one.
			Assert.Equal(Color.Green.ToArgb(), r.LineStyle.Color.ToArgb());
			Assert.Equal(new double[] { 4, 5, 6 }, (double[])r.Y.CopyDataOut(typeof(double[])));
			Assert.Equal(-1.0, loaded.ChartArea.AxisY.Min);
			// Setting Min on the saved chart turned AutoMin off, and that flag must survive the
			// round trip too.
			Assert.False(loaded.ChartArea.AxisY.AutoMin);
			Assert.True(loaded.ChartArea.AxisY.GridMajor.Visible);
			Assert.Equal("Saved", loaded.Header.Text);

			// the property bag is the same XML
			C1Chart bagged = TestCharts.New();
			bagged.PropBag = chart.PropBag;
			Assert.Equal(3, bagged.ChartGroups[0].ChartData.SeriesList[0].Length);
			// An empty property bag must leave the chart already loaded as it was, still with
			// three points.
			bagged.PropBag = "";
			Assert.Equal(3, bagged.ChartGroups[0].ChartData.SeriesList[0].Length);
		}

		[Fact]
		public void FunctionsTrendLinesAndStatisticsWorkOnTheData()
		{
			C1Chart chart = TestCharts.New();
			YFunction f = new YFunction();
			f.CodeText = "x*x";
			f.MinX = -2;
			f.MaxX = 2;
			f.LineStyle.Color = Color.Red;
			f.LineStyle.Thickness = 2;
			chart.ChartGroups[0].ChartData.FunctionsList.Add(f);
			// The expression text is compiled when set. GetY(3) gives 9 even though 3 lies outside
			// the drawn range of -2 to 2.
			Assert.True(f.CodeValid);
			Assert.Equal(9.0, f.GetY(3), 9);
			Assert.True(TestCharts.Count(TestCharts.Picture(chart), TestCharts.Plot(chart), TestCharts.Red) > 200);

			ChartDataSeries s = TestCharts.AddSeries(chart, 0, new double[] { 0, 1, 2, 3, 4 }, new double[] { 1, 3, 5, 7, 9 });
			TrendLine line = chart.ChartGroups[0].ChartData.TrendsList.AddNewTrendLine();
			line.SeriesIndex = 0;
			line.TrendLineType = TrendLineTypeEnum.Polynom;
			line.NumTerms = 2;
			// The data lie on y = 2x + 1, and a polynomial of two terms is a straight line. At x =
			// 10 it gives 2·10 + 1 = 21.
			Assert.Equal(21.0, line.GetY(10), 6);
			// For 1, 3, 5, 7, 9 the mean is 25 / 5 = 5, and the median, the middle value, is also
			// 5.
			Assert.Equal(5.0, s.Y.Statistics.Mean, 9);
			Assert.Equal(5.0, s.Y.Statistics.Median, 9);
		}

		[Fact]
		public void AMaximumTrendLineOfTheY1ArrayStandsAtItsLargestValue()
		{
			C1Chart chart = TestCharts.OfType(Chart2DTypeEnum.XYPlot);
			// The largest Y1 value, 21, is the last one.
			chart.ChartGroups[0].ChartData.SeriesList[0].Y1.CopyDataIn(new double[] { 8, 12, 10, 12, 21 });
			TrendLine line = chart.ChartGroups[0].ChartData.TrendsList.AddNewTrendLine();
			line.SeriesIndex = 0;
			line.TrendLineType = TrendLineTypeEnum.Maximum;
			line.DataArray = DataArrayEnum.Y1;
			chart.GetImage().Dispose();
			bool clip = false;
			int x = 0, y = 0;
			// Converts the value 21 to a pixel row on group 0's axes. The X value only has to lie
			// on the chart.
			chart.ChartGroups[0].DataCoordToCoord(1, 21, ref x, ref y);
			Assert.Equal(y, line.CalculatePoints(chart.ChartGroups[0], ref clip)[0].Y, 0);
			// the line follows the data when it changes
			chart.ChartGroups[0].ChartData.SeriesList[0].Y1.CopyDataIn(new double[] { 8, 12, 10, 12, 23 });
			chart.GetImage().Dispose();
			chart.ChartGroups[0].DataCoordToCoord(1, 23, ref x, ref y);
			Assert.Equal(y, line.CalculatePoints(chart.ChartGroups[0], ref clip)[0].Y, 0);
		}

		[Fact]
		public void AlarmZonesLabelsAndValueLabelsAreDrawn()
		{
			C1Chart chart = TestCharts.New();
			TestCharts.AddSeries(chart, 0, new double[] { 0, 10 }, new double[] { 0, 10 }).LineStyle.Color = Color.Black;
			AlarmZone zone = chart.ChartArea.PlotArea.AlarmZones.AddNewZone();
			// The zone covers X from 2 to 4 and Y from 6 to 8, and (3, 7) lies at its centre.
			zone.BackColor = Color.FromArgb(0, 160, 0);
			zone.NearExtent = 2;
			zone.FarExtent = 4;
			zone.LowerExtent = 6;
			zone.UpperExtent = 8;
			zone.Visible = true;
			Axis y = chart.ChartArea.AxisY;
			y.AnnoMethod = AnnotationMethodEnum.ValueLabels;
			y.ValueLabels.Add(5.0, "middle");
			C1.Win.C1Chart.Label label = chart.ChartLabels.LabelsCollection.AddNewLabel();
			label.Text = "note";
			label.AttachMethod = AttachMethodEnum.Coordinate;
			label.AttachMethodData.X = 300;
			label.AttachMethodData.Y = 100;
			label.Visible = true;

			Bitmap picture = TestCharts.Picture(chart);
			int px = 0, py = 0;
			// The black line runs from (0, 0) to (10, 10), so it does not pass through (3, 7), and
			// the pixel there shows the zone's green.
			Assert.True(chart.ChartGroups[0].DataCoordToCoord(3, 7, ref px, ref py));
			Assert.True(TestCharts.Green(picture.GetPixel(px, py)));
			Assert.True(zone.IsInsideZone(px, py));
			// Pixel rows grow downward, so 80 pixels lower means smaller Y values, outside the
			// zone.
			Assert.False(zone.IsInsideZone(px, py + 80));
			// The axis annotates 5.0 with its value label in place of a number.
			Assert.Equal("middle", y.m_axis.GetAnnotation(5.0));
			// the label's text stands beside the point it is attached to
			Assert.True(TestCharts.Count(picture, new Rectangle(270, 80, 90, 40), c => c.GetBrightness() < 0.5f) > 10, "label text");
		}

		[Fact]
		public void LabelsMadeWithoutAChartTakeTheirArrangement()
		{
			// The labels object is created with no chart, and its arrangement method must still
			// keep the value set.
			ChartLabels labels = new ChartLabels();
			labels.AutoArrangement.Method = AutoLabelArrangementMethodEnum.Annealing;
			Assert.Equal(AutoLabelArrangementMethodEnum.Annealing, labels.AutoArrangement.Method);
		}

		[Fact]
		public void APrintedPageShowsTheChartScaledToFit()
		{
			C1Chart chart = TestCharts.New();
			TestCharts.AddSeries(chart, 0, new double[] { 1, 2, 3 }, new double[] { 1, 3, 2 }).LineStyle.Color = Color.Red;
			chart.ChartGroups[0].ChartData.SeriesList[0].LineStyle.Thickness = 3;
			using (Bitmap page = new Bitmap(850, 1100))
			using (Graphics g = Graphics.FromImage(page))
			{
				g.Clear(Color.White);
				// The draw callback ignores the scale argument and draws the chart into the bounds
				// it is given.
				PrintManager manager = new PrintManager(chart, (gr, bounds, scale) => chart.Draw(gr, bounds));
				// The page renderer is a non-public nested type. Reflection creates it with the
				// manager and the chart and calls its OnPrintPage with a null sender.
				Type rendererType = typeof(PrintManager).GetNestedType("PrintPageRenderer", BindingFlags.NonPublic);
				object renderer = Activator.CreateInstance(rendererType, manager, chart);
				Rectangle margins = new Rectangle(100, 100, 650, 900);
				// The margins run from (100, 100) to (750, 1000) on an 850 by 1100 page.
				PrintPageEventArgs args = new PrintPageEventArgs(g, margins, new Rectangle(0, 0, 850, 1100), new PageSettings());
				rendererType.GetMethod("OnPrintPage").Invoke(renderer, new object[] { null, args });
				// The chart fits on one page, so no further page is requested.
				Assert.False(args.HasMorePages);
				Assert.True(TestCharts.Count(page, margins, TestCharts.Red) > 100, "chart on the page");
				// The strip above the top margin must stay fully white, so nothing is drawn
				// outside the margins there.
				Assert.Equal(0, TestCharts.Count(page, new Rectangle(0, 0, 850, 100), c => c.ToArgb() != Color.White.ToArgb()));
			}
		}

		/// <summary>
		/// Subclasses the chart so that the tests can call the protected mouse handlers directly.
		/// </summary>
		class MouseChart : C1Chart
		{
			/// <summary>A drawn 600x400 chart of one series from (0, 0) to (10, 10) where a plain drag does the named action.</summary>
			internal static MouseChart WithAction(string name)
			{
				MouseChart chart = new MouseChart();
				chart.Size = new Size(600, 400);
				TestCharts.AddSeries(chart, 0, new double[] { 0, 10 }, new double[] { 0, 10 });
				chart.Interaction.Enabled = true;
				foreach (C1.Win.C1Chart.Action action in chart.Interaction.Actions)
					action.Modifier = action.Name == name ? Keys.None : Keys.Control | Keys.Alt | Keys.Shift;
				chart.GetImage().Dispose();
				return chart;
			}

			internal void Mouse(string what, int x, int y)
			{
				// A move carries no button, while a press or release carries the left button. Any
				// word other than "down" or "move" is handled as a release.
				MouseEventArgs e = new MouseEventArgs(what == "move" ? MouseButtons.None : MouseButtons.Left, 1, x, y, 0);
				if (what == "down") OnMouseDown(e);
				else if (what == "move") OnMouseMove(e);
				else OnMouseUp(e);
			}
		}

		[Fact]
		public void DraggingWithTheTranslateActionMovesTheAxes()
		{
			MouseChart chart = MouseChart.WithAction("Translate");
			double minX = chart.ChartArea.AxisX.Min;
			int x0 = 0, y0 = 0, x1 = 0, y1 = 0;
			chart.ChartGroups[0].DataCoordToCoord(5, 5, ref x0, ref y0);
			chart.ChartGroups[0].DataCoordToCoord(7, 5, ref x1, ref y1);
			chart.Mouse("down", x0, y0);
			chart.Mouse("move", x1, y1);
			chart.Mouse("up", x1, y1);
			// The drag moves the point at X = 5 to where X = 7 was, 2 units to the right. The view
			// therefore shifts toward lower values and the minimum falls by 2, for example from 0
			// to -2.
			Assert.Equal(minX - 2, chart.ChartArea.AxisX.Min, 1);
		}

		[Fact]
		public void AScrollBarShowsAWindowOfTheDataRangeAndScrollsIt()
		{
			C1Chart chart = TestCharts.New();
			TestCharts.AddSeries(chart, 0, new double[] { 0, 10 }, new double[] { 0, 10 });
			AxisScrollBar bar = chart.ChartArea.AxisX.ScrollBar;
			bar.Visible = true;
			// A scale of 0.5 on the range 0 to 10 shows a window from 0 to 5.
			bar.Scale = 0.5;
			Bitmap picture = TestCharts.Picture(chart);
			Assert.Equal(0.0, chart.ChartArea.AxisX.Min, 6);
			Assert.Equal(5.0, chart.ChartArea.AxisX.Max, 6);
			// the bar lies along the bottom of the plot area
			Rectangle plot = TestCharts.Plot(chart);
			// Samples the middle of the strip just below the plot area, half the bar's size down,
			// where the bar must have drawn something other than white.
			Color under = picture.GetPixel(plot.Left + plot.Width / 2, plot.Bottom + bar.Size / 2);
			Assert.NotEqual(Color.White.ToArgb(), under.ToArgb());
			// A large increment moves the window right while its span stays 5.
			bar.Scroll(System.Windows.Forms.ScrollEventType.LargeIncrement);
			Assert.True(chart.ChartArea.AxisX.Min > 0);
			Assert.Equal(5.0, chart.ChartArea.AxisX.Max - chart.ChartArea.AxisX.Min, 6);
		}

		[Fact]
		public void ZoomingALogAxisWithAScrollBarShowsTheRangeAskedFor()
		{
			C1Chart chart = TestCharts.New();
			TestCharts.AddSeries(chart, 0, new double[] { 1, 10, 100, 1000 }, new double[] { 1, 2, 3, 4 });
			chart.ChartArea.AxisX.IsLogarithmic = true;
			chart.ChartArea.AxisX.ScrollBar.Visible = true;
			chart.GetImage().Dispose();
			Axis y = chart.ChartArea.AxisY, y2 = chart.ChartArea.AxisY2;
			// Raises the transform event as a zoom would. X goes from 10 to 100 and both Y axes
			// keep their current limits. The next draw must show exactly that X range on the log
			// axis.
			chart.OnTransform(chart, new TransformEventArgs(10, y.Min, y2.Min, 100, y.Max, y2.Max));
			chart.GetImage().Dispose();
			Assert.Equal(10.0, chart.ChartArea.AxisX.Min, 6);
			Assert.Equal(100.0, chart.ChartArea.AxisX.Max, 6);
		}

		[Fact]
		public void BoundSeriesTakeTheirValuesFromTheDataSource()
		{
			DataTable table = new DataTable();
			table.Columns.Add("Depth", typeof(double));
			table.Columns.Add("Value", typeof(double));
			table.Rows.Add(1.0, 10.0);
			table.Rows.Add(2.0, 20.0);
			table.Rows.Add(3.0, 15.0);
			C1Chart chart = TestCharts.New();
			chart.BindingContext = new BindingContext();
			chart.DataSource = table;
			ChartDataSeries s = chart.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
			// The series is bound by column name, Depth to X and Value to Y, and takes the table's
			// three rows.
			s.X.DataField = "Depth";
			s.Y.DataField = "Value";
			Assert.Equal(new double[] { 10, 20, 15 }, (double[])s.Y.CopyDataOut(typeof(double[])));
			table.Rows[1]["Value"] = 25.0;
			// A change in the table is seen through the series without binding again.
			Assert.Equal(25.0, Convert.ToDouble(s.Y[1]));
		}

		[Fact]
		public void ScalingWithADragKeepsTheAnchorAndScalesTheSpan()
		{
			MouseChart chart = MouseChart.WithAction("Scale");
			Axis x = chart.ChartArea.AxisX, y = chart.ChartArea.AxisY;
			double spanX = x.Max - x.Min, spanY = y.Max - y.Min;
			int x0 = 0, y0 = 0;
			// Places the anchor a quarter of the way along each range.
			chart.ChartGroups[0].DataCoordToCoord(x.Min + spanX / 4, y.Min + spanY / 4, ref x0, ref y0);
			double ax = 0, ay = 0;
			// Reads back the data point under the anchor pixel, because rounding to whole pixels
			// moves it slightly from the quarter point. fx and fy are its fractions along the
			// ranges.
			chart.ChartGroups[0].CoordToDataCoord(x0, y0, ref ax, ref ay);
			double fx = (ax - x.Min) / spanX, fy = (ay - y.Min) / spanY;
			chart.Mouse("down", x0, y0);
			chart.Mouse("move", x0, y0 + 40);
			chart.Mouse("up", x0, y0 + 40);
			// A drag of 40 pixels scales each span by 10^(40 / height). For a height of 400 that
			// is 10^0.1 ≈ 1.259, about 26 percent wider.
			double k = Math.Pow(10, 40.0 / chart.ChartArea.Size.Height);
			Assert.Equal(spanX * k, x.Max - x.Min, 6);
			Assert.Equal(spanY * k, y.Max - y.Min, 6);
			// the point under the mouse stays where it was in the range
			Assert.Equal(fx, (ax - x.Min) / (x.Max - x.Min), 6);
			Assert.Equal(fy, (ay - y.Min) / (y.Max - y.Min), 6);
		}

		[Fact]
		public void ALabelCopiedFromAnotherKeepsItsOwnAnchorPoints()
		{
			C1Chart chart = TestCharts.New();
			C1.Win.C1Chart.Label a = chart.ChartLabels.LabelsCollection.AddNewLabel();
			a.Text = "a";
			a.AttachMethod = AttachMethodEnum.Coordinate;
			a.AttachMethodData.X = 100;
			a.AttachMethodData.Y = 100;
			a.Visible = true;
			C1.Win.C1Chart.Label b = chart.ChartLabels.LabelsCollection.AddNewLabel();
			// The second label copies the first one's state, then moves its attachment X from 100
			// to 300.
			b.LabelState.CopyFrom(a.LabelState);
			b.AttachMethodData.X = 300;
			chart.GetImage().Dispose();
			// After drawing, b's first anchor lies 300 − 100 = 200 pixels to the right of a's, so
			// the copy does not share a's anchor points.
			Assert.Equal(200, b.LabelState.anchorPoints[0].X - a.LabelState.anchorPoints[0].X);
		}

		[Fact]
		public void AForegroundNormalCurveIsFilledOnceOverTheData()
		{
			C1Chart chart = TestCharts.OfType(Chart2DTypeEnum.Histogram);
			NormalCurve curve = chart.ChartGroups[0].Histogram.NormalDisplay;
			curve.Visible = true;
			curve.ForegroundDisplay = true;
			// Alpha 128 over white gives red and green of about 255 · 127 / 255 ≈ 127 with blue at
			// 255. A second layer gives about 127 · 127 / 255 ≈ 63, which is what the two colour
			// tests below tell apart.
			curve.FillStyle.Color1 = Color.FromArgb(128, 0, 0, 255);
			Bitmap picture = TestCharts.Picture(chart);
			// half blue once over white, not twice
			Func<Color, bool> once = c => c.B > 240 && c.R > 110 && c.R < 145 && c.G > 110 && c.G < 145;
			Func<Color, bool> twice = c => c.B > 240 && c.R > 50 && c.R < 80 && c.G > 50 && c.G < 80;
			Rectangle plot = TestCharts.Plot(chart);
			Assert.True(TestCharts.Count(picture, plot, once) > 1000, "filled once");
			Assert.Equal(0, TestCharts.Count(picture, plot, twice));
		}

		[Fact]
		public void TheCountCutsLongerYValuesWithoutXOrAboveIt()
		{
			C1Chart chart = TestCharts.New();
			ChartDataSeries s = chart.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
			s.Y.CopyDataIn(new double[] { 1, 2, 3, 4, 5 });
			// Y has five values and X none, so a count of 3 cuts Y to its first three values.
			s.DataStore.Count = 3;
			Assert.Equal(new double[] { 1, 2, 3 }, (double[])s.Y.CopyDataOut(typeof(double[])));
			// a count above the X values lengthens X and still cuts the longer Y
			s = TestCharts.AddSeries(chart, 0, new double[] { 1, 2, 3 }, new double[] { 1, 2, 3, 4, 5 });
			s.DataStore.Count = 4;
			Assert.Equal(4, s.Length);
			Assert.Equal(new double[] { 1, 2, 3, 4 }, (double[])s.Y.CopyDataOut(typeof(double[])));
			// the coordinates of labels and zones alike
			ChartCoordHolder coords = new ChartCoordHolder();
			coords.Y.CopyDataIn(new double[] { 1, 2, 3, 4, 5 });
			((CoordStore)coords.CoordData).Count = 3;
			Assert.Equal(3, coords.Y.Length);
			coords.X.CopyDataIn(new double[] { 1 });
			((CoordStore)coords.CoordData).Count = 2;
			// With one X value and five Y values, a count of 2 cuts Y to two.
			Assert.Equal(2, coords.Y.Length);
		}

		[Fact]
		public void AMissingValueSetPastTheEndOfTheShorterValuesIsTakenAsAHole()
		{
			C1Chart chart = TestCharts.New();
			ChartDataSeries s = TestCharts.AddSeries(chart, 0, new double[] { 1, 2, 3 }, new double[] { 4 });
			// Y has a single value, so the NaN for point 2 lies past its end. X[2] takes 5 while Y
			// keeps its length of 1.
			s.PointData[2] = new PointF(5, float.NaN);
			// and as a pair of values by index
			s.DataStore[1] = new double[] { 6, double.NaN };
			Assert.Equal(5.0, Convert.ToDouble(s.X[2]));
			Assert.Equal(6.0, Convert.ToDouble(s.X[1]));
			Assert.Equal(1, s.Y.Length);
			// the coordinates of labels and zones alike
			ChartCoordHolder coords = new ChartCoordHolder();
			coords.X.CopyDataIn(new double[] { 1, 2, 3 });
			coords.Y.CopyDataIn(new double[] { 4 });
			coords.PointData[2] = new PointF(5, float.NaN);
			((CoordStore)coords.CoordData)[1] = new double[] { 6, double.NaN };
			Assert.Equal(5.0, Convert.ToDouble(coords.X[2]));
			Assert.Equal(6.0, Convert.ToDouble(coords.X[1]));
			Assert.Equal(1, coords.Y.Length);
		}

		[Fact]
		public void APointSetWhereOnlyOneOfXAndYHasValuesStoresBoth()
		{
			C1Chart chart = TestCharts.New();
			ChartDataSeries s = chart.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
			s.Y.CopyDataIn(new double[] { 1, 2, 3 });
			// X, while missing, set or read at the count is no value (0), not an error
			s.X[3] = 4.0;
			Assert.Equal(0.0, Convert.ToDouble(s.X[3]));
			s.PointData[1] = new PointF(5, 6);
			Assert.Equal(new PointF(5, 6), (PointF)s.PointData[1]);
			// a value set by index in Y1, which has none yet, makes it
			s.Y1[1] = 7.0;
			Assert.Equal(7.0, Convert.ToDouble(s.Y1[1]));
			// and one set in X while it is counted out keeps the other indices
			s = chart.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
			s.AutoEnumerate = true;
			s.Y.CopyDataIn(new double[] { 1, 2, 3 });
			s.X[1] = 7.0;
			// With AutoEnumerate on, X reads as the indices 0, 1, 2. Setting X[1] to 7 keeps the
			// other two indices, giving 0, 7, 2.
			Assert.Equal(new double[] { 0, 7, 2 }, (double[])s.X.CopyDataOut(typeof(double[])));
			ChartCoordHolder coords = new ChartCoordHolder();
			coords.X.CopyDataIn(new double[] { 1, 2, 3 });
			coords.PointData[1] = new PointF(5, 6);
			Assert.Equal(new PointF(5, 6), (PointF)coords.PointData[1]);
			// a pair set by index where only Y has values: the other points keep X as their index
			coords = new ChartCoordHolder();
			coords.Y.CopyDataIn(new double[] { 1, 2, 3 });
			Assert.Equal(0.0, Convert.ToDouble(coords.X[3]));
			((CoordStore)coords.CoordData)[1] = new double[] { 5, 6 };
			// The X values of points 0 and 2 become their indices, 0 and 2, beside their Y values
			// 1 and 3.
			Assert.Equal(new PointF[] { new PointF(0, 1), new PointF(5, 6), new PointF(2, 3) }, (PointF[])coords.PointData.CopyDataOut(typeof(PointF[])));
		}

		[Fact]
		public void ALinearRegressionFitsTheLine()
		{
			// The data lie on y = 2x + 1. The fit gives two coefficients and predicts 2·10 + 1 =
			// 21 at x = 10.
			Regression line = new Regression(new double[] { 0, 1, 2, 3 }, new double[] { 1, 3, 5, 7 }, Regression.RegressionType2.Linear, 3);
			Assert.True(line.IsFitted);
			Assert.Equal(2, line.Coefficients.Length);
			Assert.Equal(21, line.Predict(10), 9);
			// through a fixed intercept, fitting the same data again fits the same line and leaves the data as it was
			double[] ys = { 1, 3, 5, 7 };
			line.HasIntercept = true;
			// The fixed intercept is the data's own intercept, 1, so fitting again must give the
			// same line.
			line.Intercept = 1;
			line.Fit(new double[] { 0, 1, 2, 3 }, ys, null);
			Assert.True(line.Fit(new double[] { 0, 1, 2, 3 }, ys, null));
			// The Y array passed to Fit must come back unchanged after two fits.
			Assert.Equal(new double[] { 1, 3, 5, 7 }, ys);
			Assert.Equal(21, line.Predict(10), 9);
		}

		[Fact]
		public void ASegmentClippedToTheRectangleKeepsItsTwoEnds()
		{
			RectangleF r = new RectangleF(0, 0, 10, 10);
			// The horizontal segment leaves the square at its right edge, x = 10. The clipped
			// segment keeps two points, that crossing first and then the inside end.
			Assert.Equal(new PointF[] { new PointF(10, 5), new PointF(5, 5) },
				PolygonClipper.ClipPointsF(new PointF[] { new PointF(5, 5), new PointF(15, 5) }, r));
			// The vertical segment is cut where it crosses the bottom edge, y = 10.
			Assert.Equal(new PointF[] { new PointF(5, 10), new PointF(5, 5) },
				PolygonClipper.ClipPointsF(new PointF[] { new PointF(5, 5), new PointF(5, 15) }, r));
		}

		[Fact]
		public void GreedyArrangementLeavesALabelWithoutAFreePlaceAtItsLeastConflict()
		{
			C1.Win.C1ChartBase.AutoLabelArrangement settings = new C1.Win.C1ChartBase.AutoLabelArrangement();
			settings.m_options = ArrangeFlags.Sides;
			settings.m_method = ArrangeMode.Greedy;
			LabelArranger arranger = new LabelArranger(new ArrangeItem[] { new ArrangeItem(new Point(5, 50), new Size(30, 10), 2) });
			// left of its point the label leaves the boundary once, right of it it hits two obstacles
			arranger.Boundary = new Rectangle(0, 0, 100, 100);
			arranger.Obstacles = new Rectangle[] { new Rectangle(10, 40, 20, 20), new Rectangle(20, 40, 20, 20) };
			arranger.ApplySettings(settings);
			arranger.Run();
			// With no free place on either side, the label goes to the left, which conflicts once
			// rather than twice.
			Assert.Equal(LabelPosition.MiddleLeft, arranger.Labels[0].Position);
		}

		[Fact]
		public void APointStyleStylesTheClippedLineOfAFilteredSeriesFromItsOwnPoint()
		{
			C1Chart chart = TestCharts.New();
			// The last X value, 100000, lies far outside the shown range 3 to 9, so the last
			// segment is clipped.
			ChartDataSeries s = TestCharts.AddSeries(chart, 0, new double[] { 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 100000 },
				new double[] { 5, 5, 5, 5, 5, 5, 5, 5, 5, 5, 5 });
			s.PlotFilterMethod = PlotFilterMethodEnum.Alternative;
			s.SymbolStyle.Shape = SymbolShapeEnum.Box;
			// the X axis shows 3..9, so the drawn points start at the fourth; the far last point has the lines clipped
			chart.ChartArea.AxisX.Min = 3;
			chart.ChartArea.AxisX.Max = 9;
			chart.ChartArea.AxisY.Min = 0;
			chart.ChartArea.AxisY.Max = 10;
			PointStyle point = chart.ChartGroups[0].ChartData.PointStylesList.AddNewPointStyle();
			point.SeriesIndex = 0;
			point.PointIndex = 5;
			point.LineStyle.Color = Color.Lime;
			point.LineStyle.Thickness = 3;
			// the series is highlighted, so its line is drawn with the highlight's pen up to the styled point
			DataHighlight highlight = chart.ChartGroups[0].ChartData.HighLight;
			highlight.Activation = HighlightActivationEnum.Click;
			highlight.PlotElement = PlotElementEnum.Series;
			highlight.LineStyle.Color = Color.Blue;
			highlight.SeriesIndex = 0;
			Bitmap picture = TestCharts.Picture(chart);
			// Counts green pixels in a band seven pixels tall around the line at Y = 5, between
			// the pixel columns of two X values.
			Func<double, double, int> green = (from, to) =>
			{
				int x1 = (int)chart.ChartArea.AxisX.m_axis.ValueToPixel(from), x2 = (int)chart.ChartArea.AxisX.m_axis.ValueToPixel(to);
				int y = (int)chart.ChartArea.AxisY.m_axis.ValueToPixel(5);
				return TestCharts.Count(picture, new Rectangle(x1, y - 3, x2 - x1, 7), TestCharts.Green);
			};
			// No green may appear between X = 4 and 5, before the styled point, while green must
			// appear between 6 and 7.
			Assert.Equal(0, green(4.2, 4.8));
			Assert.True(green(6.2, 6.8) > 10);
		}

		[Theory]
		[InlineData(Chart2DTypeEnum.Gantt)]
		[InlineData(Chart2DTypeEnum.XYPlot)]
		[InlineData(Chart2DTypeEnum.Area)]
		[InlineData(Chart2DTypeEnum.Bar)]
		public void AGroupMovedInTheDrawingOrderStaysOnItsOwnYAxis(Chart2DTypeEnum type)
		{
			C1Chart chart = TestCharts.OfType(type);
			// the second group's values, far above the first's, set the Y2 axis
			TestCharts.AddSeries(chart, 1, new double[] { 1, 5 }, new double[] { 1000, 2000 });
			chart.ChartGroups[1].ChartType = Chart2DTypeEnum.XYPlot;
			chart.ChartArea.AxisY2.Visible = true;
			// as the groups editor's Down button does
			chart.ChartGroups[0].DrawingOrder = 1;
			Bitmap picture = TestCharts.Picture(chart);
			Assert.True(TestCharts.Count(picture, TestCharts.Plot(chart), TestCharts.Red) > 200);
			int x = 0, y = 0;
			// Group 0 must still map (3, 20) inside the plot rectangle, so moving it in the
			// drawing order has not put it on the second group's axis.
			Assert.True(chart.ChartGroups[0].DataCoordToCoord(3, 20, ref x, ref y) && TestCharts.Plot(chart).Contains(x, y));
		}
	}
}
