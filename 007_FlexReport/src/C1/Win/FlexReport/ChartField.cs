/*
 * Turns the report's records into chart values and draws them as a picture in the field's area. At
 * render time CreateRenderObject builds an image layout item and calls DrawChart. DrawChart sizes
 * a chart control from the field's content size, fills a ChartValues table with categories and
 * series through ComputeValues, and passes that table to Apply2D or Apply3D according to Is3D.
 * Those methods copy the field's settings objects onto the chart control. The settings objects are
 * created once in the constructor and every change inside them is routed to the field's own change
 * notification. Copying and saving go part by part through the same fixed set of objects.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Chart;
using C2D = C1.Win.C1Chart;
using C3D = C1.Win.C1Chart3D;
using CompassEnum = C1.Win.C1ChartBase.CompassEnum;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Represents a field that shows a 2D or 3D chart of the report's data. Its settings (titles,
	/// legend, chart area and axes, labels, chart group and series) are mapped onto a 2D chart
	/// (C1.Win.C1Chart) or a 3D chart (C1.Win.C1Chart3D) when the field is rendered, and the picture
	/// of that chart is drawn in the field's area.
	/// </summary>
	/// <remarks>
	/// The values come from <see cref="ChartData"/>: the records of the section instance the field
	/// is printed in (or only the current record, see <see cref="ChartData.IsForEachRecord"/>) are
	/// grouped by the category groups (one point of each series per category) and the series groups
	/// (one set of series per group), and the value expressions of each series of
	/// <see cref="ChartData.SeriesValues"/> are summed within a category. The series of
	/// <see cref="SeriesList"/> add fixed values to a 2D chart.
	/// </remarks>
	public class ChartField : FieldBase
	{
		#region Fields

		/// <summary>Twips per pixel of the chart picture (96 pixels per inch).</summary>
		private const double TwipsPerPixel = 15;

		/// <summary>
		/// Apply2D and Apply3D copy this style's resolved colors and font onto the chart as a
		/// whole. Its font takes the report's font as its parent (see ParentReport), so an unset
		/// font ends at the report's font.
		/// </summary>
		private readonly ChartStyle defaultStyle = new ChartStyle();
		private readonly ChartTitle header;
		private readonly ChartTitle footer;
		private readonly ChartLegend legend;
		private readonly Chart2DArea chartArea;
		private readonly ChartLabels chartLabels;
		private readonly Chart2DGroup chartGroup2D;
		private readonly Chart3DGroup chartGroup3D;
		private readonly ChartData chartData;
		private readonly ChartUnboundDataSeriesCollection seriesList;
		/// <summary>
		/// Only chooses which group is drawn: both chart groups are kept, copied and saved whatever
		/// its value, so switching between 2D and 3D loses no settings.
		/// </summary>
		private bool is3D;

		#endregion

		/// <summary>
		/// Initializes a new instance of the <see cref="ChartField"/> class.
		/// </summary>
		public ChartField()
		{
			// The header and footer are the same class and differ only in the default side set
			// here, which is fixed before any saved values are read into them.
			header = new ChartTitle(this);
			header.SetDefaultCompass(ChartCompass.North);
			footer = new ChartTitle(this);
			footer.SetDefaultCompass(ChartCompass.South);
			legend = new ChartLegend(this);
			chartArea = new Chart2DArea(this);
			chartLabels = new ChartLabels(this);
			chartGroup2D = new Chart2DGroup(this);
			chartGroup3D = new Chart3DGroup();
			chartData = new ChartData(this, null);
			seriesList = new ChartUnboundDataSeriesCollection(this);
			// One handler serves every part, so a change anywhere inside a part raises the field's
			// parameterless OnPropertyChanged, and which part changed is not passed on.
			PropertyChangedEventHandler changed = (s, e) => OnPropertyChanged();
			defaultStyle.PropertyChanged += changed;
			header.PropertyChanged += changed;
			footer.PropertyChanged += changed;
			legend.PropertyChanged += changed;
			chartArea.PropertyChanged += changed;
			chartLabels.PropertyChanged += changed;
			chartGroup2D.PropertyChanged += changed;
			chartGroup3D.PropertyChanged += changed;
			chartData.PropertyChanged += changed;
			// The series list is a collection, not a ChartObject, so it reports through
			// CollectionChanged, which the collection also raises when a property of one of its
			// items changes.
			seriesList.CollectionChanged += (s, e) => OnPropertyChanged();
		}

		#region Object model

		/// <summary>
		/// Gets or sets the report that contains the field.
		/// </summary>
		public override BraneLia ParentReport
		{
			get { return base.ParentReport; }
			[EditorBrowsable(EditorBrowsableState.Never)]
			set
			{
				base.ParentReport = value;
				// Links the default style's font to the report's font, so a chart whose fonts are
				// all unset draws in the report's font; with no report the chain has no parent.
				defaultStyle.Font.ParentFont = value?.Font;
			}
		}

		/// <summary>
		/// Gets the style the parts of the chart take the values they do not set from.
		/// </summary>
		[C1Category("Appearance")]
		[C1Description("ChartField.DefaultStyle", "The style the parts of the chart take the values they do not set from.")]
		public ChartStyle DefaultStyle => defaultStyle;

		/// <summary>Gets the title above the chart.</summary>
		[C1Category("Appearance")]
		[C1Description("ChartField.Header", "The title above the chart.")]
		public ChartTitle Header => header;

		/// <summary>Gets the title below the chart.</summary>
		[C1Category("Appearance")]
		[C1Description("ChartField.Footer", "The title below the chart.")]
		public ChartTitle Footer => footer;

		/// <summary>Gets the legend.</summary>
		[C1Category("Appearance")]
		[C1Description("ChartField.Legend", "The legend.")]
		public ChartLegend Legend => legend;

		/// <summary>Gets the chart area of a 2D chart: its axes and plot area.</summary>
		[C1Category("Appearance")]
		[C1Description("ChartField.ChartArea", "The chart area of a 2D chart.")]
		public Chart2DArea ChartArea => chartArea;

		/// <summary>Gets the chart labels and their default style.</summary>
		[C1Category("Appearance")]
		[C1Description("ChartField.ChartLabels", "The chart labels and their default style.")]
		public ChartLabels ChartLabels => chartLabels;

		/// <summary>
		/// Gets or sets whether the field shows a 3D chart (<see cref="ChartGroup3D"/>) rather than a
		/// 2D chart (<see cref="ChartGroup2D"/>).
		/// </summary>
		[C1Category("Appearance")]
		[C1Description("ChartField.Is3D", "Specifies whether the field shows a 3D chart.")]
		[DefaultValue(false)]
		public bool Is3D
		{
			get { return is3D; }
			set
			{
				// Setting the same value again raises no change.
				if (is3D == value)
					return;
				is3D = value;
				OnPropertyChanged();
			}
		}

		/// <summary>Gets the chart group of a 2D chart.</summary>
		[C1Category("Appearance")]
		[C1Description("ChartField.ChartGroup2D", "The chart group of a 2D chart.")]
		public Chart2DGroup ChartGroup2D => chartGroup2D;

		/// <summary>Gets the chart group of a 3D chart.</summary>
		[C1Category("Appearance")]
		[C1Description("ChartField.ChartGroup3D", "The chart group of a 3D chart.")]
		public Chart3DGroup ChartGroup3D => chartGroup3D;

		/// <summary>
		/// Gets the chart group the field shows: a <see cref="Chart2DGroup"/> or a <see cref="Chart3DGroup"/>.
		/// </summary>
		[Browsable(false)]
		public ChartObject ChartGroup => is3D ? chartGroup3D : chartGroup2D;

		/// <summary>Gets the expressions the values of the chart are computed from.</summary>
		[C1Category("Data")]
		[C1Description("ChartField.ChartData", "The expressions the values of the chart are computed from.")]
		public ChartData ChartData => chartData;

		/// <summary>Gets the series of a 2D chart whose values are given as arrays.</summary>
		[C1Category("Data")]
		[C1Description("ChartField.SeriesList", "The series of a 2D chart whose values are given as arrays.")]
		public ChartUnboundDataSeriesCollection SeriesList => seriesList;

		#endregion

		#region Copy and serialization

		/// <summary>
		/// Returns a new field whose parts all hold their defaults, ready to be filled by
		/// AssignFrom.
		/// </summary>
		protected internal override ReportObject CreateSame()
		{
			return new ChartField();
		}

		public override void AssignFrom(ReportObject source, bool assignName)
		{
			// The parts are readonly and were created with this field as their owner, so they are
			// copied value by value into this field's own instances rather than shared with the
			// source.
			base.AssignFrom(source, assignName);
			ChartField f = source as ChartField;
			if (f == null)
				return;
			defaultStyle.AssignFrom(f.defaultStyle);
			header.AssignFrom(f.header);
			footer.AssignFrom(f.footer);
			legend.AssignFrom(f.legend);
			chartArea.AssignFrom(f.chartArea);
			chartLabels.AssignFrom(f.chartLabels);
			chartGroup2D.AssignFrom(f.chartGroup2D);
			chartGroup3D.AssignFrom(f.chartGroup3D);
			chartData.AssignFrom(f.chartData);
			// The series list is rebuilt from new copies of the source's items and raises one
			// CollectionChanged at the end.
			seriesList.AssignFrom(f.seriesList);
			// Assigned to the field directly, so copying Is3D raises no change notification of its
			// own.
			is3D = f.is3D;
		}

		/// <summary>
		/// Reads the field from the older format: the frame from the field's elements, the chart from
		/// the elements of its CustomField element, which are those of the current format.
		/// </summary>
		internal override void ReadLegacyXml(XmlNodeWrapperBase node)
		{
			base.ReadLegacyXml(node);
			// Without a CustomField element, only the frame is read and the chart keeps its
			// default settings.
			XmlNodeWrapperBase custom = node.SelectSingleNode("CustomField");
			if (custom != null)
				props.Deserialize(new C1XmlNodeReader(custom), this);
		}

		/// <summary>
		/// A single static table serves all fields: it holds only read and write delegates that
		/// receive the field as an argument.
		/// </summary>
		private static readonly ChartFieldProps props = new ChartFieldProps();

		internal override IC1PropsTable GetPropsTable()
		{
			return props;
		}

		private class ChartFieldProps : PropertyTableBase<ChartField>
		{
			public ChartFieldProps()
			{
				RegisterPart("DefaultStyle", o => o.defaultStyle);
				RegisterPart("Header", o => o.header);
				RegisterPart("Footer", o => o.footer);
				RegisterPart("Legend", o => o.legend);
				RegisterPart("ChartArea", o => o.chartArea);
				RegisterPart("ChartLabels", o => o.chartLabels);
				RegisterProp("Is3D", (w, o) => w.WriteBool("Is3D", o.is3D, false), (r, o) => o.is3D = r.ReadBool());
				RegisterPart("ChartGroup2D", o => o.chartGroup2D);
				RegisterPart("ChartGroup3D", o => o.chartGroup3D);
				RegisterPart("ChartData", o => o.chartData);
				// The list is written only when it has items. Read items reach the collection
				// through its IC1SerializableCollection.Add or IList.Add, both of which go to
				// AddUntyped.
				RegisterProp("SeriesList",
					(w, o) => { if (o.seriesList.Count > 0) w.WriteCollection("SeriesList", o.seriesList, false, false, false, true); },
					(r, o) => r.ReadCollection(o.seriesList));
			}

			/// <summary>
			/// A part is written when it is not all defaults, and read into the field's own instance.
			/// </summary>
			private void RegisterPart(string name, Func<ChartField, ChartObject> part)
			{
				// part(o) is evaluated on each call instead of being captured, because the table
				// is shared by all fields. Reading fills the field's existing readonly instance
				// instead of replacing it, and a part still at its defaults is not written at all.
				RegisterProp(name,
					(w, o) => { if (!part(o).IsDefault) w.WriteObject(name, part(o)); },
					(r, o) => r.ReadObject(part(o)));
			}
		}

		#endregion

		#region Rendering

		internal override FieldLayoutItem CreateRenderObject(SubSectionLayout section)
		{
			// The chart is rendered as a plain image item that is never split, so the picture
			// stays in one piece on a page.
			ImageLayoutItem item = new ImageLayoutItem(this);
			item.Image = new RenderImage();
			item.ImageFragment = new RenderImageFragment(item.Image);
			section.Area.ChildObjects.Add(item.Image);
			section.AreaFragment.ChildFragments.Add(item.ImageFragment);
			item.VerticalSplit = SplitBehavior.Never;
			item.HorizontalSplit = SplitBehavior.Never;
			ApplyRenderStyle(item);
			// DrawChart returns null when the content area has no width or height; the item then
			// keeps an empty RenderImage.
			using (Image picture = DrawChart())
			{
				if (picture != null)
					item.Image.Image = new C1Image(picture);
			}
			return item;
		}

		internal override void ApplyRenderStyle(FieldLayoutItem item)
		{
			// The image style is built once and cached. It centers and stretches the picture,
			// which is drawn at the content size, so the picture fills the area; later items reuse
			// the cached style.
			if (StyleCache.Style == null)
			{
				ImageField.ImageStyle style = new ImageField.ImageStyle();
				style.pictureAlign = PictureAlignEnum.CenterMiddle;
				style.pictureScale = PictureScaleEnum.Stretch;
				ApplyStyle(style);
				StyleCache.SetRelevantStyle(style);
			}
			item.Render.Style.Parents = StyleCache.Style;
		}

		/// <summary>
		/// Draws the chart at the size of the field's content (96 pixels per inch).
		/// </summary>
		private Image DrawChart()
		{
			// Twips become pixels by Px: a content area of 2880 by 1440 twips gives a 192 by 96
			// pixel picture, which is 2 by 1 inches at 96 pixels per inch.
			Size size = new Size(Px(GetContentWidth()), Px(GetContentHeight()));
			if (size.Width <= 0 || size.Height <= 0)
				return null;
			// The values are computed once, before the chart kind is chosen, so the 2D and 3D
			// paths read the same table.
			ChartValues values = ComputeValues();
			if (is3D)
			{
				using (C3D.C1Chart3D chart = new C3D.C1Chart3D())
				{
					chart.Size = size;
					Apply3D(chart, values);
					// The bitmap outlives the disposed 3D chart and goes to the caller, which
					// disposes it after copying it into a C1Image.
					Bitmap bitmap = new Bitmap(size.Width, size.Height);
					using (Graphics g = Graphics.FromImage(bitmap))
						chart.Draw(g, new Rectangle(Point.Empty, size));
					return bitmap;
				}
			}
			using (C2D.C1Chart chart = new C2D.C1Chart())
			{
				chart.Size = size;
				Apply2D(chart, values);
				return chart.GetImage(size);
			}
		}

		private static int Px(double twips)
		{
			// Rounds to the nearest pixel: 22 twips give 1.47, which becomes 1 pixel, and 23 twips
			// give 1.53, which becomes 2.
			return (int)Math.Round(twips / TwipsPerPixel);
		}

		#endregion

		#region Values

		/// <summary>
		/// The values of the chart: the categories, and per series its label, the series it was made
		/// from and its Y, Y1, Y2 and Y3 values (NaN where no record gave one).
		/// </summary>
		private sealed class ChartValues
		{
			/// <summary>
			/// The category keys in order of first appearance. A category's index here is also its
			/// point index in every series.
			/// </summary>
			public readonly List<string> Categories = new List<string>();
			public readonly List<SeriesValues> Series = new List<SeriesValues>();
			private readonly Dictionary<string, int> categoryIndex = new Dictionary<string, int>();
			private readonly Dictionary<string, SeriesValues> seriesByKey = new Dictionary<string, SeriesValues>();

			/// <summary>
			/// Returns the index of a key, adding the key at the end the first time it is seen.
			/// Keys A, B, A give 0, 1, 0.
			/// </summary>
			public int Category(string key)
			{
				int i;
				if (!categoryIndex.TryGetValue(key, out i))
				{
					i = Categories.Count;
					categoryIndex.Add(key, i);
					Categories.Add(key);
				}
				return i;
			}

			/// <summary>
			/// A series is identified by its series group key and its template index, joined by a
			/// line feed, which keeps a group "a" with template 12 apart from a group "a1" with
			/// template 2. The label and template come from the record that first creates the
			/// series; later calls ignore them.
			/// </summary>
			public SeriesValues GetSeries(string group, int template, string label, ChartDataSeries series)
			{
				string key = group + "\n" + template;
				SeriesValues values;
				if (!seriesByKey.TryGetValue(key, out values))
				{
					values = new SeriesValues { Label = label, Template = series };
					seriesByKey.Add(key, values);
					Series.Add(values);
				}
				return values;
			}
		}

		private sealed class SeriesValues
		{
			public string Label;
			public ChartDataSeries Template;
			/// <summary>
			/// One list per value array (Y, Y1, Y2, Y3), indexed by category. A list may be shorter
			/// than the number of categories.
			/// </summary>
			public readonly List<double>[] Y = { new List<double>(), new List<double>(), new List<double>(), new List<double>() };

			/// <summary>
			/// Pads the list with NaN up to the category, then sums: the first value replaces the
			/// NaN and later values add to it. On an empty list, Add(0, 2, 5) gives [NaN, NaN, 5],
			/// and a following Add(0, 2, 3) makes the last entry 8.
			/// </summary>
			public void Add(int array, int category, double value)
			{
				List<double> y = Y[array];
				while (y.Count <= category)
					y.Add(double.NaN);
				y[category] = double.IsNaN(y[category]) ? value : y[category] + value;
			}

			/// <summary>
			/// The result always has count entries, and missing or NaN entries become the hole
			/// value. With the list [NaN, 4], count 3 and hole h, the result is [h, 4, h].
			/// </summary>
			public double[] GetArray(int array, int count, double hole)
			{
				double[] a = new double[count];
				for (int i = 0; i < count; i++)
					a[i] = i < Y[array].Count && !double.IsNaN(Y[array][i]) ? Y[array][i] : hole;
				return a;
			}
		}

		/// <summary>
		/// Runs over the records of the data scope the field is printed in (or the current record).
		/// </summary>
		private ChartValues ComputeValues()
		{
			// With no report, no series templates or no data handler, the table stays empty, and
			// DrawChart then draws a chart with no data.
			ChartValues values = new ChartValues();
			BraneLia report = ParentReport;
			if (report == null || chartData.SeriesValues.Count == 0)
				return values;
			ScriptExecutor executor = report.ScopeStack;
			DataHandler handler = executor.DataScope?.DataHandler;
			if (handler == null)
				return values;
			// Per-record mode reads only the record the handler is on now, and reads nothing when
			// the handler is past the end.
			if (chartData.IsForEachRecord)
			{
				if (!handler.EOF())
					AddRecord(executor, values);
				return values;
			}
			// The scope object wraps the loop that moves the handler over every record, and it is
			// disposed after the loop even when an evaluation throws.
			using (new DataHandlerScope(handler))
			{
				for (handler.MoveFirst(); !handler.EOF(); handler.MoveNext())
					AddRecord(executor, values);
			}
			return values;
		}

		private void AddRecord(ScriptExecutor executor, ChartValues values)
		{
			// The category key and series group key do not depend on the template, so each is
			// evaluated once per record.
			int category = values.Category(GroupKey(executor, chartData.CategoryGroups));
			string group = GroupKey(executor, chartData.SeriesGroups);
			int templates = chartData.SeriesValues.Count;
			for (int t = 0; t < templates; t++)
			{
				ChartDataSeries template = chartData.SeriesValues[t];
				string label = SeriesLabel(template);
				// With series groups, the label becomes the group key, followed by the template
				// label when there are several templates. Group East with templates Sales and Cost
				// gives "East Sales" and "East Cost"; with one template it gives just "East".
				if (chartData.SeriesGroups.Count > 0)
					label = templates > 1 ? group + " " + label : group;
				SeriesValues series = values.GetSeries(group, t, label, template);
				// At most four value expressions are read, one for each array. A NaN result adds
				// nothing, so that category stays a hole unless another record fills it.
				for (int k = 0; k < template.DataValues.Count && k < series.Y.Length; k++)
				{
					double v = executor.EvaluateDouble(template.DataValues[k].ValueExpression);
					if (!double.IsNaN(v))
						series.Add(k, category, v);
				}
			}
		}

		private static string SeriesLabel(ChartDataSeries series)
		{
			// A set label wins. Otherwise the first value's name is used, else its expression
			// text. A template with no values returns its label unchanged, even when it is null or
			// empty.
			if (!string.IsNullOrEmpty(series.Label) || series.DataValues.Count == 0)
				return series.Label;
			ChartDataValue value = series.DataValues[0];
			return string.IsNullOrEmpty(value.Name) ? value.ValueExpression : value.Name;
		}

		/// <summary>
		/// The values of the group expressions of the current record, joined by ", ".
		/// </summary>
		private static string GroupKey(ScriptExecutor executor, ChartDataGroupsCollection groups)
		{
			// With no groups, the key is empty, so all records fall into one category or one
			// series group. Null and DBNull count as empty text. Two groups with the values East
			// and North give "East, North". When the first value is empty, the second is not
			// prefixed, so "" and North give just "North".
			string key = string.Empty;
			foreach (ChartDataValue g in groups)
			{
				object v = executor.EvaluateText(g.ValueExpression);
				string text = v == null || v is DBNull ? string.Empty : executor.ValueToString(v);
				key = key.Length == 0 ? text : key + ", " + text;
			}
			return key;
		}

		#endregion

		#region 2D chart

		private void Apply2D(C2D.C1Chart chart, ChartValues values)
		{
			// The default style goes onto the chart's overall style first; the styles applied
			// after it for the legend, area and labels then set those parts separately.
			ApplyStyle(defaultStyle, chart.Style);
			ApplyTitle(header, chart.Header);
			ApplyTitle(footer, chart.Footer);

			chart.Legend.Visible = legend.Visible;
			chart.Legend.Compass = (CompassEnum)legend.Compass;
			chart.Legend.Text = legend.Text;
			chart.Legend.Reversed = legend.Legend2DReversed;
			ApplyStyle(legend.Style, chart.Legend.Style);
			// The legend's location and size are applied only when set; otherwise the chart places
			// the legend itself. The values are cast to whole numbers as they are, without the Px
			// conversion.
			if (legend.ShouldSerializeLocation())
				chart.Legend.Location = new Point((int)legend.Location.X, (int)legend.Location.Y);
			if (legend.ShouldSerializeSize())
				chart.Legend.Size = new Size((int)legend.Size.Width, (int)legend.Size.Height);

			C2D.Area area = chart.ChartArea;
			area.Visible = chartArea.Visible;
			area.Inverted = chartArea.Inverted;
			ApplyStyle(chartArea.Style, area.Style);
			// Margins are set only when at least one of them is 0 or more. In that case any
			// negative one is passed as -1 through Margin.
			if (chartArea.MarginLeft >= 0 || chartArea.MarginTop >= 0 || chartArea.MarginRight >= 0 || chartArea.MarginBottom >= 0)
				area.Margins.SetMargins(Margin(chartArea.MarginLeft), Margin(chartArea.MarginTop), Margin(chartArea.MarginRight), Margin(chartArea.MarginBottom));
			ApplyAxis(chartArea.AxisX, area.AxisX);
			ApplyAxis(chartArea.AxisY, area.AxisY);
			ApplyAxis(chartArea.AxisY2, area.AxisY2);
			ChartStyle plotStyle = chartArea.PlotArea.Style;
			// The plot colors are copied only when they are set on the plot style itself, so
			// otherwise the chart keeps its own plot colors.
			if (plotStyle.ShouldSerializeBackColor())
				area.PlotArea.BackColor = plotStyle.BackColor;
			if (plotStyle.ShouldSerializeForeColor())
				area.PlotArea.ForeColor = plotStyle.ForeColor;
			// A new chart zone is added for each zone of the field, in the field's order.
			foreach (ChartAlarmZone zone in chartArea.PlotArea.AlarmZones)
				ApplyAlarmZone(zone, area.PlotArea.AlarmZones.AddNewZone());

			ApplyStyle(chartLabels.DefaultLabelStyle, chart.ChartLabels.DefaultLabelStyle);
			foreach (ChartLabel label in chartLabels.LabelsCollection)
				ApplyLabel(label, chart.ChartLabels.LabelsCollection.AddNewLabel());

			// All group settings go to the chart's first group. The enums are cast by number,
			// which depends on the field's enums keeping the chart's member order.
			C2D.ChartGroup group = chart.ChartGroups[0];
			group.ChartType = (C2D.Chart2DTypeEnum)chartGroup2D.ChartType;
			group.Stacked = chartGroup2D.Stacked;
			group.Bar.ClusterWidth = chartGroup2D.Bar.ClusterWidth;
			group.Bar.ClusterOverlap = chartGroup2D.Bar.ClusterOverlap;
			group.Bar.MultiRow = chartGroup2D.Bar.MultiRow;
			group.Bar.Appearance = (C2D.BarAppearanceEnum)chartGroup2D.Bar.Appearance;
			group.Pie.Start = chartGroup2D.Pie.Start;
			group.Pie.Clockwise = chartGroup2D.Pie.Clockwise;
			group.Pie.InnerRadius = chartGroup2D.Pie.InnerRadius;
			group.Pie.OtherOffset = chartGroup2D.Pie.OtherOffset;
			group.Radar.Filled = chartGroup2D.Radar.Filled;
			ChartNormalCurve curve = chartGroup2D.NormalCurve;
			group.Histogram.NormalDisplay.Visible = curve.Visible;
			ApplyLineStyle(curve.LineStyle, group.Histogram.NormalDisplay.LineStyle);
			ApplyFillStyle(curve.FillStyle, group.Histogram.NormalDisplay.FillStyle);
			// Both GetArray, which fills gaps, and the chart group use this hole value, so the
			// missing points are the ones the chart recognizes.
			group.ChartData.Hole = chartData.Hole;

			// Categories are placed on X at 1 to n, so three categories give X = [1, 2, 3].
			int count = values.Categories.Count;
			double[] x = new double[count];
			for (int i = 0; i < count; i++)
				x[i] = i + 1;
			foreach (SeriesValues sv in values.Series)
			{
				C2D.ChartDataSeries series = group.ChartData.SeriesList.AddNewSeries();
				series.Label = sv.Label;
				series.X.CopyDataIn(x);
				series.Y.CopyDataIn(sv.GetArray(0, count, chartData.Hole));
				// Y1 to Y3 are filled only when the template has that many value expressions;
				// otherwise those arrays stay empty.
				if (sv.Template.DataValues.Count > 1)
					series.Y1.CopyDataIn(sv.GetArray(1, count, chartData.Hole));
				if (sv.Template.DataValues.Count > 2)
					series.Y2.CopyDataIn(sv.GetArray(2, count, chartData.Hole));
				if (sv.Template.DataValues.Count > 3)
					series.Y3.CopyDataIn(sv.GetArray(3, count, chartData.Hole));
				ApplySeries(sv.Template, series);
			}
			// Unbound series are added after the computed ones, so their chart indexes follow. A
			// null array leaves that chart array unfilled, and an empty label keeps the chart's
			// own label.
			foreach (ChartUnboundDataSeries unbound in seriesList)
			{
				C2D.ChartDataSeries series = group.ChartData.SeriesList.AddNewSeries();
				if (!string.IsNullOrEmpty(unbound.Label))
					series.Label = unbound.Label;
				CopyIn(series.X, unbound.X);
				CopyIn(series.Y, unbound.Y);
				CopyIn(series.Y1, unbound.Y1);
				CopyIn(series.Y2, unbound.Y2);
				CopyIn(series.Y3, unbound.Y3);
				ApplySeries(unbound, series);
			}

			// The categories are the labels of the X axis, unless the axis has labels of its own.
			if (chartData.CategoryGroups.Count > 0 && chartArea.AxisX.ValueLabels.Count == 0 && chartGroup2D.ChartType != Chart2DType.Pie)
			{
				// Category i is labelled at X = i + 1, which is where its points were placed
				// above.
				for (int i = 0; i < count; i++)
				{
					C2D.ValueLabel vl = area.AxisX.ValueLabels.AddNewLabel();
					vl.Value = x[i];
					vl.Text = values.Categories[i];
				}
				// The X axis is then annotated by these category texts instead of numbers.
				area.AxisX.AnnoMethod = C2D.AnnotationMethodEnum.ValueLabels;
			}
		}

		private static int Margin(double twips)
		{
			// A negative margin becomes -1; any other margin is converted from twips, so 300 twips
			// give 20 pixels.
			return twips < 0 ? -1 : Px(twips);
		}

		private static void CopyIn(C2D.ChartDataArray target, double[] values)
		{
			if (values != null)
				target.CopyDataIn(values);
		}

		private static void ApplyStyle(ChartStyle source, C2D.Style target)
		{
			// The resolved values are copied (the style's own value, else the base style's, else
			// the default), so the chart is never given an unset value.
			target.BackColor = source.BackColor;
			target.ForeColor = source.ForeColor;
			target.Font = source.Font.Font;
		}

		private static void ApplyTitle(ChartTitle source, C2D.Title target)
		{
			target.Text = source.Text;
			// The title is shown only when it is visible and has text or an image, so a visible
			// title with neither is hidden.
			target.Visible = source.Visible && (!string.IsNullOrEmpty(source.Text) || source.Image != null);
			target.Compass = (CompassEnum)source.Compass;
			ApplyStyle(source.Style, target.Style);
			// An image is copied only when it is a PictureHolder; otherwise the title keeps the
			// chart's image.
			if (source.Image is PictureHolder image)
				target.Image = image.Image;
			if (source.ShouldSerializeLocation())
				target.Location = new Point((int)source.Location.X, (int)source.Location.Y);
			if (source.ShouldSerializeSize())
				target.Size = new Size((int)source.Size.Width, (int)source.Size.Height);
		}

		private static void ApplyAxis(Chart2DAxis source, C2D.Axis target)
		{
			target.Visible = source.Visible;
			target.Text = source.Text;
			ApplyGrid(source.GridMajor, target.GridMajor);
			ApplyGrid(source.GridMinor, target.GridMinor);
			// The axis's own value labels are added in order, and their marker size is converted
			// from twips by Px.
			foreach (Chart2DValueLabel label in source.ValueLabels)
			{
				C2D.ValueLabel vl = target.ValueLabels.AddNewLabel();
				vl.Value = label.Value;
				vl.Text = label.Text;
				vl.Appearance = (C2D.ValueLabelAppearanceEnum)label.Appearance;
				vl.BackColor = label.BackColor;
				vl.Color = label.Color;
				vl.GridLine = label.GridLine;
				vl.MarkerSize = Px(label.MarkerSize);
			}
			if (source.ValueLabels.Count > 0)
				target.AnnoMethod = C2D.AnnotationMethodEnum.ValueLabels;
		}

		private static void ApplyGrid(Chart2DGridStyle source, C2D.ChartGridStyle target)
		{
			target.Visible = source.Visible;
			target.Color = source.Color;
			target.Pattern = (C2D.LinePatternEnum)source.Pattern;
		}

		private static void ApplyAlarmZone(ChartAlarmZone source, C2D.AlarmZone target)
		{
			if (!string.IsNullOrEmpty(source.Name))
				target.Name = source.Name;
			target.BackColor = source.BackColor;
			target.ForeColor = source.ForeColor;
			target.PatternVisible = source.PatternVisible;
			// The cast works by value because the ChartHatchStyle members take the values of
			// HatchStyle.
			target.PatternStyle = (HatchStyle)source.PatternStyle;
			target.Shape = (C2D.AlarmZoneShapeEnum)source.Shape;
			target.GroupIndex = source.GroupIndex;
			target.NearExtent = source.NearExtent;
			target.FarExtent = source.FarExtent;
			target.LowerExtent = source.LowerExtent;
			target.UpperExtent = source.UpperExtent;
			// Only the minimum sizes are converted from twips; the extents are passed on
			// unconverted.
			target.MinWidth = Px(source.MinWidth);
			target.MinHeight = Px(source.MinHeight);
			target.Visible = source.Visible;
		}

		private static void ApplyLabel(ChartLabel source, C2D.Label target)
		{
			if (!string.IsNullOrEmpty(source.Name))
				target.Name = source.Name;
			target.Text = source.Text;
			target.Compass = (C2D.LabelCompassEnum)source.Compass;
			target.Connected = source.Connected;
			// The offset is given in twips and converted to pixels.
			target.Offset = Px(source.Offset);
			target.RotationOverride = source.RotationOverride;
			target.AttachMethod = (C2D.AttachMethodEnum)source.AttachMethod;
			ChartAttachMethodData data = source.AttachMethodData;
			target.AttachMethodData.GroupIndex = data.GroupIndex;
			target.AttachMethodData.SeriesIndex = data.SeriesIndex;
			target.AttachMethodData.PointIndex = data.PointIndex;
			target.AttachMethodData.X = data.X;
			target.AttachMethodData.Y = data.Y;
			ApplyStyle(source.Style, target.Style);
			if (source.Image is PictureHolder image)
				target.Image = image.Image;
			if (source.ShouldSerializeSize())
				target.Size = new Size((int)source.Size.Width, (int)source.Size.Height);
			target.Visible = source.Visible;
		}

		private static void ApplySeries(ChartDataSeries source, C2D.ChartDataSeries target)
		{
			ApplyLineStyle(source.LineStyle, target.LineStyle);
			ChartSymbolStyle symbol = source.SymbolStyle;
			// Symbol colors are copied only when set, so unset symbols keep the colors the chart
			// gives each series.
			if (symbol.ShouldSerializeColor())
				target.SymbolStyle.Color = symbol.Color;
			if (symbol.ShouldSerializeOutlineColor())
				target.SymbolStyle.OutlineColor = symbol.OutlineColor;
			target.SymbolStyle.Shape = (C2D.SymbolShapeEnum)symbol.Shape;
			target.SymbolStyle.Size = Px(symbol.Size);
			target.SymbolStyle.OutlineWidth = Px(symbol.OutlineWidth);
			ApplyFillStyle(source.FillStyle, target.FillStyle);
			target.FitType = (C2D.FitTypeEnum)source.FitType;
			target.Offset = source.Offset;
			ChartDataLabel label = source.DataLabel;
			target.DataLabel.Visible = label.Visible;
			target.DataLabel.Text = label.Text;
			target.DataLabel.Compass = (C2D.LabelCompassEnum)label.Compass;
			target.DataLabel.Connected = label.Connected;
			target.DataLabel.Offset = Px(label.Offset);
			target.DataLabel.Filter = label.Filter;
			ApplyStyle(label.Style, target.DataLabel.Style);
			ChartSeriesHistogram histogram = source.Histogram;
			target.Histogram.DisplayType = (C2D.DisplayTypeEnum)histogram.DisplayType;
			target.Histogram.IntervalCreationMethod = (C2D.IntervalMethodEnum)histogram.IntervalCreationMethod;
			target.Histogram.IntervalNumber = histogram.IntervalNumber;
			target.Histogram.IntervalStart = histogram.IntervalStart;
			target.Histogram.IntervalWidth = histogram.IntervalWidth;
		}

		private static void ApplyLineStyle(ChartLineStyle source, C2D.ChartLineStyle target)
		{
			// A color left at its default is the chart's own color of the series.
			if (source.ShouldSerializeColor())
				target.Color = source.Color;
			target.Pattern = (C2D.LinePatternEnum)source.Pattern;
			// The thickness is given in twips: 30 twips give 2 pixels.
			target.Thickness = Px(source.Thickness);
			// The cast works by value because the ChartLineJoin members take the values of
			// LineJoin.
			target.LineJoin = (LineJoin)source.LineJoin;
			target.MiterLimit = source.MiterLimit;
		}

		private static void ApplyFillStyle(Chart.ChartFillStyle source, C2D.FillStyle target)
		{
			if (source.ShouldSerializeColor1())
				target.Color1 = source.Color1;
			if (source.ShouldSerializeColor2())
				target.Color2 = source.Color2;
			if (source.ShouldSerializeOutlineColor())
				target.OutlineColor = source.OutlineColor;
			// The outline thickness is converted from twips; the colors and image are copied only
			// when they are set.
			target.OutlineThickness = Px(source.OutlineThickness);
			target.FillType = (C2D.FillTypeEnum)source.FillType;
			target.GradientStyle = (C2D.GradientStyleEnum)source.GradientStyle;
			target.HatchStyle = (C2D.HatchStyleEnum)source.HatchStyle;
			target.Alpha = source.Alpha;
			if (source.Image is PictureHolder image)
				target.Image = image.Image;
		}

		#endregion

		#region 3D chart

		/// <summary>
		/// A 3D chart shows the values of the first value expression of each series on a grid: one
		/// column per category, one row per series.
		/// </summary>
		private void Apply3D(C3D.C1Chart3D chart, ChartValues values)
		{
			// Only the default style is applied to the 3D chart. The titles are shown only when
			// they have text, and their images and styles are not used here.
			chart.Style.BackColor = defaultStyle.BackColor;
			chart.Style.ForeColor = defaultStyle.ForeColor;
			chart.Style.Font = defaultStyle.Font.Font;
			chart.Header.Text = header.Text;
			chart.Header.Visible = header.Visible && !string.IsNullOrEmpty(header.Text);
			chart.Header.Compass = (CompassEnum)header.Compass;
			chart.Footer.Text = footer.Text;
			chart.Footer.Visible = footer.Visible && !string.IsNullOrEmpty(footer.Text);
			chart.Footer.Compass = (CompassEnum)footer.Compass;
			chart.Legend.Visible = legend.Visible;
			chart.Legend.Compass = (CompassEnum)legend.Compass;
			chart.Legend.Type = (C3D.LegendTypeEnum)legend.Legend3DType;
			chart.Legend.Orientation = (C3D.LegendOrientationEnum)legend.Orientation;
			chart.Legend.Separator = (C3D.LegendSeparatorEnum)legend.Legend3DSeparator;
			chart.Legend.FormatString = legend.Legend3DFormatString;

			// The data goes in first: the chart spreads its contour levels over the data's range.
			C3D.Chart3DGroup group = chart.ChartGroups[0];
			// Categories become columns and series become rows, and only each series' Y array is
			// used. z is indexed [column, row], so two categories and three series give a 2 by 3
			// grid, with holes where values are missing.
			int columns = values.Categories.Count, rows = values.Series.Count;
			// With no categories or no series, no data set and no labels are set, but the group
			// settings below are still applied.
			if (columns > 0 && rows > 0)
			{
				double[,] z = new double[columns, rows];
				for (int j = 0; j < rows; j++)
				{
					double[] y = values.Series[j].GetArray(0, columns, chartData.Hole);
					for (int i = 0; i < columns; i++)
						z[i, j] = y[i];
				}
				group.ChartData.Set = new C3D.Chart3DDataSetGrid(0, 0, 1, 1, z) { Hole = chartData.Hole };
				// Row labels come from the series labels and column labels from the categories,
				// unless the field defines its own labels.
				ApplyDataLabels(chartGroup3D.RowLabels, chart.ChartGroups.RowLabels, rows, j => values.Series[j].Label);
				ApplyDataLabels(chartGroup3D.ColumnLabels, chart.ChartGroups.ColumnLabels, columns, i => values.Categories[i]);
				chart.ChartArea.AxisX.AnnoMethod = C3D.AnnotationMethodEnum.DataLabels;
				chart.ChartArea.AxisY.AnnoMethod = C3D.AnnotationMethodEnum.DataLabels;
			}

			group.ChartType = (C3D.Chart3DTypeEnum)chartGroup3D.ChartType;
			Chart3DElevation elevation = chartGroup3D.Elevation;
			group.Elevation.IsMeshed = elevation.IsMeshed;
			group.Elevation.IsShaded = elevation.IsShaded;
			group.Elevation.DepthCue = elevation.DepthCur;
			group.Elevation.DropLines = elevation.DropLines;
			group.Elevation.MeshTopColor = elevation.MeshTopColor;
			group.Elevation.MeshBottomColor = elevation.MeshBottomColor;
			group.Elevation.ShadedTopColor = elevation.ShadedTopColor;
			group.Elevation.ShadedBottomColor = elevation.ShadedBottomColor;
			// The field counts from 0 (transparent) to 255 (opaque), the 3D chart the other way round.
			group.Elevation.Transparency = (byte)(255 - elevation.Transparency);
			Chart3DContour contour = chartGroup3D.Contour;
			// The number of levels first: setting it makes the chart spread them evenly again.
			group.Contour.NumLevels = contour.NumLevels;
			// Explicit levels turn automatic distribution off and replace the chart's levels in
			// the field's order.
			group.Contour.AutoDistribution = contour.AutoDistribution && chartGroup3D.ContourLevels.Count == 0;
			if (chartGroup3D.ContourLevels.Count > 0)
			{
				group.Contour.Levels.Clear();
				foreach (Chart3DContourLevel level in chartGroup3D.ContourLevels)
				{
					ChartLineStyle line = level.Style.LineStyle;
					C3D.Chart3DContourLevel target = new C3D.Chart3DContourLevel();
					target.Level = level.Level;
					// Each level's line thickness is converted from twips by Px.
					target.Style = new C3D.Chart3DContourStyle(level.Style.FillColor, line.Color, Px(line.Thickness), (C3D.LinePatternEnum)line.Pattern);
					group.Contour.Levels.Add(target);
				}
			}
			group.Contour.IsContoured = contour.IsContoured;
			group.Contour.IsZoned = contour.IsZoned;
			group.Contour.ZoneMethod = (C3D.ZoneMethodEnum)contour.ZoneMethod;
			group.Contour.ContourMethod = (C3D.ContourMethodEnum)contour.ContourMethod;
			Chart3DBar bar = chartGroup3D.Bar;
			group.Bar.ColumnWidth = bar.ColumnWidth;
			group.Bar.RowWidth = bar.RowWidth;
			group.Bar.ColumnFormat = (C3D.BarFormatEnum)bar.ColumnFormat;
			group.Bar.RowFormat = (C3D.BarFormatEnum)bar.RowFormat;
			group.Bar.Origin = bar.Origin;
			// Bar colors are set per column and row cell, as listed in the field.
			foreach (Chart3DBarColor color in bar.Colors)
				group.Bar.SetBarColor(color.Column, color.Row, color.Color);
			Chart3DSurface surface = chartGroup3D.Surface;
			group.Surface.ColumnMeshFilter = surface.ColumnMeshFilter;
			group.Surface.RowMeshFilter = surface.RowMeshFilter;
			group.Surface.IsColumnMeshShowing = surface.IsColumnMeshShowing;
			group.Surface.IsRowMeshShowing = surface.IsRowMeshShowing;
		}

		/// <summary>
		/// The labels of the rows or columns: the field's own, else one per series or category.
		/// </summary>
		private static void ApplyDataLabels(Chart3DDataLabelsCollection source, C3D.Chart3DDataLabelsCollection target, int count, Func<int, string> text)
		{
			// The labels are cleared first so old entries do not mix with the new ones. The
			// field's own labels keep their stored indexes and ignore count; otherwise the labels
			// are numbered 0 to count - 1.
			target.Clear();
			if (source.Count > 0)
			{
				foreach (Chart3DDataLabel label in source)
					target.Add(label.Index, label.Text);
				return;
			}
			for (int i = 0; i < count; i++)
				target.Add(i, text(i));
		}

		#endregion
	}
}
