/*
 * Exercises the 3D chart end to end. Charts are drawn into bitmaps and checked by counting pixels
 * of given colors inside layout rectangles. Non-public members (event handlers, contour tracing,
 * legend text, designer toolbars) are reached by reflection. Designer tests host the chart on a
 * DesignSurface. NewChart draws once before returning, so ChartArea and Legend positions are
 * already laid out when a test reads them. Each test builds its own charts and files.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using C1.Win.C1Chart3D;
using Xunit;

namespace C1.Win.C1Chart3D.Tests
{
	public class ChartTests
	{
		/// <summary>
		/// NewChart and Render both use this size, so layout rectangles read from the chart line up
		/// with the pixels of the rendered bitmap.
		/// </summary>
		private static readonly Size ImageSize = new Size(500, 400);

		// A chart laid out at the image size and drawn once, as a form would show it.
		private static C1Chart3D NewChart()
		{
			C1Chart3D chart = new C1Chart3D();
			chart.Size = ImageSize;
			// Only the layout side effect matters, so the bitmap is disposed at once.
			Render(chart).Dispose();
			return chart;
		}

		private static Bitmap Render(C1Chart3D chart)
		{
			// The caller owns and must dispose the bitmap. The Graphics is disposed here, so
			// drawing is complete before the bitmap is returned.
			Bitmap bmp = new Bitmap(ImageSize.Width, ImageSize.Height);
			using (Graphics g = Graphics.FromImage(bmp))
				chart.Draw(g, new Rectangle(Point.Empty, ImageSize));
			return bmp;
		}

		/// <summary>
		/// Counts pixels inside r that satisfy match. r must lie inside the bitmap, since GetPixel
		/// throws ArgumentOutOfRangeException outside it.
		/// </summary>
		private static int Count(Bitmap bmp, Rectangle r, Func<Color, bool> match)
		{
			int n = 0;
			for (int x = r.Left; x < r.Right; x++)
				for (int y = r.Top; y < r.Bottom; y++)
					if (match(bmp.GetPixel(x, y)))
						n++;
			return n;
		}

		private static bool Near(Color a, Color b)
		{
			// Each of R, G and B must differ by less than 8, and alpha is ignored. For example,
			// (250, 5, 3) is near Red, but (247, 0, 0) is not.
			return Math.Abs(a.R - b.R) < 8 && Math.Abs(a.G - b.G) < 8 && Math.Abs(a.B - b.B) < 8;
		}

		[Fact]
		public void DrawsSurfaceBarZoneAndScatterChartsWithAxesLegendAndLabels()
		{
			C1Chart3D chart = NewChart();
			Chart3DGroup group = chart.ChartGroups[0];
			// Captured before the chart type changes, so the scatter check at the end can confirm
			// that no shaded surface remains.
			Color top = group.Elevation.ShadedTopColor;

			chart.Header.Text = "Header";
			chart.Header.Visible = true;
			chart.ChartLabels.LabelsCollection.AddNewLabel().Text = "peak";
			using (Bitmap surface = Render(chart))
			{
				Rectangle area = new Rectangle(chart.ChartArea.Location, chart.ChartArea.Size);
				// Shaded in the top color (darkened by the light), dark mesh lines, axis text.
				Assert.True(Count(surface, area, c => c.B > c.R + 60) > 5000, "surface");
				// The full-width strip above the chart area must hold some dark pixels (brightness
				// under 0.3), taken as the header text.
				Assert.True(Count(surface, new Rectangle(0, 0, ImageSize.Width, area.Top), c => c.GetBrightness() < 0.3f) > 10, "header " + area);
			}

			group.Contour.IsZoned = true;
			chart.ContourStyles.ColorSet = ColorSetEnum.Rainbow;
			chart.Legend.Visible = true;
			using (Bitmap zones = Render(chart))
			{
				Rectangle area = new Rectangle(chart.ChartArea.Location, chart.ChartArea.Size);
				Rectangle legend = new Rectangle(chart.Legend.Location, chart.Legend.Size);
				Assert.False(legend.IsEmpty, "legend");
				// The legend must sit to the right of the chart area, allowing one pixel of
				// overlap.
				Assert.True(area.Right <= legend.Left + 1, "legend place");
				Assert.True(Count(zones, legend, c => Near(c, Color.Red)) > 20, "legend red");
				Assert.True(Count(zones, area, c => Near(c, Color.Yellow)) > 500, "yellow zone");
			}

			group.Contour.IsZoned = false;
			group.ChartType = Chart3DTypeEnum.Bar;
			// The orange check below expects this call to color enough bars to cover more than
			// 3000 pixels.
			group.Bar.SetBarColor(-1, -1, Color.Orange);
			using (Bitmap bars = Render(chart))
				Assert.True(Count(bars, new Rectangle(chart.ChartArea.Location, chart.ChartArea.Size), c => c.R > 150 && c.G > 60 && c.B < 60) > 3000, "bars");

			group.ChartType = Chart3DTypeEnum.Scatter;
			chart.ChartGroups.ChartStyles[0].SymbolStyle.Color = Color.Lime;
			using (Bitmap scatter = Render(chart))
			{
				Rectangle area = new Rectangle(chart.ChartArea.Location, chart.ChartArea.Size);
				Assert.True(Count(scatter, area, c => Near(c, Color.Lime)) > 200, "symbols");
				// No pixel may match the surface's top color, so the scatter chart must not draw
				// the surface.
				Assert.Equal(0, Count(scatter, area, c => Near(c, top)));
			}
		}

		[Fact]
		public void ContourLevelsFollowTheDataAndTheColorSets()
		{
			C1Chart3D chart = NewChart();
			Chart3DContour contour = chart.ChartGroups[0].Contour;
			// The default surface runs from 2 to 14.5.
			contour.NumLevels = 6;
			// Six levels over 2..14.5 are 5 steps of (14.5 - 2) / 5 = 2.5. LevelValues rounds to 5
			// decimals so that floating-point error cannot break the equality.
			Assert.Equal(new double[] { 2, 4.5, 7, 9.5, 12, 14.5 }, LevelValues(contour));
			contour.NumLevels = 0;
			// Zero levels is not accepted, and the previous count of 6 stays.
			Assert.Equal(6, contour.NumLevels);

			Chart3DContourStyles styles = chart.ContourStyles;
			styles.ColorSet = ColorSetEnum.BlueWhiteRed;
			Assert.Equal(ColorSetEnum.BlueWhiteRed, styles.ColorSet);
			Assert.Equal(Color.Blue.ToArgb(), contour.Levels[0].Style.FillColor.ToArgb());
			styles.Colors[0] = Color.Green;
			// Editing one color of a predefined set turns the set into Custom, and the first
			// style's fill follows the new color.
			Assert.Equal(ColorSetEnum.Custom, styles.ColorSet);
			Assert.Equal(Color.Green.ToArgb(), styles.Styles[0].FillColor.ToArgb());

			contour.AutoDistribution = false;
			// With automatic distribution off, levels can be added by hand. 3.0 falls between 2
			// and 4.5, so it lands at index 1 and the count becomes 7.
			contour.Levels.Add(3.0);
			Assert.Equal(7, contour.NumLevels);
			Assert.Equal(3.0, contour.Levels[1].Level);

			chart.Legend.Type = LegendTypeEnum.Stepped;
			chart.Legend.FormatString = "-0.0";
			contour.NumLevels = 3;
			// Expects the stepped legend text of band 0 to join its lower and upper bounds with
			// the separator, each formatted with the given format string.
			Assert.Equal("2.0 ... 8.2", GetLegendText(contour, 0, LegendTypeEnum.Stepped, "-0.0", " ... "));
		}

		[Fact]
		public void ManualDistributionReplacesTheLevels()
		{
			Chart3DContour contour = NewChart().ChartGroups[0].Contour;
			contour.AutoDistribution = false;
			contour.Distribution = new double[] { 3, 5 };
			// The second assignment must replace the first list entirely, not merge with it, so 3
			// and 5 are gone.
			contour.Distribution = new double[] { 4, 6, 8 };
			Assert.Equal(new double[] { 4, 6, 8 }, LevelValues(contour));
		}

		[Fact]
		public void ASingleContourColorIsACustomColorSet()
		{
			Chart3DContourStyles styles = NewChart().ContourStyles;
			styles.ColorSet = ColorSetEnum.BlueWhiteRed;
			styles.Colors.Clear();
			styles.Colors.Add(Color.Red);
			// Clearing a predefined set and adding a single color counts as a custom set.
			Assert.Equal(ColorSetEnum.Custom, styles.ColorSet);
		}

		// A cell with A and C below the band 2..4, B above it and D inside: its band region is
		// bounded by three level lines, given as pairs of vertex indices.
		[Fact]
		public void BandCellJoinsEachOfItsLevelLines()
		{
			// The contour tracing types are internal, so they are reached by reflection.
			// ClassifyCell is static and takes four GridPoint corners followed by six doubles.
			Assembly lib = typeof(C1Chart3D).Assembly;
			Type point = lib.GetType("GridPoint");
			object[] args = new object[10];
			for (int i = 0; i < 4; i++)
				args[i] = Activator.CreateInstance(point, new object[] { new Chart3DPoint(i % 3 == 0 ? 0 : 1, i < 2 ? 0 : 1, 0) });
			// The six doubles fill args[4..9]: the corner values 0, 10, 0 and 3, then the band
			// bounds 2 and 4.
			new object[] { 0.0, 10.0, 0.0, 3.0, 2.0, 4.0 }.CopyTo(args, 4);
			object cell = lib.GetType("ContourTracer").GetMethod("ClassifyCell").Invoke(null, args);
			System.Collections.IList polygons = (System.Collections.IList)cell.GetType().GetProperty("Polygons").GetValue(cell, null);
			Assert.Equal(1, polygons.Count);
			int[] indices = (int[])polygons[0].GetType().GetProperty("Indices").GetValue(polygons[0], null);
			// One polygon whose three level lines take two vertex indices each gives 6 indices.
			Assert.Equal(6, indices.Length);
		}

		private static double[] LevelValues(Chart3DContour contour)
		{
			double[] v = new double[contour.Levels.Count];
			for (int i = 0; i < v.Length; i++)
				v[i] = Math.Round(contour.Levels[i].Level, 5);
			return v;
		}

		private static string GetLegendText(Chart3DContour contour, int index, LegendTypeEnum type, string format, string separator)
		{
			// GetLegendText is a non-public instance method, so it is found with NonPublic |
			// Instance binding flags.
			MethodInfo m = typeof(Chart3DContour).GetMethod("GetLegendText", BindingFlags.Instance | BindingFlags.NonPublic);
			return (string)m.Invoke(contour, new object[] { index, type, format, separator });
		}

		[Fact]
		public void ConvertsBetweenDataAndScreenCoordinates()
		{
			C1Chart3D chart = NewChart();
			Chart3DData data = chart.ChartGroups[0].ChartData;
			int sx = 0, sy = 0;
			// Grid column 8 (x 8), row 2 (y 2): z = 0.1*3*3 - 0.4*3*3 + 12.
			Assert.True(data.DataCoordToCoord(8.0, 2.0, 9.3, ref sx, ref sy));
			Assert.True(new Rectangle(chart.ChartArea.Location, chart.ChartArea.Size).Contains(sx, sy));
			int col = -1, row = -1;
			// The screen point found for (8, 2) must map back to the same grid column and row.
			Assert.True(data.CoordToDataIndex(sx, sy, ref col, ref row));
			Assert.Equal(8, col);
			Assert.Equal(2, row);
			double x = 0, y = 0, z = 0;
			Assert.True(data.CoordToDataCoord(sx, sy, ref x, ref y, ref z));
			Assert.Equal(9.3, z, 6);
			int px = 0, py = 0;
			Assert.True(data.DataIndexToCoord(8, 2, ref px, ref py));
			// Allows one pixel of rounding between the two mappings.
			Assert.True(Math.Abs(px - sx) <= 1 && Math.Abs(py - sy) <= 1);

			// Outside the axis ranges and outside the chart area nothing is found.
			Assert.False(data.DataCoordToCoord(100.0, 2.0, 9.3, ref sx, ref sy));
			// The failing lookup must also reset col to -1, overwriting the 8 left by the earlier
			// call.
			Assert.False(data.CoordToDataIndex(-5, -5, ref col, ref row));
			Assert.Equal(-1, col);
		}

		private static void Raise(Control c, string method, EventArgs e)
		{
			// Looks up the protected handler whose single parameter has exactly the runtime type
			// of e. A KeyEventArgs therefore selects OnKeyDown(KeyEventArgs), and a subclass of
			// the parameter type would not be found.
			c.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic, null, new Type[] { e.GetType() }, null).Invoke(c, new object[] { e });
		}

		private static void Drag(C1Chart3D chart, Keys modifier, int dx, int dy)
		{
			// The modifier goes down before the mouse and is released only after mouse up, so the
			// chart sees it for the whole right-button gesture from (200, 200).
			Raise(chart, "OnKeyDown", new KeyEventArgs(modifier));
			Raise(chart, "OnMouseDown", new MouseEventArgs(MouseButtons.Right, 1, 200, 200, 0));
			Raise(chart, "OnMouseMove", new MouseEventArgs(MouseButtons.Right, 0, 200 + dx, 200 + dy, 0));
			Raise(chart, "OnMouseUp", new MouseEventArgs(MouseButtons.Right, 1, 200 + dx, 200 + dy, 0));
			Raise(chart, "OnKeyUp", new KeyEventArgs(Keys.None));
		}

		[Fact]
		public void MouseAndKeysRotateScaleTranslateAndZoom()
		{
			C1Chart3D chart = NewChart();
			Chart3DView view = chart.ChartArea.View;
			float rz = view.RotationZ, rx = view.RotationX;

			Drag(chart, Keys.None, 40, 0);
			Assert.NotEqual(rz, view.RotationZ);
			// A plain horizontal drag must turn the chart around Z only.
			Assert.Equal(rx, view.RotationX);

			Drag(chart, Keys.Shift, 50, 0);
			// Shift makes the drag a translation; moving right by 50 is expected to give a
			// negative horizontal shift.
			Assert.True(view.ViewportHorizontalShift < 0, "translate");

			Drag(chart, Keys.Control, 0, -30);
			// Control makes the drag a scaling; dragging up by 30 must raise the scale above 1.
			Assert.True(view.ViewportScale > 1, "scale " + view.ViewportScale);

			float scale = view.ViewportScale;
			Drag(chart, Keys.Alt, 60, 40);
			// An Alt drag zooms, raising the scale further.
			Assert.True(view.ViewportScale > scale, "zoom " + view.ViewportScale);

			// 'x' limits the rotation to the X axis; 'r' resets the view.
			Raise(chart, "OnKeyPress", new KeyPressEventArgs('x'));
			rz = view.RotationZ;
			Drag(chart, Keys.None, 0, 30);
			Assert.Equal(rz, view.RotationZ);
			Assert.NotEqual(rx, view.RotationX);
			Raise(chart, "OnKeyPress", new KeyPressEventArgs('r'));
			Assert.Equal(1f, view.ViewportScale);
			Assert.Equal(rx, view.RotationX);

			// A disabled action does nothing; the bindings survive a save and load as text.
			view.Actions["Rotate"].Enabled = false;
			rz = view.RotationZ;
			Drag(chart, Keys.None, 40, 0);
			Assert.Equal(rz, view.RotationZ);
			// InteractionData carries the action bindings as text. Loading it into a fresh chart
			// must bring back both the disabled Rotate action and the Shift modifier of Translate.
			string bindings = chart.InteractionData;
			C1Chart3D other = NewChart();
			other.InteractionData = bindings;
			Assert.False(other.ChartArea.View.Actions["Rotate"].Enabled);
			Assert.Equal(Keys.Shift, other.ChartArea.View.Actions["Translate"].Modifier);
		}

		[Fact]
		public void SavesAndLoadsTheChartAsXml()
		{
			// A unique name per run keeps runs apart, and finally deletes the file even when an
			// assertion fails.
			string path = Path.Combine(Path.GetTempPath(), "c1chart3d-" + Guid.NewGuid().ToString("N") + ".chart3dxml");
			try
			{
				C1Chart3D chart = NewChart();
				Chart3DGroup group = chart.ChartGroups[0];
				group.ChartType = Chart3DTypeEnum.Bar;
				group.Contour.IsZoned = true;
				group.Contour.NumLevels = 4;
				chart.ContourStyles.ColorSet = ColorSetEnum.Rainbow;
				group.Bar.SetBarColor(1, 2, Color.Orange);
				group.ChartData.SetGrid.SetValue(3, 4, 42);
				chart.ChartArea.View.RotationZ = 75;
				chart.ChartArea.AxisZ.Title = "depth";
				chart.Header.Text = "Soil";
				chart.Header.Visible = true;
				chart.Legend.Type = LegendTypeEnum.Stepped;
				chart.ChartLabels.LabelsCollection.AddNewLabel().Text = "marker";
				chart.SaveChartToFile(path);

				C1Chart3D loaded = NewChart();
				loaded.LoadChartFromFile(path);
				Chart3DGroup g = loaded.ChartGroups[0];
				Assert.Equal(Chart3DTypeEnum.Bar, g.ChartType);
				Assert.True(g.Contour.IsZoned);
				Assert.Equal(4, g.Contour.NumLevels);
				Assert.Equal(ColorSetEnum.Rainbow, loaded.ContourStyles.ColorSet);
				Assert.Equal(Color.Orange.ToArgb(), g.Bar.GetBarColor(1, 2).ToArgb());
				Assert.Equal(42.0, g.ChartData.SetGrid.GetValue(3, 4));
				Assert.Equal(75f, loaded.ChartArea.View.RotationZ);
				Assert.Equal("depth", loaded.ChartArea.AxisZ.Title);
				Assert.Equal("Soil", loaded.Header.Text);
				Assert.True(loaded.Header.Visible);
				Assert.Equal(LegendTypeEnum.Stepped, loaded.Legend.Type);
				Assert.Equal("marker", loaded.ChartLabels.LabelsCollection[0].Text);
				// The loaded chart must also draw without throwing.
				Render(loaded).Dispose();

				// A template keeps the data of the chart it is loaded into.
				chart.SaveChartTemplateToFile(path);
				C1Chart3D target = NewChart();
				target.LoadChartTemplateFromFile(path);
				Assert.Equal(Chart3DTypeEnum.Bar, target.ChartGroups[0].ChartType);
				// 12.0 at (5, 5) comes from the fresh target's own data, showing that the template
				// did not carry the 42 or the rest of the source data.
				Assert.Equal(12.0, target.ChartGroups[0].ChartData.SetGrid.GetValue(5, 5));
			}
			finally
			{
				File.Delete(path);
			}
		}

		[Fact]
		public void TemplateFromAZonedChartZonesTheDataOfTheChartItIsLoadedInto()
		{
			string path = Path.Combine(Path.GetTempPath(), "c1chart3d-" + Guid.NewGuid().ToString("N") + ".chart3dxml");
			try
			{
				C1Chart3D chart = NewChart();
				chart.ChartGroups[0].Contour.IsZoned = true;
				chart.ChartGroups[0].Contour.NumLevels = 3;
				chart.SaveChartTemplateToFile(path);

				C1Chart3D target = NewChart();
				// A 2 x 2 grid holding values 10 to 40, which differs from the default data.
				target.ChartGroups[0].ChartData.Set = new Chart3DDataSetGrid(0, 0, 1, 1, new double[,] { { 10, 20 }, { 30, 40 } });
				target.LoadChartTemplateFromFile(path);
				Chart3DContour contour = target.ChartGroups[0].Contour;
				Assert.True(contour.IsZoned);
				// Levels are recomputed from the target's data: 3 levels over 10..40 are 2 steps
				// of 15.
				Assert.Equal(new double[] { 10, 25, 40 }, LevelValues(contour));
			}
			finally
			{
				File.Delete(path);
			}
		}

		[Fact]
		public void DesignerOffersItsVerbsAndThePropertyGridFindsTheEditors()
		{
			DesignSurface surface = new DesignSurface();
			// A Form root makes the surface a full designer host, so CreateComponent also creates
			// the chart's designer.
			surface.BeginLoad(typeof(Form));
			IDesignerHost host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
			C1Chart3D chart = (C1Chart3D)host.CreateComponent(typeof(C1Chart3D));
			IDesigner designer = host.GetDesigner(chart);
			Assert.NotNull(designer);
			Assert.Contains(designer.Verbs.Cast<DesignerVerb>(), v => v.Text.StartsWith("Load Chart Template"));
			Assert.Contains(designer.Verbs.Cast<DesignerVerb>(), v => v.Text.StartsWith("Chart3D Wizard"));

			// Only the editor type names are compared. EditorName returns null when a property has
			// no UITypeEditor.
			Assert.Equal("Chart3DViewEditor", EditorName(chart.ChartArea, "View"));
			Assert.Equal("Chart3DAxisCollectionEditor", EditorName(chart.ChartArea, "Axes"));
			Assert.Equal("Chart3DStylesCollectionEditor", EditorName(chart.ChartGroups, "ChartStyles"));
			Assert.Equal("Chart3DContourLevelsCollectionEditor", EditorName(chart.ChartGroups[0].Contour, "Levels"));
			Assert.Equal("Chart3DColorsCollectionEditor", EditorName(chart.ContourStyles, "Colors"));
			Assert.Equal("BarColorCollectionEditor", EditorName(chart.ChartGroups[0].Bar, "Colors"));
			Assert.Equal("ActionCollectionEditor", EditorName(chart.ChartArea.View, "Actions"));
			surface.Dispose();
		}

		// Calls a method, or reads a property or field, of the designer's internal types.
		private static object Call(object o, string name, params object[] args)
		{
			BindingFlags all = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;
			// Walks the base types because private members declared on a base class are not
			// returned by GetMethod on the derived type. Methods are tried before properties and
			// fields, and the first match wins. Arguments are ignored for properties and fields.
			// An overloaded name makes GetMethod throw AmbiguousMatchException.
			for (Type t = o.GetType(); t != null; t = t.BaseType)
			{
				MethodInfo m = t.GetMethod(name, all);
				if (m != null)
					return m.Invoke(o, args);
				PropertyInfo p = t.GetProperty(name, all);
				if (p != null)
					return p.GetValue(o, null);
				FieldInfo f = t.GetField(name, all);
				if (f != null)
					return f.GetValue(o);
			}
			throw new MissingMemberException(o.GetType().Name, name);
		}

		// The tool tips of the buttons a toolbar shows, after laying it out and painting it.
		private static string[] ShownButtons(object toolbar, Graphics g)
		{
			// Measure must run before Paint so that Bounds holds the laid-out size; Paint draws at
			// the origin.
			Call(toolbar, "Measure", g);
			Call(toolbar, "Paint", g, Point.Empty);
			Rectangle r = (Rectangle)Call(toolbar, "Bounds");
			// Probes every x along the toolbar's middle row, drops the empty tips of the gaps
			// between buttons, and keeps each tip once, in the order met from left to right.
			return Enumerable.Range(r.Left, r.Width).Select(x => (string)Call(toolbar, "ToolTipAt", x, r.Top + r.Height / 2)).Where(t => t.Length > 0).Distinct().ToArray();
		}

		[Fact]
		public void DesignerToolbarHidesTheButtonsItShowsOnlyWhenOpenedOrWhereTheyApply()
		{
			DesignSurface surface = new DesignSurface();
			surface.BeginLoad(typeof(Form));
			IDesignerHost host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
			C1Chart3D chart = (C1Chart3D)host.CreateComponent(typeof(C1Chart3D));
			object ui = Call(host.GetDesigner(chart), "DesignerUI");
			object main = Call(ui, "MainToolbar");
			using (Bitmap bmp = new Bitmap(ImageSize.Width, ImageSize.Height))
			using (Graphics g = Graphics.FromImage(bmp))
			{
				// A closed toolbar shows only its open button.
				Assert.Equal(new[] { "Open toolbar" }, ShownButtons(main, g));
				Rectangle r = (Rectangle)Call(main, "Bounds");
				// The only shown button is hit by a click at the toolbar's centre, which opens it.
				Call(main, "HandleClick", new Point(r.Left + r.Width / 2, r.Top + r.Height / 2));
				Assert.Equal(new[] { "Close toolbar", "Chart type", "Chart sub-type", "Layout" }, ShownButtons(main, g));

				// The chart area has no font and no docking.
				FieldInfo where = ui.GetType().GetField("m_where", BindingFlags.Instance | BindingFlags.NonPublic);
				where.SetValue(ui, Enum.Parse(where.FieldType, "ChartArea"));
				// Painting the selection rectangle for the chart area sets up the secondary
				// toolbar for that element.
				Call(ui, "PaintInternalToolStripRect", g, SystemPens.ControlText, new Rectangle(chart.ChartArea.Location, chart.ChartArea.Size));
				Assert.Equal(new[] { "Background", "Border" }, ShownButtons(Call(ui, "SecondaryToolbar"), g));
			}
			surface.Dispose();
		}

		[Fact]
		public void RuntimeDesignerUITakesAClick()
		{
			C1Chart3D chart = NewChart();
			// Nothing is asserted: the test passes when building the runtime designer UI and
			// raising a click throw nothing.
			C1.Win.C1Chart3D.Designer.DesignerUI ui = new C1.Win.C1Chart3D.Designer.DesignerUI(chart);
			Raise(chart, "OnClick", EventArgs.Empty);
			ui.Dispose();
		}

		private static string EditorName(object owner, string property)
		{
			// Asks the property descriptor for a UITypeEditor and returns null when none is set.
			object editor = TypeDescriptor.GetProperties(owner)[property].GetEditor(typeof(UITypeEditor));
			return editor == null ? null : editor.GetType().Name;
		}
	}
}
