/*
 * Checks how the axes lay out the data after a chart is drawn: automatic ranges widened to whole
 * units, a minimum set by hand, a logarithmic scale and a hand-set annotation format. Each test
 * builds its chart through XYChart, which optionally adjusts it and draws it once before the axis
 * values are read.
 */
using System;
using System.Drawing.Imaging;
using C1.Win.C1Chart;
using Xunit;

namespace C1.Win.C1Chart.Tests
{
	/// <summary>
	/// The rules the axes lay the data out by: automatic ranges and units, a set range, log
	/// scales and the annotation format.
	/// </summary>
	public class AxisRulesTests
	{
		/// <summary>
		/// Puts one series on group 0 and runs the optional setup. It then draws the chart once
		/// into a PNG image that is disposed at once, so the axis values are read from a chart that
		/// has been drawn.
		/// </summary>
		static C1Chart XYChart(double[] x, double[] y, Action<C1Chart> setup)
		{
			C1Chart chart = TestCharts.New();
			TestCharts.AddSeries(chart, 0, x, y);
			if (setup != null)
				setup(chart);
			chart.GetImage(ImageFormat.Png).Dispose();
			return chart;
		}

		[Fact]
		public void AutomaticRangesAreWidenedToWholeUnits()
		{
			C1Chart chart = XYChart(new double[] { 1, 2, 3, 4, 5, 6, 7, 8 }, new double[] { 0.5, 0.8, 1.4, 1.1, 1.9, 2.3, 2.0, 2.8 }, null);
			Axis y = chart.ChartArea.AxisY;
			// The Y data run from 0.5 to 2.8 with a unit of 0.5. The minimum stays on 0.5 and 2.8
			// is widened up to the next multiple, 3.0, which gives six major ticks.
			Assert.Equal(0.5, y.UnitMajor, 9);
			Assert.Equal(0.5, y.Min, 9);
			Assert.Equal(3.0, y.Max, 9);
			Assert.Equal(new double[] { 0.5, 1, 1.5, 2, 2.5, 3 }, y.m_axis.GetMajorTickValues());
			Axis x = chart.ChartArea.AxisX;
			Assert.Equal(1.0, x.UnitMajor, 9);
			Assert.Equal(1.0, x.Min, 9);
			Assert.Equal(8.0, x.Max, 9);
		}

		[Fact]
		public void ASetMinimumStaysAndTicksStayOnMultiplesOfTheUnit()
		{
			C1Chart chart = XYChart(new double[] { 1, 2, 3 }, new double[] { 10, 14, 21 }, c =>
			{
				// AutoMin is turned on first, but setting Min afterwards must still leave it off,
				// as the asserts below require.
				c.ChartArea.AxisY.AutoMin = true;
				c.ChartArea.AxisY.Min = 7;
			});
			Axis y = chart.ChartArea.AxisY;
			Assert.False(y.AutoMin);
			Assert.True(y.AutoMax);
			Assert.Equal(7.0, y.Min, 9);
			Assert.Equal(2.0, y.UnitMajor, 9);
			double[] ticks = y.m_axis.GetMajorTickValues();
			// With a unit of 2 and the minimum on 7, the first tick is 8, the first multiple of 2
			// at or above 7.
			Assert.Equal(8.0, ticks[0], 9);
			foreach (double t in ticks)
				Assert.Equal(0.0, Math.IEEERemainder(t, y.UnitMajor), 9);
		}

		[Fact]
		public void ALogAxisRunsByDecades()
		{
			C1Chart chart = XYChart(new double[] { 1, 2, 3 }, new double[] { 3, 40, 700 }, c => c.ChartArea.AxisY.IsLogarithmic = true);
			ChartAxis y = chart.ChartArea.AxisY.m_axis;
			// Data from 3 to 700 widen to whole decades, 1 to 1000.
			Assert.Equal(1.0, y.Minimum, 9);
			Assert.Equal(1000.0, y.Maximum, 9);
			float p1 = y.ValueToPixel(1), p10 = y.ValueToPixel(10), p100 = y.ValueToPixel(100);
			// Higher values lie at smaller pixel values. Each decade must take the same pixel
			// distance, to two decimals.
			Assert.True(p10 < p1);
			Assert.Equal(p1 - p10, p10 - p100, 2);
		}

		[Fact]
		public void AManualFormatFormatsTheAnnotation()
		{
			C1Chart chart = XYChart(new double[] { 1, 2, 3 }, new double[] { 0.5, 1, 2 }, c =>
			{
				c.ChartArea.AxisY.AnnoFormat = FormatEnum.NumericManual;
				c.ChartArea.AxisY.AnnoFormatString = "f2";
			});
			// The expected text is built with the same format string, so the test does not depend
			// on the culture's decimal separator.
			Assert.Equal(1.5.ToString("f2"), chart.ChartArea.AxisY.m_axis.GetAnnotation(1.5));
		}
	}
}
