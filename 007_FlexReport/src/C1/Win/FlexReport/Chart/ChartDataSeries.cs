using System;
using System.ComponentModel;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// A series of a chart field: how it is drawn (line, symbols, fill, data labels, histogram) and,
	/// for the series of <see cref="ChartData.SeriesValues"/>, the expressions of its values.
	/// </summary>
	public class ChartDataSeries : ChartObject
	{
		private const string LabelProp = "Label";
		private const string LineStyleProp = "LineStyle";
		private const string SymbolStyleProp = "SymbolStyle";
		private const string FillStyleProp = "FillStyle";
		private const string FitTypeProp = "FitType";
		private const string OffsetProp = "Offset";
		private const string DataLabelProp = "DataLabel";
		private const string HistogramProp = "Histogram";
		private const string DataValuesProp = "DataValues";

		private const ChartFitType DefaultFitType = ChartFitType.Line;

		private ChartDataSeriesCollection parent;
		private string label = string.Empty;
		private readonly ChartLineStyle lineStyle = new ChartLineStyle();
		private readonly ChartSymbolStyle symbolStyle = new ChartSymbolStyle();
		private readonly ChartFillStyle fillStyle;
		private ChartFitType fitType = DefaultFitType;
		private int offset;
		private readonly ChartDataLabel dataLabel = new ChartDataLabel();
		private readonly ChartSeriesHistogram histogram = new ChartSeriesHistogram();
		private readonly ChartDataValuesCollection dataValues = new ChartDataValuesCollection();

		/// <summary>
		/// Initializes a new instance of the <see cref="ChartDataSeries"/> class.
		/// </summary>
		public ChartDataSeries()
		{
			fillStyle = new ChartFillStyle(this);
			lineStyle.PropertyChanged += (s, e) => OnPropertyChanged(LineStyleProp);
			symbolStyle.PropertyChanged += (s, e) => OnPropertyChanged(SymbolStyleProp);
			fillStyle.PropertyChanged += (s, e) => OnPropertyChanged(FillStyleProp);
			dataLabel.PropertyChanged += (s, e) => OnPropertyChanged(DataLabelProp);
			histogram.PropertyChanged += (s, e) => OnPropertyChanged(HistogramProp);
			dataValues.CollectionChanged += (s, e) => OnPropertyChanged(DataValuesProp);
		}

		/// <summary>
		/// The collection of <see cref="ChartData.SeriesValues"/> the series is in.
		/// </summary>
		internal ChartDataSeriesCollection Parent
		{
			get { return parent; }
			set { parent = value; }
		}

		/// <summary>
		/// Gets or sets the text of the series in the legend.
		/// </summary>
		[C1Description("ChartDataSeries.Label", "The text of the series in the legend.")]
		[DefaultValue("")]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public string Label
		{
			get { return label; }
			set
			{
				if (label == value)
					return;
				label = value;
				OnPropertyChanged(LabelProp);
			}
		}

		/// <summary>Gets the line style of the series (its color is the series' color).</summary>
		[C1Description("ChartDataSeries.LineStyle", "The line style of the series.")]
		public ChartLineStyle LineStyle => lineStyle;

		/// <summary>Gets the symbol style of the data points.</summary>
		[C1Description("ChartDataSeries.SymbolStyle", "The symbol style of the data points.")]
		public ChartSymbolStyle SymbolStyle => symbolStyle;

		/// <summary>Gets the fill style of the series' areas, bars and slices.</summary>
		[C1Description("ChartDataSeries.FillStyle", "The fill style of the series' areas, bars and slices.")]
		public ChartFillStyle FillStyle => fillStyle;

		/// <summary>
		/// Gets or sets how the points are joined.
		/// </summary>
		[C1Description("ChartDataSeries.FitType", "How the points of the series are joined.")]
		[DefaultValue(DefaultFitType)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public ChartFitType FitType
		{
			get { return fitType; }
			set
			{
				if (fitType == value)
					return;
				fitType = value;
				OnPropertyChanged(FitTypeProp);
			}
		}

		/// <summary>
		/// Gets or sets the offset of the slices of a pie chart.
		/// </summary>
		[C1Description("ChartDataSeries.Offset", "The offset of the series' slices of a pie chart.")]
		[DefaultValue(0)]
		[NotifyParentProperty(true)]
		[RefreshProperties(RefreshProperties.All)]
		public int Offset
		{
			get { return offset; }
			set
			{
				if (offset == value)
					return;
				offset = value;
				OnPropertyChanged(OffsetProp);
			}
		}

		/// <summary>Gets the labels of the data points.</summary>
		[C1Description("ChartDataSeries.DataLabel", "The labels of the data points.")]
		public ChartDataLabel DataLabel => dataLabel;

		/// <summary>Gets the histogram settings of the series.</summary>
		[C1Description("ChartDataSeries.Histogram", "The histogram settings of the series.")]
		public ChartSeriesHistogram Histogram => histogram;

		/// <summary>
		/// Gets the expressions of the values of a series of <see cref="ChartData.SeriesValues"/>:
		/// the first gives Y, the next Y1, Y2 and Y3 (the high, low, open and close values of HiLo
		/// and candle charts, the size of bubbles).
		/// </summary>
		[C1Description("ChartDataSeries.DataValues", "The expressions of the values of the series (Y, then Y1, Y2 and Y3).")]
		public ChartDataValuesCollection DataValues => dataValues;

		internal override bool IsDefault
		{
			get
			{
				return base.IsDefault && string.IsNullOrEmpty(label) && lineStyle.IsDefault && symbolStyle.IsDefault
					&& fillStyle.IsDefault && fitType == DefaultFitType && offset == 0 && dataLabel.IsDefault
					&& histogram.IsDefault && dataValues.Count == 0;
			}
		}

		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			ChartDataSeries s = source as ChartDataSeries;
			if (s == null)
				return;
			label = s.label;
			lineStyle.AssignFrom(s.lineStyle);
			symbolStyle.AssignFrom(s.symbolStyle);
			fillStyle.AssignFrom(s.fillStyle);
			fitType = s.fitType;
			offset = s.offset;
			dataLabel.AssignFrom(s.dataLabel);
			histogram.AssignFrom(s.histogram);
			dataValues.AssignFrom(s.dataValues);
		}

		private static readonly ChartDataSeriesPropsTable<ChartDataSeries> propsTable = new ChartDataSeriesPropsTable<ChartDataSeries>();

		internal override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		/// <summary>
		/// Generic so that the unbound series can add their arrays to these entries.
		/// </summary>
		internal class ChartDataSeriesPropsTable<T> : C1PropsTable<T> where T : ChartDataSeries
		{
			public ChartDataSeriesPropsTable()
			{
				RegisterProp(LabelProp, (w, o) => w.WriteIfNotNullOrEmpty(LabelProp, o.label), (r, o) => o.label = r.ReadString());
				RegisterProp(LineStyleProp, (w, o) => { if (!o.lineStyle.IsDefault) w.WriteObject(LineStyleProp, o.lineStyle); }, (r, o) => r.ReadObject(o.lineStyle));
				RegisterProp(SymbolStyleProp, (w, o) => { if (!o.symbolStyle.IsDefault) w.WriteObject(SymbolStyleProp, o.symbolStyle); }, (r, o) => r.ReadObject(o.symbolStyle));
				RegisterProp(FillStyleProp, (w, o) => { if (!o.fillStyle.IsDefault) w.WriteObject(FillStyleProp, o.fillStyle); }, (r, o) => r.ReadObject(o.fillStyle));
				RegisterProp(FitTypeProp, (w, o) => w.WriteEnum(FitTypeProp, o.fitType, DefaultFitType), (r, o) => o.fitType = r.ReadEnum<ChartFitType>());
				RegisterProp(OffsetProp, (w, o) => w.WriteInt(OffsetProp, o.offset, 0), (r, o) => o.offset = r.ReadInt());
				RegisterProp(DataLabelProp, (w, o) => { if (!o.dataLabel.IsDefault) w.WriteObject(DataLabelProp, o.dataLabel); }, (r, o) => r.ReadObject(o.dataLabel));
				RegisterProp(HistogramProp, (w, o) => { if (!o.histogram.IsDefault) w.WriteObject(HistogramProp, o.histogram); }, (r, o) => r.ReadObject(o.histogram));
				RegisterProp(DataValuesProp, (w, o) => { if (o.dataValues.Count > 0) w.WriteCollection(DataValuesProp, o.dataValues, false, false, false, true); }, (r, o) => r.ReadCollection(o.dataValues));
			}
		}
	}

	/// <summary>
	/// The series of <see cref="ChartData.SeriesValues"/>: the template of each series the chart
	/// shows for a series group.
	/// </summary>
	public class ChartDataSeriesCollection : ChartObjectCollection<ChartDataSeries>
	{
		private readonly ChartData data;

		internal ChartDataSeriesCollection(ChartData data)
		{
			this.data = data;
		}

		/// <summary>
		/// The chart data the collection belongs to.
		/// </summary>
		internal ChartData Parent
		{
			get { return data; }
		}

		internal override void AddUntyped(object item)
		{
			InternalAdd((ChartDataSeries)item);
		}

		internal override void InsertItem(int index, ChartDataSeries item)
		{
			if (item.Parent != null)
				throw new ArgumentException(string.Format(Strings.ChartFieldExceptionItemNotBelong, "ChartDataSeries"));
			base.InsertItem(index, item);
			item.Parent = this;
			item.DataLabel.Style.SetBaseStyle(data.Field.ChartLabels.DefaultLabelStyle);
		}

		internal override void RemoveItem(int index, ChartDataSeries item)
		{
			base.RemoveItem(index, item);
			item.Parent = null;
			item.DataLabel.Style.SetBaseStyle(null);
		}

		internal override void ClearItems()
		{
			base.ClearItems();
			foreach (ChartDataSeries item in this)
			{
				item.Parent = null;
				item.DataLabel.Style.SetBaseStyle(null);
			}
		}

		/// <summary>
		/// Adds a series to the collection.
		/// </summary>
		public void Add(ChartDataSeries series)
		{
			InternalAdd(series);
		}

		/// <summary>
		/// Creates a series whose Y value is the given expression, and adds it.
		/// </summary>
		public ChartDataSeries AddNewSeries(string valueExpression)
		{
			ChartDataSeries series = new ChartDataSeries();
			series.DataValues.AddNewValue(valueExpression);
			Add(series);
			return series;
		}

		/// <summary>
		/// Removes the series at the index.
		/// </summary>
		public void RemoveAt(int index)
		{
			InternalRemoveAt(index);
		}

		/// <summary>
		/// Removes all series.
		/// </summary>
		public void Clear()
		{
			InternalClear();
		}
	}

	/// <summary>
	/// The series of a chart field whose values are given as arrays of numbers.
	/// </summary>
	public class ChartUnboundDataSeriesCollection : ChartObjectCollection<ChartUnboundDataSeries>
	{
		private readonly ChartField chart;

		internal ChartUnboundDataSeriesCollection(ChartField chart)
		{
			this.chart = chart;
		}

		/// <summary>
		/// The chart field the collection belongs to.
		/// </summary>
		internal ChartField Chart
		{
			get { return chart; }
		}

		internal override void AddUntyped(object item)
		{
			InternalAdd((ChartUnboundDataSeries)item);
		}

		internal override void InsertItem(int index, ChartUnboundDataSeries item)
		{
			if (item.OwnerCollection != null)
				throw new ArgumentException(string.Format(Strings.ChartFieldExceptionItemNotBelong, "ChartUnboundDataSeries"));
			base.InsertItem(index, item);
			item.OwnerCollection = this;
		}

		internal override void RemoveItem(int index, ChartUnboundDataSeries item)
		{
			base.RemoveItem(index, item);
			item.OwnerCollection = null;
		}

		internal override void ClearItems()
		{
			base.ClearItems();
			foreach (ChartUnboundDataSeries item in this)
				item.OwnerCollection = null;
		}

		/// <summary>
		/// Adds a series to the collection.
		/// </summary>
		public void Add(ChartUnboundDataSeries series)
		{
			InternalAdd(series);
		}

		/// <summary>
		/// Creates a series and adds it.
		/// </summary>
		public ChartUnboundDataSeries AddNewSeries()
		{
			ChartUnboundDataSeries series = new ChartUnboundDataSeries();
			Add(series);
			return series;
		}

		/// <summary>
		/// Removes the series at the index.
		/// </summary>
		public void RemoveAt(int index)
		{
			InternalRemoveAt(index);
		}

		/// <summary>
		/// Removes all series.
		/// </summary>
		public void Clear()
		{
			InternalClear();
		}
	}

	/// <summary>
	/// The group expressions of <see cref="ChartData.CategoryGroups"/> or
	/// <see cref="ChartData.SeriesGroups"/>: the records with equal values of all the expressions
	/// make one category (one point of each series) or one series group.
	/// </summary>
	public class ChartDataGroupsCollection : ChartDataValuesCollection
	{
		internal ChartDataGroupsCollection(ChartData data, bool categories)
		{
		}
	}
}
