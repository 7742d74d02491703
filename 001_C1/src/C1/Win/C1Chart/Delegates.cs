namespace C1.Win.C1Chart
{
	/// <summary>Handles the calculation event of a function.</summary>
	public delegate void CalculateFunctionEventHandler(object sender, CalculateFunctionEventArgs e);
	/// <summary>Handles the selection event of a point style.</summary>
	public delegate void PointStyleSelectEventHandler(object sender, PointStyleSelectEventArgs e);
	/// <summary>Handles the scroll event of an axis scroll bar.</summary>
	public delegate void AxisScrollEventHandler(object sender, AxisScrollEventArgs e);
	/// <summary>Handles the interactive transform event of the chart.</summary>
	public delegate void TransformEventHandler(object sender, TransformEventArgs e);
	/// <summary>Handles the event raised before a tooltip is shown.</summary>
	public delegate void ShowTooltipEventHandler(object sender, ShowTooltipEventArgs e);
	/// <summary>Handles the event raised after a series is drawn.</summary>
	public delegate void PostDrawSeriesEventHandler(object sender, PostDrawSeriesEventArgs e);
	/// <summary>Handles the change of the highlighted data element.</summary>
	public delegate void HighlightChangedEventHandler(object sender, HighlightChangedEventArgs e);
	/// <summary>Handles the event raised while a series is drawn.</summary>
	public delegate void DrawSeriesEventHandler(object sender, DrawSeriesEventArgs e);
	/// <summary>Handles the event raised while a legend entry is drawn.</summary>
	public delegate void DrawLegendEntryEventHandler(object sender, DrawLegendEntryEventArgs e);
	/// <summary>Handles the event raised while a data series is drawn.</summary>
	public delegate void DrawDataSeriesEventHandler(object sender, DrawDataSeriesEventArgs e);
	/// <summary>Handles the change of a data series.</summary>
	public delegate void ChartDataSeriesEventHandler(object sender, ChartDataSeriesEventArgs e);
	/// <summary>Handles the change of the chart data.</summary>
	public delegate void ChartDataEventHandler(object sender, ChartDataEventArgs e);
}

namespace C1.Win.C1ChartBase
{
	/// <summary>Handles the change of a chart rectangle.</summary>
	public delegate void baseChartRectEventHandler(object sender, baseChartRectEventArgs e);
}

/// <summary>Handles the change of a chart element style.</summary>
internal delegate void ChartStyleChangedHandler(object sender, StyleChangeEventArgs e);

/// <summary>Handles a change raised by a style or a style sheet.</summary>
internal delegate void StyleChangedEventHandler(object sender, MessageEventArgs e);

/// <summary>Handles the query of the text colour and font of a visual effects element.</summary>
internal delegate void StyleQueryHandler(object sender, TextStyleEventArgs e);
