using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
    /// <summary>
    /// Holds the X and Y chart coordinate arrays of a data series.
    /// </summary>
    [TypeConverter(typeof(c1ChartTypeConverter))]
    public class ChartCoordHolder: ChartCoordBase
    {
        #region Fields
        // ChartCoordArray data.
        private CoordStore m_chartCoordData;

        /// <summary>
        /// The three views share one CoordStore; the point view combines the X and Y series.
        /// </summary>
        private ChartCoordArray m_pointdata;            // All data.
        private ChartCoordArray m_xdata;            // X data only.
        private ChartCoordArray m_ydata;            // Y values only.

        // Where the holder is located.
        private C1.Win.C1Chart.ChartGroup m_chartGroup = null;
        #endregion

        #region Constructor(s)
        private void init(ChartGroup group)
        {
            m_chartGroup = group;
            // The store must exist before the arrays are built, because the Point array's
            // constructor does not read it but every later member does.
            m_chartCoordData = new CoordStore(this);
            m_pointdata = new ChartCoordArray(this, CoordStore.CoordKind.Point);
            m_xdata = new ChartCoordArray(this, CoordStore.CoordKind.X);
            m_ydata = new ChartCoordArray(this, CoordStore.CoordKind.Y);
        }
        [EditorBrowsable(EditorBrowsableState.Never)]
        public ChartCoordHolder()
        {
            init(null);
        }


        [EditorBrowsable(EditorBrowsableState.Never)]
        public ChartCoordHolder(ChartGroup group)
        {
            init(group);
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Notifies the data object of any attribute changes.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual void NotifyChanges()
        {
        }
        #endregion

        #region Public properties

        /// <summary>
        /// Indicates which chart data object contains the ChartCoordHolder.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public virtual ChartGroup ChartGroup
        {
            get
            {
                return m_chartGroup;
            }
            set
            {
                m_chartGroup = value;
            }
        }

        /// <summary>
        /// Gets the chart coordinate data store holding the X and Y
        /// coordinate values and their data types.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public object CoordData
        {
            get
            {
                return m_chartCoordData;
            }
        }

        /// <summary>
        /// With no group or no chart data the hole is NaN, which IsHole already treats as missing.
        /// </summary>
        double m_Hole
        {
            get
            {
                ChartGroup grp = this.ChartGroup;
                if (grp == null || grp.ChartData == null)
                    return double.NaN;
                return grp.ChartData.Hole;
            }
        }

        /// <summary>
        /// Number of points in the chart coordinate array.
        /// </summary>
        [LocalizedDescription("Gets the number of points in the ChartCoordArray.")]
        [RefreshProperties(RefreshProperties.Repaint)]
         [LocalizedCategory("Data")]
        public int Length
        {
            get
            {
                // This is the longer of the X and Y series.
                return this.m_chartCoordData.Count;
            }
        }
        /// <summary>
        /// Gets Point data.
        /// </summary>
        [LocalizedDescription("Gets the ChartCoordArray object for the PointF data values.")]
        [LocalizedCategory("Data")]
        public ChartCoordArray PointData
        {
            get
            {
                return m_pointdata;
            }
        }
        /// <summary>
        /// Gets the X data for the values.
        /// </summary>
        [LocalizedCategory("Data")]
        [LocalizedDescription("Gets the ChartCoordArray object for the X data values.")]
        public ChartCoordArray X
        {
            get
            {
                return m_xdata;
            }
        }
        /// <summary>
        /// Gets the Y data for the values.
        /// </summary>
        [LocalizedCategory("Data")]
        [LocalizedDescription("Gets the ChartCoordArray object for the Y data values.")]
        public ChartCoordArray Y
        {
            get
            {
                return m_ydata;
            }
        }

        /// <summary>
        /// Gets the current data hole value as a double.
        /// </summary>
        /// <remarks>
        /// A hole represents a missing data value.
        ///</remarks>
        [LocalizedCategory("Data")]
        [LocalizedDescription("Gets the current data hole value as a double")]
        [Browsable(false)]
        public double Hole
        {
            get
            {
                return m_Hole;
            }
        }

        /// <summary>
        /// Tests to see if the specified double is being used to represent an invalid
        /// data point.
        /// </summary>
        /// <param name="x">The value to test.</param>
        /// <returns>true if the value is considered to represent an invalid
        /// data point.</returns>
        public bool IsHole(double x)
        {
            // NaN and both infinities always count as holes, apart from the configured hole value.
            return double.IsNaN(x) || double.IsInfinity(x) || x== m_Hole;
        }

        /// <summary>
        /// Gets the label of the holder.
        /// </summary>
        [Browsable(false)]
        public virtual string Label
        {
            get
            {
                return "";
            }
        }


        #endregion

    }
}
