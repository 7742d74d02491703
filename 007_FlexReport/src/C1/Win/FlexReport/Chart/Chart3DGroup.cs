/*
 * Holds the settings of a 3D chart group: its chart type, four nested settings objects (bar,
 * contour, elevation, surface) and three collections for row labels, column labels and explicit
 * contour levels. Every child is created once and never replaced. Its PropertyChanged or
 * CollectionChanged event is forwarded as a change of the group property named for it, so a
 * listener on the group sees one name per child. IsDefault combines the chart type, each child's
 * IsDefault and the emptiness of each collection. The property table uses the same tests to leave
 * default children and empty collections out of the written XML. AssignFrom copies into the
 * existing children and collections.
 */
using System.ComponentModel;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// The chart group of a 3D chart field: its chart type, the settings of the elevation,
	/// contours, bars and surface, and the labels of the rows and columns of the data grid.
	/// </summary>
	public class Chart3DGroup : ChartObject
	{
		private const string ChartTypeProp = "ChartType";
		private const string BarProp = "Bar";
		private const string ContourProp = "Contour";
		private const string ElevationProp = "Elevation";
		private const string SurfaceProp = "Surface";
		private const string RowLabelsProp = "RowLabels";
		private const string ColumnLabelsProp = "ColumnLabels";
		private const string ContourLevelsProp = "ContourLevels";

		/// <summary>
		/// Surface is the type a new group starts with and the value WriteEnum compares against. A
		/// new group that reads XML without a ChartType element keeps this value.
		/// </summary>
		private const Chart3DType DefaultChartType = Chart3DType.Surface;

		private Chart3DType chartType = DefaultChartType;
		private readonly Chart3DBar bar;
		private readonly Chart3DContour contour;
		private readonly Chart3DElevation elevation;
		private readonly Chart3DSurface surface;
		/// <summary>
		/// The collections are created in their field initializers and get no reference to the
		/// group, unlike the four settings objects, which are given this group in the constructor.
		/// </summary>
		private readonly Chart3DDataLabelsCollection rowLabels = new Chart3DDataLabelsCollection();
		private readonly Chart3DDataLabelsCollection columnLabels = new Chart3DDataLabelsCollection();
		private readonly Chart3DContourLevelCollection contourLevels = new Chart3DContourLevelCollection();

		/// <summary>
		/// Unlike the 2D group, this one keeps no reference to a chart field; the settings objects
		/// are handed this group instead.
		/// </summary>
		internal Chart3DGroup()
		{
			bar = new Chart3DBar(this);
			contour = new Chart3DContour(this);
			elevation = new Chart3DElevation(this);
			surface = new Chart3DSurface(this);
			bar.PropertyChanged += (s, e) => OnPropertyChanged(BarProp);
			contour.PropertyChanged += (s, e) => OnPropertyChanged(ContourProp);
			elevation.PropertyChanged += (s, e) => OnPropertyChanged(ElevationProp);
			surface.PropertyChanged += (s, e) => OnPropertyChanged(SurfaceProp);
			// Any CollectionChanged raised by one of the three collections is reported as a change
			// of that collection's property name.
			rowLabels.CollectionChanged += (s, e) => OnPropertyChanged(RowLabelsProp);
			columnLabels.CollectionChanged += (s, e) => OnPropertyChanged(ColumnLabelsProp);
			contourLevels.CollectionChanged += (s, e) => OnPropertyChanged(ContourLevelsProp);
		}

		/// <summary>
		/// Gets or sets the chart type.
		/// </summary>
		[C1Description("Chart3DGroup.ChartType", "The chart type.")]
		[DefaultValue(DefaultChartType)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public Chart3DType ChartType
		{
			get { return chartType; }
			set
			{
				if (chartType == value)
					return;
				chartType = value;
				OnPropertyChanged(ChartTypeProp);
			}
		}

		/// <summary>Gets the bar chart settings.</summary>
		[C1Description("Chart3DGroup.Bar", "The bar chart settings.")]
		public Chart3DBar Bar => bar;

		/// <summary>Gets the contour and zone settings.</summary>
		[C1Description("Chart3DGroup.Contour", "The contour and zone settings.")]
		public Chart3DContour Contour => contour;

		/// <summary>Gets the elevation settings.</summary>
		[C1Description("Chart3DGroup.Elevation", "The elevation settings.")]
		public Chart3DElevation Elevation => elevation;

		/// <summary>Gets the surface settings.</summary>
		[C1Description("Chart3DGroup.Surface", "The surface settings.")]
		public Chart3DSurface Surface => surface;

		/// <summary>Gets the labels of the rows (the series); empty: the series names.</summary>
		[C1Description("Chart3DGroup.RowLabels", "The labels of the rows. Empty: the names of the series.")]
		public Chart3DDataLabelsCollection RowLabels => rowLabels;

		/// <summary>Gets the labels of the columns (the categories); empty: the category values.</summary>
		[C1Description("Chart3DGroup.ColumnLabels", "The labels of the columns. Empty: the category values.")]
		public Chart3DDataLabelsCollection ColumnLabels => columnLabels;

		/// <summary>
		/// The contour levels given in the report definition, with their fill and line; none: the
		/// chart spreads <see cref="Chart3DContour.NumLevels"/> levels evenly.
		/// </summary>
		internal Chart3DContourLevelCollection ContourLevels => contourLevels;

		internal override bool IsDefault
		{
			get
			{
				// A collection with even one item makes the group non-default. For example, a
				// group whose only change is one row label is still written.
				return base.IsDefault && chartType == DefaultChartType && bar.IsDefault && contour.IsDefault
					&& elevation.IsDefault && surface.IsDefault && rowLabels.Count == 0 && columnLabels.Count == 0 && contourLevels.Count == 0;
			}
		}

		public override void AssignFrom(ChartObject source)
		{
			// The collections are copied with their own AssignFrom into the existing instances,
			// which keeps the CollectionChanged handlers from the constructor attached. The chart
			// type is set directly, so no ChartType change is raised here.
			base.AssignFrom(source);
			Chart3DGroup g = source as Chart3DGroup;
			// A source of another ChartObject type copies only the base part and then returns.
			if (g == null)
				return;
			chartType = g.chartType;
			bar.AssignFrom(g.bar);
			contour.AssignFrom(g.contour);
			elevation.AssignFrom(g.elevation);
			surface.AssignFrom(g.surface);
			rowLabels.AssignFrom(g.rowLabels);
			columnLabels.AssignFrom(g.columnLabels);
			contourLevels.AssignFrom(g.contourLevels);
		}

		/// <summary>
		/// One table is shared by every group, and its delegates receive the instance to work on.
		/// </summary>
		private static readonly Chart3DGroupPropsTable propsTable = new Chart3DGroupPropsTable();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		private class Chart3DGroupPropsTable : C1PropsTable<Chart3DGroup>
		{
			public Chart3DGroupPropsTable()
			{
				// The chart type is written only when it differs from Surface, and reading it sets
				// the field without raising a change.
				RegisterProp(ChartTypeProp, (w, o) => w.WriteEnum(ChartTypeProp, o.chartType, DefaultChartType), (r, o) => o.chartType = r.ReadEnum<Chart3DType>());
				RegisterProp(BarProp, (w, o) => { if (!o.bar.IsDefault) w.WriteObject(BarProp, o.bar); }, (r, o) => r.ReadObject(o.bar));
				RegisterProp(ContourProp, (w, o) => { if (!o.contour.IsDefault) w.WriteObject(ContourProp, o.contour); }, (r, o) => r.ReadObject(o.contour));
				RegisterProp(ElevationProp, (w, o) => { if (!o.elevation.IsDefault) w.WriteObject(ElevationProp, o.elevation); }, (r, o) => r.ReadObject(o.elevation));
				RegisterProp(SurfaceProp, (w, o) => { if (!o.surface.IsDefault) w.WriteObject(SurfaceProp, o.surface); }, (r, o) => r.ReadObject(o.surface));
				// The collections are written only when they are non-empty. Reading fills the
				// existing collection through ReadCollection, so a missing element leaves it as it
				// was.
				RegisterProp(RowLabelsProp, (w, o) => { if (o.rowLabels.Count > 0) w.WriteCollection(RowLabelsProp, o.rowLabels, false, false, false, true); }, (r, o) => r.ReadCollection(o.rowLabels));
				RegisterProp(ColumnLabelsProp, (w, o) => { if (o.columnLabels.Count > 0) w.WriteCollection(ColumnLabelsProp, o.columnLabels, false, false, false, true); }, (r, o) => r.ReadCollection(o.columnLabels));
				// ContourLevels is internal to the API, yet it is written and read like the public
				// collections, so contour levels given in the report definition survive a save and
				// load.
				RegisterProp(ContourLevelsProp, (w, o) => { if (o.contourLevels.Count > 0) w.WriteCollection(ContourLevelsProp, o.contourLevels, false, false, false, true); }, (r, o) => r.ReadCollection(o.contourLevels));
			}
		}
	}
}
