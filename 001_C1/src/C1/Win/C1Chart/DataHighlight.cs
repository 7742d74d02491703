/*
 * Highlights a data point or whole series of one chart group, either from code through SeriesIndex
 * and PointIndex or from the mouse. BindChartData ties the object to a group and its chart;
 * Activation then hooks Click or MouseMove, and each event goes through UpdateHighlight, hit tests
 * and SetHighlight. SetHighlight stores the indices in a shared PointStyle, merges the highlight
 * styles with the series' own styles in UpdatePointStyle according to the Appearance flags, and
 * raises HighlightChanged inside a chart update. DataHighlightConverter orders the properties for
 * the designer, and the ShouldSerialize methods compare each setting with the defaults set by the
 * constructor.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Xml.Serialization;
using System.Reflection;
using System.Windows.Forms;
using System.Resources;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;


namespace C1.Win.C1Chart
{
    /// <summary>
    /// Class <see cref="HighlightChangedEventArgs"/> supplies data for the <see cref="C1Chart.HighlightChanged"/> event.
    /// </summary>
    public class HighlightChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Filled once by the internal constructor; the event arguments are read-only.
        /// </summary>
        private ChartGroup group;

        private ChartDataSeries series;

        private int seriesIndex = -1;

        private int pointIndex = -1;

        /// <summary>
        /// Series is resolved only when the index is inside the group's series list; for example
        /// SeriesIndex -1 (no highlight) leaves Series null.
        /// </summary>
        internal HighlightChangedEventArgs(
            ChartGroup group,
            int seriesIndex,
            int pointIndex)
        {
            this.group = group;
            this.seriesIndex = seriesIndex;
            this.pointIndex = pointIndex;
            if (this.seriesIndex >= 0 && this.seriesIndex < this.group.ChartData.SeriesList.Count)
            {
                this.series = this.group.ChartData[this.seriesIndex];
            }
        }

        /// <summary>
        /// ChartGroup with highlighted points or series.
        /// </summary>
        public ChartGroup Group
        {
            get
            {
                return group;
            }
        }

        /// <summary>
        /// ChartDataSeries with index <see cref="SeriesIndex">SeriesIndex</see> (property of <see cref="Group">Group</see>).
        /// </summary>
        public ChartDataSeries Series
        {
            get
            {
                return series;
            }
        }

        /// <summary>
        /// Index of data series.
        /// </summary>
        [LocalizedDescription("Gets the data series index.")]
        public int SeriesIndex
        {
            get
            {
                return seriesIndex;
            }
        }

        /// <summary>
        /// Index of highlighted data point (if value of <see cref="DataHighlight.PlotElement">DataHighlight.PlotElement</see> equals to PlotElementEnum.Points).
        /// </summary>
        [LocalizedDescription("Gets the data point index.")]
        public int PointIndex
        {
            get
            {
                return pointIndex;
            }
        }
    }
}
namespace C1.Win.C1Chart
{
    /// <summary>
    /// Converter type for <see cref="C1.Win.C1Chart.DataHighlight"/> class.
    /// </summary>
    [EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), Browsable(false)]
    public class DataHighlightConverter : c1ChartTypeConverter
    {
        /// <summary>
        /// Gets the collection of properties for <see cref="DataHighlight"/>.
        /// </summary>
        /// <param name="context">The <see cref="System.ComponentModel.ITypeDescriptorContext" />.</param>
        /// <param name="value">The <see cref="DataHighlight"/>.</param>
        /// <param name="attributes">The attributes.</param>
        /// <returns>The collection of properties for <see cref="DataHighlight"/>.</returns>
        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
        {
            // Sorts the property grid in this fixed order instead of alphabetically.
            PropertyDescriptorCollection pdc = TypeDescriptor.GetProperties(typeof(DataHighlight), attributes);
            string[] properties = new string[] { "Activation", "PlotElement", "SeriesIndex", "PointIndex", "Appearance", "FillStyle", "LineStyle", "SymbolStyle" };
            return pdc.Sort(properties);
        }

        /// <summary>
        /// Gets a value indicating whether this class supports properties.
        /// </summary>
        /// <param name="context">The <see cref="System.ComponentModel.ITypeDescriptorContext" />.</param>
        /// <returns>True.</returns>
        public override bool GetPropertiesSupported(ITypeDescriptorContext context)
        {
            return true;
        }
    }
}
namespace C1.Win.C1Chart
{
    /// <summary>
    /// Represents data series point highlighting.
    /// </summary>
    [TypeConverter(typeof(DataHighlightConverter)), EditorBrowsable(EditorBrowsableState.Always), Browsable(true)]
    public class DataHighlight : iNotifyChanges
    {
        /// <summary>
        /// The group and chart below are taken from this data in BindChartData; until it is set,
        /// group is null and mouse highlighting never runs.
        /// </summary>
        private ChartData chartData;

        private ChartGroup group;

        /// <summary>
        /// The constructor's style colours and the ShouldSerialize checks use this same colour, so
        /// a style left at LightCoral counts as default.
        /// </summary>
        internal static Color DefaultColor = Color.LightCoral;

        private C1Chart chart;

        private PlotElementEnum plotElement;

        private HighlightActivationEnum activation;

        /// <summary>
        /// Matches the DefaultValue attribute on Appearance and the comparison in ShouldSerialize;
        /// all three must change together.
        /// </summary>
        private DataAppearanceEnum appearance = DataAppearanceEnum.Offset | DataAppearanceEnum.SymbolSize | DataAppearanceEnum.SymbolColor | DataAppearanceEnum.LineColor | DataAppearanceEnum.LineThickness | DataAppearanceEnum.FillColor1;

        /// <summary>
        /// -1 in either index means nothing is highlighted; both are mirrored into pointStyle by
        /// SetHighlight.
        /// </summary>
        private int seriesIndex = -1;

        private int pointIndex = -1;

        /// <summary>
        /// These three styles hold the configured highlight look; each is used only where its
        /// Appearance flag is set.
        /// </summary>
        private ChartSymbolStyle symbolStyle = new ChartSymbolStyle();

        private ChartLineStyle lineStyle = new ChartLineStyle();

        private FillStyle fillStyle = new FillStyle();

        /// <summary>
        /// The merged style actually applied to the highlighted point or series, rebuilt by
        /// UpdatePointStyle.
        /// </summary>
        private PointStyle pointStyle = new PointStyle();

        /// <summary>
        /// Creates new instance of <see cref="C1.Win.C1Chart.DataHighlight">DataHighlight</see> class.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public DataHighlight()
        {
            // These values are the defaults that ShouldSerializeSymbolStyle,
            // ShouldSerializeLineStyle and ShouldSerializeFillStyle test for.
            symbolStyle.Color = DefaultColor;
            symbolStyle.Size = 10;
            lineStyle.Color = DefaultColor;
            lineStyle.Thickness = 2;

            fillStyle.Color1 = DefaultColor;
            // Starts with no target, so UpdatePointStyle does nothing until a series is chosen.
            pointStyle.SeriesIndex = -1;
            pointStyle.PointIndex = -1;
            // The merged fill gets no change notifier, while the configured fill below reports to
            // this object.
            pointStyle.FillStyle.changeNotifier = null;

            // Makes edits to the configured symbol and line styles report back to this object.
            symbolStyle.SetParent(this);
            lineStyle.SetParent(this);
            fillStyle.changeNotifier = this;
        }

        /// <summary>
        /// Gets or sets a value that determines the method of activating data highlighting.
        /// </summary>
        [LocalizedDescription("Gets or sets the highlight activation method."), System.ComponentModel.DefaultValue(HighlightActivationEnum.Disabled), System.Xml.Serialization.XmlAttribute]
        public HighlightActivationEnum Activation
        {
            get
            {
                return activation;
            }
            set
            {
                // Each mode leaves at most one of the Click and MouseMove handlers attached;
                // Disabled removes both. Nothing is hooked when no chart is bound yet or in the
                // designer.
                if (value != activation)
                {
                    activation = value;
                    if ((chart != null) && (!chart.LooksLikeInDesigner))
                    {
                        if (activation == HighlightActivationEnum.Click)
                        {
                            chart.MouseMove -= new MouseEventHandler(OnChartMouseMove);
                            chart.Click += new EventHandler(OnChartClick);
                        }
                        else if (activation == HighlightActivationEnum.MouseOver)
                        {
                            chart.Click -= new EventHandler(OnChartClick);
                            chart.MouseMove += new MouseEventHandler(OnChartMouseMove);
                        }
                        else
                        {
                            chart.MouseMove -= new MouseEventHandler(OnChartMouseMove);
                            chart.Click -= new EventHandler(OnChartClick);
                        }
                    }
                    // Passes false: activation does not change the merged style, only the layout
                    // and a repaint.
                    NotifyChanges(false);
                }
            }
        }

        /// <summary>
        /// Gets or sets a bitwise combination of <see cref="DataAppearanceEnum">DataAppearanceEnum</see> values specifying appearance properties for highlight.
        /// </summary>
        [System.Xml.Serialization.XmlAttribute, System.ComponentModel.Editor(typeof(AppearanceEditor), typeof(UITypeEditor)), LocalizedDescription("Gets or sets the highlight appearance."), System.ComponentModel.DefaultValue(DataAppearanceEnum.Offset | DataAppearanceEnum.SymbolSize | DataAppearanceEnum.SymbolColor | DataAppearanceEnum.LineColor | DataAppearanceEnum.LineThickness | DataAppearanceEnum.FillColor1)]
        public DataAppearanceEnum Appearance
        {
            get
            {
                return appearance;
            }
            set
            {
                // Passes true through NotifyChanges(), since different flags change which values
                // are merged into pointStyle.
                if (appearance != value)
                {
                    appearance = value;
                    NotifyChanges();
                }
            }
        }

        /// <summary>
        /// True when any bit of flag is set in appearance. For example, with the default flags,
        /// SymbolColor is set and SymbolShape is not, so the merged shape comes from the series.
        /// </summary>
        private bool HasAppearance(DataAppearanceEnum flag)
        {
            return ((appearance & flag) > 0);
        }

        /// <summary>
        /// Gets or sets a <see cref="ChartSymbolStyle">ChartSymbolStyle</see> which determines the appearance of symbols with highlighted properties.
        /// </summary>
        [LocalizedDescription("Gets or sets the highlight symbol style.")]
        public ChartSymbolStyle SymbolStyle
        {
            get
            {
                return symbolStyle;
            }
            // Replacing the style object does not call SetParent or NotifyChanges, so the new
            // object's later edits are not reported by that path.
            set
            {
                symbolStyle = value;
            }
        }

        /// <summary>
        /// Indicates whether the <see cref="SymbolStyle"/> property should be persisted.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public bool ShouldSerializeSymbolStyle()
        {
            if (symbolStyle == null)
            {
                return false;
            }
            // Matches the constructor's defaults plus those of ChartSymbolStyle; any difference
            // makes the style persist.
            if ((symbolStyle.Color == DefaultColor) && (symbolStyle.OutlineColor.IsEmpty) && (symbolStyle.OutlineWidth == 1) && (symbolStyle.Shape == SymbolShapeEnum.None) && (symbolStyle.Size == 10))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Gets or sets a <see cref="ChartLineStyle">ChartLineStyle</see> which determines the appearance of lines with highlighted properties.
        /// </summary>
        [LocalizedDescription("Gets or sets the highlight line style.")]
        public ChartLineStyle LineStyle
        {
            get
            {
                return lineStyle;
            }
            set
            {
                lineStyle = value;
                // The replacement is marked as not default.
                lineStyle._isDefault = false;
            }
        }

        /// <summary>
        /// Indicates whether the <see cref="LineStyle"/> property should be persisted.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public bool ShouldSerializeLineStyle()
        {
            if (lineStyle == null)
            {
                return false;
            }
            // Persisted unless colour, pattern, thickness 2, miter limit 10 and round join all
            // match the defaults.
            if ((lineStyle.Color == DefaultColor) && (lineStyle.Pattern == LinePatternEnum.Solid) && (this.lineStyle.Thickness == 2) && (this.lineStyle.MiterLimit == 10f) && (this.lineStyle.LineJoin == System.Drawing.Drawing2D.LineJoin.Round))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Gets or sets a <see cref="FillStyle">FillStyle</see> which determines the appearance of highlighted filling.
        /// </summary>
        [LocalizedDescription("Gets or sets the highlight fill style.")]
        public FillStyle FillStyle
        {
            get
            {
                return fillStyle;
            }
            set
            {
                fillStyle = value;
            }
        }

        /// <summary>
        /// Indicates whether the <see cref="FillStyle"/> property should be persisted.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public bool ShouldSerializeFillStyle()
        {
            if (fillStyle == null)
            {
                return false;
            }
            // Persisted unless alpha, both colours, fill type, gradient and hatch all match the
            // defaults.
            if ((fillStyle.Alpha == 255) && (fillStyle.Color1 == DefaultColor) && (fillStyle.Color2 == Color.White) && (fillStyle.FillType == FillTypeEnum.SolidColor) && (fillStyle.GradientStyle == GradientStyleEnum.Horizontal) && (fillStyle.HatchStyle == HatchStyleEnum.Horizontal))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Gets or sets a value that determines which of data series will be highlighted.
        /// </summary>
        [System.Xml.Serialization.XmlAttribute, LocalizedDescription("Gets or sets the index of highlighted data series."), System.ComponentModel.DefaultValue(-1)]
        public int SeriesIndex
        {
            get
            {
                return seriesIndex;
            }
            set
            {
                // Setting an index moves the highlight at once, through SetHighlight, and asks for
                // a redraw without rebuilding the style again.
                if (seriesIndex != value)
                {
                    seriesIndex = value;
                    SetHighlight(seriesIndex, pointIndex);
                    NotifyChanges(false);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value that determines which of data points will be highlighted (if value of <see cref="PlotElement">PlotElement</see> property equals to PlotElement.Points).
        /// </summary>
        [System.Xml.Serialization.XmlAttribute, LocalizedDescription("Gets or sets the index of highlighted data point."), System.ComponentModel.DefaultValue(-1)]
        public int PointIndex
        {
            get
            {
                return pointIndex;
            }
            set
            {
                if (pointIndex != value)
                {
                    pointIndex = value;
                    SetHighlight(seriesIndex, pointIndex);
                    NotifyChanges(false);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value that determines whether points of data series or entire data series will be highlighted.
        /// </summary>
        [LocalizedDescription("Gets or sets the plot element which will be used in highlighting."), System.Xml.Serialization.XmlAttribute, System.ComponentModel.DefaultValue(PlotElementEnum.Points)]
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
                    // While highlighting is disabled the element change needs no redraw.
                    if (activation != HighlightActivationEnum.Disabled)
                    {
                        NotifyChanges(false);
                    }
                }
            }
        }

        /// <summary>
        /// Read by chart code that draws the highlighted element.
        /// </summary>
        internal PointStyle HighlightPointStyle
        {
            get
            {
                return this.pointStyle;
            }
        }

        /// <summary>
        /// Runs on the chart's Disposed event and removes every handler this object added to it.
        /// </summary>
        private void DetachFromChart(object sender, EventArgs e)
        {
            if (chart != null)
            {
                ((baseChart)chart).Disposed -= new EventHandler(this.DetachFromChart);
                if (!chart.LooksLikeInDesigner)
                {
                    chart.MouseMove -= new MouseEventHandler(OnChartMouseMove);
                    chart.Click -= new EventHandler(OnChartClick);
                }
            }
        }

        /// <summary>
        /// The value and its Group must not be null, since Group is read at once. The Disposed
        /// subscription moves only when the group belongs to another chart, and the merged style is
        /// rebuilt for the new series.
        /// </summary>
        internal ChartData BindChartData
        {
            set
            {
                chartData = value;
                group = chartData.Group;
                if (chart != group.Chart)
                {
                    if (chart != null)
                    {
                        ((baseChart)chart).Disposed -= new EventHandler(this.DetachFromChart);
                    }
                    chart = group.Chart;
                    if (chart != null)
                    {
                        ((baseChart)chart).Disposed += new EventHandler(this.DetachFromChart);
                    }
                }
                this.UpdatePointStyle();
            }
        }

        /// <summary>
        /// The highlight is persisted when any setting differs from its default; the checks stop at
        /// the first difference.
        /// </summary>
        internal bool ShouldSerialize()
        {
            if (Activation != HighlightActivationEnum.Disabled)
            {
                return true;
            }
            if ((Appearance != (DataAppearanceEnum.Offset | DataAppearanceEnum.SymbolSize | DataAppearanceEnum.SymbolColor | DataAppearanceEnum.LineColor | DataAppearanceEnum.LineThickness | DataAppearanceEnum.FillColor1)))
            {
                return true;
            }
            if (ShouldSerializeFillStyle())
            {
                return true;
            }
            if (ShouldSerializeLineStyle())
            {
                return true;
            }
            if (PlotElement != PlotElementEnum.Points)
            {
                return true;
            }
            if (SeriesIndex != -1)
            {
                return true;
            }
            if (PointIndex != -1)
            {
                return true;
            }
            if (ShouldSerializeSymbolStyle())
            {
                return true;
            }
            return false;
        }

        internal bool IsActive
        {
            get
            {
                // Any mode other than Disabled counts as active.
                return (activation != HighlightActivationEnum.Disabled);
            }
        }

        /// <summary>
        /// Runs only when pointStyle names a series inside the group; otherwise the merged style
        /// keeps its previous values. Each property takes the highlight value where its Appearance
        /// flag is set and the series' own value where not.
        /// </summary>
        private void UpdatePointStyle()
        {
            int index = this.pointStyle.SeriesIndex;
            if (group != null && index >= 0 && index < group.ChartData.SeriesList.Count)
            {
                ChartDataSeries series = group.ChartData[index];
                pointStyle.SymbolStyle.Color = HasAppearance(DataAppearanceEnum.SymbolColor) ? symbolStyle.Color : series.SymbolStyle.Color;
                pointStyle.SymbolStyle.Shape = HasAppearance(DataAppearanceEnum.SymbolShape) ? symbolStyle.Shape : series.SymbolStyle.Shape;
                pointStyle.SymbolStyle.Size = HasAppearance(DataAppearanceEnum.SymbolSize) ? symbolStyle.Size : series.SymbolStyle.Size;
                pointStyle.SymbolStyle.OutlineColor = HasAppearance(DataAppearanceEnum.SymbolOutlineColor) ? symbolStyle.OutlineColor : series.SymbolStyle.OutlineColor;
                pointStyle.LineStyle.Color = HasAppearance(DataAppearanceEnum.LineColor) ? lineStyle.Color : series.LineStyle.Color;
                pointStyle.LineStyle.Pattern = HasAppearance(DataAppearanceEnum.LinePattern) ? lineStyle.Pattern : series.LineStyle.Pattern;
                pointStyle.LineStyle.Thickness = HasAppearance(DataAppearanceEnum.LineThickness) ? lineStyle.Thickness : series.LineStyle.Thickness;
                pointStyle.LineStyle.MiterLimit = HasAppearance(DataAppearanceEnum.LineMiterLimit) ? lineStyle.MiterLimit : series.LineStyle.MiterLimit;
                pointStyle.LineStyle.LineJoin = HasAppearance(DataAppearanceEnum.LineLineJoin) ? lineStyle.LineJoin : series.LineStyle.LineJoin;
                pointStyle.FillStyle.Alpha = HasAppearance(DataAppearanceEnum.FillAlpha) ? fillStyle.Alpha : series.FillStyle.Alpha;
                pointStyle.FillStyle.Color1 = HasAppearance(DataAppearanceEnum.FillColor1) ? fillStyle.Color1 : series.FillStyle.Color1;
                pointStyle.FillStyle.Color2 = HasAppearance(DataAppearanceEnum.FillColor2) ? fillStyle.Color2 : series.FillStyle.Color2;
                pointStyle.FillStyle.FillType = HasAppearance(DataAppearanceEnum.FillType) ? fillStyle.FillType : series.FillStyle.FillType;
                pointStyle.FillStyle.GradientStyle = HasAppearance(DataAppearanceEnum.FillGradientStyle) ? fillStyle.GradientStyle : series.FillStyle.GradientStyle;
                pointStyle.FillStyle.HatchStyle = HasAppearance(DataAppearanceEnum.FillHatchStyle) ? fillStyle.HatchStyle : series.FillStyle.HatchStyle;
                pointStyle.FillStyle.Image = HasAppearance(DataAppearanceEnum.FillImage) ? fillStyle.Image : series.FillStyle.Image;
                // The offset is not taken from a style: the flag adds 10 to the series offset,
                // e.g. 5 becomes 15.
                pointStyle.Offset = HasAppearance(DataAppearanceEnum.Offset) ? series.Offset + 10 : series.Offset;
            }
        }
        /// <summary>
        /// Stores the new indices in the fields and pointStyle together, so the merged style and
        /// the properties always name the same target.
        /// </summary>
        private void SetHighlight(int series, int point)
        {
            pointStyle.SeriesIndex = seriesIndex = series;
            pointStyle.PointIndex = pointIndex = point;
            // Without a bound group the indices are stored but no event is raised and nothing is
            // redrawn.
            if (group == null)
            {
                return;
            }
            UpdatePointStyle();
            ((baseChart)chart).BeginUpdate();
            // The notification to the chart is raised between BeginUpdate and EndUpdate, after the style
            // is rebuilt.
            HighlightChangedEventArgs args = new HighlightChangedEventArgs(group, seriesIndex, pointIndex);
            // The event is raised after the style is rebuilt, so handlers see the new highlight.
            chart.OnHighlightChanged(this, args);
            chart.IsLayoutChanged = true;
            ((baseChart)chart).EndUpdate();
        }

        /// <summary>
        /// Turns a mouse position into a highlight target and applies it only when the target
        /// changes.
        /// </summary>
        private void UpdateHighlight(int x, int y)
        {
            int series = -1;
            int point = -1;
            // In Series mode a legend entry selects its series; this group's legend entries are
            // found through DrawingOrder.
            if (PlotElement == PlotElementEnum.Series && chart.ChartRegionFromCoord(x, y) == ChartRegionEnum.Legend)
            {
                for (int i = 0; i < group.ChartData.SeriesList.Count; i++)
                {
                    if (chart.Legend.RectFromSeries(group.DrawingOrder, i).Contains(x, y))
                    {
                        series = i;
                        break;
                    }
                }
            }
            else if (HitTest(x, y, ref series, ref point))
            {
                // Only a different target needs any work.
                if ((seriesIndex != series) || (pointIndex != point))
                {
                    // Pie charts keep the slice already highlighted when the pointer is at least
                    // as close to it as to the new one, which keeps the highlight from flickering
                    // where slices meet.
                    PieSeries calculator = group.Mapper as PieSeries;
                    if (calculator != null)
                    {
                        if (seriesIndex != -1 && pointIndex != -1)
                        {
                            int currentDistance = calculator.GetHitDistance(seriesIndex, pointIndex, x, y, true);
                            int newDistance = calculator.GetHitDistance(series, point, x, y, true);
                            if (currentDistance <= newDistance)
                            {
                                return;
                            }
                        }
                    }
                    // SetHighlight updates the fields, so the check at the end of the method finds
                    // no change and is skipped.
                    SetHighlight(series, point);
                }
            }
            else
            {
                // On a miss, a pie keeps its current slice while the pointer is still at distance
                // 0 from it.
                PieSeries calculator = group.Mapper as PieSeries;
                if (calculator != null)
                {
                    if (seriesIndex != -1 && pointIndex != -1)
                    {
                        if (calculator.GetHitDistance(seriesIndex, pointIndex, x, y, true) == 0)
                        {
                            return;
                        }
                    }
                }
                // Clears the highlight target; the check below then applies the change.
                pointStyle.SeriesIndex = -1;
                series = -1;
                point = -1;
            }
            // Redraws only when the target actually changed.
            if ((seriesIndex != series) || (pointIndex != point))
            {
                SetHighlight(series, point);
                NotifyChanges(false);
            }
        }

        /// <summary>
        /// The method that is called when any property is changed.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public void NotifyChanges()
        {
            // Public form with a style rebuild, used by Appearance and by child style changes.
            NotifyChanges(true);
        }

        private void NotifyChanges(bool updatePointStyle)
        {
            // Does nothing until a chart is bound.
            if (chart != null)
            {
                if (updatePointStyle)
                {
                    UpdatePointStyle();
                }
                chart.IsLayoutChanged = true;
                chart.Invalidate();
            }
        }

        private void OnChartClick(object sender, EventArgs e)
        {
            if (activation != HighlightActivationEnum.Click)
            {
                return;
            }
            // Click has no coordinates, so the cursor is read and converted to chart client
            // coordinates.
            Point position = chart.PointToClient(Control.MousePosition);
            UpdateHighlight(position.X, position.Y);
        }

        private void OnChartMouseMove(object sender, MouseEventArgs e)
        {
            if (activation != HighlightActivationEnum.MouseOver)
            {
                return;
            }
            // Only used when MouseOver is the activation mode.
            UpdateHighlight(e.X, e.Y);
        }

        /// <summary>
        /// Series hit testing is used only for line-based or filled charts; other chart types fall
        /// back to point hit testing even in Series mode.
        /// </summary>
        private bool HitTest(int x, int y, ref int series, ref int point)
        {
            if (plotElement == PlotElementEnum.Series)
            {
                if (IsLineBasedChart || IsFilledChart)
                {
                    return HitTestHighlightedSeries(x, y, ref series);
                }
            }
            return HitTestHighlightedPoint(x, y, ref series, ref point);
        }

        /// <summary>
        /// Before the general series hit test, it checks whether the pointer is still on the
        /// already highlighted series, using the enlarged highlight symbol or line. This keeps the
        /// highlight when the pointer is near it. Filled charts skip this check.
        /// </summary>
        private bool HitTestHighlightedSeries(int x, int y, ref int series)
        {
            if (group != null)
            {
                if (seriesIndex > -1 && !IsFilledChart)
                {
                    int distance = int.MaxValue;
                    int hitSeries = -1;
                    int hitPoint = -1;
                    if (group.CoordToDataIndex(x, y, CoordinateFocusEnum.XandYCoord, ref hitSeries, ref hitPoint, ref distance))
                    {
                        // Symbol tolerance uses integer division: Size 10 gives (10 + 2) / 2 = 6,
                        // so distances up to 5 still hit the highlighted series.
                        if (hitSeries == seriesIndex && pointStyle.SymbolStyle.Shape != SymbolShapeEnum.None && (pointStyle.SymbolStyle.Size + 2) / 2 > distance)
                        {
                            series = seriesIndex;
                            return true;
                        }
                    }
                    if (group.CoordToSeriesIndex(x, y, PlotElementEnum.Series, ref hitSeries, ref distance))
                    {
                        // Line tolerance works the same way: Thickness 2 gives 2, so only
                        // distances 0 and 1 keep the series.
                        if (hitSeries == seriesIndex && (pointStyle.LineStyle.Thickness + 2) / 2 > distance)
                        {
                            series = seriesIndex;
                            return true;
                        }
                    }
                }
            }
            return ChartHitTest.HitTestSeries(group, x, y, ref series);
        }

        private bool HitTestHighlightedPoint(int x, int y, ref int series, ref int point)
        {
            if (group != null)
            {
                // With a point already highlighted, it checks whether the pointer is still on that
                // point's enlarged symbol before the general hit test.
                if (seriesIndex > -1 && pointIndex > 0)
                {
                    int distance = int.MaxValue;
                    int hitSeries = -1;
                    int hitPoint = -1;
                    if (group.CoordToDataIndex(x, y, CoordinateFocusEnum.XandYCoord, ref hitSeries, ref hitPoint, ref distance))
                    {
                        if (hitSeries == seriesIndex && hitPoint == pointIndex && pointStyle.SymbolStyle.Shape != SymbolShapeEnum.None)
                        {
                            // Same tolerance as for series: Size 10 accepts distances below 6.
                            if ((pointStyle.SymbolStyle.Size + 2) / 2 > distance)
                            {
                                series = seriesIndex;
                                point = pointIndex;
                                return true;
                            }
                        }
                    }
                }
            }
            return ChartHitTest.HitTestDataPoint(group, x, y, ref series, ref point);
        }

        private bool IsLineBasedChart
        {
            get
            {
                // XY plots, polar and radar charts count as line-based for series hit testing.
                return (group.ChartType == Chart2DTypeEnum.XYPlot || group.ChartType == Chart2DTypeEnum.Polar || group.ChartType == Chart2DTypeEnum.Radar);
            }
        }

        private bool IsFilledChart
        {
            get
            {
                // Counted as filled: Area charts, 3D XY plots whose mapper has a point list, and
                // histograms whose mapper has extra series or a point list.
                bool filled = group.ChartType == Chart2DTypeEnum.Area;
                if (!filled)
                {
                    filled = group.ChartType == Chart2DTypeEnum.XYPlot && group.Is3DView && (group.Mapper != null && ((CoordinateMapper)group.Mapper).pointList != null);
                }
                if (!filled)
                {
                    filled = group.ChartType == Chart2DTypeEnum.Histogram && group.Mapper != null && (((CoordinateMapper)group.Mapper).ExtraSeries != null || ((CoordinateMapper)group.Mapper).pointList != null);
                }
                return filled;
            }
        }
    }
}
