using System;
using C1.Win.C1ChartBase;
using System.Xml.Serialization;
using System.Xml;
using System.ComponentModel;
using System.Windows.Forms;
using System.Globalization;

namespace C1.Win.C1Chart3D
{
    /// <summary>
    /// Represents single contour level.
    /// </summary>
    [TypeConverter(typeof(c1ChartTypeConverter))]
    public class Chart3DContourLevel : IComparable
    {
        #region Internal fieds definition
        /// <summary>
        /// Set directly by RecalculateScale in auto mode, bypassing Level, so Changed is not raised
        /// for those updates.
        /// </summary>
        internal Chart3DContourStyle styleValue;
        internal double levelValue;
        #endregion

        #region Events definition

        /// <summary>
        /// Occurs when the state of series changes.
        /// </summary>
        protected internal event EventHandler Changed;

        private void OnChanged(EventArgs e)
        {
            if (this.Changed != null)
                Changed(this, e);
        }
        #endregion

        #region Constroctors

        /// <summary>
        /// Initializes a new instance of the <see cref="Chart3DContourLevel"/> class.
        /// </summary>
        public Chart3DContourLevel()
            : base()
        {
        }
        internal Chart3DContourLevel(double value)
        {
            levelValue = value;
        }

        #endregion

        #region IComparable Members

        /// <summary>
        /// Compares this instance to another object.
        /// </summary>
        /// <param name="obj">The object.</param>
        /// <returns>Comparation result.</returns>
        public int CompareTo(object obj)
        {
            // Throws when obj is not a level; levels are compared only by value, so equal values
            // sort as equal.
            Chart3DContourLevel right = (Chart3DContourLevel)obj;
            if (this.levelValue < right.levelValue)
            {
                return -1;
            }
            else if (this.levelValue > right.levelValue)
            {
                return 1;
            }
            return 0;
        }

        #endregion
        /// <summary>
        /// Gets or set level value
        /// </summary>
        [LocalizedDescription("Gets or set level value")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [XmlAttribute]
        public double Level
        {
            get { return levelValue; }
            set
            {
                levelValue = value;
                OnChanged(EventArgs.Empty);
            }
        }
        /// <summary>
        /// Gets or sets level style 
        /// </summary>
        [LocalizedDescription("Gets or sets level style")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public Chart3DContourStyle Style
        {
            get
            {
                return styleValue;
            }
            set
            {
                styleValue = value;
            }
        }
        /// <summary>
        /// Returns a <see cref="T:System.String">String</see> that represents the current level.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.String">String</see> that represents the current level.
        /// </returns>
        public override string ToString()
        {
            return "Level:{" + levelValue.ToString(CultureInfo.CurrentCulture) + "}";
        }
    }
}
