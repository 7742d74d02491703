using System.ComponentModel;
using C1.Win.C1ChartBase;
using System.Windows.Forms;
using System.Drawing.Design;

namespace C1.Win.C1Chart
{
    /// <summary>
    /// Represents the margins (top, left, bottom and right)
    /// </summary>
    [TypeConverter(typeof(Margin.TypeConverter))]
    public class Margin
    {
        /// <summary>
        /// Stays null when the parameterless constructor is used, so any property access on such an
        /// instance fails.
        /// </summary>
        internal ChartPadding _bkm;

        internal Margin()
        {
        }

        internal Margin(ChartPadding baseObj) : base()
        {
            _bkm = baseObj;
        }

        /// <summary>
        /// Gets or sets the top margin of the object.  If &lt; 0, then the margin is calculated automatically
        /// </summary>
        [LocalizedDescription("Gets or sets the top margin of the object.  If < 0, then the margin is calculated automatically")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public int Top
        {
            get
            {
                return _bkm.Top;
            }
            set
            {
                _bkm.Top = value;
            }
        }
        /// <summary>
        /// Gets or sets the left margin of the object.  If &lt; 0, then the margin is calculated automatically
        /// </summary>
        [LocalizedDescription("Gets or sets the left margin of the object.  If < 0, then the margin is calculated automatically")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public int Left
        {
            get
            {
                return _bkm.Left;
            }
            set
            {
                _bkm.Left = value;
            }
        }
        /// <summary>
        /// Gets or sets the bottom margin of the object.  If &lt; 0, then the margin is calculated automatically
        /// </summary>
        [LocalizedDescription("Gets or sets the bottom margin of the object.  If < 0, then the margin is calculated automatically")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public int Bottom
        {
            get
            {
                return _bkm.Bottom;
            }
            set
            {
                _bkm.Bottom = value;
            }
        }
        /// <summary>
        /// Gets or sets the right margin of the object.  If &lt; 0, then the margin is calculated automatically
        /// </summary>
        [LocalizedDescription("Gets or sets the right margin of the object.  If < 0, then the margin is calculated automatically")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public int Right
        {
            get
            {
                return _bkm.Right;
            }
            set
            {
                _bkm.Right = value;
            }
        }

        /// <summary>
        /// True when the padding values are calculated rather than set explicitly, meaning the
        /// margins are automatic.
        /// </summary>
        internal bool IsAuto()
        {
            return _bkm.IsUnset;
        }

        internal static Margin FromCore(ChartPadding m)
        {
            if (m == null) return null;
            return new Margin(m);
        }

        internal void CopyFrom(Margin m)
        {
            // Copies the values from the other margin's core into this margin's own core, so the
            // two objects stay separate afterwards.
            _bkm.CopyFrom(m._bkm);
        }

        /// <summary>
        /// Sets all margins
        /// </summary>
        public void SetMargins(int left, int top, int right, int bottom)
        {
            // All four sides are assigned one after another, with no single combined update.
            _bkm.Left = left;
            _bkm.Top = top;
            _bkm.Right = right;
            _bkm.Bottom = bottom;
        }
        /// <summary>
        /// Simple type converter for Margin. This will convert Margin type to/from string.
        /// This converter supports only single value which is the margin value.
        /// </summary>
        [Browsable(false)]
		[System.ComponentModel.EditorBrowsable(EditorBrowsableState.Never)]
        public class TypeConverter : c1ChartToStringTypeConverter
        {
            // @override
            protected override object ObjFromString(object obj, string str)
            {
                // Builds a context object of type Margin so the base converter parses the string
                // against that type.
                object ctxObj = CreateContextObject(obj, typeof(Margin));
                return base.ObjFromString(ctxObj, str);
            }
        }

    }
}
