/*
 * Holds a report-side chart series: data-binding expressions, a label script, chart type,
 * visibility, symbol settings, three styles and a hyperlink. Each public setter raises
 * OnPropertyChanged only when the stored value actually changes. Persistence goes through one
 * static props table, which registers a writer and a reader delegate per property name; empty or
 * default values are not written. A render pass is bracketed by BeginRender and EndRender, which
 * reset and then retire the label and hyperlink state. AssignFrom clones another report series,
 * CopyTo pushes the visual settings onto a document-layer series, and SetOwner makes the owning
 * chart field's font the parent of all three style fonts.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Linq;

using C1.Chart;
using C1.Win.Document;
using C1.Win.Document.FlexChart;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.FlexChart
{
    /// <summary>
    /// Represents a FlexChart series.
    /// </summary>
    public class Series : ChartNamedObject, IScriptOwner, IChartElement
    {
        /// <summary>
        /// These defaults are passed to the serializer's write calls, so a value equal to its
        /// default is left out of the output; they also feed the DefaultValue attributes on the
        /// matching properties.
        /// </summary>
        const SeriesVisibility DefaultVisibility = SeriesVisibility.Visible;
        /// <summary>
        /// A null chart type is treated as unset: ShouldSerializeChartType reports false for it, so
        /// nothing is written.
        /// </summary>
        static readonly ChartType? DefaultChartType = null;
        /// <summary>
        /// Symbol size is measured in twips, as the SymbolSize property documents; this value is
        /// both the field's starting value and the serializer's default.
        /// </summary>
        const double DefaultSymbolSize = 150f;
        const SymbolMarker DefaultSymbolMarker = SymbolMarker.Dot;

        /// <summary>
        /// Slot 0 backs YExpression and slots 1 to 3 back Y1 to Y3Expression. The array may be
        /// null, shorter than four, or contain null entries.
        /// </summary>
        private string[] _yExpressions;
        private string _dataSourceName;
        private string _xExpression;
        /// <summary>
        /// The label is a script-capable string whose host is this series.
        /// </summary>
        private ScriptStringValue _label;
        private ChartType? _chartType = DefaultChartType;
        private SeriesVisibility _visibility;
        private double _symbolSize = DefaultSymbolSize;
        private SymbolMarker _symbolMarker;
        private ChartStyle _style;
        private ChartStyle _altStyle;
        private ChartStyle _symbolStyle;
        private ReportHyperlink _hyperlink;

        /// <summary>
        /// Initializes a new instance of the Series class.
        /// </summary>
        public Series()
        {
            // The label and hyperlink are created once here and then kept for the object's
            // lifetime. Later assignments and deserialization write into these same instances
            // rather than replacing them, so their Host and Owner links survive.
            _label = new ScriptStringValue() { Host = this };
            // All three styles are owned by this series. Their fonts have no parent until SetOwner
            // links them to the chart field's font.
            _style = new ChartStyle(this, null);
            _altStyle = new ChartStyle(this, null);
            _symbolStyle = new ChartStyle(this, null);
            _hyperlink = new ReportHyperlink() { Owner = this };
        }

        #region object model
        /// <summary>
        /// An empty string counts as unset, exactly like null.
        /// </summary>
        internal bool ShouldSerializeDataSourceName()
        {
            return string.IsNullOrEmpty(_dataSourceName) == false;
        }

        internal bool ShouldSerializeXExpression()
        {
            return string.IsNullOrEmpty(_xExpression) == false;
        }

        /// <summary>
        /// Unlike the XExpression setter, this clears the field without raising OnPropertyChanged.
        /// </summary>
        internal void ResetXExpression()
        {
            _xExpression = null;
        }

        /// <summary>
        /// Both a null array and a zero-length array mean there is nothing to save, matching
        /// HasYExpressions and the YExpressions writer.
        /// </summary>
        internal bool ShouldSerializeYExpressions()
        {
            return _yExpressions != null && _yExpressions.Length > 0;
        }

        internal void ResetYExpressions()
        {
            _yExpressions = null;
        }

        internal bool ShouldSerializeChartType()
        {
            return _chartType != null;
        }

        internal void ResetChartType()
        {
            _chartType = null;
        }

        /// <summary>
        /// Each style decides for itself whether it holds anything worth saving; the Reset methods
        /// below likewise delegate to the style or hyperlink.
        /// </summary>
        internal bool ShouldSerializeStyle()
        {
            return _style.ShouldSerialize();
        }

        internal void ResetStyle()
        {
            _style.Reset();
        }

        internal bool ShouldSerializeAltStyle()
        {
            return _altStyle.ShouldSerialize();
        }

        internal void ResetAltStyle()
        {
            _altStyle.Reset();
        }

        internal bool ShouldSerializeSymbolStyle()
        {
            return _symbolStyle.ShouldSerialize();
        }

        internal void ResetSymbolStyle()
        {
            _symbolStyle.Reset();
        }

        internal bool ShouldSerializeHyperlink()
        {
            return _hyperlink.ShouldSerialize();
        }

        internal void ResetHyperlink()
        {
            _hyperlink.Reset();
        }
        #endregion object model

        #region overrides
        /// <summary>
        /// Every Series returns the same static table, so property registration runs once per type,
        /// not once per instance.
        /// </summary>
        internal override IC1PropsTable GetPropsTable()
        {
            return propsTable;
        }

        private static readonly SeriesPropsTable<Series> propsTable = new SeriesPropsTable<Series>();

        /// <summary>
        /// The table is generic over T : Series so a derived series type can build one with these
        /// entries plus its own. The name-related entries come from the base table.
        /// </summary>
        internal class SeriesPropsTable<T> : ChartNamedObject.NamedObjectPropsTable<T> where T : Series
        {
            public SeriesPropsTable()
            {
                // The reader always replaces the array with what it reads. An empty collection in
                // the stream therefore yields a zero-length array, not null, and
                // ShouldSerializeYExpressions still reports false for it.
                RegisterProp("YExpressions", (C1WriterBase w, T o) => { if (o._yExpressions != null && o._yExpressions.Length > 0) { w.WriteCollection("YExpressions", o._yExpressions, false, false, false, true); } }, (C1ReaderBase r, T o) => { var expressions = new List<string>(); r.ReadCollection(expressions, null); o._yExpressions = expressions.ToArray(); });

                // The readers here assign the fields directly, bypassing the setters, so loading
                // never raises OnPropertyChanged.
                RegisterProp("DataSourceName", (C1WriterBase w, T o) => { w.WriteIfNotNullOrEmpty("DataSourceName", o._dataSourceName); }, (C1ReaderBase r, T o) => { o._dataSourceName = r.ReadString(); });

                RegisterProp("XExpression", (C1WriterBase w, T o) => { w.WriteIfNotNullOrEmpty("XExpression", o._xExpression); }, (C1ReaderBase r, T o) => { o._xExpression = r.ReadString(); });

                // The label is read into the existing instance, which keeps its Host link to this
                // series.
                RegisterProp("Label", (C1WriterBase w, T o) => { if (o._label.ShouldSerialize(null)) { w.WriteObject("Label", o._label, false, false); } }, (C1ReaderBase r, T o) => { r.ReadObject(o._label, null); });

                // A null chart type is skipped on write; on read it is restored as a nullable
                // enum, so an absent or null value stays null.
                RegisterProp("ChartType", (C1WriterBase w, T o) => { if (o.ShouldSerializeChartType()) { w.WriteNullableEnum<C1.Chart.ChartType>("ChartType", o._chartType); } }, (C1ReaderBase r, T o) => { o._chartType = r.ReadNullableEnum<C1.Chart.ChartType>(); });

                // WriteEnum receives the default, so the writer can omit a value equal to Visible.
                RegisterProp("Visibility", (C1WriterBase w, T o) => { w.WriteEnum("Visibility", o._visibility, DefaultVisibility); }, (C1ReaderBase r, T o) => { o._visibility = r.ReadEnum<SeriesVisibility>(); });

                RegisterProp("SymbolSize", (C1WriterBase w, T o) => { w.WriteDouble("SymbolSize", o._symbolSize, DefaultSymbolSize); }, (C1ReaderBase r, T o) => { o._symbolSize = r.ReadDouble(); });

                RegisterProp("SymbolMarker", (C1WriterBase w, T o) => { w.WriteEnum("SymbolMarker", o._symbolMarker, DefaultSymbolMarker); }, (C1ReaderBase r, T o) => { o._symbolMarker = r.ReadEnum<SymbolMarker>(); });

                // All three styles and the hyperlink are read into their existing objects, which
                // keeps their owner and parent-font wiring intact.
                RegisterProp("Style", (C1WriterBase w, T o) => { if (o.ShouldSerializeStyle()) { w.WriteObject("Style", o._style, false, false); } }, (C1ReaderBase r, T o) => { r.ReadObject(o._style, null); });

                RegisterProp("AltStyle", (C1WriterBase w, T o) => { if (o.ShouldSerializeAltStyle()) { w.WriteObject("AltStyle", o._altStyle, false, false); } }, (C1ReaderBase r, T o) => { r.ReadObject(o._altStyle, null); });

                RegisterProp("SymbolStyle", (C1WriterBase w, T o) => { if (o.ShouldSerializeSymbolStyle()) { w.WriteObject("SymbolStyle", o._symbolStyle, false, false); } }, (C1ReaderBase r, T o) => { r.ReadObject(o._symbolStyle, null); });

                RegisterProp("Hyperlink", (C1WriterBase w, T o) => { if (o.ShouldSerializeHyperlink()) { w.WriteObject("Hyperlink", o._hyperlink, false, false); } }, (C1ReaderBase r, T o) => { r.ReadObject(o._hyperlink, null); });
            }
        }

        /// <summary>
        /// Returns null both when the array is null and when the index is past its end. For
        /// example, with a two-element array, index 3 gives null.
        /// </summary>
        private string GetYExpression(int index)
        {
            if (_yExpressions != null && _yExpressions.Length > index)
            {
                return _yExpressions[index];
            }
            return null;
        }

        /// <summary>
        /// Grows the array to exactly index + 1 and copies the existing entries across. For
        /// example, setting Y3 (index 3) on a one-element array builds a four-element array with
        /// slot 0 copied, slots 1 and 2 null, and slot 3 set.
        /// </summary>
        private void SetYExpression(int index, string value)
        {
            if (_yExpressions == null)
            {
                _yExpressions = new string[index + 1];
            }
            else if (_yExpressions.Length <= index)
            {
                string[] expressions = new string[index + 1];
                for (int i = 0; i < _yExpressions.Length; i++)
                {
                    expressions[i] = _yExpressions[i];
                }
                _yExpressions = expressions;
            }

            // String inequality compares content, so assigning the same text does not notify. The
            // array may still have been grown above even when no change is reported.
            if (_yExpressions[index] != value)
            {
                _yExpressions[index] = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Called before a render pass: it invalidates the label's evaluated state and refreshes
        /// the hyperlink. It is virtual, so derived series can extend the per-pass setup.
        /// </summary>
        internal virtual void BeginRender()
        {
            _label.Invalidate();
            _hyperlink.Refresh();
        }

        /// <summary>
        /// The counterpart to BeginRender after a pass: it marks the label stale and deactivates
        /// the hyperlink.
        /// </summary>
        internal virtual void EndRender()
        {
            _label.MarkStale();
            _hyperlink.Deactivate();
        }

        /// <summary>
        /// The base call has to run first, because Field reads the new Owner. If the series is not
        /// inside a SeriesCollection attached to a chart field, all three style fonts get a null
        /// parent.
        /// </summary>
        protected override void SetOwner(object value)
        {
            base.SetOwner(value);
            FontHolder font = Field == null ? null : Field.Font;
            _style.Font.ParentFont = font;
            _altStyle.Font.ParentFont = font;
            _symbolStyle.Font.ParentFont = font;
        }

        /// <summary>
        /// Returns a fresh series with default settings, which AssignFrom can then fill from
        /// another series.
        /// </summary>
        public override object CreateSame()
        {
            return new Series();
        }

        /// <summary>
        /// A source that is not a Series is ignored without error, and copying raises no change
        /// notification.
        /// </summary>
        public override void AssignFrom(object source)
        {
            Series s = source as Series;
            if (s == null)
            {
                return;
            }

            // The shallow clone is enough to make the two series independent, because the string
            // elements are immutable. Growing or editing one series' expressions therefore cannot
            // affect the other.
            _yExpressions = s._yExpressions == null ? null : (string[])s._yExpressions.Clone();
            _dataSourceName = s._dataSourceName;
            _xExpression = s._xExpression;
            // The label, styles and hyperlink copy their contents into this series' existing
            // objects, keeping this series as their host and owner.
            _label.AssignFrom(s._label);

            _chartType = s._chartType;
            _visibility = s._visibility;
            _symbolSize = s._symbolSize;
            _symbolMarker = s._symbolMarker;

            _style.AssignFrom(s._style);
            _altStyle.AssignFrom(s._altStyle);
            _symbolStyle.AssignFrom(s._symbolStyle);
            _hyperlink.AssignFrom(s._hyperlink);
        }

        /// <summary>
        /// Copies only chart type, styles, marker, size and visibility. The expressions, data
        /// source, label and hyperlink stay on the report side. Styles are written into the
        /// destination's existing style objects.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual void CopyTo(C1.Win.Document.FlexChart.Series dst)
        {
            dst.ChartType = _chartType;
            _style.CopyTo(dst.Style);
            _altStyle.CopyTo(dst.AltStyle);
            _symbolStyle.CopyTo(dst.SymbolStyle);
            dst.SymbolMarker = _symbolMarker;
            dst.SymbolSize = _symbolSize;
            dst.Visibility = _visibility;
        }
        #endregion

        #region public
        /// <summary>
        /// Resolved on every read through two ownership steps: this series' owner must be a
        /// SeriesCollection, and that collection's owner must be a FlexChartFieldBase. Otherwise
        /// the result is null.
        /// </summary>
        public override FlexChartFieldBase Field
        {
            get
            {
                SeriesCollection panes = Owner as SeriesCollection;
                if (panes != null)
                {
                    return panes.Owner as FlexChartFieldBase;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets/sets the series's data source. The default is to use the chart's data source.
        /// </summary>
        [C1Category("Data")]
        [C1Description("FlexChartSeries.DataSource", "The series's data source. The default is to use the chart's data source.")]
        public string DataSourceName
        {
            get
            {
                return _dataSourceName;
            }
            set
            {
                // Ordinal string equality; an unchanged value returns early without notifying.
                if (_dataSourceName == value)
                {
                    return;
                }

                _dataSourceName = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets/sets the expression used to obtain X data.
        /// </summary>
        [C1Category("Data")]
        [C1Description("FlexChartSeries.XExpression", "Specifies an expression used to obtain X data.")]
        public string XExpression
        {
            get
            {
                return _xExpression;
            }
            set
            {
                if (_xExpression == value)
                {
                    return;
                }

                _xExpression = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets whether the series uses Y expressions.
        /// </summary>
        [Browsable(false)]
        public bool HasYExpressions
        {
            // This can be true even when YExpression is null. For example, setting only
            // Y1Expression on a series with no expressions leaves the array as [null, "expr"].
            get { return _yExpressions != null && _yExpressions.Length > 0; }
        }

        /// <summary>
        /// Gets/sets an array of expressions used to obtain series Y data.
        /// </summary>
        public string[] YExpressions
        {
            get
            {
                return _yExpressions;
            }
            set
            {
                // Compares array references, not contents, and stores the given array without
                // copying it. The caller's array and this series therefore share their elements.
                if (_yExpressions == value)
                {
                    return;
                }

                _yExpressions = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets/sets the expression used to obtain series Y data.
        /// </summary>
        [C1Category("Data")]
        [C1Description("FlexChartSeries.YExpression", "Specifies an expression used to obtain Y data.")]
        public string YExpression
        {
            // Reads and writes slot 0; the Y1, Y2 and Y3 properties below do the same for slots 1,
            // 2 and 3.
            get { return GetYExpression(0); }
            set { SetYExpression(0, value); }
        }

        /// <summary>
        /// Gets/sets the expression used to obtain series Y1 data for Hi-Lo, Hi-Lo-Open-Close, Candle and Bubble series.
        /// </summary>
        [C1Category("Additional")]
        [C1Description("FlexChartSeries.Y1Expression", "Specifies an expression used to obtain Y1 data for Hi-Lo, Hi-Lo-Open-Close, Candle and Bubble charts.")]
        public string Y1Expression
        {
            get { return GetYExpression(1); }
            set { SetYExpression(1, value); }
        }

        /// <summary>
        /// Gets/sets the expression used to obtain series Y2 data for Hi-Lo, Hi-Lo-Open-Close and Candle series.
        /// </summary>
        [C1Category("Additional")]
        [C1Description("FlexChartSeries.Y2Expression", "Specifies an expression used to obtain Y2 data for Hi-Lo, Hi-Lo-Open-Close and Candle charts.")]
        public string Y2Expression
        {
            get { return GetYExpression(2); }
            set { SetYExpression(2, value); }
        }

        /// <summary>
        /// Gets/sets the expression used to obtain series Y3 data for Hi-Lo, Hi-Lo-Open-Close and Candle series.
        /// </summary>
        [C1Category("Additional")]
        [C1Description("FlexChartSeries.Y3Expression", "Specifies an expression used to obtain Y3 data for Hi-Lo, Hi-Lo-Open-Close and Candle charts.")]
        public string Y3Expression
        {
            get { return GetYExpression(3); }
            set { SetYExpression(3, value); }
        }

        /// <summary>
        /// The ScriptStringValue which returns series label.
        /// </summary>
        [C1Category("Data")]
        [C1Description("FlexChartSeries.Label", "Text or expression yielding the label of the series.")]
        public ScriptStringValue Label
        {
            get { return _label; }
            set
            {
                // The same reference exits early. Otherwise the value is taken into the existing
                // label object, and the change is raised only when TryAssign reports success.
                if (_label == value)
                {
                    return;
                }

                if (_label.TryAssign(value))
                {
                    OnPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Gets the series style.
        /// </summary>
        [C1Category("Appearance")]
        [C1Description("FlexChartSeries.Style", "Specifies the series style.")]
        public ChartStyle Style { get { return _style; } }
        /// <summary>
        /// Gets the series alternative style.
        /// </summary>
        [C1Category("Appearance")]
        [C1Description("FlexChartSeries.AltStyle", "Specifies the series alternative style.")]
        public ChartStyle AltStyle { get { return _altStyle; } }

        /// <summary>
        /// Gets/sets the series chart type.
        /// </summary>
        [C1Category("Chart")]
        [C1Description("FlexChartSeries.ChartType", "Specifies the series chart type.")]
        public ChartType? ChartType
        {
            get { return _chartType; }
            set
            {
                // Lifted nullable comparison: null against null counts as equal, and null against
                // any chart type counts as a change.
                if (_chartType == value)
                {
                    return;
                }

                _chartType = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets/sets whether and how the series is displayed on the chart legend.
        /// </summary>
        [DefaultValue(DefaultVisibility)]
        [C1Category("Appearance")]
        [C1Description("FlexChartSeries.Visibility", "Specifies the series visibility.")]
        public SeriesVisibility Visibility
        {
            get { return _visibility; }
            set
            {
                if (_visibility == value)
                {
                    return;
                }

                _visibility = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets the series symbol style.
        /// </summary>
        [C1Category("Symbol")]
        [C1Description("FlexChartSeries.SymbolStyle", "Specifies the series symbol style.")]
        public ChartStyle SymbolStyle { get { return _symbolStyle; } }

        /// <summary>
        /// Gets/sets the size (in twips) of the symbols used to render this series.
        /// </summary>
        [DefaultValue(DefaultSymbolSize)]
        [C1Category("Symbol")]
        [C1Description("FlexChartSeries.SymbolSize", "Specifies the size (in twips) of the symbols used to render this Series.")]
        public double SymbolSize
        {
            get
            {
                return _symbolSize;
            }
            set
            {
                // Exact double comparison, so even a tiny difference counts as a change and
                // notifies.
                if (_symbolSize == value)
                {
                    return;
                }

                _symbolSize = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the shape of marker to use for each data point in the series.
        /// </summary>
        [DefaultValue(DefaultSymbolMarker)]
        [C1Category("Symbol")]
        [C1Description("FlexChartSeries.SymbolMarker", "Specifies the shape of marker to use for each data point in the series.")]
        public SymbolMarker SymbolMarker
        {
            get { return _symbolMarker; }
            set
            {
                if (_symbolMarker == value)
                {
                    return;
                }

                _symbolMarker = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets the hyperlink associated with the series.
        /// </summary>
        [C1Category("Navigation")]
        [C1Description("FlexChartSeries.Hyperlink", "The hyperlink associated with the series.")]
        public ReportHyperlink Hyperlink
        {
            // Always returns the instance created in the constructor.
            get
            {
                return _hyperlink;
            }
            set
            {
            }
        }
        #endregion

        #region IScriptOwner
        /// <summary>
        /// Any change reported by a hosted script value, such as the label, surfaces as a property
        /// change of this series, whatever the sender.
        /// </summary>
        void IScriptOwner.NotifyChanged(object sender) { OnPropertyChanged(); }
        ScriptEngine.ReportScriptContextBase IScriptOwner.ScriptContext 
        {
            get
            {
                // Scripts evaluate in the parent report's ScopeStack. A series not attached to a
                // report has no context and returns null.
                BraneLia report = ParentReport;
                if(report != null)
                {
                    return report.ScopeStack;
                }

                return null;
            }
        }
        #endregion
    }

    /// <summary>
    /// Represents a collection of series.
    /// </summary>
    public class SeriesCollection : NamedCollection<Series>
    {
        /// <summary>
        /// Initializes a new instance of the SeriesCollection class.
        /// </summary>
        public SeriesCollection() { }
    }
}
