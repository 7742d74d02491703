/*
 * Shows chart tooltips for the element under the mouse: chart labels, data points or whole series
 * in the plot area, legend entries, header, footer and axes. Setting Enabled with a chart assigned
 * creates the WinForms ToolTip and the formatter, then hooks the chart's MouseMove and Click. Each
 * event goes through UpdateTooltip, which finds the chart region, fills the formatter with named
 * values and sets the formatted text through the chart's ShowTooltip event. The current group,
 * series, point, label and last region are kept between calls, so the text is reset only when the
 * pointer reaches a different element or the tooltip has gone inactive.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1ChartBase;


namespace C1.Win.C1Chart
{
    /// <summary>
    /// Class responsible for showing tooltips.
    /// </summary>
    [TypeConverter(typeof(c1ChartTypeConverter))]
    public class ChartToolTip : IDisposable
    {
        /// <summary>
        /// Changing this flag attaches or detaches the chart mouse handlers, but only when a chart
        /// is assigned at that moment.
        /// </summary>
        private bool enabled;

        /// <summary>
        /// Created on the first change of Enabled while a chart is assigned, and set back to null
        /// by Dispose; the mouse handlers read it without a null check.
        /// </summary>
        private ToolTip toolTip;

        private C1Chart chart;

        private SelectActionEnum selectAction;

        private PlotElementEnum plotElement;

        /// <summary>
        /// Holds named values such as #TEXT, #ISERIES and #YVAL, which are filled just before each
        /// Format call on an element's tooltip text.
        /// </summary>
        private NamedArgumentFormatter formatter;

        /// <summary>
        /// These four delay fields only hold values until toolTip exists; after that the delay
        /// properties read and write the ToolTip directly, so the fields are not updated.
        /// </summary>
        private int automaticDelay = 500;

        private int autoPopDelay = 5000;

        private int initialDelay = 500;

        private int reshowDelay = 100;

        /// <summary>
        /// The current* fields use -1 for "nothing"; comparing a new hit with them stops the same
        /// text being set again on every mouse move over one element.
        /// </summary>
        private int currentSeries = -1;

        /// <summary>
        /// Region of the previous update; header, footer and axis tooltips are set only when the
        /// pointer enters a new region.
        /// </summary>
        private ChartRegionEnum lastRegion;

        private int currentPoint = -1;

        private int currentGroup = -1;

        private int currentLabel = -1;

        /// <summary>
        /// Runs when the chart raises Disposed: it drops that subscription and the mouse handlers
        /// so the disposed chart keeps no reference to this object.
        /// </summary>
        private void DetachFromChart(object sender, EventArgs e)
        {
            if (chart != null)
            {
                ((baseChart)chart).Disposed -= DetachFromChart;
                // The handlers are never attached in the designer (see UpdateMouseHandlers), so
                // there is nothing to remove there.
                if (!chart.LooksLikeInDesigner)
                {
                    chart.MouseMove -= new MouseEventHandler(OnChartMouseMove);
                    chart.Click -= new EventHandler(OnChartClick);
                }
            }
        }

        /// <summary>
        /// Moves only the Disposed subscription from the old chart to the new one; mouse handlers
        /// are attached later, by Enabled.
        /// </summary>
        internal C1Chart Chart
        {
            set
            {
                if (chart != value)
                {
                    if (chart != null)
                    {
                        ((baseChart)chart).Disposed -= DetachFromChart;
                    }
                    chart = value;
                    if (chart != null)
                    {
                        ((baseChart)chart).Disposed += DetachFromChart;
                    }
                }
            }
        }

        /// <summary>
        /// Creates a new instance of the <see cref="C1.Win.C1Chart.ChartToolTip">ChartToolTip</see> class.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public ChartToolTip()
        {
        }

        /// <summary>
        /// Releases all resources used.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public void Dispose()
        {
            // A later Enabled change with a chart assigned creates a new ToolTip, copying in the
            // delays kept in the fields.
            if (toolTip != null)
            {
                toolTip.Dispose();
                toolTip = null;
            }
        }

        /// <summary>
        /// Gets or sets a value that determines the user action, which activates tooltip. 
        /// </summary>
        [System.ComponentModel.DefaultValue(SelectActionEnum.MouseOver), LocalizedDescription("Gets or sets the action associated with tooltip.")]
        public SelectActionEnum SelectAction
        {
            get
            {
                return selectAction;
            }
            set
            {
                if (selectAction != value)
                {
                    selectAction = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value that determines what element of plot area should show tooltip. 
        /// </summary>
        [System.ComponentModel.DefaultValue(PlotElementEnum.Points), LocalizedDescription("Gets or sets the plot element.")]
        public PlotElementEnum PlotElement
        {
            get
            {
                return plotElement;
            }
            set
            {
                if (plotElement != value)
                {
                    plotElement = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value that indicates if tooltips are shown in the chart. 
        /// </summary>
        [LocalizedDescription("Gets or sets a value indicating whether the tooltip is enabled."), System.ComponentModel.DefaultValue(false)]
        public bool Enabled
        {
            get
            {
                return enabled;
            }
            set
            {
                // Comparing with the stored value keeps the handlers from being attached twice by
                // repeated sets of true.
                if (value != enabled)
                {
                    enabled = value;
                    // With no chart assigned only the flag changes; no ToolTip is created and no
                    // handler is attached.
                    if (chart != null)
                    {
                        if (toolTip == null)
                        {
                            toolTip = new ToolTip();

                            // Copies any delays set before the ToolTip existed, e.g. an
                            // InitialDelay of 800 set earlier takes effect here.
                            toolTip.AutomaticDelay = automaticDelay;
                            toolTip.AutoPopDelay = autoPopDelay;
                            toolTip.InitialDelay = initialDelay;
                            toolTip.ReshowDelay = reshowDelay;
                        }
                        if (formatter == null)
                        {
                            formatter = new NamedArgumentFormatter();
                        }
                        UpdateMouseHandlers();
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a value that determines the automatic delay for the tooltip.  
        /// </summary>
        [LocalizedDescription("Gets or sets the automatic delay for the tooltip."), System.ComponentModel.DefaultValue(500)]
        public int AutomaticDelay
        {
            get
            {
                // Reads the live ToolTip once it exists, otherwise the value that is waiting to be
                // copied in.
                if (toolTip != null)
                {
                    return toolTip.AutomaticDelay;
                }
                return automaticDelay;
            }
            set
            {
                // Once the ToolTip exists the value goes only to it, with the early return
                // skipping the field.
                if (toolTip != null)
                {
                    toolTip.AutomaticDelay = value;
                    return;
                }
                automaticDelay = value;
            }
        }

        /// <summary>
        /// Gets or sets the period of time the tooltip remains visible if the mouse pointer is stationary within an area with 
        /// specified tooltip text.
        /// </summary>
        [System.ComponentModel.DefaultValue(5000), LocalizedDescription("Gets or sets the period of time the tooltip remains visible if the mouse pointer is stationary within an area with specified tooltip text.")]
        public int AutoPopDelay
        {
            get
            {
                // Same pattern as AutomaticDelay: ToolTip first, field as a fallback before
                // creation.
                if (toolTip != null)
                {
                    return toolTip.AutoPopDelay;
                }
                return autoPopDelay;
            }
            set
            {
                if (toolTip != null)
                {
                    toolTip.AutoPopDelay = value;
                    return;
                }
                autoPopDelay = value;
            }
        }

        /// <summary>
        /// Gets or sets the time that passes before the tooltip appears.
        /// </summary>
        [LocalizedDescription("Gets or sets the time that passes before the tooltip appears."), System.ComponentModel.DefaultValue(500)]
        public int InitialDelay
        {
            get
            {
                if (toolTip != null)
                {
                    return toolTip.InitialDelay;
                }
                return initialDelay;
            }
            set
            {
                if (toolTip != null)
                {
                    toolTip.InitialDelay = value;
                    return;
                }
                initialDelay = value;
            }
        }

        /// <summary>
        /// Gets or sets the length of time that must transpire before subsequent tooltip windows appear as the mouse pointer moves 
        /// from one area to another.
        /// </summary>
        [System.ComponentModel.DefaultValue(100), LocalizedDescription("Gets or sets the length of time that must transpire before subsequent tooltip windows appear as the mouse pointer moves from one area to another.")]
        public int ReshowDelay
        {
            get
            {
                if (toolTip != null)
                {
                    return toolTip.ReshowDelay;
                }
                return reshowDelay;
            }
            set
            {
                if (toolTip != null)
                {
                    toolTip.ReshowDelay = value;
                    return;
                }
                reshowDelay = value;
            }
        }

        /// <summary>
        /// Removing a handler that was never added has no effect, and a new delegate for the same
        /// method and target matches the one added earlier, so the -= lines undo the += lines.
        /// </summary>
        private void UpdateMouseHandlers()
        {
            if (chart.LooksLikeInDesigner)
            {
                return;
            }
            if (enabled)
            {
                chart.MouseMove += new MouseEventHandler(OnChartMouseMove);
                chart.Click += new EventHandler(OnChartClick);
            }
            else
            {
                chart.MouseMove -= new MouseEventHandler(OnChartMouseMove);
                chart.Click -= new EventHandler(OnChartClick);
            }

        }

        private void OnChartClick(object sender, EventArgs e)
        {
            if (selectAction != SelectActionEnum.Click)
            {
                return;
            }
            // Click gives no coordinates, so the cursor's screen position is read and turned into
            // chart client coordinates.
            Point mousePosition = chart.PointToClient(Control.MousePosition);
            UpdateTooltip(mousePosition.X, mousePosition.Y);
        }

        private void OnChartMouseMove(object sender, MouseEventArgs e)
        {
            if (selectAction != SelectActionEnum.MouseOver)
            {
                return;
            }
            // Only reacts when MouseOver is the chosen action; with Click the move events are
            // ignored.
            UpdateTooltip(e.X, e.Y);
        }

        /// <summary>
        /// Returns true when this group owns the pointer: a data point in Points mode, otherwise a
        /// series. The text is recomputed only when the hit differs from the stored one or the
        /// tooltip is inactive.
        /// </summary>
        private bool ShowGroupTooltip(ChartGroup group, int groupNumber, int x, int y)
        {
            int seriesIndex = -1;
            int pointIndex = -1;
            if (plotElement == PlotElementEnum.Points)
            {
                if (ChartHitTest.HitTestDataPoint(group, x, y, ref seriesIndex, ref pointIndex))
                {
                    // Any change of series, point or group, or an inactive ToolTip, forces new
                    // text; the same point on successive moves leaves the tooltip as it is.
                    if ((seriesIndex != currentSeries) || (pointIndex != currentPoint) || (currentGroup != groupNumber) || (!toolTip.Active))
                    {
                        currentGroup = groupNumber;
                        currentSeries = seriesIndex;
                        currentPoint = pointIndex;
                        // A hit can still report a negative series index, and that case hides the
                        // tooltip instead of indexing ChartData.
                        if (seriesIndex >= 0)
                        {
                            ChartDataSeries series = group.ChartData[seriesIndex];
                            SetPointValues(series, seriesIndex, pointIndex);
                            string text = formatter.Format(series.TooltipText);
                            ShowTooltip(series, text, currentGroup, currentSeries, currentPoint);
                        }
                        else
                        {
                            HideTooltip();
                        }
                    }
                    // true is returned even when nothing changed, so the caller does not go on to
                    // test the second group or hide the tooltip.
                    return true;
                }
            }
            else if (ChartHitTest.HitTestSeries(group, x, y, ref seriesIndex))
            {
                // Series mode ignores points, so currentPoint is reset to -1 and the tooltip
                // arguments carry no point.
                if ((seriesIndex != currentSeries) || (currentGroup != groupNumber) || (!toolTip.Active))
                {
                    currentGroup = groupNumber;
                    currentSeries = seriesIndex;
                    currentPoint = -1;
                    if (seriesIndex >= 0)
                    {
                        ChartDataSeries series = group.ChartData[seriesIndex];
                        SetSeriesValues(series, seriesIndex);
                        string text = formatter.Format(series.TooltipText);
                        ShowTooltip(series, text, currentGroup, currentSeries, currentPoint);
                    }
                    else
                    {
                        HideTooltip();
                    }
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Empty text returns without touching the ToolTip. Otherwise the chart's ShowTooltip
        /// handlers receive the text and may replace args.TooltipText before it is applied.
        /// </summary>
        private void ShowTooltip(object sender, string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return;
            }
            ShowTooltipEventArgs args = new ShowTooltipEventArgs(text);
            chart.OnShowTooltip(sender, args);
            toolTip.SetToolTip(chart, args.TooltipText);
        }

        /// <summary>
        /// Unlike the two-argument overload, this one passes on empty text and carries group,
        /// series and point indices to the event handlers.
        /// </summary>
        private void ShowTooltip(object sender, string text, int groupIndex, int seriesIndex, int pointIndex)
        {
            ShowTooltipEventArgs args = new ShowTooltipEventArgs(text, groupIndex, seriesIndex, pointIndex);
            chart.OnShowTooltip(sender, args);
            toolTip.SetToolTip(chart, args.TooltipText);
        }

        private void HideTooltip()
        {
            // Setting an empty string removes the text for the chart, which hides the tooltip.
            toolTip.SetToolTip(chart, "");
        }

        /// <summary>
        /// Routes by region: labels, plot area and legend are checked on every call; other regions
        /// only update on entering them, through lastRegion.
        /// </summary>
        private void UpdateTooltip(int x, int y)
        {
            ChartRegionEnum region = chart.ChartRegionFromCoord(x, y);
            // Leaving the label region forgets the label, so coming back to the same label shows
            // its tooltip again.
            if (region != ChartRegionEnum.ChartLabel)
                currentLabel = -1;
            if (region == ChartRegionEnum.ChartLabel)
            {
                int labelIndex = -1;
                if (chart.ChartLabels.LabelFromCoord(x, y, ref labelIndex))
                {
                    // Repeated moves over one label keep the shown text unless the tooltip has
                    // become inactive.
                    if ((labelIndex != currentLabel) || (!toolTip.Active))
                    {
                        currentLabel = labelIndex;
                        Label label = chart.ChartLabels[labelIndex];
                        SetLabelValues(label);
                        string text = formatter.Format(label.TooltipText);
                        ShowTooltip(label, text);
                    }
                }
                else
                {
                    currentLabel = -1;
                    HideTooltip();
                }
            }
            else if (region == ChartRegionEnum.PlotArea)
            {
                // ReversedDraw swaps which group is hit-tested first; the first group that reports
                // a hit wins.
                bool reversed = chart.ChartGroups.ReversedDraw;
                ChartGroup firstGroup = chart.ChartGroups[reversed ? 1 : 0];
                ChartGroup secondGroup = chart.ChartGroups[reversed ? 0 : 1];
                if (false == ShowGroupTooltip(firstGroup, 0, x, y))
                {
                    if (false == ShowGroupTooltip(secondGroup, 1, x, y))
                    {
                        // Neither group was hit, so the tooltip is hidden and the state is cleared
                        // so the next hit counts as new.
                        HideTooltip();
                        currentGroup = -1;
                        currentSeries = -1;
                        currentPoint = -1;
                    }
                }
            }
            else if (region == ChartRegionEnum.Legend)
            {
                // Checks each series' legend rectangle in every group; the first rectangle
                // containing the pointer is used.
                for (int i = 0; i < chart.ChartGroups.Count; i++)
                {
                    ChartGroup group = chart.ChartGroups[i];
                    for (int j = 0; j < group.ChartData.SeriesList.Count; j++)
                    {
                        if (chart.Legend.RectFromSeries(i, j).Contains(x, y))
                        {
                            if ((currentSeries != j) || (currentGroup != i) || (!toolTip.Active))
                            {
                                currentGroup = i;
                                currentSeries = j;
                                ChartDataSeries series = group.ChartData[j];
                                // A series with no TooltipTextLegend falls back to the legend's
                                // own tooltip text.
                                if (series.TooltipTextLegend.Length > 0)
                                {
                                    SetSeriesValues(series, j);
                                    string text = formatter.Format(series.TooltipTextLegend);
                                    ShowTooltip(chart, text, currentGroup, currentSeries, -1);
                                }
                                else
                                {
                                    ShowTooltip(chart.Legend, chart.Legend.TooltipText);
                                }
                            }
                            // Returns early, so lastRegion is set here rather than at the end.
                            lastRegion = region;
                            return;
                        }
                    }
                }
                // On the legend but outside every series entry: the legend text is set on entering
                // the legend or when moving off a series entry. For example, from entry group 0,
                // series 2 to a blank legend spot, currentGroup is 0, so the legend text returns.
                if ((region != lastRegion) || ((currentGroup != -1) && (currentSeries != -1)))
                {
                    ShowTooltip(chart.Legend, chart.Legend.TooltipText);
                }
                currentGroup = -1;
                currentSeries = -1;
            }
            else if (lastRegion != region)
            {
                // Reached only on a region change; staying in the header, for example, sets
                // nothing.
                lastRegion = region;
                switch (region)
                {
                    case ChartRegionEnum.Footer:
                        {
                            ShowTooltip(chart.Footer, chart.Footer.TooltipText);
                            break;
                        }
                    case ChartRegionEnum.Header:
                        {
                            ShowTooltip(chart.Header, chart.Header.TooltipText);
                            break;
                        }
                    case ChartRegionEnum.XAxis:
                        {
                            ShowTooltip(chart.ChartArea.AxisX, chart.ChartArea.AxisX.TooltipText);
                            break;
                        }
                    case ChartRegionEnum.YAxis:
                        {
                            ShowTooltip(chart.ChartArea.AxisY, chart.ChartArea.AxisY.TooltipText);
                            break;
                        }
                    case ChartRegionEnum.Y2Axis:
                        {
                            ShowTooltip(chart.ChartArea.AxisY2, chart.ChartArea.AxisY2.TooltipText);
                            break;
                        }
                    default:
                        {
                            // Any other region, such as blank chart area, hides the tooltip.
                            HideTooltip();
                            break;
                        }
                }
            }
            // Recorded for every branch that did not return early.
            lastRegion = region;
        }

        /// <summary>
        /// Clears first so values from an earlier point, such as #YVAL, do not carry over into a
        /// series tooltip.
        /// </summary>
        private void SetSeriesValues(ChartDataSeries series, int seriesIndex)
        {
            formatter.Clear();
            formatter["#TEXT"] = series.Label;
            formatter["#ISERIES"] = seriesIndex;
        }

        /// <summary>
        /// Each data array is checked on its own against pointIndex, so a series with fewer Y1
        /// values than X values simply leaves #Y1VAL unset.
        /// </summary>
        private void SetPointValues(ChartDataSeries series, int seriesIndex, int pointIndex)
        {
            formatter.Clear();
            formatter["#TEXT"] = series.Label;
            formatter["#ISERIES"] = seriesIndex;
            formatter["#IPOINT"] = pointIndex;
            if (pointIndex < series.X.Length)
            {
                formatter["#XVAL"] = series.X[pointIndex];
            }
            if (pointIndex < series.Y.Length)
            {
                formatter["#YVAL"] = series.Y[pointIndex];
                double total = 0.0;
                Chart2DTypeEnum chartType = series.OwnerGroup.ChartType;
                // %YVAL is only computed for Pie and Bar groups whose renderer has accumulated
                // totals.
                if ((chartType == Chart2DTypeEnum.Pie) || (chartType == Chart2DTypeEnum.Bar))
                {
                    GroupRenderer renderer = series.OwnerGroup.Mapper as GroupRenderer;
                    if (renderer != null && renderer.Accumulated != null)
                    {
                        // Pie totals are keyed by point index, Bar totals by the point's X value;
                        // a NaN X gives no key and leaves total at 0.
                        double key = chartType == Chart2DTypeEnum.Pie ? (double)pointIndex : series.X.GetDoubleElement(pointIndex);
                        if (double.IsNaN(key) == false)
                        {
                            total = renderer.GetAccumulated(key);
                        }
                    }
                }
                // A zero total leaves %YVAL unset instead of dividing. Example: Y 25 with
                // accumulated total 100 gives 0.25.
                if (total != 0.0)
                {
                    formatter["%YVAL"] = series.Y.GetDoubleElement(pointIndex) / total;
                }
            }
            if (pointIndex < series.Y1.Length)
            {
                formatter["#Y1VAL"] = series.Y1[pointIndex];
            }
            if (pointIndex < series.Y2.Length)
            {
                formatter["#Y2VAL"] = series.Y2[pointIndex];
            }
            if (pointIndex < series.Y3.Length)
            {
                formatter["#Y3VAL"] = series.Y3[pointIndex];
            }
        }

        private void SetLabelValues(Label label)
        {
            // Fills the label's own text and the data position it is attached to.
            formatter["#TEXT"] = label.Text;
            formatter["#XVAL"] = label.AttachMethodData.X;
            formatter["#YVAL"] = label.AttachMethodData.Y;
            formatter["#ISERIES"] = label.AttachMethodData.SeriesIndex;
            formatter["#IPOINT"] = label.AttachMethodData.PointIndex;
        }
    }
}
