using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using C1.Win.C1Chart;
using Xunit;

namespace C1.Win.C1Chart.Tests
{
	/// <summary>
	/// The 3D view, the visual effects on the data and the collection editors, each through the
	/// chart as a user or the property grid drives it.
	/// </summary>
	public class ViewEffectsTests
	{
		// the series' red and the shaded reds of its faces in depth
		static bool Reddish(Color c) { return c.R > 120 && c.G < 60 && c.B < 60; }

		/// <summary>
		/// There is no clamping here: the rectangle must lie inside both bitmaps, or GetPixel
		/// throws.
		/// </summary>
		static int CountDiff(Bitmap a, Bitmap b, Rectangle r)
		{
			int n = 0;
			for (int x = r.Left; x < r.Right; x++)
				for (int y = r.Top; y < r.Bottom; y++)
					if (a.GetPixel(x, y) != b.GetPixel(x, y))
						n++;
			return n;
		}

		static void Mouse(C1Chart chart, string handler, MouseButtons button, int x, int y)
		{
			// Reflection on Control finds the protected handler, and Invoke reaches the chart's
			// override through virtual dispatch. The event has a click count of 1 and a wheel
			// delta of 0.
			typeof(Control).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance)
				.Invoke(chart, new object[] { new MouseEventArgs(button, 1, x, y, 0) });
		}

		[Theory]
		[InlineData(Chart2DTypeEnum.Bar)]
		[InlineData(Chart2DTypeEnum.XYPlot)]
		public void AChartWithUse3DShowsDepthAndTurnsWithTheRotateAction(Chart2DTypeEnum type)
		{
			C1Chart chart = TestCharts.OfType(type);
			View3D view = chart.ChartArea.PlotArea.View3D;
			view.Depth = 30;
			view.Elevation = 20;
			view.Rotation = 10;
			// The view's depth, elevation and rotation are already set, but Use3D is still off, so
			// this picture is the flat baseline.
			Bitmap plain = TestCharts.Picture(chart);
			Rectangle plot = TestCharts.Plot(chart);
			int flat = TestCharts.Count(plain, plot, Reddish);
			chart.ChartGroups[0].Use3D = true;
			Bitmap deep = TestCharts.Picture(chart);
			// the faces in depth add to the data's area
			Assert.True(4 * TestCharts.Count(deep, plot, Reddish) > 5 * flat, "no depth");

			chart.Interaction.Enabled = true;
			// The press at the centre, the move and the release at a quarter of the width make a
			// leftward drag of a quarter of the plot's width.
			Mouse(chart, "OnMouseDown", MouseButtons.Left, plot.Left + plot.Width / 2, plot.Top + plot.Height / 2);
			Mouse(chart, "OnMouseMove", MouseButtons.None, plot.Left + plot.Width / 4, plot.Top + plot.Height / 2);
			Mouse(chart, "OnMouseUp", MouseButtons.Left, plot.Left + plot.Width / 4, plot.Top + plot.Height / 2);
			Assert.True(view.Rotation > 10);
			// At least a twentieth of the plot must change. For a 500 by 300 plot, that is more
			// than 7500 pixels.
			Assert.True(CountDiff(deep, TestCharts.Picture(chart), plot) > plot.Width * plot.Height / 20, "the view does not turn");
		}

		[Theory]
		[InlineData(Chart2DTypeEnum.Bar)]
		[InlineData(Chart2DTypeEnum.Candle)]
		public void BarsAndCandlesTakeTheVisualEffectsOfTheirGroupAndOfTheDefault(Chart2DTypeEnum type)
		{
			C1Chart chart = TestCharts.OfType(type);
			Bitmap plain = TestCharts.Picture(chart);
			Rectangle plot = TestCharts.Plot(chart);
			int data = TestCharts.Count(plain, plot, Reddish);
			chart.SmartPainter.GetPreset("Group0").Enabled = true;
			// The effects must change more than half as many pixels as the red data covers in the
			// plain picture.
			Assert.True(CountDiff(plain, TestCharts.Picture(chart), plot) > data / 2, "group's effects");
			// only the default settings, which the editor says are used for the data
			chart.SmartPainter.GetPreset("Group0").Enabled = false;
			chart.SmartPainter.PathOutliner = true;
			Assert.True(CountDiff(plain, TestCharts.Picture(chart), plot) > data / 2, "default effects");
		}

		// the property grid as the editors see it: it shows their dialog and cancels it
		class Grid : ITypeDescriptorContext, IWindowsFormsEditorService
		{
			internal object Owner;
			internal PropertyDescriptor Property;
			internal Form Shown;
			public IContainer Container { get { return null; } }
			public object Instance { get { return Owner; } }
			public PropertyDescriptor PropertyDescriptor { get { return Property; } }
			public void OnComponentChanged() { }
			public bool OnComponentChanging() { return true; }
			/// <summary>
			/// Only the editor service resolves, and it resolves to this object, so the editors'
			/// ShowDialog calls land here.
			/// </summary>
			public object GetService(Type t) { return t == typeof(IWindowsFormsEditorService) ? this : null; }
			public void CloseDropDown() { }
			public void DropDownControl(Control control) { }
			/// <summary>
			/// Returning Cancel leaves the edited value unchanged, and the form is kept for the
			/// assertion.
			/// </summary>
			public DialogResult ShowDialog(Form dialog) { Shown = dialog; return DialogResult.Cancel; }
		}

		[Fact]
		public void EachCollectionPropertyOpensThePartsOwnEditor()
		{
			C1Chart chart = TestCharts.New();
			ChartData data = chart.ChartGroups[0].ChartData;
			// Each entry is a triple of owner, property name and expected editor type, and the
			// loop reads them three at a time.
			object[] properties =
			{
				chart.ChartArea.PlotArea, "AlarmZones", typeof(AlarmZonesCollectionEditor),
				data, "SeriesList", typeof(ChartDataSeriesCollectionEditor),
				data, "TrendsList", typeof(TrendLinesCollectionEditor),
				data, "FunctionsList", typeof(FunctionsCollectionEditor),
				data, "PointStylesList", typeof(PointStylesCollectionEditor),
				chart.ChartLabels, "LabelsCollection", typeof(LabelsCollectionEditor),
				chart.ChartArea.AxisY, "ValueLabels", typeof(ValueLabelsCollectionEditor),
				chart.ChartGroups, "ChartGroupsCollection", typeof(ChartGroupsCollectionEditor),
				chart.Interaction, "Actions", typeof(ActionCollectionEditor),
				chart.VisualEffects, "Styles", typeof(VisualEffectsStyleCollectionEditor),
				chart.ChartArea, "Axes", typeof(AxesCollectionEditor),
				chart.ChartArea.AxisX.ScrollBar, "ScaleMenuItems", typeof(ScaleMenuItemCollectionEditor),
			};
			for (int i = 0; i < properties.Length; i += 3)
			{
				PropertyDescriptor property = TypeDescriptor.GetProperties(properties[i])[(string)properties[i + 1]];
				UITypeEditor editor = (UITypeEditor)property.GetEditor(typeof(UITypeEditor));
				Assert.IsType((Type)properties[i + 2], editor);
				Grid grid = new Grid { Owner = properties[i], Property = property };
				// The same Grid serves as both the descriptor context and the service provider.
				editor.EditValue(grid, grid, property.GetValue(properties[i]));
				Assert.NotNull(grid.Shown);
			}
		}
	}
}
