/*
 * Describes the data a chart field draws from: a hole value for missing points, a per-record flag,
 * a color mode, and three collections for category groups, series groups and series value
 * templates. It is built internally with its owning ChartField and a data source object, both
 * fixed for the object's lifetime. Scalar setters raise a property change, and any change inside
 * one of the three collections is forwarded as a change of the matching collection property.
 * IsDefault, AssignFrom and the shared generic props table cover the same six settings, and the
 * collections are persisted only when non-empty.
 */
using System;
using C1.Win.Interop;

using C1.Win.Document.Serialization;

using System.ComponentModel;

namespace C1.Win.FlexReport.Chart
{
    ///<summary>
    ///Represents the data used in chart control.
    ///</summary>
    public class ChartData : ChartObject
    {
        #region Constructors

        /// <summary>
        /// The only constructor is internal, so instances come from code inside the library; the
        /// field and data source are stored before the collections are built.
        /// </summary>
        internal ChartData(ChartField field, object dataSource)
        {
            this.chartField = field;
            this.dataSource = dataSource;
            InitProperties();
        }

        private void InitProperties()
        {
            // Both group collections share a type; the second constructor argument (true for
            // categories, false for series) is what tells them apart.
            categoryGroups = new ChartDataGroupsCollection(this, true);
            seriesGroups = new ChartDataGroupsCollection(this, false);
            seriesValues = new ChartDataSeriesCollection(this);
            // Each collection's CollectionChanged is relayed as a PropertyChanged under that
            // collection's own name, so listeners on this object see group and series edits
            // without subscribing to the collections. The collections are never replaced, so these
            // handlers stay attached for the object's life.
            categoryGroups.CollectionChanged += delegate(object sender, EventArgs e)
            {
                OnPropertyChanged(categoryGroupsProp);
            };
            seriesGroups.CollectionChanged += delegate(object sender, EventArgs e)
            {
                OnPropertyChanged(seriesGroupsProp);
            };
            seriesValues.CollectionChanged += delegate(object sender, EventArgs e)
            {
                OnPropertyChanged(seriesValuesProp);
            };
        }
        #endregion

        #region Properties

        private ChartField chartField;
        internal ChartField Field
        {
            get { return chartField; }
        }

        object dataSource;
        /// <summary>
        /// Returns the data source object passed to the constructor; it has no setter.
        /// </summary>
        internal object Value
        {
            get { return dataSource; }
        }

        /// <summary>
        /// Defaults to double.MaxValue; both IsDefault and the serializer compare against that
        /// default using exact equality.
        /// </summary>
        double hole = defaultHole;
        /// <summary>
        /// Gets or sets the double value which indicates data hole. 
        /// </summary>
        /// <remarks>
        /// Data holes are used as placeholders for data points that indicate data is normally present but not in this case.
        /// </remarks>
        [
        C1Description("ChartData.Hole", "The data hole value. Data holes are used as placeholders for data points that indicate data is normally present but not in this case."),
        DefaultValue(defaultHole),
        NotifyParentProperty(true),
        RefreshProperties(RefreshProperties.All)
        ]
        public double Hole
        {
            get { return hole; }
            set
            {
                // Exact double comparison: NaN never equals the stored value, so setting NaN
                // raises a change every time, and a NaN hole also makes IsDefault false.
                if (hole == value)
                    return;
                hole = value;
                OnPropertyChanged(holeProp);
            }
        }

        bool isForEachRecord = defaultIsForEachRecord;
        /// <summary>
        /// Gets or sets a value indicating whether use data only for each record.
        /// </summary>
		[
        DefaultValue(defaultIsForEachRecord),
        C1Description("ChartData.IsForEachRecord", "Indicates whether the data is selected by each record."),
        NotifyParentProperty(true),
        RefreshProperties(RefreshProperties.All)
		]
        public bool IsForEachRecord
        {
            get { return isForEachRecord; }
            set
            {
                if (isForEachRecord == value)
                    return;
                isForEachRecord = value;
                OnPropertyChanged(isForEachRecordProp);
            }
        }

        ChartColorMode colorMode = defaultColorMode;

		[
        DefaultValue(defaultColorMode),
        C1Description("ChartData.ColorMode", "The mode for setting the color of each category and series."),
        NotifyParentProperty(true),
        RefreshProperties(RefreshProperties.All)
		]
        public ChartColorMode ColorMode
        {
            get { return colorMode; }
            set
            {
                if (colorMode == value)
                    return;
                colorMode = value;
                OnPropertyChanged(colorModeProp);
            }
        }

        private ChartDataGroupsCollection categoryGroups;
        /// <summary>
        /// Gets or sets one or more categories that provide labels for values along the X axis.
        /// </summary>
        /// <remarks>
        /// Empty groups all records in one group.
        /// </remarks>
		[
        C1Description("ChartData.CategoryGroups", "The collection of category groups which provide labels for X-Axis. Empty groups all records in one group."),
        NotifyParentProperty(true),
        RefreshProperties(RefreshProperties.All)
		]
        public ChartDataGroupsCollection CategoryGroups
        {
            // Get-only: callers edit the contents, and the instance created in InitProperties is
            // the one kept for the object's life.
            get { return categoryGroups; }
        }
        /// <summary>
        /// Non-empty means worth persisting; the same test feeds IsDefault and the props table
        /// writer.
        /// </summary>
        private bool ShouldSerializeCategoryGroups()
        {
            return categoryGroups.Count > 0;
        }

        private ChartDataGroupsCollection seriesGroups;
        /// <summary>
        /// Gets or sets an optional series group for extra levels of data.
        /// </summary>
		[
        C1Description("ChartData.SeriesGroups", "The collection of optional series group for extra levels of data."),
        NotifyParentProperty(true),
        RefreshProperties(RefreshProperties.All)
		]
        public ChartDataGroupsCollection SeriesGroups
        {
            get { return seriesGroups; }
        }
        private bool ShouldSerializeSeriesGroups()
        {
            return seriesGroups.Count > 0;
        }

        ChartDataSeriesCollection seriesValues;

        /// <summary>
        /// Gets or sets a series value which defines the template of each series
        /// </summary>
		[
        C1Description("ChartData.SeriesValues", "The collection of series values which define the template of each series."),
        NotifyParentProperty(true),
        RefreshProperties(RefreshProperties.All)
		]
        public ChartDataSeriesCollection SeriesValues
        {
            get { return seriesValues; }
        }
        private bool ShouldSerializeSeriesValues()
        {
            return seriesValues.Count > 0;
        }

        internal override bool IsDefault
        {
            get
            {
                // Default only when the base is default, all three scalars equal their defaults
                // and all three collections are empty; adding a single category group is enough to
                // make it non-default.
                return base.IsDefault
                    && hole == defaultHole
                    && isForEachRecord == defaultIsForEachRecord
                    && colorMode == defaultColorMode
                    && !ShouldSerializeCategoryGroups()
                    && !ShouldSerializeSeriesGroups()
                    && !ShouldSerializeSeriesValues();
            }
        }

        #endregion

        /// <summary>
        /// Assigns this <see cref="ChartData"/> object with another one.
        /// </summary>
        /// <param name="source">The <see cref="ChartObject"/> to load properties from</param>
        public override void AssignFrom(ChartObject source)
        {
            base.AssignFrom(source);

            ChartData o = source as ChartData;
            if (o == null)
                return;

            // Scalars are copied straight into fields, so no per-property change events fire for
            // them.
            this.hole = o.hole;
            this.isForEachRecord = o.isForEachRecord;
            this.colorMode = o.colorMode;
            // Collections are filled through their own AssignFrom rather than replaced, which
            // keeps the CollectionChanged handlers from InitProperties attached.
            this.categoryGroups.AssignFrom(o.categoryGroups);
            this.seriesGroups.AssignFrom(o.seriesGroups);
            this.seriesValues.AssignFrom(o.seriesValues);
        }

        #region Serialization

#pragma warning disable 1591
        internal override IC1PropsTable GetPropsTable()
        {
            return propsTable;
        }

        private const string holeProp = "Hole";
        /// <summary>
        /// double.MaxValue serves as the default both in the DefaultValue attribute and in
        /// serialization.
        /// </summary>
        private const double defaultHole = double.MaxValue;

        private const string isForEachRecordProp = "IsForEachRecord";
        private const bool defaultIsForEachRecord = false;

        private const string colorModeProp = "ColorMode";
        private const ChartColorMode defaultColorMode = ChartColorMode.Default;

        private const string categoryGroupsProp = "CategoryGroups", seriesGroupsProp = "SeriesGroups", seriesValuesProp = "SeriesValues";

        /// <summary>
        /// A single static table, typed on ChartData, serves every instance.
        /// </summary>
        private static readonly ChartDataPropsTable<ChartData> propsTable = new ChartDataPropsTable<ChartData>();

        /// <summary>
        /// Generic with T : ChartData so a table for a derived type can reuse these registrations;
        /// the delegates can reach private fields because the table is nested inside ChartData.
        /// </summary>
        internal class ChartDataPropsTable<T> : C1PropsTable<T> where T : ChartData
        {
            public ChartDataPropsTable()
            {
                RegisterProp(holeProp,
                                    delegate(C1WriterBase w, T o) { w.WriteDouble(holeProp, o.hole, defaultHole); },
                                    delegate(C1ReaderBase r, T o) { o.hole = r.ReadDouble(); });
                RegisterProp(isForEachRecordProp,
                    delegate(C1WriterBase w, T o) { w.WriteBool(isForEachRecordProp, o.isForEachRecord, defaultIsForEachRecord); },
                    delegate(C1ReaderBase r, T o) { o.isForEachRecord = r.ReadBool(); });
                RegisterProp(colorModeProp,
                    delegate(C1WriterBase w, T o) { w.WriteEnum(colorModeProp, o.colorMode, defaultColorMode); },
                    delegate(C1ReaderBase r, T o) { o.colorMode = r.ReadEnum<ChartColorMode>(); });
                // Collections are written only when non-empty, so an empty one leaves no entry and
                // stays as created on load; the reader fills the existing collection in place.
                RegisterProp(categoryGroupsProp,
                    delegate(C1WriterBase w, T o) { if (o.ShouldSerializeCategoryGroups()) w.WriteCollection(categoryGroupsProp, o.categoryGroups, false, false, false, true); },
                    delegate(C1ReaderBase r, T o) { r.ReadCollection(o.categoryGroups); });
                RegisterProp(seriesGroupsProp,
                    delegate(C1WriterBase w, T o) { if (o.ShouldSerializeSeriesGroups()) w.WriteCollection(seriesGroupsProp, o.seriesGroups, false, false, false, true); },
                    delegate(C1ReaderBase r, T o) { r.ReadCollection(o.seriesGroups); });
                RegisterProp(seriesValuesProp,
                    delegate(C1WriterBase w, T o) { if (o.ShouldSerializeSeriesValues()) w.WriteCollection(seriesValuesProp, o.seriesValues, false, false, false, true); },
                    delegate(C1ReaderBase r, T o) { r.ReadCollection(o.seriesValues); });
            }
        }
#pragma warning restore 1591
        #endregion
    }
}
