/*
 * Holds the report-side settings of a chart data label (content text, border and connecting-line
 * flags, an offset, and a text style and a border style) and moves them along three paths. The
 * nested props table writes and reads them by name, AssignFrom copies them from another label, and
 * CopyTo pushes them into a C1.Win.Document.FlexChart data label. The ShouldSerialize and Reset
 * members share one idea of "default": null or empty content, both flags false, zero offset, and
 * styles whose own ShouldSerialize is false. Each public setter raises OnPropertyChanged only when
 * the new value differs from the stored one.
 */
using C1.Chart;
using C1.Win.Document;
using C1.Win.Document.FlexChart;
using C1.Win.Document.Serialization;
using System.ComponentModel;
using CoreDataLabelBase = C1.Win.Document.FlexChart.DataLabelBase;

namespace C1.Win.FlexReport.FlexChart
{
    /// <summary>
    /// Abstract base class for data label elements.
    /// </summary>
    public abstract class DataLabelBase : ChartObject, IChartElement
    {
        #region fields

        /// <summary>
        /// These constants feed the [DefaultValue] attributes and are also passed as the default to
        /// the writer calls in the props table.
        /// </summary>
        private const bool DefaultBorder = false;
        private const bool DefaultConnectingLine = false;
        private const double DefaultOffset = 0.0;

        private string _content;
        private bool _border;
        private bool _connectingLine;
        private double _offset;

        /// <summary>
        /// Both styles are created once in the constructor and never reassigned; copying and
        /// reading change them in place, so references obtained from Style and BorderStyle stay
        /// current.
        /// </summary>
        private ChartStyle _style;
        private ChartStyle _borderStyle;

        #endregion fields

        #region ctor
        /// <summary>
        /// The axis font seeds both styles (none with a null axis); both styles take this label as
        /// their owner.
        /// </summary>
        internal DataLabelBase(FlexChartFieldBase axis)
        {
            Owner = axis;
            _style = new ChartStyle(this, axis != null ? axis.Font : null);
            _borderStyle = new ChartStyle(this, axis != null ? axis.Font : null);
        }
        #endregion ctor

        #region internal
        /// <summary>
        /// An empty string counts as no content, so both null and "" are skipped when writing.
        /// </summary>
        internal bool ShouldSerializeContent()
        {
            return !string.IsNullOrEmpty(_content);
        }
        internal void ResetContent()
        {
            _content = null;
        }
        internal bool ShouldSerializeStyle()
        {
            return this._style.ShouldSerialize();
        }
        internal void ResetStyle()
        {
            this._style.Reset();
        }
        internal bool ShouldSerializeBorderStyle()
        {
            return this._borderStyle.ShouldSerialize();
        }
        internal void ResetBorderStyle()
        {
            this._borderStyle.Reset();
        }
        /// <summary>
        /// True as soon as any member differs from its default, e.g. Offset = 2.5 with everything
        /// else untouched returns true; virtual so a derived label can add its own members to the
        /// check.
        /// </summary>
        internal virtual bool ShouldSerialize()
        {
            return ShouldSerializeContent() || _border || _connectingLine || _offset != 0 ||
                _style.ShouldSerialize() || _borderStyle.ShouldSerialize();
        }
        /// <summary>
        /// Writes the fields directly, so unlike the setters it raises no OnPropertyChanged.
        /// </summary>
        internal virtual void Reset()
        {
            ResetContent();
            _border = false;
            _connectingLine = false;
            _offset = 0.0;

            _style.Reset();
            _borderStyle.Reset();
        }
        #endregion internal

        #region IC1Serializable
        /// <summary>
        /// A single static table is shared by every instance; the generic constraint lets a table
        /// for a derived label type reuse these registrations.
        /// </summary>
        static readonly DataLabelPropsTable<DataLabelBase> _propsTable = new DataLabelPropsTable<DataLabelBase>();
        internal override IC1PropsTable GetPropsTable()
        {
            return _propsTable;
        }
        /// <summary>
        /// The cast is unchecked, so a source that is not a DataLabelBase throws
        /// InvalidCastException. Fields are copied without change notifications, and the styles
        /// copy their values in place through their own AssignFrom.
        /// </summary>
        public override void AssignFrom(object source)
        {
            var c = (DataLabelBase)source;
            _content = c._content;
            _border = c._border;
            _connectingLine = c._connectingLine;
            _offset = c._offset;
            _style.AssignFrom(c._style);
            _borderStyle.AssignFrom(c._borderStyle);
        }
        #endregion IC1Serializable

        #region CopyTo
        /// <summary>
        /// Hidden from IntelliSense; virtual so derived labels can copy extra members. Assigns
        /// through dst's property setters and copies the styles into dst's existing Style and
        /// BorderStyle objects.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual void CopyTo(CoreDataLabelBase dst)
        {
            dst.Border = _border;
            dst.ConnectingLine = _connectingLine;
            dst.Content = _content;
            dst.Offset = _offset;
            _style.CopyTo(dst.Style);
            _borderStyle.CopyTo(dst.BorderStyle);
        }
        #endregion CopyTo

        #region public

        /// <summary>
        /// Gets the <see cref="C1.Win.FlexReport.FlexChart.FlexChartFieldBase"/> that contains this label.
        /// </summary>
        public override FlexChartFieldBase Field => (FlexChartFieldBase)Owner;

        /// <summary>
        /// Gets or sets the content of the data label.
        /// </summary>
        public string Content
        {
            get { return _content; }
            set
            {
                // Uses ordinal string equality, so null and "" count as different values here and
                // switching between them raises a change even though both serialize the same way.
                if (_content != value)
                {
                    _content = value;
                    OnPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether enclosing dataLabel in the border.
        /// </summary>
        [DefaultValue(DefaultBorder)]
        public bool Border
        {
            get { return _border; }
            set
            {
                if (_border != value)
                {
                    _border = value;
                    OnPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the series dataLabel should display a line
        /// connecting the dataLabel to its data point.
        /// </summary>
        [DefaultValue(DefaultConnectingLine)]
        public bool ConnectingLine
        {
            get { return _connectingLine; }
            set
            {
                if (_connectingLine != value)
                {
                    _connectingLine = value;
                    OnPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets the distance from the dataLabel to the 
        /// series label position (which is closest to the data point).
        /// </summary>
        [DefaultValue(DefaultOffset)]
        public double Offset
        {
            get { return _offset; }
            set
            {
                // An exact double comparison; because NaN != NaN, assigning NaN when the offset is
                // already NaN still raises a change each time.
                if (_offset != value)
                {
                    _offset = value;
                    OnPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Gets a style applied to the data label.
        /// </summary>
        public ChartStyle Style => _style;

        /// <summary>
        /// Gets a style applied to the data label border.
        /// </summary>
        public ChartStyle BorderStyle => _borderStyle;

        #endregion public

        #region nested

        // properties table implementation - how to serialize/deserialize this object.
        internal class DataLabelPropsTable<T> : C1PropsTable<T> where T : DataLabelBase
        {
            /// <summary>
            /// These strings are the keys in the serialized output, so renaming one stops
            /// previously written values from being read back under that key.
            /// </summary>
            const string Prop_Content = "Content";
            const string Prop_Border = "Border";
            const string Prop_ConnectingLine = "ConnectingLine";
            const string Prop_Offset = "Offset";
            const string Prop_Style = "Style";
            const string Prop_BorderStyle = "BorderStyle";

            public DataLabelPropsTable()
            {
                RegisterProp(Prop_Content,
                    (w, o) =>
                    {
                        // Content is written only when ShouldSerializeContent is true; the reader
                        // assigns whatever string it reads.
                        if (o.ShouldSerializeContent())
                            w.WriteString(Prop_Content, o._content);
                    },
                    (r, o) =>
                    {
                        o._content = r.ReadString();
                    });

                RegisterProp(Prop_Border,
                    (w, o) =>
                    {
                        // Unlike Content, no ShouldSerialize test is made here; the value is
                        // handed to the writer together with its default.
                        w.WriteBool(Prop_Border, o._border, DefaultBorder);
                    },
                    (r, o) =>
                    {
                        o._border = r.ReadBool();
                    });

                RegisterProp(Prop_ConnectingLine,
                    (w, o) =>
                    {
                        w.WriteBool(Prop_ConnectingLine, o._connectingLine, DefaultConnectingLine);
                    },
                    (r, o) =>
                    {
                        o._connectingLine = r.ReadBool();
                    });

                RegisterProp(Prop_Offset,
                    (w, o) =>
                    {
                        w.WriteDouble(Prop_Offset, o._offset, DefaultOffset);
                    },
                    (r, o) =>
                    {
                        o._offset = r.ReadDouble();
                    });

                RegisterProp(Prop_Style,
                    (w, o) =>
                    {
                        if (o.ShouldSerializeStyle())
                            w.WriteObject(Prop_Style, o._style);
                    },
                    (r, o) =>
                    {
                        // Reads into the existing _style instance rather than a new one, so the
                        // style created in the constructor, with this label as its owner, is kept.
                        r.ReadObject(o._style);
                    });

                RegisterProp(Prop_BorderStyle,
                    (w, o) =>
                    {
                        if (o.ShouldSerializeBorderStyle())
                            w.WriteObject(Prop_BorderStyle, o._borderStyle);
                    },
                    (r, o) =>
                    {
                        r.ReadObject(o._borderStyle);
                    });
            }
        }

        #endregion nested
    }
}
