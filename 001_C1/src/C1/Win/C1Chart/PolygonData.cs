using System;
using System.ComponentModel;
using System.Drawing.Design;
using C1.Win.C1ChartBase;
using C1.Win.C1Chart.DataEditor;

namespace C1.Win.C1Chart
{
    /// <summary>
    /// Extends ChartCoords class.
    /// Contains the data that defines a polygon such as AlarmZone polygon.
    /// The PolygonData object can have its data set directly via the ChartCoords base class's X and Y properties, or derive its data from a DataSeries.
    /// </summary>
    [TypeConverter(typeof(HiddenPropsTypeConverter))]
    public class PolygonData : ChartCoordHolder
    {
        private AlarmZone m_parentZone;
        internal PolygonSourceEnum sourceKind = PolygonSourceEnum.Arrays;
        internal int seriesNumber = -1;

        private PolygonData() : base()
        {
        }

        internal PolygonData(AlarmZone parentZone)
            : base()
        {
            m_parentZone = parentZone;
        }

        /// <summary>
		/// Gets the current coordinates of the polygon.
		/// </summary>
        [TypeConverter(typeof(System.ComponentModel.TypeConverter))]
		[Browsable(true)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Editor(typeof(ChartCoordTypeEditor), typeof(UITypeEditor))]
        [LocalizedDescription("Gets the current polygon data.")]
		public PolygonData PolygonCoords
		{
			get
			{
				// Returns itself so the coordinate editor can be attached to the whole object.
				return this;
			}
		}

        /// <summary>
        /// Gets or sets the source of the polygon coordinates.
        /// </summary>
        [LocalizedDescription("Gets or sets the source of the polygon coordinates.")]
        [DefaultValue(PolygonSourceEnum.Arrays)]
        [RefreshProperties(RefreshProperties.All)]
        public PolygonSourceEnum PolygonSource
        {
            get { return sourceKind; }
            set
            {
                sourceKind = value;
                NotifyChanges();
            }
        }

        /// <summary>
        /// Gets or sets the series index of the data series polygon source.
        /// </summary>
        [LocalizedDescription("Gets or sets the series index of the data series polygon source.")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [DefaultValue(-1)]
        public int SeriesIndex
        {
            get { return seriesNumber; }
            set
            {
                seriesNumber = value;
                NotifyChanges();
            }
        }

        /// <summary>
        /// A polygon owned by a zone is labelled with the zone's name.
        /// </summary>
        public override string Label
        {
            get
            {
                if (m_parentZone != null)
                    return m_parentZone.Name;
                return base.Label;
            }
        }

        public override ChartGroup ChartGroup
        {
            get
            {
                if (null != m_parentZone)
                    return m_parentZone.OwnerGroup;
                return null;
            }
        }

		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void NotifyChanges()
		{
			if (m_parentZone != null)
				m_parentZone.NotifyChanges();
		}

        /// <summary>
        /// Returns null for a data series source when the series index is negative or out of range,
        /// or when no chart group is available.
        /// </summary>
        internal DataPoint[] GetPoints()
        {
            if (sourceKind == PolygonSourceEnum.Arrays)
                return PointData.GetPoints();
            else if (sourceKind == PolygonSourceEnum.DataSeries && seriesNumber >= 0)
            {
                ChartGroup g = this.ChartGroup;
                if (g != null)
                {
                    ChartDataSeriesCollection list = g.ChartData.SeriesList;
                    if (list != null && seriesNumber < list.Count)
                        return list[seriesNumber].PointData.GetPoints();
                }
            }
            return null;
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public string[] GetHiddenProperties()
        {
            string[] propertyNames = null;
            // Hides the inputs that do not apply to the current source kind.
            if (sourceKind == PolygonSourceEnum.Arrays)
                propertyNames = new string[] { "SeriesIndex" };
            else if (sourceKind == PolygonSourceEnum.DataSeries)
                propertyNames = new string[] { "X", "Y", "PointData", "PolygonCoords", "Length" };
            return propertyNames;
        }
    }
}
