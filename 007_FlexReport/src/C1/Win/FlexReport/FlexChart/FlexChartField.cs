/*
 * Defines the report fields that draw charts: a base holding the font, titles, legend, options and
 * series, and FlexChartField, which adds axes and data labels. When the report lays out a field,
 * CreateRenderObject attaches a render chart and its fragment to the section. BuildModel then
 * copies each part's settings and every series into the chart model. ComputeValues walks the
 * records of either the field's own data source or the current data scope, adding one category per
 * record and one value per series per record. AssignFrom copies settings between fields, and the
 * nested props tables register how each part is written and read.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using C1.Chart;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.FlexChart
{
    /// <summary>
    /// A part of a chart field (title, legend, series...): it knows the field it belongs to.
    /// </summary>
    public interface IChartElement
    {
        /// <summary>
        /// Lets any chart part reach the field that owns it; the field itself answers with this.
        /// </summary>
        FlexChartFieldBase Field { get; }
    }

    /// <summary>
    /// Base of the chart fields: the parts every chart has (titles, legend, data labels, options,
    /// series) and the data the series are computed from.
    /// </summary>
    public abstract class FlexChartFieldBase : FieldBase, IChartElement
    {
        /// <summary>
        /// Font holder whose edits raise the field's property change; its parent font is set from
        /// the report in ParentReport's setter.
        /// </summary>
        private readonly FontHolder font;
        private readonly ChartTitle header;
        private readonly ChartTitle footer;
        private readonly Legend legend;
        private readonly ChartOptions options;
        private readonly SeriesCollection series;
        private string dataSourceName;
        private ChartType chartType = ChartType.Column;

        /// <summary>
        /// Every part is built with this as its owner, so each part can reach the field.
        /// </summary>
        protected FlexChartFieldBase()
        {
            // The cast selects the constructor overload taking a parent FontHolder, here none; the
            // parent is set once the field joins a report.
            font = new FontHolder((FontHolder)null);
            font.PropertyChanged += (s, e) => OnPropertyChanged();
            header = new ChartTitle(this);
            footer = new ChartTitle(this);
            legend = new Legend(this);
            options = new ChartOptions(this);
            series = new SeriesCollection { Owner = this };
        }

        FlexChartFieldBase IChartElement.Field => this;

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
                // A null report leaves the font with no parent font.
                font.ParentFont = value?.Font;
            }
        }

        /// <summary>Gets or sets the font the chart's texts use unless they set their own.</summary>
        [C1Category("Appearance")]
        public FontHolder Font
        {
            get { return font; }
            // Copies values into the existing holder instead of replacing it, so the handler added
            // in the constructor and the parent link stay in place.
            set { font.Assign(value); }
        }

        /// <summary>Gets the title shown above the chart.</summary>
        [C1Category("Appearance")]
        public ChartTitle Header => header;

        /// <summary>Gets the title shown below the chart.</summary>
        [C1Category("Appearance")]
        public ChartTitle Footer => footer;

        /// <summary>Gets the legend.</summary>
        [C1Category("Appearance")]
        public Legend Legend => legend;

        /// <summary>Gets the options of the chart types.</summary>
        [C1Category("Appearance")]
        public ChartOptions Options => options;

        /// <summary>Gets the series.</summary>
        [C1Category("Data")]
        public SeriesCollection Series => series;

        /// <summary>
        /// Gets or sets the name of the data source the chart takes its values from; empty: the
        /// records of the section instance the chart is printed in (the report's data).
        /// </summary>
        [C1Category("Data")]
        [DefaultValue(null)]
        public string DataSourceName
        {
            get { return dataSourceName; }
            set
            {
                // An equal value returns early, so no property change is raised.
                if (dataSourceName == value)
                    return;
                dataSourceName = value;
                OnPropertyChanged();
            }
        }

        /// <summary>Gets or sets the chart type of the series that do not set their own.</summary>
        [C1Category("Appearance")]
        [DefaultValue(ChartType.Column)]
        public ChartType ChartType
        {
            get { return chartType; }
            set
            {
                if (chartType == value)
                    return;
                chartType = value;
                OnPropertyChanged();
            }
        }

        public override void AssignFrom(ReportObject source, bool assignName)
        {
            base.AssignFrom(source, assignName);
            FlexChartFieldBase f = source as FlexChartFieldBase;
            // A source that is not a chart field only gets the base field's settings copied.
            if (f == null)
                return;
            font.Assign(f.font);
            header.AssignFrom(f.header);
            footer.AssignFrom(f.footer);
            legend.AssignFrom(f.legend);
            options.AssignFrom(f.options);
            // Each series is rebuilt with CreateSame plus AssignFrom, so the two fields never
            // share Series objects; the name is copied separately.
            series.Clear();
            foreach (Series s in f.series)
            {
                Series copy = (Series)s.CreateSame();
                copy.AssignFrom(s);
                copy.Name = s.Name;
                series.Add(copy);
            }
            // Backing fields are set directly, so these copies raise no property change.
            dataSourceName = f.dataSourceName;
            chartType = f.chartType;
        }

        #region Rendering

        /// <summary>
        /// Builds one render chart for a section instance and adds both the chart and its fragment
        /// to the section's area.
        /// </summary>
        internal override FieldLayoutItem CreateRenderObject(SubSectionLayout section)
        {
            FlexChartLayoutItem item = new FlexChartLayoutItem(this);
            RenderFlexChart chart = new RenderFlexChart();
            item.FlexChart = chart;
            item.FlexChartFragment = new RenderFlexChartFragment(chart);
            section.Area.ChildObjects.Add(chart);
            section.AreaFragment.ChildFragments.Add(item.FlexChartFragment);
            // Never splitting keeps the chart whole instead of breaking it across pages or
            // columns.
            item.VerticalSplit = SplitBehavior.Never;
            item.HorizontalSplit = SplitBehavior.Never;
            BuildModel(chart.Chart);
            ApplyRenderStyle(item);
            return item;
        }

        internal override void ApplyRenderStyle(FieldLayoutItem item)
        {
            // The style is built only the first time and kept in StyleCache; later render items
            // reuse it as their parent style.
            if (StyleCache.Style == null)
            {
                RenderStateBase style = new RenderStateBase();
                ApplyStyle(style);
                StyleCache.SetRelevantStyle(style);
            }
            item.Render.Style.Parents = StyleCache.Style;
        }

        /// <summary>
        /// Fills the chart model of the render object: the settings of the parts, then the values
        /// of the series computed over the records.
        /// </summary>
        internal virtual void BuildModel(C1.Win.Document.FlexChart.ChartModel model)
        {
            model.ChartType = chartType;
            model.Font = font.Font;
            header.CopyTo(model.Header);
            footer.CopyTo(model.Footer);
            legend.CopyTo(model.Legend);
            options.CopyTo(model.Options);
            // Keeps the series in the order their copies were added to model.Series; ComputeValues
            // pairs them by index k.
            var shown = new List<Series>();
            foreach (Series s in series)
            {
                var dst = new C1.Win.Document.FlexChart.Series { Name = s.Name };
                // The label is evaluated between BeginRender and EndRender, and finally guarantees
                // EndRender even if evaluation throws.
                s.BeginRender();
                try
                {
                    string label = s.Label.Value;
                    // A non-empty label replaces the name: a series named Series1 whose label
                    // gives Sales appears as Sales.
                    if (!string.IsNullOrEmpty(label))
                        dst.Name = label;
                }
                finally
                {
                    s.EndRender();
                }
                s.CopyTo(dst);
                model.Series.Add(dst);
                shown.Add(s);
            }
            // Without a report, the model gets settings and empty series but no categories or
            // values.
            if (ParentReport != null)
                ComputeValues(model, shown);
        }

        /// <summary>
        /// Picks the records to walk, evaluates the X expression and every Y expression per record,
        /// then restores the data scope.
        /// </summary>
        private void ComputeValues(C1.Win.Document.FlexChart.ChartModel model, List<Series> shown)
        {
            BraneLia report = ParentReport;
            ScriptExecutor executor = report.ScopeStack;
            DataSource own = null;
            // An unknown name leaves own null, so the current data scope is used, as when no name
            // is set.
            if (!string.IsNullOrEmpty(dataSourceName))
            {
                int i = report.DataSources.IndexByName(dataSourceName);
                if (i >= 0)
                    own = report.DataSources[i];
            }
            DataHandler handler;
            bool opened = false;
            // Only a named source other than the report's first one gets its own scope; naming the
            // first source behaves like naming none.
            if (own != null && !ReferenceEquals(own, report.DataSources[0]))
            {
                // The source is opened here only if it had no handler, and opened remembers to
                // close it afterwards.
                if (own.DataHandler == null)
                {
                    own.Open(null);
                    opened = true;
                }
                handler = own.DataHandler;
                // If opening yields no handler, nothing is computed and no scope was pushed.
                if (handler == null)
                    return;
                // Pushing the scope makes the expressions evaluate against this source's current
                // record.
                executor.PushDataScope(new HandlerDataScope(handler, own, own.Name));
            }
            else
            {
                // Otherwise the records of the enclosing scope are used; with no scope or handler,
                // no values are added.
                handler = executor.DataScope?.DataHandler;
                if (handler == null)
                    return;
            }
            try
            {
                using (new DataHandlerScope(handler))
                {
                    // Categories come from the first series' X expression only and are shared by
                    // all series.
                    string xExpression = shown.Count > 0 ? shown[0].XExpression : null;
                    // Three records and two series give three categories and three values in each
                    // series, so values line up with categories by position.
                    for (handler.MoveFirst(); !handler.EOF(); handler.MoveNext())
                    {
                        object x = executor.EvaluateText(xExpression);
                        // A null X still adds an empty category, keeping categories aligned with
                        // the values.
                        model.Categories.Add(x == null ? string.Empty : executor.ValueToString(x));
                        for (int k = 0; k < shown.Count; k++)
                        {
                            model.Series[k].Values.Add(executor.EvaluateDouble(shown[k].YExpression));
                        }
                    }
                }
            }
            finally
            {
                // Same test as before the push, so the scope is popped only when pushed and the
                // source closed only when opened here.
                if (own != null && !ReferenceEquals(own, report.DataSources[0]))
                {
                    executor.PopDataScope();
                    if (opened)
                        own.Close();
                }
            }
        }

        #endregion

        #region Serialization

        /// <summary>
        /// Generic over T so a derived field's table registers these entries plus its own.
        /// </summary>
        internal class FlexChartFieldBaseProps<T> : PropertyTableBase<T> where T : FlexChartFieldBase
        {
            public FlexChartFieldBaseProps()
            {
                // Each part is written only when it has something to save, and read back into the
                // existing readonly instance.
                RegisterProp("Font",
                    (w, o) => { if (o.font.ShouldSerialize()) FontSerializer.Write(w, "Font", o.font); },
                    (r, o) => FontSerializer.Read(r, o.font));
                RegisterProp("Header",
                    (w, o) => { if (o.header.ShouldSerialize()) w.WriteObject("Header", o.header, false, false); },
                    (r, o) => r.ReadObject(o.header, null));
                RegisterProp("Footer",
                    (w, o) => { if (o.footer.ShouldSerialize()) w.WriteObject("Footer", o.footer, false, false); },
                    (r, o) => r.ReadObject(o.footer, null));
                RegisterProp("Legend",
                    (w, o) => { if (o.legend.ShouldSerialize()) w.WriteObject("Legend", o.legend, false, false); },
                    (r, o) => r.ReadObject(o.legend, null));
                RegisterProp("Options",
                    (w, o) => { if (o.options.ShouldSerialize()) w.WriteObject("Options", o.options, false, false); },
                    (r, o) => r.ReadObject(o.options, null));
                // An empty series collection is not written at all.
                RegisterProp("Series",
                    (w, o) => { if (o.series.Count > 0) w.WriteCollection("Series", o.series, false, false, false, true); },
                    (r, o) => r.ReadCollection(o.series, null));
                RegisterProp("DataSourceName",
                    (w, o) => w.WriteIfNotNullOrEmpty("DataSourceName", o.dataSourceName),
                    (r, o) => o.dataSourceName = r.ReadString());
                // Column is passed as the default, matching the field's initial value and its
                // DefaultValue attribute.
                RegisterProp("ChartType",
                    (w, o) => w.WriteEnum("ChartType", o.chartType, ChartType.Column),
                    (r, o) => o.chartType = r.ReadEnum<ChartType>());
            }
        }

        #endregion
    }

    /// <summary>
    /// Represents a field that shows a chart (columns, bars, lines, areas or points) of values
    /// computed from the report's data: one series per expression, one category per record.
    /// </summary>
    public class FlexChartField : FlexChartFieldBase
    {
        /// <summary>
        /// Axes and data label are created with this field as owner and never replaced.
        /// </summary>
        private readonly AxisX axisX;
        private readonly AxisY axisY;
        private readonly DataLabel dataLabel;

        /// <summary>
        /// Initializes a new instance of the <see cref="FlexChartField"/> class.
        /// </summary>
        public FlexChartField()
        {
            axisX = new AxisX(this);
            axisY = new AxisY(this);
            dataLabel = new DataLabel(this);
        }

        /// <summary>Gets the horizontal axis (the categories).</summary>
        [C1Category("Appearance")]
        public AxisX AxisX => axisX;

        /// <summary>Gets the vertical axis (the values).</summary>
        [C1Category("Appearance")]
        public AxisY AxisY => axisY;

        /// <summary>Gets the labels shown at the data points.</summary>
        [C1Category("Appearance")]
        public DataLabel DataLabel => dataLabel;

        protected internal override ReportObject CreateSame()
        {
            return new FlexChartField();
        }

        /// <summary>
        /// Beyond the base copy, only the data label is copied here.
        /// </summary>
        public override void AssignFrom(ReportObject source, bool assignName)
        {
            base.AssignFrom(source, assignName);
            FlexChartField f = source as FlexChartField;
            if (f == null)
                return;
            dataLabel.AssignFrom(f.dataLabel);
        }

        /// <summary>
        /// The base fills the common parts and values first; the data label settings are then
        /// copied on top.
        /// </summary>
        internal override void BuildModel(C1.Win.Document.FlexChart.ChartModel model)
        {
            base.BuildModel(model);
            dataLabel.CopyTo(model.DataLabel);
        }

        /// <summary>
        /// One static table is shared by every FlexChartField instance.
        /// </summary>
        private static readonly FlexChartFieldProps props = new FlexChartFieldProps();

        internal override IC1PropsTable GetPropsTable()
        {
            return props;
        }

        /// <summary>
        /// Adds the data label entry to the base entries, written only when it has something to
        /// save.
        /// </summary>
        private class FlexChartFieldProps : FlexChartFieldBaseProps<FlexChartField>
        {
            public FlexChartFieldProps()
            {
                RegisterProp("DataLabel",
                    (w, o) => { if (o.dataLabel.ShouldSerialize()) w.WriteObject("DataLabel", o.dataLabel, false, false); },
                    (r, o) => r.ReadObject(o.dataLabel, null));
            }
        }
    }

    /// <summary>
    /// Base of the chart axes: the defaults each axis gives (where it is drawn, its tick marks,
    /// its direction).
    /// </summary>
    public abstract class Axis : ChartObject, IChartElement
    {
        /// <summary>
        /// The internal constructor means axes are only created for a FlexChartField, which becomes
        /// the owner.
        /// </summary>
        internal Axis(FlexChartField field)
        {
            Owner = field;
        }

        /// <summary>
        /// Default position, tick mark, orientation and direction are virtual so each axis kind can
        /// give its own; the base gives bottom, outside ticks, horizontal and not inverted.
        /// </summary>
        internal virtual Position DefaultPosition()
        {
            return Position.Bottom;
        }

        internal virtual TickMark DefaultTickMark()
        {
            return TickMark.Outside;
        }

        internal virtual bool IsVertical()
        {
            return false;
        }

        internal virtual bool IsInverted()
        {
            return false;
        }

        /// <summary>
        /// The owner cast yields null if the owner is not a chart field.
        /// </summary>
        public override FlexChartFieldBase Field => Owner as FlexChartFieldBase;

        /// <summary>
        /// Empty table shared by all axes, returned by GetPropsTable.
        /// </summary>
        private static readonly C1PropsTable<Axis> props = new C1PropsTable<Axis>();

        internal override IC1PropsTable GetPropsTable()
        {
            return props;
        }
    }
}
