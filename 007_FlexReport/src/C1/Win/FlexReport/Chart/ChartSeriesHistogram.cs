/*
 * Holds five histogram settings for a chart series: how frequencies are displayed, how intervals
 * are created, and the interval count, start and width. Each setter stores a changed value and
 * raises OnPropertyChanged with the matching key. IsDefault reports whether all five still equal
 * their defaults, and AssignFrom copies them from another histogram. A shared static table
 * persists each setting under that same key. Each default appears in three places, the Default
 * constants, the field initializers and the DefaultValue attributes, and these must agree for
 * IsDefault and the attributes to give the same answer.
 */
using System.ComponentModel;

using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
    /// <summary>
    /// Represents the settings for a histogram chart series.
    /// </summary>
    public class ChartSeriesHistogram : ChartObject
    {
        #region ** fields
        /// <summary>
        /// These key names serve both as persistence names and as the names passed to
        /// OnPropertyChanged.
        /// </summary>
        private const string PropDisplayType = "DisplayType";
        private const string PropIntervalCreationMethod = "IntervalCreationMethod";
        private const string PropIntervalNumber = "IntervalNumber";
        private const string PropIntervalStart = "IntervalStart";
        private const string PropIntervalWidth = "IntervalWidth";

        private const ChartHistogramDisplayType DefaultDisplayType = ChartHistogramDisplayType.Histogram;
        private const ChartHistogramIntervalMethod DefaultIntervalCreationMethod = ChartHistogramIntervalMethod.Automatic;
        /// <summary>
        /// This must match the initializer of _intervalNumber and the DefaultValue(7) attribute, so
        /// that a fresh instance reports IsDefault whenever its base part is default.
        /// </summary>
        private const int DefaultIntervalNumber = 7;
        private const double DefaultIntervalStart = 0;
        private const double DefaultIntervalWidth = 1.0;

        private ChartHistogramDisplayType _displayType = ChartHistogramDisplayType.Histogram;
        private ChartHistogramIntervalMethod _intervalCreationMethod = ChartHistogramIntervalMethod.Automatic;
        private int _intervalNumber = 7;
        private double _intervalStart = 0;
        private double _intervalWidth = 1.0;
        #endregion // ** fields

        #region ** properties/events

        /// <summary>
        /// Gets or sets the method used to display the frequency data.
        /// </summary>
        [C1Description("ChartSeriesHistogram.DisplayType", "The method used to display the frequency data.")]
        [DefaultValue(ChartHistogramDisplayType.Histogram)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartHistogramDisplayType DisplayType
        {
            get { return this._displayType; }
            set
            {
                if (this._displayType == value)
                {
                    return;
                }
                this._displayType = value;
                OnPropertyChanged(PropDisplayType);
            }
        }


        /// <summary>
        /// Gets or sets the method used to specify the histogram intervals.
        /// </summary>
        [C1Description("ChartSeriesHistogram.IntervalCreationMethod", "The method used to specify the histogram intervals.")]
        [DefaultValue(ChartHistogramIntervalMethod.Automatic)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public ChartHistogramIntervalMethod IntervalCreationMethod
        {
            get { return this._intervalCreationMethod; }
            set
            {
                if (this._intervalCreationMethod == value)
                {
                    return;
                }
                this._intervalCreationMethod = value;
                OnPropertyChanged(PropIntervalCreationMethod);
            }
        }


        /// <summary>
        /// Gets or sets the number of intervals in the histogram.
        /// </summary>
        [C1Description("ChartSeriesHistogram.IntervalNumber", "The number of intervals in the histogram.")]
        [DefaultValue(7)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public int IntervalNumber
        {
            get { return this._intervalNumber; }
            set
            {
                // There is no range check, so zero or negative counts are stored and notified as
                // given.
                if (this._intervalNumber == value)
                {
                    return;
                }
                this._intervalNumber = value;
                OnPropertyChanged(PropIntervalNumber);
            }
        }


        /// <summary>
        /// Gets or sets the numeric value of the beginning of the first interval.
        /// </summary>
        [C1Description("ChartSeriesHistogram.IntervalStart", "The numeric value of the beginning of the first interval.")]
        [DefaultValue(0d)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double IntervalStart
        {
            get { return this._intervalStart; }
            set
            {
                // Double equality applies here, so NaN never equals itself and assigning NaN
                // raises a notification every time. By contrast, 0.0 and -0.0 compare equal, so
                // the second of those assignments is skipped.
                if (this._intervalStart == value)
                {
                    return;
                }
                this._intervalStart = value;
                OnPropertyChanged(PropIntervalStart);
            }
        }


        /// <summary>
        /// Gets or sets the numeric value of the width of each interval.
        /// </summary>
        [C1Description("ChartSeriesHistogram.IntervalWidth", "The numeric value of the width of each interval.")]
        [DefaultValue(1.0)]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double IntervalWidth
        {
            get { return this._intervalWidth; }
            set
            {
                if (this._intervalWidth == value)
                {
                    return;
                }
                this._intervalWidth = value;
                OnPropertyChanged(PropIntervalWidth);
            }
        }

        #endregion // ** properties/events

        #region ** overrides

        internal override bool IsDefault
        {
            // Each field is compared exactly with its Default constant. For example, IntervalWidth
            // 1.0 with the other four at their defaults counts as default, while IntervalWidth 0.5
            // or IntervalNumber 8 makes the whole object non-default.
            get { return base.IsDefault && this._displayType == DefaultDisplayType && this._intervalCreationMethod == DefaultIntervalCreationMethod && this._intervalNumber == DefaultIntervalNumber && this._intervalStart == DefaultIntervalStart && this._intervalWidth == DefaultIntervalWidth; }
        }
        #endregion

        #region ** methods

        /// <summary>
        /// Copies all object properties from another object.
        /// </summary>
        public override void AssignFrom(ChartObject source)
        {
            // The base part is copied before the type check, so a source of another ChartObject
            // type still transfers its base state and leaves these five fields unchanged.
            base.AssignFrom(source);
            ChartSeriesHistogram s = source as ChartSeriesHistogram;
            if (s == null)
                return;

            // Fields are assigned directly, skipping the setters, so no OnPropertyChanged is
            // raised for the copied values.
            _displayType = s._displayType;
            _intervalCreationMethod = s._intervalCreationMethod;
            _intervalNumber = s._intervalNumber;
            _intervalStart = s._intervalStart;
            _intervalWidth = s._intervalWidth;
        }
        #endregion // ** methods

        #region ** persistence

        /// <summary>
        /// A single static table serves all instances; each lambda receives the writer or reader
        /// plus the target object.
        /// </summary>
        private static readonly IC1PropsTable _props = new HistogramPropsTable();

        private class HistogramPropsTable : C1PropsTable<ChartSeriesHistogram>
        {
            public HistogramPropsTable()
            {
                // Each writer passes the matching Default constant along with the current value.
                // Each reader assigns the field directly, bypassing the setter and its
                // notification.
                RegisterProp(PropDisplayType,
                    (w, o) => w.WriteEnum(PropDisplayType, o._displayType, DefaultDisplayType),
                    (r, o) => o._displayType = r.ReadEnum<ChartHistogramDisplayType>());
                RegisterProp(PropIntervalCreationMethod,
                    (w, o) => w.WriteEnum(PropIntervalCreationMethod, o._intervalCreationMethod, DefaultIntervalCreationMethod),
                    (r, o) => o._intervalCreationMethod = r.ReadEnum<ChartHistogramIntervalMethod>());
                // IntervalNumber is written and read as an int, while start and width below go
                // through the double methods.
                RegisterProp(PropIntervalNumber,
                    (w, o) => w.WriteInt(PropIntervalNumber, o._intervalNumber, DefaultIntervalNumber),
                    (r, o) => o._intervalNumber = r.ReadInt());
                RegisterProp(PropIntervalStart,
                    (w, o) => w.WriteDouble(PropIntervalStart, o._intervalStart, DefaultIntervalStart),
                    (r, o) => o._intervalStart = r.ReadDouble());
                RegisterProp(PropIntervalWidth,
                    (w, o) => w.WriteDouble(PropIntervalWidth, o._intervalWidth, DefaultIntervalWidth),
                    (r, o) => o._intervalWidth = r.ReadDouble());
            }
        }

        /// <summary>
        /// Returns the shared table so the persistence code can look up these keys for any
        /// histogram instance.
        /// </summary>
        internal override IC1PropsTable GetPropsTable() { return _props; }

        #endregion // ** persistence
    }
}
