using System;
using System.ComponentModel;
using System.Collections;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Presents one coordinate array of a ChartDataSeries as an IList; values are kept as doubles
	/// in the series data store and converted to DataType on the way out.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter)),]
	public class ChartDataArray : IList, IFunctionCollection
	{
		internal ChartDataSeries dataSeries;
		internal bool dataTypeAssigned;
		/// <summary>
		/// Selects which store array this wraps; PointData makes the array a view over both the X
		/// and Y arrays at once.
		/// </summary>
		internal ChartSeriesData._arrayIndexEnum arrayIndex;
		internal CurrencyManager bindingManager;
		internal IBindingList bindingList;
		internal string boundDataField = "";
		internal StatisticalData statistics = new StatisticalData();

		#region protected methods

		internal ChartDataArray()
		{
			dataSeries = null;
			InitStatistics();
		}
		/// <summary>
		/// Point arrays always report PointF, so their type counts as assigned from the start and a
		/// first write never changes it.
		/// </summary>
		internal ChartDataArray(ChartDataSeries series, ChartSeriesData._arrayIndexEnum index)
		{
			dataSeries = series;
			arrayIndex = index;
			if (IsPointXY)
				dataTypeAssigned = true;
			InitStatistics();
		}

		private float OADate2Single(double val)
		{
			return C1ChartDataConverter.ToFloat(val, true, false);
		}
		private double Single2OADate(float val)
		{
			return C1ChartDataConverter.ToDouble(val, true, false);
		}
		private string DataArrayName()
		{
			return arrayIndex.ToString() + " data elements";
		}

		/// <summary>
		/// True when this array exposes X and Y together as PointF values rather than one array of
		/// doubles.
		/// </summary>
		private bool IsPointXY
		{
			get
			{
				return (arrayIndex == ChartSeriesData._arrayIndexEnum.PointData);
			}
		}

		private Type _getDataType()
		{
			return dataSeries.DataStore.GetArrayType(arrayIndex);
		}

		private void _setDataType(Type t)
		{
			dataSeries.DataStore.SetArrayType(arrayIndex, t);
		}
		#endregion
		#region Public Externals
		/// <summary>
		/// Gets or sets the type of the values stored in the ChartDataArray.
		/// </summary>
		[LocalizedDescription("Gets or sets the external datatype")]
		[Editor(typeof(DataTypeEditor), typeof(UITypeEditor))]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Type DataType
		{
			get
			{
				if (IsPointXY)
					return typeof(System.Drawing.PointF);
				Type t = _getDataType();
				return t;
			}
			set
			{
				// Point arrays ignore the setter because their type is fixed to PointF.
				if (IsPointXY == false)
				{
					_setDataType(value);
					// Once set, writes through the indexer and CopyDataIn no longer replace the
					// type with that of the incoming value.
					dataTypeAssigned = true;
				}
			}
		}

		/// <summary>
		/// Gets or sets the number of data elements within the ChartDataArray.
		/// </summary>
		[LocalizedDescription("Gets or sets the number of elements of the ChartDataArray")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public int Length
		{
			get
			{
				// X and Y may differ in length; the longer one is reported, so a pair read past
				// the shorter one depends on what the store returns there.
				if (IsPointXY)
					return Math.Max(dataSeries.DataStore.GetArrayLength(ChartSeriesData._arrayIndexEnum.X),
						dataSeries.DataStore.GetArrayLength(ChartSeriesData._arrayIndexEnum.Y));
				return dataSeries.DataStore.GetArrayLength(arrayIndex);
			}
			set
			{
				if (IsPointXY)
				{
					// Both X and Y are resized together so point pairs stay aligned.
					dataSeries.DataStore.SetArrayLength(ChartSeriesData._arrayIndexEnum.X, value);
					dataSeries.DataStore.SetArrayLength(ChartSeriesData._arrayIndexEnum.Y, value);
				}
				else
					dataSeries.DataStore.SetArrayLength(arrayIndex, value);
				// Every length change notifies the series so the chart redraws.
				dataSeries.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets the data hole value.
		/// </summary>
		[LocalizedDescription("Gets the data hole value.")]
		public object Hole
		{
			get
			{
				// With no parent data the hole falls back to float.MaxValue, kept as a double.
				double hole = float.MaxValue;
				if (dataSeries.ParentData != null)
					hole = dataSeries.ParentData.Hole;
				if (IsPointXY)
				{
					// Point values are floats, so the hole is narrowed to single precision to
					// match stored points.
					return OADate2Single(hole);
				}
				else
				{
					Type t = _getDataType();
					// Double needs no conversion, so the raw hole value is returned.
					if (t.Equals(typeof(double)))
					{
						return hole;
					}
					C1ChartDataConverter cdc = new C1ChartDataConverter(hole);
					return cdc.ToNewDataType(t);
				}
			}
		}

		/// <summary>
		/// Determines whether a specified Object is a data hole.
		/// </summary>
		/// <param name="value">The value to be checked to see if it is a valid hole.</param>
		/// <returns>True if the value is a data hole.</returns>
		public bool IsHole(object value)
		{
			C1ChartDataConverter o = new C1ChartDataConverter(value);
			double hole = float.MaxValue;
			if (dataSeries.ParentData != null)
				hole = dataSeries.ParentData.Hole;
			C1ChartDataConverter h = new C1ChartDataConverter(hole);
			// The hole is converted to the type of the tested value so that Equals compares like
			// with like.
			object cho = h.ToNewDataType(value.GetType());
			// DateTime holes are compared as OLE automation dates so that two dates meeting the
			// same date number match.
			if (cho is DateTime)
			{
				if (value is DateTime)
					return ((DateTime)cho).ToOADate() == ((DateTime)value).ToOADate();
			}
			if (cho.Equals(value))
				return true;
			// Values that differ from the converted hole still count as holes if the series judges
			// their double value to be one.
			return dataSeries.IsHole(o.DoubleVal);
		}

		internal double GetDoubleElement(int index)
		{
			// The upper bound allows index == series length, one past the last element; the
			// store's TryGetValue decides what that yields.
			if (index < 0 || index > dataSeries.Length)
				throw new ArgumentOutOfRangeException();
			if (IsPointXY)
				throw new ArgumentException(LocalizationManager.GetString("Point data does not return double"));

			// Stays 0.0 when the store cannot supply a value.
			double val = 0.0;
			dataSeries.DataStore.TryGetValue(arrayIndex, index, ref val);
			return val;
		}

		/// <summary>
		/// Gets the object that provides statistics for the data of this ChartDataArray.
		/// </summary>
		[LocalizedDescription("Gets the object that provides statistics for the data of this ChartDataArray.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public StatisticalData Statistics
		{
			get
			{
				return statistics;
			}
		}
		#endregion

		#region Statistics Delegates
		/// <summary>
		/// Returns the data array for Y-data or X-data depending on the index of this ChartDataArray.
		/// </summary>
		/// <returns>The double[] that contains the data for the target array.</returns>
		internal double[] GetElementValues()
		{
			// Null when not attached to a series or store, so statistics can tell that no data
			// exists.
			if (dataSeries == null || dataSeries.DataStore == null)
				return null;
			return dataSeries.DataStore.GetArray(arrayIndex);
		}

		/// <summary>
		/// Returns both X- and Y-data used to support statistics when this ChartDataArray is an XY type
		/// </summary>
		/// <returns>A double[][] array that contains both x- an y-data double[] arrays.</returns>
		internal double[][] GetXYValues()
		{
			if (dataSeries == null || dataSeries.DataStore == null)
				return null;
			// The store arrays are handed out directly, so statistics read the live data.
			double[] d = dataSeries.DataStore.xValues;
			double[] e = dataSeries.DataStore.yValues;
			return new double[][] { d, e };
		}

		/// <summary>
		/// Returns whether the specified data is a "hole" or an invalid value. Used by mathematical operators in the Statistics class.
		/// </summary>
		/// <param name="value">The double value to test.</param>
		/// <returns>True if this value is a hole, false if it is a valid data value.</returns>
		internal bool IsHoleValue(double value)
		{
			return IsHole(value);
		}

		internal void ResetStatistics()
		{
			statistics.Reset();
		}

		/// <summary>
		/// Initializes the statistics delegates used by the Statistics class.
		/// </summary>
		internal void InitStatistics()
		{
			// The store's own hole test is preferred; this array's test is used when no store
			// exists yet.
			if (dataSeries != null && dataSeries.DataStore != null)
				statistics.TestForDataHole = new StatisticalData.IsHole(dataSeries.DataStore.IsHoleValue);
			else
				statistics.TestForDataHole = new StatisticalData.IsHole(IsHoleValue);
			// XY arrays give statistics paired X and Y data; the others give only their own
			// values.
			if (IsPointXY)
				statistics.ReturnsDoubleArrayXY = new StatisticalData.GetDoubleArrayXY(GetXYValues);
			else
				statistics.ReturnsDoubleArray = new StatisticalData.GetDoubleArray(GetElementValues);
		}

		#endregion
		#region array access and maigic
		/// <summary>
		/// Get or sets the specified element of the ChartDataArray.
		/// </summary>
		[LocalizedDescription("Get or sets the specified element of the ChartDataArray")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public object this[int index]
		{
			get
			{
				// Same bound as GetDoubleElement: an index equal to the series length passes this
				// check.
				if (index < 0 || index > dataSeries.Length)
					throw new ArgumentOutOfRangeException();
				if (IsPointXY)
				{
					return dataSeries.DataStore.GetPoint(index).ToPointF();
				}
				else
				{
					// Stays 0.0 if the store has no value at this index.
					double d = 0.0;
					dataSeries.DataStore.TryGetValue(arrayIndex, index, ref d);
					C1ChartDataConverter cdc = new C1ChartDataConverter(d);
					return cdc.ToNewDataType(_getDataType());
				}
			}
			set
			{
				if (index < 0 || index > dataSeries.Length)
					throw new ArgumentOutOfRangeException();
				// Arrays are rejected here; whole arrays go through CopyDataIn.
				if (value is Array)
					throw new ArgumentException(LocalizationManager.GetString("Array types are not valid in this case"));

				if (IsPointXY)
				{
					if (!(value is System.Drawing.PointF))
						throw new ArgumentException(LocalizationManager.GetString("PointF required"));
					DataPoint cpt = new DataPoint((PointF)value);
					dataSeries.DataStore.SetPoint(cpt, index);
				}
				else
				{
					// The value is turned into a double for storage whatever its type.
					C1ChartDataConverter cdc = new C1ChartDataConverter(0.0);
					cdc.FromDataType(value);
					double f = cdc.DoubleVal;
					// With no assigned type, each write sets the array type to that of the value
					// written, so the last write decides.
					if (dataTypeAssigned == false)
						_setDataType(value.GetType());
					dataSeries.DataStore.TrySetValue(arrayIndex, index, f);
				}
				dataSeries.NotifyChanges();
			}
		}

		/// <summary>
		/// Copies data from an array of points or doubles into the ChartDataArray.
		/// </summary>
		/// <param name="o">The array to copy in.</param>
		/// <returns>True if the operation is successful, otherwise false.</returns>
		public bool CopyDataIn(object o)
		{
			// Null is allowed and clears the data; anything else must be an array.
			if (!(o is Array) && o != null)
				throw new ArgumentException(LocalizationManager.GetString("An array is required"));
			if (IsPointXY)
			{
				PointF[] pts = null;
				if (o != null)
				{
					if (!(o is PointF[]))
						throw new ArgumentException(LocalizationManager.GetString("PointF array required"));
					pts = (PointF[])o;
				}
				dataSeries.DataStore.SetPoints(pts);
			}
			else
			{
				if (o!=null)
				{
					// String arrays become indexes 0..n-1 on the axis, with each string set as the
					// value label for its index; three labels store 0, 1, 2.
					if(o is string[])
					{
						string[] strLabels = (string[])o;
						int len = strLabels.Length;
						// An empty string array skips the label setup and is passed on as an empty
						// array.
						if (len > 0)
						{
							o = ChartSeriesData.CreateIndexed(strLabels.Length);
							ChartAxis ca = null;
							// Every array other than X labels the Y axis.
							if (arrayIndex == ChartSeriesData._arrayIndexEnum.X)
								ca = dataSeries.OwnerGroup.Chart.ChartObject.AxisX;
							else
								ca = dataSeries.OwnerGroup.Chart.ChartObject.AxisY;
							// Old labels are cleared first so labels from earlier data don't
							// remain.
							ca.ValueLabels.Clear();
							for (int i = 0; i < len; i++)
								ca.ValueLabels.Add(i, strLabels[i]);
							ca.AnnotationMethod = AnnotationMethodEnum.ValueLabels;
						}
					}
					C1ChartDataConverter cdc = new C1ChartDataConverter(o);
					dataSeries.DataStore.SetArray(arrayIndex, cdc.DoubleValArray);
					// The element type comes from o after the swap, so string input records the
					// type of the indexed array, not string.
					if (dataTypeAssigned == false)
						_setDataType((o).GetType().GetElementType());
				}
				else
					dataSeries.DataStore.SetArray(arrayIndex, null);
			}
			dataSeries.NotifyChanges();
			return true;
		}

		/// <summary>
		/// Copies data out from the ChartDataArray.
		/// </summary>
		/// <returns>An array with the data of the ChartDataArray.</returns>
		public object CopyDataOut()
		{
			// Point data always comes out as PointF[], whatever DataType says.
			if (IsPointXY)
			{
				return dataSeries.DataStore.GetPointFArray();
			}
			double[] data = dataSeries.DataStore.GetArray(arrayIndex);

			object o = null;
			// With no stored data this returns null rather than an empty array.
			if (data != null)
			{
				C1ChartDataConverter cdc = new C1ChartDataConverter(data);
				o = cdc.ToNewDataType(_getDataType());
			}
			return o;
		}

		/// <summary>
		/// Copies data out from the ChartDataArray to a requested type (double[] or PointF[])
		/// </summary>
		/// <param name="t">requested type</param>
		/// <returns>An array of the requested type.</returns>
		public object CopyDataOut(Type t)
		{
			if (IsPointXY)
			{
				// Point data accepts only PointF or PointF[] as the requested type.
				if (!(t.Equals(typeof(System.Drawing.PointF)) || t.Equals(typeof(System.Drawing.PointF[]))))
					throw new ArgumentException(LocalizationManager.GetString("PointF or PointF array type required"));
				return dataSeries.DataStore.GetPointFArray();
			}
			double[] data = dataSeries.DataStore.GetArray(arrayIndex);
			object o = null;
			if (data != null)
			{
				C1ChartDataConverter cdc = new C1ChartDataConverter(data);
				o = cdc.ToNewDataType(t);
			}
			return o;
		}

		internal bool SetPoints(DataPoint[] points)
		{
			dataSeries.DataStore.SetPoints(points);
			return true;
		}

		internal DataPoint[] GetPoints()
		{
			DataPoint[] pta = null;
			// With histogram bins the points are built from bin boundaries and counts instead of
			// stored data.
			if (dataSeries.HasIntervalBins)
			{
				double[] x = dataSeries.BinsValue.GetBounds();
				double[] y = dataSeries.BinsValue.GetCounts();
				if (x != null && y != null)
				{
					// One point per boundary; n boundaries give n-1 counts, so for 4 boundaries
					// points 0..2 take counts and point 3 takes the hole.
					pta = new DataPoint[x.Length];
					int i = 0;
					for (i = 0; i < x.Length - 1; i++)
					{
						pta[i].X = x[i];
						pta[i].Y = y[i];
					}
					// After the loop i is x.Length - 1, the last boundary.
					pta[i].X = x[i];
					// The last boundary has no count of its own, so its Y is the data hole.
					pta[i].Y = dataSeries.DataHole;
				}
			}
			else
				pta = dataSeries.DataStore.GetPoints();
			return pta;
		}
		#endregion
		#region Setting up mechanism
		/// <summary>
		/// Returns an empty string for array indexes that match no case, such as PointData.
		/// </summary>
		internal string AxisName
		{
			get
			{
				string name = string.Empty;
				switch (arrayIndex)
				{
					case ChartSeriesData._arrayIndexEnum.X:
						name = "X";
						break;
					case ChartSeriesData._arrayIndexEnum.Y:
						name = "Y";
						break;
					case ChartSeriesData._arrayIndexEnum.Y1:
						name = "Y1";
						break;
					case ChartSeriesData._arrayIndexEnum.Y2:
						name = "Y2";
						break;
					case ChartSeriesData._arrayIndexEnum.Y3:
						name = "Y3";
						break;
				}
				return name;
			}
		}

		/// <summary>
		/// Provides a String object representing this ChartDataArray.
		/// </summary>
		/// <returns># of Elements and Array Type.</returns>
		public override string ToString()
		{
			string s = DataType.ToString();
			// Keeps only the short type name, so System.Double shows as Double.
			int i = s.LastIndexOf('.');
			if (i >= 0)
				s = s.Substring(i+1);
			return "Length=" + Length.ToString() + ";Type=" + s;
		}

		#endregion
		#region Databinding
		/// <summary>
		/// Gets/Sets the particular data group of a multi-columned data group object.
		/// </summary>
		[RefreshProperties(RefreshProperties.Repaint)]
		[LocalizedCategory("Data")]
		[DefaultValue("")]
		[Editor(typeof(C1DataMemberFieldEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[LocalizedDescription("The data field that is bound to.")]
		public string DataField
		{
			get
			{
				return boundDataField;
			}
			set
			{
				if (value != boundDataField)
				{
					// Null and empty are treated as the same field, so swapping one for the other
					// does nothing.
					if (value == null && boundDataField == string.Empty)
						return;
					if (value == string.Empty && boundDataField == null)
						return;
					// Decided before the field changes, to choose between clearing and refreshing
					// later.
					bool wasMdbEmpty = ((value == null) || (value.Length == 0));
					boundDataField = value;
					// Point arrays are never bound to a data source.
					if (arrayIndex != ChartSeriesData._arrayIndexEnum.PointData)
						BindToDataSource();
					// In design mode or on the web the binding is set up but no data is loaded.
					if (dataSeries.OwnerGroup.Chart.LooksLikeInDesigner || dataSeries.OwnerGroup.Chart.m_isWeb)
						return;
					if (dataSeries.OwnerGroup.Chart is C1.Win.C1Chart.Designer.IDataFieldProvider)
						((C1.Win.C1Chart.Designer.IDataFieldProvider)dataSeries.OwnerGroup.Chart).FieldNamesChanged();
					if (wasMdbEmpty)
					{
						// With AutoUnbind off, clearing the field also clears the data.
						if (dataSeries.OwnerGroup.Chart.AutoUnbind == false)
						{
							CopyDataIn(null);
							return;
						}
					}
					else
						RefreshFromBinding();
				}
			}
		}

		internal void RefreshFromBinding()
		{
			// Nothing happens unless a field is bound.
			if (boundDataField == null || boundDataField == "")
				return;
			if (ParentControl != null && bindingManager != null)
			{
				// Data is never pulled while the control is sited in a designer.
				if (ParentControl.Site != null && ParentControl.Site.DesignMode)
					return;
				PropertyDescriptorCollection pdc = bindingManager.GetItemProperties();
				// A dotted field uses its last part as the property name; the full name is the
				// fallback.
				string[] sa = boundDataField.Split('.');
				if (sa.GetLength(0) > 0)
				{
					PropertyDescriptor pd = pdc[sa[sa.GetLength(0) - 1]];
					if (pd == null)
						pd = pdc[boundDataField];
					double[] v = convertValues(bindingManager.List, pd);
					if (v != null)
					{
						// An empty list is stored as null data, not an empty array.
						if (v.Length == 0)
							v = null;
					}
					CopyDataIn(v);
				}
			}
		}

		/// <summary>
		/// Refreshes the value of a single bound row.
		/// </summary>
		/// <param name="row">The row of data used in databinding. -1 for all rows</param>
		internal void RefreshItem(int row)
		{
			// A row of -1 reloads all rows; the code below then still runs but changes nothing,
			// since -1 fails the row range check.
			if (row == -1)
			{
				RefreshFromBinding();
			}
			if (boundDataField == null || boundDataField == "")
				return;
			if (ParentControl != null && bindingManager != null)
			{
				if (ParentControl.Site != null && ParentControl.Site.DesignMode)
					return;
				System.Collections.IList list = bindingManager.List;
				if (list != null)
				{
					// Rows outside the list are ignored.
					if ((row >= 0) && (row < list.Count))
					{
						PropertyDescriptorCollection pdc = bindingManager.GetItemProperties();
						string[] sa = boundDataField.Split('.');
						if (sa.GetLength(0) > 0)
						{
							PropertyDescriptor pd = pdc[sa[sa.GetLength(0) - 1]];
							if (pd == null)
								pd = pdc[boundDataField];
							if (pd != null)
							{
								// Only one element changes, so a row update does not reload the
								// whole list.
								double dv = C1ChartDataConverter.ConvertToDouble(pd.GetValue(list[row]), true, true);
								dataSeries.DataStore.TrySetValue(arrayIndex, row, dv);
								dataSeries.NotifyChanges();
							}
						}
					}
				}

			}
		}

		double[] convertValues(System.Collections.IList list, PropertyDescriptor pd)
		{
			if (list == null || pd == null)
				return null;
			Type t = pd.PropertyType;
			int l = list.Count;
			double[] ret = (double[])Array.CreateInstance(typeof(double), l);
			// String columns become indexes with axis value labels, as in CopyDataIn; point arrays
			// never take this path.
			if ((t == typeof(string)) && (arrayIndex != ChartSeriesData._arrayIndexEnum.PointData))
			{
				ChartAxis ca = null;
				if (arrayIndex == ChartSeriesData._arrayIndexEnum.X)
					ca = dataSeries.OwnerGroup.Chart.ChartObject.AxisX;
				else
					ca = dataSeries.OwnerGroup.Chart.ChartObject.AxisY;
				ca.ValueLabels.Clear();
				for (int i = 0; i < l; i++)
				{
					object ov = pd.GetValue(list[i]);
					// A DBNull row stores the series hole and gets no label.
					if (ov == System.DBNull.Value)
					{
						ret.SetValue(dataSeries.DataHole, i);
						continue;
					}
					string s = (string)ov;
					ca.ValueLabels.Add(i, s);
					ret.SetValue(i, i);
				}
				ca.AnnotationMethod = AnnotationMethodEnum.ValueLabels;
				// Labelled data is numbered by row index, so the type is recorded as int.
				DataType = typeof(int);
			}
			else
			{
				for (int i = 0; i < l; i++)
				{
					double d = C1ChartDataConverter.ConvertToDouble(pd.GetValue(list[i]), true, false);
					ret.SetValue(d, i);
				}
				// The exposed type follows the bound property's type.
				DataType = t;
			}
			return ret;
		}

		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public Control ParentControl
		{
			get
			{
				// Throws if the series has no ParentData; callers reach the control through this
				// chain.
				return dataSeries.ParentData.ChartControl;
			}
		}

		/// <summary>
		/// Finds the currency manager for the data field and moves event subscriptions to it when
		/// it changes.
		/// </summary>
		internal void BindToDataSource()
		{
			C1Chart control = null;
			if (ParentControl is C1Chart)
				control = (C1Chart)ParentControl;
			if (control == null)
				return;
			CurrencyManager newcm = null;
			IBindingList localibl = null;
			if (control.DataSource != null && control.BindingContext != null)
			{
				if (DataField != null && DataField != "")
				{
					BindingMemberInfo bmi = new BindingMemberInfo(DataField);
					string bp = bmi.BindingPath;
					// If the field's binding path can't be resolved, the data source itself is
					// tried; if that fails too the current binding is left as it is.
					try
					{
						newcm = (CurrencyManager)control.BindingContext[control.DataSource, bp];
					}catch
					{
						bp = "";
						try
						{
							newcm = (CurrencyManager)control.BindingContext[control.DataSource, bp];
						}
						catch
						{
							return;
						}
					}
					localibl = newcm.List as IBindingList;
				}
			}
			// if we are in design mode and we just want to get the type information,
			// than we do not want to set the currency manager.
			if ((control.Site != null && control.Site.DesignMode) || (control.LooksLikeInDesigner || control.m_isWeb))
			{
				// In design mode only the DataType is taken from the field; no events are hooked
				// up.
				if (newcm != null)
				{
					PropertyDescriptorCollection pdc = newcm.GetItemProperties();
					if (pdc != null)
					{
						string[] dfnames = DataField.Split('.');
						string dataBoundFieldname = dfnames[dfnames.Length - 1];
						PropertyDescriptor pd = pdc.Find(dataBoundFieldname, true);
						if (pd == null)
							pd = pdc.Find(boundDataField, true);
						if (pd != null)
						{
							Type t = pd.PropertyType;
							// String fields appear as int because they are stored as label
							// indexes.
							if (t == typeof(string))
								t = typeof(int);
							DataType = t;
						}
					}
				}
				return;
			}

			// Handlers are removed from the old manager and list before new ones are added, so
			// events are never handled twice.
			if (bindingManager == null || bindingManager.Equals(newcm) == false)
			{
				if (bindingList != null
					&& bindingList.SupportsChangeNotification)
					bindingList.ListChanged -= new ListChangedEventHandler(BindingListChanged);
				if (bindingManager != null)
				{
					bindingManager.PositionChanged -= new EventHandler(ConnectedPositionChanged);
					bindingManager.ItemChanged -= new ItemChangedEventHandler(eventItemChanged);
				}
				bindingManager = newcm;
				bindingList = localibl;
				// Lists that do not raise change notifications are never subscribed.
				if (bindingList != null && bindingList.SupportsChangeNotification)
					bindingList.ListChanged += new ListChangedEventHandler(BindingListChanged);
				if (bindingManager != null)
				{
					bindingManager.ItemChanged += new ItemChangedEventHandler(eventItemChanged);
					bindingManager.PositionChanged += new EventHandler(ConnectedPositionChanged);
				}
			}
		}

		/// <summary>
		/// Binds the array again to its data field and reloads its values, as after a change of
		/// the chart's data source.
		/// </summary>
		internal void ReSetData()
		{
			if (arrayIndex == ChartSeriesData._arrayIndexEnum.PointData)
				return;
			BindToDataSource();
			RefreshFromBinding();
		}

		/// <summary>
		/// Detaches the array from the data source; its values stay.
		/// </summary>
		internal void UnSetData()
		{
			if (bindingList != null && bindingList.SupportsChangeNotification)
				bindingList.ListChanged -= new ListChangedEventHandler(BindingListChanged);
			if (bindingManager != null)
			{
				bindingManager.PositionChanged -= new EventHandler(ConnectedPositionChanged);
				bindingManager.ItemChanged -= new ItemChangedEventHandler(eventItemChanged);
			}
			bindingManager = null;
			bindingList = null;
		}

		void eventItemChanged(object o, ItemChangedEventArgs e)
		{
			// Negative indexes, such as from a reset, are ignored here.
			if (e.Index >= 0)
				RefreshItem(e.Index);
		}

		/// <summary>
		/// Handles the binding list changed event.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The event data.</param>
		public void BindingListChanged(object sender, ListChangedEventArgs e)
		{
			RefreshFromBinding();
		}
		#endregion
		void ConnectedPositionChanged(object o, EventArgs e)
		{
		}
		#region item names in XML

		// The element names the values are saved under, so that they are read back in their types.
		static readonly TypeNameMap s_itemTypes = new TypeNameMap(new object[,] {
			{ typeof(double), "Double" }, { typeof(float), "Single" }, { typeof(DateTime), "DateTime" },
			{ typeof(int), "Int32" }, { typeof(short), "Int16" }, { typeof(long), "Int64" },
			{ typeof(byte), "Byte" }, { typeof(decimal), "Decimal" }, { typeof(string), "String" },
			{ typeof(System.Drawing.PointF), "PointF" } });

		string IFunctionCollection.TypeToString(object value)
		{
			string name = s_itemTypes.TypeToString(value);
			return name != null ? name : value.GetType().Name;
		}

		Type IFunctionCollection.StringToType(string name)
		{
			return s_itemTypes.StringToType(name);
		}

		#endregion

		#region IList Members
		/// <summary>
		/// Gets a value indicating whether the ChartDataArray has a fixed size.
		/// </summary>
		/// <returns>False.</returns>
		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public bool IsFixedSize
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the ChartDataArray is read-only.
		/// </summary>
		/// <returns>False.</returns>
		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public bool IsReadOnly
		{
			get
			{
				return false;
			}
		}

		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public int Count
		{
			get
			{
				return Length;
			}
		}
		#endregion

		#region ICollection Members

		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public bool IsSynchronized
		{
			get
			{
				return false;
			}
		}

		[Browsable(false),
		EditorBrowsable(EditorBrowsableState.Never)]
		public object SyncRoot
		{
			get
			{
				return this;
			}
		}

		#endregion

		#region IList Members

		public int Add(object value)
		{
			// Length grows first so that the new last index is writable.
			Length++;
			this[Length - 1] = value;
			return Length - 1;
		}

		/// <summary>
		/// Removes all elements from the ChartDataArray 
		/// </summary>
		public void Clear()
		{
			Length = 0;
		}

		/// <summary>
		/// Determines whether a value is in the ChartDataArray 
		/// </summary>
		/// <param name="value">The object to locate in the ChartDataArray.</param>
		/// <returns>true if the object is found, false, otherwise.</returns>
		public bool Contains(object value)
		{
			int l = Length;
			for (int i = 0; i < l; i++)
			{
				// Items are compared as converted objects, so a value of another type can fail to
				// match the same number.
				if (this[i].Equals(value))
					return true;
			}
			return false;
		}

		/// <summary>
		/// Determines the index of a specific item in the ChartDataArray.
		/// </summary>
		/// <param name="value">The object to locate in the ChartDataArray.</param>
		/// <returns>The index of the value, or -1 if it is not found.</returns>
		public int IndexOf(object value)
		{
			int l = Length;
			for (int i = 0; i < l; i++)
			{
				if (this[i].Equals(value))
					return i;
			}
			return -1;
		}

		/// <summary>
		/// Inserts an element into the ChartDataArray at the specified index.
		/// </summary>
		/// <param name="index">The zero-based index dictating where to place the element.</param>
		/// <param name="value">The element to insert.</param>
		public void Insert(int index, object value)
		{
			int l = Length;
			if (index < 0 || index > l)
				throw new ArgumentOutOfRangeException();
			Length = l + 1;
			// Elements shift up from the end so each is read before it is overwritten.
			for (int i = l; i > 0; i--)
			{
				if (i <= index)
					break;
				this[i] = this[i - 1];
			}
			this[index] = value;
		}

		/// <summary>
		/// Removes the first occurring value in the ChartDataArray 
		/// </summary>
		/// <param name="value">The object to remove from the ChartDataArray object.</param>
		public void Remove(object value)
		{
			int l = Length;
			bool found = false;
			for (int i = 0; i < l; i++)
			{
				// Only the first match is removed; later elements shift down one place.
				if (!found && this[i].Equals(value))
					found = true;

				if (found && (i != l - 1))
					this[i] = this[i + 1];
			}
			// Nothing is shortened when no match is found.
			if (found) Length = l - 1;
		}

		/// <summary>
		/// Removes the element of the ChartDataArray at the specified index.
		/// </summary>
		/// <param name="index">The zero-based index of the element to remove.</param>
		public void RemoveAt(int index)
		{
			int l = Length;
			if (index < 0 || index > l - 1)
				throw new ArgumentOutOfRangeException();
			for (int i = index; i < l - 1; i++)
			{
				this[i] = this[i + 1];
			}
			Length = l - 1;
		}

		#endregion

		#region IEnumerator Members
		/// <summary>
		/// Required for the foreach statement. Used in conjunction with the embedded Enumerator Class in this class.
		/// </summary>
		/// <returns>An enumerator over the elements of the ChartDataArray.</returns>
		public IEnumerator GetEnumerator()
		{
			return new ChartDataArrayEnumerator(this);
		}
		#endregion

		#region IList Members


		/// <summary>
		/// Copies the entire ChartArrayData, starting at a particular index into a Array object.
		/// </summary>
		/// <param name="arr">The one-dimensional (i.e --> Rank = 1;) Array object to copy into.</param>
		/// <param name="index">The zero-based index in the destination Array where copying should start.</param>
		public void CopyTo(Array arr, int index)
		{
			if (arr == null)
				throw new NullReferenceException();
			if (index < 0)
				throw new ArgumentOutOfRangeException();
			int l = Length;
			// The whole array must fit from index on, and only one-dimensional targets are
			// accepted.
			if (index + l > arr.Length || arr.Rank > 1)
				throw new ArgumentException();
			for (int i = 0; i < l; i++)
			{
				arr.SetValue(this[i], index + i);
			}
		}

		#endregion

		#region Embedded Enumerator Class
		/// <summary>
		/// The Enumerator calss required for the foreach construct.
		/// </summary>
		/// <remarks>This class is not for public consumption.</remarks>
		internal class ChartDataArrayEnumerator : IEnumerator
		{
			ChartDataArray _cda;
			int _index = -1;
			public ChartDataArrayEnumerator(ChartDataArray cda)
			{
				_cda = cda;
			}

			/// <summary>
			/// Resets the index to -1
			/// </summary>
			public void Reset()
			{
				_index = -1;
			}

			public bool MoveNext()
			{
				// Length is read on every step, so a change while enumerating alters how many
				// items come out.
				if (_index < _cda.Length - 1)
				{
					_index++;
					return true;
				}
				return false;
			}

			public object Current
			{
				get
				{
					return _cda[_index];
				}
			}
		}

		#endregion
	}
}
