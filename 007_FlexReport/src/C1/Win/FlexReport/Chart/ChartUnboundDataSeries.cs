using System.ComponentModel;

using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
    /// <summary>
    /// Represents the data items that exist in the current chart series 
    /// as arrays of numbers and holds the related settings.
    /// </summary>
    public class ChartUnboundDataSeries : ChartDataSeries
    {
        #region fields

        private const string PropX = "X";
        private const string PropY = "Y";
        private const string PropY1 = "Y1";
        private const string PropY2 = "Y2";
        private const string PropY3 = "Y3";
        private double[] _x;
        private double[] _y;
        private double[] _y1;
        private double[] _y2;
        private double[] _y3;
        private ChartUnboundDataSeriesCollection _parent;
        #endregion

        #region ** properties

        /// <summary>
        /// Attaching or detaching rebases the data label style on the owning chart's default label
        /// style, or on none when detached; the getter dereferences _parent.Chart without a null
        /// check, so it assumes an attached collection always has a chart.
        /// </summary>
        internal ChartUnboundDataSeriesCollection OwnerCollection
        {
            get { return this._parent; }
            set
            {
                this._parent = value;
                // Must run after _parent is assigned, because the base style is read from the new
                // owner.
                DataLabel.Style.SetBaseStyle(_parent == null ? null : _parent.Chart.ChartLabels.DefaultLabelStyle);
            }
        }

        /// <summary>
        /// Gets or sets the array that manages X data.
        /// </summary>
        /// <remarks>
        /// The array must have the same number of items as <see cref="Y"/> array.
        /// </remarks>
        [C1Category("Data")]
        [C1Description("ChartUnboundDataSeries.X", "The array that manages X data.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double[] X
        {
            get { return this._x; }
            set
            {
                // Reference comparison only: assigning a different array with the same contents
                // still raises a change, and changing elements of the current array in place
                // raises none.
                if (this._x == value)
                {
                    return;
                }
                this._x = value;
                OnPropertyChanged(PropX);
            }
        }

        /// <summary>
        /// A null array and an empty array both count as "no data", so neither is written out and
        /// neither stops the series from being default.
        /// </summary>
        private bool ShouldSerializeX()
        {
            return _x != null && _x.Length > 0;
        }

        /// <summary>
        /// Gets or sets the array that manages Y data.
        /// </summary>
        /// <remarks>
        /// The array must have the same number of items as <see cref="X"/> array.
        /// </remarks>
        [C1Category("Data")]
        [C1Description("ChartUnboundDataSeries.Y", "The array that manages Y data.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double[] Y
        {
            get { return this._y; }
            set
            {
                if (this._y == value)
                {
                    return;
                }
                this._y = value;
                OnPropertyChanged(PropY);
            }
        }

        private bool ShouldSerializeY()
        {
            return _y != null && _y.Length > 0;
        }

        /// <summary>
        /// Gets or sets the array that manages Y1 data.
        /// </summary>
        /// <remarks>
        /// The array must have the same number of items as <see cref="X"/> array.
        /// </remarks>
        [C1Category("Data")]
        [C1Description("ChartUnboundDataSeries.Y1", "The array that manages Y1 data.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double[] Y1
        {
            get { return this._y1; }
            set
            {
                if (this._y1 == value)
                {
                    return;
                }
                this._y1 = value;
                OnPropertyChanged(PropY1);
            }
        }

        private bool ShouldSerializeY1()
        {
            return _y1 != null && _y1.Length > 0;
        }

        /// <summary>
        /// Gets or sets the array that manages Y2 data.
        /// </summary>
        /// <remarks>
        /// The array must have the same number of items as <see cref="X"/> array.
        /// </remarks>
        [C1Category("Data")]
        [C1Description("ChartUnboundDataSeries.Y2", "The array that manages Y2 data.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double[] Y2
        {
            get { return this._y2; }
            set
            {
                if (this._y2 == value)
                {
                    return;
                }
                this._y2 = value;
                OnPropertyChanged(PropY2);
            }
        }

        private bool ShouldSerializeY2()
        {
            return _y2 != null && _y2.Length > 0;
        }

        /// <summary>
        /// Gets or sets the array that manages Y3 data.
        /// </summary>
        /// <remarks>
        /// The array must have the same number of items as <see cref="X"/> array.
        /// </remarks>
        [C1Category("Data")]
        [C1Description("ChartUnboundDataSeries.Y3", "The array that manages Y3 data.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public double[] Y3
        {
            get { return this._y3; }
            set
            {
                if (this._y3 == value)
                {
                    return;
                }
                this._y3 = value;
                OnPropertyChanged(PropY3);
            }
        }

        private bool ShouldSerializeY3()
        {
            return _y3 != null && _y3.Length > 0;
        }

        #endregion

        #region ** tools
        /// <summary>
        /// Gets the current series.
        /// </summary>
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [C1Category("Data")]
        [C1Description("ChartUnboundDataSeries.SeriesData", "Gets the current series.")]
        [TypeConverter(typeof(TypeConverter))]
        public ChartUnboundDataSeries SeriesData
        {
            // Returns the series itself so that a designer can show the five arrays as a single
            // grouped entry; the plain TypeConverter keeps it from being expanded as an object.
            get { return this; }
        }

        /// <summary>
        /// Serialized whenever any one of the arrays holds at least one value.
        /// </summary>
        private bool ShouldSerializeSeriesData()
        {
            return ShouldSerializeX() || ShouldSerializeY() || ShouldSerializeY1() ||
                ShouldSerializeY2() || ShouldSerializeY3();
        }
        #endregion // ** tools

        #region ** overrides

        internal override bool IsDefault
        {
            // An empty array counts as default here just as null does, which matches what gets
            // saved.
            get { return base.IsDefault && !ShouldSerializeX() && !ShouldSerializeY() && !ShouldSerializeY1() && !ShouldSerializeY2() && !ShouldSerializeY3(); }
        }
        #endregion // ** overrides

        #region ** methods

        /// <summary>
        /// Gets the series owner.
        /// </summary>
        public Chart2DGroup GetChartGroup()
        {
            // Returns null when the series is detached or the chart has no group, and also when
            // the group is not a Chart2DGroup.
            if (this.OwnerCollection == null || this.OwnerCollection.Chart == null || this.OwnerCollection.Chart.ChartGroup == null)
                return null;
            return this.OwnerCollection.Chart.ChartGroup as Chart2DGroup;
        }

        /// <summary>
        /// Copies all object properties from another object.
        /// </summary>
        public override void AssignFrom(ChartObject source)
        {
            // Base properties are copied even when source is not an unbound series; in that case
            // the arrays are left as they are.
            base.AssignFrom(source);
            ChartUnboundDataSeries s = source as ChartUnboundDataSeries;
            if (s == null)
                return;

            // Arrays are cloned so that later edits to the source do not reach this series. A null
            // source array leaves this series' array unchanged rather than clearing it, and no
            // change notification is raised.
            if (s._x != null)
                this._x = s._x.Clone() as double[];
            if (s._y != null)
                this._y = s._y.Clone() as double[];
            if (s._y1 != null)
                this._y1 = s._y1.Clone() as double[];
            if (s._y2 != null)
                this._y2 = s._y2.Clone() as double[];
            if (s._y3 != null)
                this._y3 = s._y3.Clone() as double[];
        }
        #endregion

        #region ** persistence

        /// <summary>
        /// One shared table serves every instance, since it holds only delegates that take the
        /// target object as an argument.
        /// </summary>
        private static readonly IC1PropsTable _props = new UnboundDataSeriesPropsTable();

        private class UnboundDataSeriesPropsTable : ChartDataSeries.ChartDataSeriesPropsTable<ChartUnboundDataSeries>
        {
            /// <summary>
            /// Each array is saved as one comma-separated string, for example { 1.5, 2 } becomes
            /// "1.5,2".
            /// </summary>
            private const char Separator = ',';
            /// <summary>
            /// The "r" round-trip format keeps every double exact through a save and load.
            /// </summary>
            private const string Format = "r";

            public UnboundDataSeriesPropsTable()
            {
                // Loading overwrites the field directly and raises no change notification, in the
                // same way as AssignFrom.
                RegisterProp(PropX, (w, o) => { if (o.ShouldSerializeX()) w.WriteString(PropX, o._x.ToStringCore(Separator, Format)); },
                                 (r, o) => o._x = r.ReadString().DoubleArrayFromString(Separator));
                RegisterProp(PropY, (w, o) => { if (o.ShouldSerializeY()) w.WriteString(PropY, o._y.ToStringCore(Separator, Format)); },
                                 (r, o) => o._y = r.ReadString().DoubleArrayFromString(Separator));
                RegisterProp(PropY1, (w, o) => { if (o.ShouldSerializeY1()) w.WriteString(PropY1, o._y1.ToStringCore(Separator, Format)); },
                                 (r, o) => o._y1 = r.ReadString().DoubleArrayFromString(Separator));
                RegisterProp(PropY2, (w, o) => { if (o.ShouldSerializeY2()) w.WriteString(PropY2, o._y2.ToStringCore(Separator, Format)); },
                                 (r, o) => o._y2 = r.ReadString().DoubleArrayFromString(Separator));
                RegisterProp(PropY3, (w, o) => { if (o.ShouldSerializeY3()) w.WriteString(PropY3, o._y3.ToStringCore(Separator, Format)); },
                                 (r, o) => o._y3 = r.ReadString().DoubleArrayFromString(Separator));
            }
        }

        internal override IC1PropsTable GetPropsTable() { return _props; }

        #endregion
    }
}
