/*
 * Loads and saves chart data files in the text and XML formats, reads numbers independently of the
 * current culture, and checks that irregular grids sort their coordinates. xUnit creates a new
 * instance for each test. The constructor gives each instance its own temporary folder and Dispose
 * deletes it recursively, so files from different tests never meet. Write puts a text file into
 * that folder and returns its path.
 */
using System;
using System.Globalization;
using System.IO;
using System.Threading;
using C1.Win.C1Chart3D;
using Xunit;

namespace C1.Win.C1Chart3D.Tests
{
	public class DataTests : IDisposable
	{
		private readonly string _dir = Path.Combine(Path.GetTempPath(), "c1chart3d-tests-" + Guid.NewGuid().ToString("N"));

		public DataTests()
		{
			Directory.CreateDirectory(_dir);
		}

		public void Dispose()
		{
			Directory.Delete(_dir, true);
		}

		private string Write(string name, string text)
		{
			string path = Path.Combine(_dir, name);
			File.WriteAllText(path, text);
			return path;
		}

		[Fact]
		public void LoadsGridIrregularGridAndPointDataFiles()
		{
			Chart3DData data = new C1Chart3D().ChartGroups[0].ChartData;

			// GRID columns rows, hole, delta x y, origin x y, values column by column.
			data.LoadDataFromFile(Write("grid.dat", "! a regular grid\nGRID 3 2\n-999\n0.5 2\n10 20\n1 2\n3 -999\n5 6\n"));
			Chart3DDataSetGrid grid = data.SetGrid;
			Assert.Equal(3, grid.ColumnCount);
			Assert.Equal(2, grid.RowCount);
			Assert.Equal(new Chart3DPoint(11, 22, 6), grid[2, 1]);
			Assert.True(grid.IsHole(grid.GetValue(1, 1)));
			Assert.Equal(1.0, data.GetMin(AxisTypeEnum.AxisZ));
			Assert.Equal(6.0, data.GetMax(AxisTypeEnum.AxisZ));

			// The line after the hole holds the 3 column x values and the next the 2 row y values.
			// Values again run column by column, so ir[1, 1] is x 3, y 5 and z 4.
			data.LoadDataFromFile(Write("irgrid.dat", "IRGRID 3 2\n-999\n1 3 7\n0 5\n1 2 3 4 5 6\n"));
			Chart3DDataSetIrGrid ir = data.SetIrGrid;
			Assert.Equal(7.0, ir.GetColumnValue(2));
			Assert.Equal(7.0, data.GetMax(AxisTypeEnum.AxisX));
			Assert.Equal(new Chart3DPoint(3, 5, 4), ir[1, 1]);

			// Each series starts with its point count: 2 points, then 1 point (5, 5, 9), which is
			// series 1, point 0.
			data.LoadDataFromFile(Write("points.dat", "# two series\nPOINT 2\n-999\n2\n0 0 1\n1 1 2\n1\n5 5 9\n"));
			Chart3DDataSetPoint points = data.SetPoint;
			Assert.Equal(2, points.SeriesCollection.Count);
			Assert.Equal(new Chart3DPoint(5, 5, 9), points[1, 0]);
			Assert.Equal(9.0, data.GetMax(AxisTypeEnum.AxisZ));
		}

		[Fact]
		public void DataFileNumbersKeepTheirDotUnderACommaCulture()
		{
			CultureInfo culture = CultureInfo.CurrentCulture;
			try
			{
				// Italian uses a decimal comma, so dotted numbers in the file must still parse.
				// The original culture is restored in finally.
				Thread.CurrentThread.CurrentCulture = new CultureInfo("it-IT");
				Chart3DData data = new C1Chart3D().ChartGroups[0].ChartData;
				data.LoadDataFromFile(Write("points.dat", "POINT 1\n-999\n1\n0.5 1.25 2.5\n"));
				Assert.Equal(new Chart3DPoint(0.5, 1.25, 2.5), data.SetPoint[0, 0]);
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = culture;
			}
		}

		[Fact]
		public void PointDataFileKeepsItsHole()
		{
			Chart3DData data = new C1Chart3D().ChartGroups[0].ChartData;
			Chart3DDataSetPoint set = new Chart3DDataSetPoint();
			set.AddSeries(new Chart3DPoint[] { new Chart3DPoint(1, 2, 3), new Chart3DPoint(4, 5, -1) });
			// A hole of -1 must be written to the file so that loading keeps it.
			set.Hole = -1;
			data.Set = set;
			string path = Path.Combine(_dir, "points.dat");
			data.SaveDataToFile(path);
			Chart3DData loaded = new C1Chart3D().ChartGroups[0].ChartData;
			loaded.LoadDataFromFile(path);
			Assert.Equal(-1.0, loaded.SetPoint.Hole);
		}

		[Fact]
		public void DataFilesRoundTripInBothFormats()
		{
			Chart3DData data = new C1Chart3D().ChartGroups[0].ChartData;
			double[,] z = { { 1, 2, 3 }, { 4, 5, 6 } };
			// The first array index is the column, so z gives 2 columns and 3 rows. grid[1, 2] is
			// x = 10 + 0.5 = 10.5, y = 20 + 2 * 2 = 24 and z = z[1, 2] = 6.
			data.Set = new Chart3DDataSetGrid(10, 20, 0.5, 2, z);
			data.ContourData = new double[,] { { 9, 8, 7 }, { 6, 5, 4 } };

			foreach (string name in new string[] { "grid.dat", "grid.xml" })
			{
				string path = Path.Combine(_dir, name);
				data.SaveDataToFile(path);
				Chart3DData loaded = new C1Chart3D().ChartGroups[0].ChartData;
				loaded.LoadDataFromFile(path);
				Chart3DDataSetGrid grid = loaded.SetGrid;
				Assert.Equal(2, grid.ColumnCount);
				Assert.Equal(3, grid.RowCount);
				Assert.Equal(new Chart3DPoint(10.5, 24, 6), grid[1, 2]);
				if (name.EndsWith(".xml"))
					Assert.Equal(4.0, loaded.ContourData[1, 2]);
			}

			Chart3DDataSetPoint set = new Chart3DDataSetPoint();
			set.AddSeries(new Chart3DPoint[] { new Chart3DPoint(1, 2, 3), new Chart3DPoint(4, 5, 6) });
			data.Set = set;
			string xml = Path.Combine(_dir, "points.xml");
			data.SaveDataToFile(xml);
			Chart3DData back = new C1Chart3D().ChartGroups[0].ChartData;
			back.LoadDataFromFile(xml);
			Assert.Equal(new Chart3DPoint(4, 5, 6), back.SetPoint[0, 1]);
		}

		[Fact]
		public void IrregularGridDataFileKeepsItsFirstPositions()
		{
			Chart3DData data = new C1Chart3D().ChartGroups[0].ChartData;
			data.Set = new Chart3DDataSetIrGrid(new double[] { 5, 6, 9 }, new double[] { 10, 30 }, new double[3, 2]);
			string path = Path.Combine(_dir, "irgrid.dat");
			data.SaveDataToFile(path);
			Chart3DData loaded = new C1Chart3D().ChartGroups[0].ChartData;
			loaded.LoadDataFromFile(path);
			Chart3DDataSetIrGrid ir = loaded.SetIrGrid;
			// Column and row positions must come back exactly as saved: 5, 6, 9 and 10, 30.
			Assert.Equal(new double[] { 5, 6, 9, 10, 30 }, new double[] { ir.GetColumnValue(0), ir.GetColumnValue(1), ir.GetColumnValue(2), ir.GetRowValue(0), ir.GetRowValue(1) });
		}

		[Fact]
		public void IrregularGridSortsItsCoordinatesAndRejectsRepeats()
		{
			// Columns 7, 1, 3 are sorted to 1, 3, 7 and rows 2, 0 to 0, 2, so index 1 gives 3 and
			// 2.
			Chart3DDataSetIrGrid ir = new Chart3DDataSetIrGrid(new double[] { 7, 1, 3 }, new double[] { 2, 0 }, new double[3, 2]);
			Assert.Equal(3.0, ir.GetColumnValue(1));
			Assert.Equal(2.0, ir.GetRowValue(1));
			Assert.Throws<ArgumentException>(() => new Chart3DDataSetIrGrid(new double[] { 1, 1 }, new double[] { 0, 1 }, new double[2, 2]));
			// A repeated coordinate, or a delta array with a negative step, is rejected with
			// ArgumentException.
			Assert.Throws<ArgumentException>(() => ir.ColumnDeltaArray = new double[] { 0, -1, 2 });
		}
	}
}
