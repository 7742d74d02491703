using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
    /// <summary>
    /// ChartCoordArray represents indexed chart coordinate data values.
    /// The coordinate data can be set explicitly, or come from an external datasource.
    /// </summary>
    [TypeConverter(typeof(c1ChartTypeConverter))]
    [Editor(typeof(DataEditor.ChartCoordTypeEditor), typeof(UITypeEditor))]
    public class ChartCoordArray: IList
    {
        internal ChartCoordBase Holder;
        internal bool IsTypeSet = false;
        internal CoordStore.CoordKind Kind;

        internal ChartCoordArray()
        {
            Holder = null;
        }

        internal ChartCoordArray(ChartCoordBase holder, CoordStore.CoordKind locData)
        {
            Holder = holder;
            Kind = locData;
            // Point arrays always report PointF as their type, so they count as typed from the
            // start and an assignment through the indexer never overwrites the stored type.
            if(this.isPointData)
                IsTypeSet = true;
        }

        private CoordStore ChartData
        {
            get
            {
                // Holder must be set before any member that reads the store is used; the
                // parameterless constructor leaves it null, so such an instance fails on first
                // access.
                return (CoordStore)Holder.CoordData;
            }
        }

        private bool isPointData
        {
            get
            {
                return (Kind == CoordStore.CoordKind.Point);
            }
        }

        private Type datatype
        {
            get
            {
                return ChartData.GetDataType(Kind);
            }
            set
            {
                ChartData.SetDataType(Kind, value);
            }
        }

        #region Public methods

        /// <summary>
        /// Gets or sets the external datatype.
        /// </summary>
        /// <remarks>The external data can be any valid data type (int, uint, double, DateTime).
        ///</remarks>
        [LocalizedDescription("Gets or sets the external datatype")]
        [Editor(typeof(DataTypeEditor), typeof(UITypeEditor))]
        [RefreshProperties(RefreshProperties.Repaint)]
        public Type DataType
        {
            get
            {
                // The Point kind ignores the stored type table and always reports PointF; the
                // setter likewise ignores assignments for Point data.
                if(isPointData)
                    return typeof(PointF);
                if(datatype == null)
                    return null;
                return datatype;
            }
            set
            {
                if(!isPointData)
                {
                    datatype = value;
                    // Once a type is set explicitly, later indexer writes and CopyDataIn no longer
                    // infer the type from the incoming values.
                    IsTypeSet = true;
                 }
            }
        }

        /// <summary>
        /// Gets or sets the number of elements of the ChartCoordArray.
        /// </summary>
        [LocalizedDescription("Gets or sets the number of elements of the ChartCoordArray")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public int Length
        {
            get
            {
                if(isPointData)
                {
                    // Point data reports the longer of the X and Y series, so with 3 X values and
                    // 5 Y values the length is 5.
                    return Math.Max(ChartData.GetLength(CoordStore.CoordKind.X),ChartData.GetLength(CoordStore.CoordKind.Y));
                }

                else
                    return ChartData.GetLength(Kind);
            }

            set
            {
                if(isPointData)
                {
                    ChartData.SetLength(CoordStore.CoordKind.X,value);
                    ChartData.SetLength(CoordStore.CoordKind.Y,value);
                }
                else
                    ChartData.SetLength(Kind,value);
                // Every length change notifies the holder, so Add, Insert and Remove raise several
                // notifications per call.
                Holder.NotifyChanges();
             }
        }

        /// <summary>
        /// Gets the data hole value.
        /// </summary>
        /// <remarks>
        /// A hole represents a missing data value.
        ///</remarks>
        [LocalizedDescription("Gets the data hole value.")]
        public object Hole
        {
            get
            {
                // Without a holder the hole falls back to float.MaxValue widened to double.
                double val = float.MaxValue;
                if (Holder != null)
                    val = Holder.Hole;

                if (isPointData)
                    return C1ChartDataConverter.ToFloat(val, true, false);

                // For double the raw hole is returned unconverted; other types go through the
                // converter, so the result has the external type, for example a DateTime.
                if(datatype.Equals(typeof(double))==true)
                    return val;

                C1ChartDataConverter j = new C1ChartDataConverter(val);
                return j.ToNewDataType(datatype);
            }
         }

        /// <summary>
        /// Tests to see if the specified value is considered to represent an invalid data point.
        /// </summary>
        /// <param name="value">The value to test.</param>
        /// <returns>true if the value is considered to represent an invalid data point.</returns>
        public bool IsHole(Object value)
        {
            C1ChartDataConverter convVal = new C1ChartDataConverter(value);
            double holeVal = float.MaxValue;
            if (Holder != null)
                holeVal = Holder.Hole;

            C1ChartDataConverter convObjHoleVal = new C1ChartDataConverter(holeVal);
            // The hole is converted to the type of the tested value so that both can be compared
            // with Equals; DateTime values are compared through their OLE Automation dates
            // instead.
            Object testhole = convObjHoleVal.ToNewDataType(value.GetType());
            if (testhole is DateTime && value is DateTime)
            {
                return ((DateTime)testhole).ToOADate() == ((DateTime)value).ToOADate();
            }
            else if (testhole.Equals(value))
                return true;
            // If the typed comparison fails, the value is also tested as a double against NaN,
            // infinity and the numeric hole.
            return Holder.IsHole(convVal.DoubleVal);
        }

        #endregion


        #region Internal methods

        internal double GetDouble(int index)
        {
            // The bound is Holder.Length inclusive, so index == Length passes this check and is
            // left to the store's own handling.
            if (index < 0 || index > Holder.Length)
            {
                throw new ArgumentOutOfRangeException();
            }

            if(isPointData)
                throw new ArgumentException(LocalizationManager.GetString("Point data does not return double"));

            double doubleReturn=0.0;
            // A failed lookup leaves the result at 0.0 rather than throwing.
            ChartData.TryGetValue(Kind, index, ref doubleReturn);

            return doubleReturn;
        }
        #endregion

        #region Interface IList implemenatation

        /// <summary>
        /// Get or sets the specified element of the ChartCoordArray.
        /// </summary>
        [LocalizedDescription("Get or sets the specified element of the ChartCoordArray")]
        [RefreshProperties(RefreshProperties.Repaint)]
        public object this[int index]
        {
            get
            {
                if (index < 0 || index > Holder.Length)
                {
                    throw new ArgumentOutOfRangeException();
                }
                if (isPointData)
                {
                    DataPoint p = ChartData.GetPoint(index);
                    // Point reads return whatever the DataPoint conversion yields, not a value of
                    // the stored data type.
                    return p.ToPointF();
                }

                double doubleRetVal = 0.0;
                ChartData.TryGetValue(Kind, index, ref doubleRetVal);
                C1ChartDataConverter val = new C1ChartDataConverter(doubleRetVal);
                // Values are stored as doubles and converted back to the external data type on
                // every read.
                return val.ToNewDataType(datatype);
            }

            set
            {
                if (index < 0 || index > Holder.Length)
                {
                    throw new ArgumentOutOfRangeException();
                }

                if(value is Array)
                {
                    // Whole arrays must go through CopyDataIn; the indexer accepts single elements
                    // only.
                    throw new ArgumentException(LocalizationManager.GetString("Array types are not valid in this case"));
                }

                if (isPointData)
                {
                    if (!(value is PointF))
                        throw new ArgumentException(LocalizationManager.GetString("PointF required"));
                    DataPoint PointVal = new DataPoint((PointF)value);
                    ChartData.SetPoint(PointVal, index);
                }
                else
                {
                    C1ChartDataConverter gconv = new C1ChartDataConverter(0.0);
                    gconv.FromDataType(value);
                    double revDouble = gconv.DoubleVal;
                    // While no type has been set explicitly, each write replaces the data type
                    // with the type of the value written, so mixed writes leave the type of the
                    // last one.
                    if (IsTypeSet == false)
                        datatype = value.GetType();
                    // The result of TrySetValue is ignored, so an out-of-range write still
                    // notifies the holder.
                    ChartData.TrySetValue(Kind, index, revDouble);
                }
               Holder.NotifyChanges();
            }
        }


        /// <summary>
        /// Copies an array of the external data in the ChartCoordArray.
        /// </summary>
        /// <param name="o">The external data array.</param>
        public bool CopyDataIn(Object o)
        {
            // Null is allowed and clears the series; any other non-array value is rejected.
            if(!(o is Array) && o!=null)
            {
                throw new ArgumentException(LocalizationManager.GetString("An array is required"));
            }

            if(isPointData)
            {
                PointF[] val=null;
                if(o!=null)
                {
                    if(!(o is PointF[]))
                        throw new ArgumentException(LocalizationManager.GetString("PointF array required"));
                    val = (PointF[])o;
                }
                // Point data replaces both the X and Y series at once, and null clears both.
                ChartData.SetPointFs(val);
                Holder.NotifyChanges();
                return true;
            }

            if(o!=null)
            {
                C1ChartDataConverter rx = new C1ChartDataConverter(o);
                // The incoming array is converted to doubles, so the store never keeps a reference
                // to the caller's array.
                ChartData.SetValues(Kind, rx.DoubleValArray);
                if(IsTypeSet==false)
                    datatype = o.GetType().GetElementType();
            }
            else
            {
                ChartData.SetValues(Kind, null);
            }
            Holder.NotifyChanges();
            return true;
        }

        /// <summary>
        /// Copies and returns the ChartCoordArray out to data the ChartCoordArray
        /// external data array type.  Returns a System.Array object.
        /// </summary>
        public Object CopyDataOut()
        {
            if (isPointData)
            {
                return ChartData.GetPointFs();
            }

            // An empty or cleared series returns null rather than an empty array.
            double[] arr0 = ChartData.GetValues(Kind);

            Object o = null;

            if (arr0 != null)
            {
                C1ChartDataConverter res = new C1ChartDataConverter(arr0);
                o = res.ToNewDataType(datatype);
            }

            return o;
        }

        /// <summary>
        /// Copies and returns the ChartCoordArray out to data the ChartCoordArray
        /// external data array type.  Returns a System.Array object type specified.
        /// </summary>
        /// <param name="t">The requested type.</param>
        public Object CopyDataOut(Type t)
        {
            if (isPointData)
            {
                // Both PointF and PointF[] are accepted as the requested type; either way a
                // PointF[] is returned.
                if(!t.Equals(typeof(PointF))&&!t.Equals(typeof(PointF[])))
                {
                    throw new ArgumentException(LocalizationManager.GetString("PointF or PointF array type required"));
                }

                return ChartData.GetPointFs();
            }

            double[] arr0 = ChartData.GetValues(Kind);

            Object o = null;

            if (arr0 != null)
            {
                C1ChartDataConverter res = new C1ChartDataConverter(arr0);
                // The requested type is used instead of the stored data type, and the stored type
                // is left unchanged.
                o = res.ToNewDataType(t);
            }

            return o;
        }

        /// <summary>
        /// Sets the coordinate point data.
        /// </summary>
        /// <param name="ecrs">Coordinate point data.</param>
        internal bool SetPoints(DataPoint[] ecrs)
        {
           // The store copies the coordinates out of the points, so later changes to the passed
           // array do not affect the series.
           ChartData.SetPoints(ecrs);
            return true;
        }

        /// <summary>
        /// Gets the coordinate point data.
        /// </summary>
        internal DataPoint[] GetPoints()
        {
            return ChartData.GetPoints();
        }

        internal string AxisName
        {
            get
            {
                // The Point kind yields an empty name.
                string retstr=string.Empty;
                if(Kind==CoordStore.CoordKind.X)
                    retstr = "X";
                if(Kind==CoordStore.CoordKind.Y)
                    retstr = "Y";

                return retstr;
            }
        }

        /// <summary>Gets a string representation of the object.</summary>
        public override string ToString()
        {
            // DataType is null for an array whose type has been cleared, and ToString then throws.
            string datatypestr = DataType.ToString();
            int index = datatypestr.LastIndexOf('.');
            // Only the short type name is kept, so System.Double becomes "Double".
            if(index >= 0)
                datatypestr = datatypestr.Substring(index + 1);
            return "Length=" + Length.ToString() + ";Type=" + datatypestr;
        }

        #endregion


        /// <summary>
        /// Gets or sets a value indicating if the IList has a fixed
        /// size.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsFixedSize
        {
            get
            {
                return false;
            }
        }
        /// <summary>
        /// Gets or sets a value indicating if the IList
        /// is read only.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }
        /// <summary>
        /// Gets the number of elements contained in
        /// the ChartCoordArray.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public int Count
        {
            get
            {
                return this.Length;
            }
        }
        /// <summary>
        /// Gets a value indicating if the IList
        /// is synchronized.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsSynchronized
        {
            get
            {
                return false;
            }
        }
        /// <summary>
        /// Returns this instance (required IList implementation).
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public object SyncRoot
        {
            get
            {
                return this;
            }
        }

        /// <summary>
        /// Adds an element to the ChartCoordArray.
        /// </summary>
        public int Add(object value)
        {
            // The length grows before the write so that the new index is already in range for the
            // store.
            int count = this.Length;
            this.Length = count + 1;
            this[count] = value;
            return count;
        }
        /// <summary>
        /// Clears the contents of the ChartCoordArray.
        /// </summary>
        public void Clear()
        {
            this.Length = 0;
        }
        /// <summary>
        /// Determines whether the specified value
        /// is an element of the ChartCoordArray.
        /// </summary>
        public bool Contains(object value)
        {
            int len = this.Length;
            for(int i=0; i<len; ++i)
                if(((object)this[i]).Equals(value))
                    return true;
            return false;
        }
        /// <summary>
        /// Returns the index of the specified element in
        /// the ChartCoordArray. Returns -1 if the value is not found.
        /// </summary>
        public int IndexOf(object value)
        {
            int len = this.Length;
            for(int i=0; i<len; ++i)
                if(((object)this[i]).Equals(value))
                    return i;
            return -1;
        }
        /// <summary>
        /// Inserts the specified element at the specified
        /// position into the ChartCoordArray.
        /// </summary>
        public void Insert(int index, object value)
        {
            int len = this.Length;
            if(index < 0 || index > len)
                throw new ArgumentOutOfRangeException();

            this.Length = len + 1;
            // Copying runs from the end toward the insertion point so that each element is moved
            // before it is overwritten.
            for(int i=len; i>0; --i)
            {
                if(i <= index)
                    break;
                this[i] = this[i-1];
            }
            this[index] = value;
        }
        /// <summary>
        /// Removes the first occurrence of the specified value
        /// from the ChartCoordArray.
        /// </summary>
        public void Remove(object value)
        {
            int len = this.Length;
            bool found=false;
            for(int i=0; i<len; ++i)
            {
                // After the first match every later element moves one place left; the last slot is
                // dropped when the length shrinks.
                if(!found && ((object)this[i]).Equals(value))
                    found=true;
                if(found && i != len-1)
                    this[i] = this[i+1];
            }
            if(found)
                this.Length = len-1;
        }
        /// <summary>
        /// Removes the element at the specified position
        /// from the ChartCoordArray.
        /// </summary>
        public void RemoveAt(int index)
        {
            int len = this.Length;
            if(index < 0 || index > len-1)
                throw new ArgumentOutOfRangeException();

            // The elements after the index move left, then the length drops by one, which
            // truncates the now-duplicated last element.
            for(int i=index; i<len-1; ++i)
                this[i] = this[i+1];
            this.Length = len-1;
        }

        /// <summary>
        /// Returns the ChartCoordArray enumerator.
        /// </summary>
        /// <returns>The ChartCoordArray enumerator.</returns>
        public IEnumerator GetEnumerator()
        {
            return new ChartCoordArrayEnumerator(this);
        }

        /// <summary>
        /// Copies the ChartCoordArray to an array.
        /// </summary>
        /// <remarks>
        /// <para>System.Array arr: The System.Array array to contain the copied elements from the ChartCoordArray.</para>
        /// <para>int index: The start index of array needed to insert values.</para>
        /// </remarks>
        public void CopyTo(System.Array arr, int index)
        {
            if(arr==null)
                throw new System.NullReferenceException();
            if(index<0)
                throw new ArgumentOutOfRangeException();
            int len = this.Length;
            // Only single-dimension targets with room for every element from the start index are
            // accepted.
            if(index+len>arr.Length || arr.Rank>1)
                throw new ArgumentException();
            for(int i=0; i<len; ++i)
                arr.SetValue(this[i], index+i);
        }

        internal class ChartCoordArrayEnumerator : IEnumerator
        {
            private ChartCoordArray m_label;
            private int m_count = -1;

            public ChartCoordArrayEnumerator(ChartCoordArray col)
            {
                m_label = col;
            }

            public bool MoveNext()
            {
                // Length is read live on every step, so adding or removing elements during
                // enumeration changes how far it runs; there is no version check.
                if(m_count < (m_label.Length-1))
                {
                    ++m_count;
                    return true;
                }
                return false;
            }

            public void Reset()
            {
                m_count = -1;
            }

            public object Current
            {
                get
                {
                    // Reading Current before the first MoveNext uses index -1 and throws.
                    return m_label[m_count];
                }
            }
        }
    }
}
