using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using C1.Win.C1Chart3D;

// Builds a surface, a bar and a contour chart of one data grid, saves the chart as XML, loads it
// into a new chart and writes the charts as PNG images into the folder given (default: out).
static class Program
{
	static readonly Size ImageSize = new Size(640, 480);

	static void Main(string[] args)
	{
		string dir = args.Length > 0 ? args[0] : "out";
		Directory.CreateDirectory(dir);

		// A grid of 21 x 21 values, written to and read back from a data file.
		double[,] z = new double[21, 21];
		for (int i = 0; i < 21; i++)
			for (int j = 0; j < 21; j++)
			{
				double x = (i - 10) / 4.0, y = (j - 10) / 4.0;
				z[i, j] = 10 * Math.Exp(-(x * x + y * y) / 4) * Math.Cos(x) + y;
			}
		C1Chart3D chart = new C1Chart3D();
		chart.Size = ImageSize;
		Chart3DData data = chart.ChartGroups[0].ChartData;
		data.Set = new Chart3DDataSetGrid(0, 0, 0.5, 0.5, z);
		string dataFile = Path.Combine(dir, "grid.dat");
		data.SaveDataToFile(dataFile);
		data.LoadDataFromFile(dataFile);

		chart.Header.Text = "Surface";
		chart.Header.Visible = true;
		chart.ChartArea.AxisZ.Title = "Z";
		Save(chart, Path.Combine(dir, "surface.png"));

		chart.Header.Text = "Bars";
		chart.ChartGroups[0].ChartType = Chart3DTypeEnum.Bar;
		chart.ChartGroups[0].Bar.Origin = -4;
		Save(chart, Path.Combine(dir, "bar.png"));

		chart.Header.Text = "Contours and zones";
		Chart3DGroup group = chart.ChartGroups[0];
		group.ChartType = Chart3DTypeEnum.Surface;
		group.Contour.IsZoned = true;
		group.Contour.IsContoured = true;
		group.Contour.NumLevels = 8;
		chart.ContourStyles.ColorSet = ColorSetEnum.Rainbow;
		chart.Legend.Visible = true;
		Save(chart, Path.Combine(dir, "contour.png"));

		string xml = Path.Combine(dir, "chart.chart3dxml");
		chart.SaveChartToFile(xml);
		C1Chart3D reloaded = new C1Chart3D();
		reloaded.Size = ImageSize;
		reloaded.LoadChartFromFile(xml);
		reloaded.ChartArea.View.RotationX = 90;
		reloaded.ChartArea.View.RotationZ = 0;
		reloaded.Header.Text = "Reloaded from XML, seen from above";
		Save(reloaded, Path.Combine(dir, "reloaded.png"));
	}

	static void Save(C1Chart3D chart, string file)
	{
		using (Bitmap bmp = new Bitmap(ImageSize.Width, ImageSize.Height))
		{
			using (Graphics g = Graphics.FromImage(bmp))
				chart.Draw(g, new Rectangle(Point.Empty, ImageSize));
			bmp.Save(file, ImageFormat.Png);
		}
		Console.WriteLine(file);
	}
}
