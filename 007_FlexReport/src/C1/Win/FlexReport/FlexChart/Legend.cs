/*
 * Holds the report-side settings of a chart's series legend (title, position, orientation, a
 * legend style and a title style) and moves them along the same paths as other chart objects. The
 * nested props table writes and reads them by name, AssignFrom copies them from another legend,
 * and CopyTo pushes them into a C1.Win.Document.FlexChart.Legend. ShouldSerialize and Reset agree
 * on the defaults: null or empty title, Left position, Auto orientation, and styles with nothing
 * to serialize. CreateSame supplies an ownerless legend for the serialization layer to fill.
 */
using C1.Chart;
using C1.Win.Document;
using C1.Win.Document.FlexChart;
using C1.Win.Document.Serialization;
using System;
using System.ComponentModel;

namespace C1.Win.FlexReport.FlexChart
{
    /// <summary>
    /// Represents the series legend of a chart.
    /// </summary>
    public class Legend : ChartObject, IChartElement
    {
        #region fields

        /// <summary>
        /// These constants back the [DefaultValue] attributes and are also passed as defaults to
        /// the props table writers.
        /// </summary>
        private const Position DefaultPosition = Position.Left;
        private const Orientation DefaultOrientation = Orientation.Auto;

        private ChartStyle _style;
        private ChartStyle _titleStyle;
        private string _title;
        private Orientation _orientation;
        /// <summary>
        /// Position is initialized from its default here; _orientation has no initializer and
        /// starts at the enum's zero value.
        /// </summary>
        private Position _position = DefaultPosition;

        #endregion fields

        #region ctor
        /// <summary>
        /// The axis font seeds both styles; a null axis gives them no font.
        /// </summary>
        internal Legend(FlexChartFieldBase axis)
        {
            Owner = axis;
            _style = new ChartStyle(this, axis != null ? axis.Font : null);
            _titleStyle = new ChartStyle(this, axis != null ? axis.Font : null);
        }
        #endregion ctor

        #region internal
        /// <summary>
        /// An empty title counts as no title, so both null and "" are skipped when writing.
        /// </summary>
        internal bool ShouldSerializeTitle()
        {
            return !string.IsNullOrEmpty(_title);
        }
        internal void ResetTitle()
        {
            _title = null;
        }
        internal bool ShouldSerializeStyle()
        {
            return this._style.ShouldSerialize();
        }
        internal void ResetStyle()
        {
            this._style.Reset();
        }
        internal bool ShouldSerializeTitleStyle()
        {
            return this._titleStyle.ShouldSerialize();
        }
        internal void ResetTitleStyle()
        {
            this._titleStyle.Reset();
        }
        /// <summary>
        /// True when any member departs from its default, e.g. Position set to Top alone makes it
        /// true; virtual so a subclass can add members.
        /// </summary>
        internal virtual bool ShouldSerialize()
        {
            return ShouldSerializeTitle() || _position != DefaultPosition || _orientation != DefaultOrientation
                    || this._style.ShouldSerialize() || this._titleStyle.ShouldSerialize();
        }
        /// <summary>
        /// Assigns the fields directly, so no OnPropertyChanged is raised during a reset.
        /// </summary>
        internal virtual void Reset()
        {
            ResetTitle();
            _position = DefaultPosition;
            _orientation = DefaultOrientation;
            this._style.Reset();
            this._titleStyle.Reset();
        }
        #endregion internal

        #region IC1Serializable
        /// <summary>
        /// One static table is shared by all Legend instances.
        /// </summary>
        static readonly LegendPropsTable _propsTable = new LegendPropsTable();
        internal override IC1PropsTable GetPropsTable()
        {
            return _propsTable;
        }
        /// <summary>
        /// The unchecked cast throws InvalidCastException for a source that is not a Legend. The
        /// styles are copied in place, so this legend keeps its own style objects and their owner.
        /// </summary>
        public override void AssignFrom(object source)
        {
            var c = (Legend)source;
            _title = c._title;
            _position = c._position;
            _orientation = c._orientation;
            _style.AssignFrom(c._style);
            _titleStyle.AssignFrom(c._titleStyle);
        }
        /// <summary>
        /// Creates a legend with a null owner, whose styles then have no font.
        /// </summary>
        public override object CreateSame()
        {
            // Because the axis is null, Owner is null and Field returns null for this new instance
            // until something else sets an owner.
            return new Legend(null);
        }
        #endregion IC1Serializable

        #region CopyTo
        /// <summary>
        /// Hidden from IntelliSense; sets dst through its property setters and copies both styles
        /// into dst's existing style objects.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void CopyTo(C1.Win.Document.FlexChart.Legend dst)
        {
            dst.Orientation = _orientation;
            dst.Position = _position;
            dst.Title = _title;
            _style.CopyTo(dst.Style);
            _titleStyle.CopyTo(dst.TitleStyle);
        }
        #endregion CopyTo

        #region public

        /// <summary>
        /// Gets the <see cref="C1.Win.FlexReport.FlexChart.FlexChartFieldBase"/> that contains this legend.
        /// </summary>
        public override FlexChartFieldBase Field => (FlexChartFieldBase)Owner;

        /// <summary>
        /// Gets or sets where the series legend is positioned relative to the plot area of the chart.
        /// </summary>
        [DefaultValue(DefaultPosition)]
        public Position Position
        {
            get { return _position; }
            set
            {
                if (_position != value)
                {
                    _position = value;
                    OnPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Gets a style applied to the series legend.
        /// </summary>
        public ChartStyle Style => _style;

        /// <summary>
        /// Gets a style applied to the series legend's title.
        /// </summary>
        public ChartStyle TitleStyle => _titleStyle;

        /// <summary>
        /// Gets or sets the text of the title that appears at the top of the series legend.
        /// </summary>
        public string Title
        {
            get { return _title; }
            set
            {
                // Ordinal comparison treats null and "" as different, so switching between them
                // raises a change even though neither is serialized.
                if (_title != value)
                {
                    _title = value;
                    OnPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the series legend is shown left-to-right (Horizontal)
        /// or top-to-bottom (Vertical).
        /// </summary>
        [DefaultValue(DefaultOrientation)]
        public Orientation Orientation
        {
            get { return _orientation; }
            set
            {
                if (_orientation != value)
                {
                    _orientation = value;
                    OnPropertyChanged();
                }
            }
        }


        #endregion public

        #region nested

        // properties table implementation - how to serialize/deserialize this object.
        private class LegendPropsTable : C1PropsTable<Legend>
        {
            const string Prop_Title = "Title";
            /// <summary>
            /// Unlike Prop_Title, these keys come from nameof, so renaming the Position,
            /// Orientation, Style or TitleStyle property also changes the key written to the
            /// output.
            /// </summary>
            static readonly string Prop_Position = nameof(Position);
            static readonly string Prop_Orientation = nameof(Orientation);
            static readonly string Prop_Style = nameof(Style);
            static readonly string Prop_TitleStyle = nameof(TitleStyle);

            public LegendPropsTable()
            {
                RegisterProp(Prop_Title,
                    (w, o) =>
                    {
                        // The title is written only when ShouldSerializeTitle is true; the reader
                        // assigns whatever string is read.
                        if (o.ShouldSerializeTitle())
                            w.WriteString(Prop_Title, o._title);
                    },
                    (r, o) =>
                    {
                        o._title = r.ReadString();
                    });

                RegisterProp(Prop_Position,
                    (w, o) =>
                    {
                        // Position and orientation are passed to the writer together with their
                        // defaults, with no ShouldSerialize test here.
                        w.WriteEnum(Prop_Position, o._position, DefaultPosition);
                    },
                    (r, o) =>
                    {
                        o._position = r.ReadEnum<Position>();
                    });

                RegisterProp(Prop_Orientation,
                   (w, o) =>
                   {
                       w.WriteEnum(Prop_Orientation, o._orientation, DefaultOrientation);
                   },
                   (r, o) =>
                   {
                       o._orientation = r.ReadEnum<Orientation>();
                   });

                RegisterProp(Prop_Style,
                    (w, o) =>
                    {
                        if (o.ShouldSerializeStyle())
                            w.WriteObject(Prop_Style, o._style);
                    },
                    (r, o) =>
                    {
                        // Reads into the existing _style object, so the instance created in the
                        // constructor, with its owner, is kept.
                        r.ReadObject(o._style);
                    });

                RegisterProp(Prop_TitleStyle,
                    (w, o) =>
                    {
                        if (o.ShouldSerializeTitleStyle())
                            w.WriteObject(Prop_TitleStyle, o._titleStyle);
                    },
                    (r, o) =>
                    {
                        r.ReadObject(o._titleStyle);
                    });
            }
        }

        #endregion nested
    }
}
