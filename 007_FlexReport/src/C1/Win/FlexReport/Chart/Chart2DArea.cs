/*
 * Holds the settings of a 2D chart area: a style, three axes (X along the south edge, Y along the
 * west edge, Y2 along the east edge), a plot area, an inverted flag and four margins. Construction
 * builds the children and subscribes to their PropertyChanged events, so any change inside a child
 * is raised again on this area under the "Style" name. IsDefault folds the base check together
 * with every field and child, and the ShouldSerialize methods use each child's IsDefault to decide
 * whether it is written. One static property table pairs each property name with a writer and a
 * reader for serialization, and AssignFrom copies the same set of values from another area.
 */
using System.ComponentModel;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Design;

namespace C1.Win.FlexReport.Chart
{
    #region Chart2DArea class

    /// <summary>
    /// 2D chart rectangle derived from the ChartRect class.
    /// </summary>
    public class Chart2DArea : ChartRect
    {
        /// <summary>
        /// These names serve both as change-notification names and as serialization keys; the axis
        /// and plot-area names are only used as keys, because child changes are raised as
        /// PropStyle.
        /// </summary>
        private const string PropStyle = "Style";
        private const string PropAxisX = "AxisX";
        private const string PropAxisY = "AxisY";
        private const string PropAxisY2 = "AxisY2";
        private const string PropInverted = "Inverted";
        private const string PropMarginLeft = "MarginLeft";
        private const string PropMarginTop = "MarginTop";
        private const string PropMarginBottom = "MarginBottom";
        private const string PropMarginRight = "MarginRight";
        private const string PropPlotArea = "PlotArea";
        private const bool DefaultInverted = false;
        /// <summary>
        /// A margin of -1 asks for auto-positioning; these defaults must agree with the
        /// DefaultValue attributes, the writer defaults and the IsDefault comparisons below.
        /// </summary>
        private const double DefaultMarginLeft = -1;
        private const double DefaultMarginTop = -1;
        private const double DefaultMarginRight = -1;
        private const double DefaultMarginBottom = -1;

        /// <summary>
        /// Created at field initialization, before the constructor body runs, so Initialize can
        /// already set its base style.
        /// </summary>
        ChartStyle style = new ChartStyle();
        Chart2DAxis axisX;
        Chart2DAxis axisY;
        Chart2DAxis axisY2;
        bool inverted = DefaultInverted;
        double marginLeft = DefaultMarginLeft;
        double marginRight = DefaultMarginRight;
        double marginTop = DefaultMarginTop;
        double marginBottom = DefaultMarginBottom;
        Chart2DPlotArea plotArea;
        /// <summary>
        /// Must be assigned before Initialize runs, since Initialize reads owner.DefaultStyle; a
        /// null field would throw there.
        /// </summary>
        ChartField owner;

        internal Chart2DArea(ChartField field)
        {
            owner = field;
            Initialize();
        }

        /// <summary>
        /// Order matters: the style's base is set from the owner first, then the children are
        /// created with this area as parent, and only then are the change handlers attached.
        /// </summary>
        void Initialize()
        {
            style.SetBaseStyle(owner.DefaultStyle);

            axisX = new Chart2DAxis(this, ChartAxisId.X, ChartCompass.South);
            axisY = new Chart2DAxis(this, ChartAxisId.Y, ChartCompass.West);
            axisY2 = new Chart2DAxis(this, ChartAxisId.Y2, ChartCompass.East);
            plotArea = new Chart2DPlotArea(this);

            // All five handlers ignore sender and arguments and raise the same PropStyle name, so
            // listeners see a single notification name for any nested change.
            style.PropertyChanged += (s, e) => OnPropertyChanged(PropStyle);
            axisX.PropertyChanged += (s, e) => OnPropertyChanged(PropStyle);
            axisY.PropertyChanged += (s, e) => OnPropertyChanged(PropStyle);
            axisY2.PropertyChanged += (s, e) => OnPropertyChanged(PropStyle);
            plotArea.PropertyChanged += (s, e) => OnPropertyChanged(PropStyle);
        }

        /// <summary>
        /// Gets the chart field that owns this area.
        /// </summary>
        internal ChartField OwnerField
        {
            get { return owner; }
        }

        /// <summary>
        /// Gets the style of the chart area.
        /// </summary>
        [C1Description("Chart2DArea.Style", "The style of the chart area.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartStyle Style
        {
            get { return style; }
        }
        /// <summary>
        /// Found by name by the System.ComponentModel designer and property grid; Style has no
        /// setter, so a reset restores the existing instance in place.
        /// </summary>
        bool ShouldSerializeStyle()
        {
            return !style.IsDefault;
        }
        void ResetStyle()
        {
            style.Reset();
        }

        /// <summary>
        /// Gets or sets whether X and Y axes are inverted (swapped).
        /// </summary>
        [C1Description("Chart2DArea.Inverted", "Indicates whether X and Y axes are inverted (swapped).")]
        [DefaultValue(DefaultInverted)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public bool Inverted
        {
            get { return inverted; }
            // The early return avoids redundant notifications; the new value is pushed into all
            // three axes before the event is raised, so handlers see the axes already updated.
            set
            {
                if (inverted == value)
                {
                    return;
                }
                inverted = value;
                AxisX.SetInverted(inverted);
                AxisY.SetInverted(inverted);
                AxisY2.SetInverted(inverted);
                OnPropertyChanged(PropInverted);
            }
        }

        /// <summary>
        /// Gets the X-axis.
        /// </summary>
        [C1Description("Chart2DArea.AxisX", "The primary X-axis.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Chart2DAxis AxisX
        {
            get { return axisX; }
        }
        /// <summary>
        /// The axis is written only after it differs from its defaults, matching the check used by
        /// the serialization table.
        /// </summary>
        bool ShouldSerializeAxisX()
        {
            return !axisX.IsDefault;
        }

        /// <summary>
        /// Gets the Y-axis.
        /// </summary>
        [C1Description("Chart2DArea.AxisY", "The primary Y-axis.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Chart2DAxis AxisY
        {
            get { return axisY; }
        }
        bool ShouldSerializeAxisY()
        {
            return !axisY.IsDefault;
        }

        /// <summary>
        /// Gets the Y2-axis.
        /// </summary>
        [C1Description("Chart2DArea.AxisY2", "The primary Y2-axis.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Chart2DAxis AxisY2
        {
            get { return axisY2; }
        }
        bool ShouldSerializeAxisY2()
        {
            return !axisY2.IsDefault;
        }

        /// <summary>
        /// Gets the area where the plot items are rendered.
        /// </summary>
        [C1Description("Chart2DArea.PlotArea", "The Chart2DPlotArea object that describles the region where data is charted.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public Chart2DPlotArea PlotArea
        {
            get { return plotArea; }
        }
        /// <summary>
        /// The plot area follows the same rule as the axes: it is written only when it is not in
        /// its default state.
        /// </summary>
        bool ShouldSerializePlotArea()
        {
            return !plotArea.IsDefault;
        }

        /// <summary>
        /// Gets or sets the bottom margin of chart area in twips. -1 will allow for margin auto-positioning.
        /// </summary>
        [C1Description("Chart2DArea.MarginBottom", "The bottom margin of chart area in twips. -1 will allow for margin auto-positioning.")]
        [DefaultValue(DefaultMarginBottom)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double MarginBottom
        {
            get { return marginBottom; }
            // Equal values are ignored, so no event fires; for example, setting 1440 twips (one
            // inch) when the value is -1 stores it and raises "MarginBottom".
            set
            {
                if (marginBottom == value)
                {
                    return;
                }
                marginBottom = value;
                OnPropertyChanged(PropMarginBottom);
            }
        }

        /// <summary>
        /// Gets or sets the left margin of chart area in twips. -1 will allow for margin auto-positioning.
        /// </summary>
        [C1Description("Chart2DArea.MarginLeft", "The left margin of chart area in twips. -1 will allow for margin auto-positioning.")]
        [DefaultValue(DefaultMarginLeft)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double MarginLeft
        {
            get { return marginLeft; }
            // Same pattern as MarginBottom: unchanged values raise nothing, and -1 restores
            // auto-positioning.
            set
            {
                if (marginLeft == value)
                {
                    return;
                }
                marginLeft = value;
                OnPropertyChanged(PropMarginLeft);
            }
        }

        /// <summary>
        /// Gets or sets the right margins of chart area in twips. -1 will allow for margin auto-positioning.
        /// </summary>
        [C1Description("Chart2DArea.MarginRight", "The right margins of chart area in twips. -1 will allow for margin auto-positioning.")]
        [DefaultValue(DefaultMarginRight)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double MarginRight
        {
            get { return marginRight; }
            // Same pattern as MarginBottom: unchanged values raise nothing, and -1 restores
            // auto-positioning.
            set
            {
                if (marginRight == value)
                {
                    return;
                }
                marginRight = value;
                OnPropertyChanged(PropMarginRight);
            }
        }

        /// <summary>
        /// Gets or sets the top margin of chart area in twips. -1 will allow for margin auto-positioning.
        /// </summary>
        [C1Description("Chart2DArea.MarginTop", "Gets or sets the top margin of chart area in twips. -1 will allow for margin auto-positioning.")]
        [DefaultValue(DefaultMarginTop)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(PageUnitConverter))]
        public double MarginTop
        {
            get { return marginTop; }
            // Same pattern as MarginBottom: unchanged values raise nothing, and -1 restores
            // auto-positioning.
            set
            {
                if (marginTop == value)
                {
                    return;
                }
                marginTop = value;
                OnPropertyChanged(PropMarginTop);
            }
        }

        internal override bool IsDefault
        {
            get
            {
                // True only when every scalar equals its default and every child reports default;
                // for example, MarginTop set to 0 alone makes this false.
                return base.IsDefault
                    && (inverted == DefaultInverted)
                    && (marginBottom == DefaultMarginBottom)
                    && (marginLeft == DefaultMarginLeft)
                    && (marginRight == DefaultMarginRight)
                    && (marginTop == DefaultMarginTop)
                    && style.IsDefault
                    && axisX.IsDefault
                    && axisY.IsDefault
                    && axisY2.IsDefault
                    && plotArea.IsDefault;
            }
        }

        /// <summary>
        /// Copies the settings from another chart area.
        /// </summary>
        /// <param name="source"></param>
        public override void AssignFrom(ChartObject source)
        {
            // Base settings are copied first; when the source is not a Chart2DArea, only those
            // base settings are taken.
            base.AssignFrom(source);

            Chart2DArea c = source as Chart2DArea;
            if (c == null)
            {
                return;
            }
            // The flag and margins are written straight to the fields, bypassing the setters and
            // their notifications.
            inverted = c.inverted;
            marginBottom = c.marginBottom;
            marginLeft = c.marginLeft;
            marginRight = c.marginRight;
            marginTop = c.marginTop;
            // The children are copied through AssignFrom rather than replaced, so the same
            // instances, and the handlers attached in Initialize, stay in place.
            style.AssignFrom(c.style);
            axisX.AssignFrom(c.axisX);
            axisY.AssignFrom(c.axisY);
            axisY2.AssignFrom(c.axisY2);
            plotArea.AssignFrom(c.plotArea);
        }

        /// <summary>
        /// Each RegisterProp pairs a key with a writer and a reader; the scalar writers pass the
        /// default along with the current value.
        /// </summary>
        private class ChartAreaPropsTable : ChartRect.RectPropsTable<Chart2DArea>
        {
            public ChartAreaPropsTable()
            {
                // The readers assign the fields directly, so loading raises no change events and
                // does not call the axes' SetInverted.
                RegisterProp(
                    PropInverted,
                    (w, o) => w.WriteBool(PropInverted, o.inverted, DefaultInverted),
                    (r, o) => o.inverted = r.ReadBool()
                );
                RegisterProp(
                    PropMarginBottom,
                    (w, o) => w.WriteDouble(PropMarginBottom, o.marginBottom, DefaultMarginBottom),
                    (r, o) => o.marginBottom = r.ReadDouble()
                );
                RegisterProp(
                    PropMarginLeft,
                    (w, o) => w.WriteDouble(PropMarginLeft, o.marginLeft, DefaultMarginLeft),
                    (r, o) => o.marginLeft = r.ReadDouble()
                );
                RegisterProp(
                    PropMarginRight,
                    (w, o) => w.WriteDouble(PropMarginRight, o.marginRight, DefaultMarginRight),
                    (r, o) => o.marginRight = r.ReadDouble()
                );
                RegisterProp(
                    PropMarginTop,
                    (w, o) => w.WriteDouble(PropMarginTop, o.marginTop, DefaultMarginTop),
                    (r, o) => o.marginTop = r.ReadDouble()
                );

                // Child objects are written only when they differ from their defaults; the reader
                // hands the existing child instance to ReadObject, so the child keeps its parent
                // link and event subscriptions.
                RegisterProp(
                    PropStyle,
                    (w, o) => { if (o.ShouldSerializeStyle()) w.WriteObject(PropStyle, o.style, false, false); },
                    (r, o) => r.ReadObject(o.style, null)
                );
                RegisterProp(
                    PropAxisX,
                    (w, o) => { if (o.ShouldSerializeAxisX()) w.WriteObject(PropAxisX, o.axisX, false, false); },
                    (r, o) => r.ReadObject(o.axisX, null)
                );
                RegisterProp(
                    PropAxisY,
                    (w, o) => { if (o.ShouldSerializeAxisY()) w.WriteObject(PropAxisY, o.axisY, false, false); },
                    (r, o) => r.ReadObject(o.axisY, null)
                );
                RegisterProp(
                    PropAxisY2,
                    (w, o) => { if (o.ShouldSerializeAxisY2()) w.WriteObject(PropAxisY2, o.axisY2, false, false); },
                    (r, o) => r.ReadObject(o.axisY2, null)
                );
                RegisterProp(
                    PropPlotArea,
                    (w, o) => { if (o.ShouldSerializePlotArea()) w.WriteObject(PropPlotArea, o.plotArea, false, false); },
                    (r, o) => r.ReadObject(o.plotArea, null)
                );
            }
        }

        /// <summary>
        /// Every instance returns the same shared table, because its lambdas take the target object
        /// as an argument and hold no per-instance state.
        /// </summary>
        internal override IC1PropsTable GetPropsTable()
        {
            return s_propsTable;
        }
        /// <summary>
        /// Built once during type initialization and then reused for all chart areas.
        /// </summary>
        private static readonly ChartAreaPropsTable s_propsTable = new ChartAreaPropsTable();
    }
    #endregion Chart2DArea class
} //-namespace C1.Win.FlexReport.Chart
