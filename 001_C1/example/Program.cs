using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using C1.Win.C1Chart;

// Draws a chart of each type into a PNG file in the folder given, saves the first chart as XML,
// loads it into a new chart and draws that too.
static class Program
{
	static void Main(string[] args)
	{
		string dir = args.Length > 0 ? args[0] : ".";
		Directory.CreateDirectory(dir);

		// measurements (XY plot, group 0) over a band (area, group 1 on the Y2 axis)
		C1Chart chart = NewChart("Parameter");
		double[] x = { 1, 2, 3, 4, 5, 6, 7, 8 };
		ChartDataSeries measures = Series(chart, 0, Chart2DTypeEnum.XYPlot, "Measures", x, new double[] { 0.5, 0.8, 1.4, 1.1, 1.9, 2.3, 2.0, 2.8 });
		measures.LineStyle.Color = Color.Red;
		measures.SymbolStyle.Shape = SymbolShapeEnum.Box;
		measures.SymbolStyle.Color = Color.Red;
		Series(chart, 1, Chart2DTypeEnum.Area, "Band", x, new double[] { 0.4, 0.7, 1.0, 1.3, 1.6, 1.9, 2.2, 2.5 }).FillStyle.Color1 = Color.LightSteelBlue;
		chart.ChartArea.AxisX.Text = "Depth (m)";
		chart.ChartArea.AxisY.Text = "Value";
		chart.ChartArea.AxisY.GridMajor.Visible = true;
		chart.ChartArea.AxisY2.Min = 0;
		chart.ChartArea.AxisY2.Max = 3;
		chart.ChartArea.AxisY.Min = 0;
		chart.ChartArea.AxisY.Max = 3;
		Save(chart, dir, "parameter.png");

		string xml = chart.SaveChartToString();
		File.WriteAllText(Path.Combine(dir, "parameter.xml"), xml);
		C1Chart reloaded = NewChart("");
		reloaded.LoadChartFromString(xml);
		Save(reloaded, dir, "reloaded.png");

		// clustered and stacked bars
		C1Chart bars = NewChart("Bars");
		Series(bars, 0, Chart2DTypeEnum.Bar, "North", new double[] { 1, 2, 3, 4 }, new double[] { 3, 5, 2, 6 });
		Series(bars, 0, Chart2DTypeEnum.Bar, "South", new double[] { 1, 2, 3, 4 }, new double[] { 4, 1, 3, 2 });
		Save(bars, dir, "bar.png");
		bars.ChartGroups[0].Stacked = true;
		bars.Header.Text = "Stacked bars";
		Save(bars, dir, "bar-stacked.png");

		// candles: high (Y), low (Y1), open (Y2), close (Y3)
		C1Chart candles = NewChart("Candles");
		ChartDataSeries ohlc = Series(candles, 0, Chart2DTypeEnum.Candle, "Price", new double[] { 1, 2, 3, 4, 5 }, new double[] { 12, 14, 13, 15, 16 });
		ohlc.Y1.CopyDataIn(new double[] { 8, 10, 9, 11, 12 });
		ohlc.Y2.CopyDataIn(new double[] { 9, 13, 12, 12, 15 });
		ohlc.Y3.CopyDataIn(new double[] { 11, 11, 10, 14, 13 });
		ohlc.SymbolStyle.Size = 12;
		Save(candles, dir, "candle.png");

		// polar: angle in degrees, distance
		C1Chart polar = NewChart("Polar");
		Series(polar, 0, Chart2DTypeEnum.Polar, "Wind", new double[] { 0, 45, 90, 135, 180, 225, 270, 315 }, new double[] { 3, 5, 2, 4, 6, 3, 5, 4 });
		Save(polar, dir, "polar.png");

		// radar: one spoke for each point
		C1Chart radar = NewChart("Radar");
		Series(radar, 0, Chart2DTypeEnum.Radar, "A", new double[] { 1, 2, 3, 4, 5 }, new double[] { 4, 3, 5, 2, 4 });
		radar.ChartGroups[0].Radar.Filled = true;
		Save(radar, dir, "radar.png");

		// pie: one slice for each series
		C1Chart pie = NewChart("Pie");
		string[] names = { "Sand", "Silt", "Clay" };
		double[] shares = { 45, 35, 20 };
		for (int i = 0; i < names.Length; i++)
			Series(pie, 0, Chart2DTypeEnum.Pie, names[i], new double[] { 1 }, new double[] { shares[i] });
		Save(pie, dir, "pie.png");

		// the other types from the same five points: Y is the value (high for HiLo charts, the
		// start for Gantt bars), Y1 the size of a bubble, the low value or the end of a Gantt bar
		foreach (Chart2DTypeEnum type in new Chart2DTypeEnum[] { Chart2DTypeEnum.Bubble, Chart2DTypeEnum.Step,
			Chart2DTypeEnum.Histogram, Chart2DTypeEnum.HiLo, Chart2DTypeEnum.HiLoOpenClose, Chart2DTypeEnum.Gantt })
		{
			C1Chart other = NewChart(type.ToString());
			ChartDataSeries s = Series(other, 0, type, "Series", new double[] { 1, 2, 3, 4, 5 }, new double[] { 20, 22, 19, 24, 25 });
			s.Y1.CopyDataIn(new double[] { 8, 12, 10, 12, 15 });
			s.Y2.CopyDataIn(new double[] { 10, 16, 17, 15, 23 });
			s.Y3.CopyDataIn(new double[] { 16, 19, 15, 22, 18 });
			Save(other, dir, type.ToString().ToLowerInvariant() + ".png");
		}
	}

	static C1Chart NewChart(string title)
	{
		C1Chart chart = new C1Chart();
		chart.Size = new Size(600, 400);
		chart.BackColor = Color.White;
		chart.Header.Text = title;
		chart.Header.Visible = title.Length > 0;
		chart.Legend.Visible = true;
		return chart;
	}

	static ChartDataSeries Series(C1Chart chart, int group, Chart2DTypeEnum type, string label, double[] x, double[] y)
	{
		chart.ChartGroups[group].ChartType = type;
		ChartDataSeries series = chart.ChartGroups[group].ChartData.SeriesList.AddNewSeries();
		series.Label = label;
		series.X.CopyDataIn(x);
		series.Y.CopyDataIn(y);
		return series;
	}

	static void Save(C1Chart chart, string dir, string name)
	{
		using (Image image = chart.GetImage(ImageFormat.Png))
			image.Save(Path.Combine(dir, name), ImageFormat.Png);
		Console.WriteLine(Path.Combine(dir, name));
	}
}
