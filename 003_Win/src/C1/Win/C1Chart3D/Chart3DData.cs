using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Text;
using System.Collections;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Globalization;
using System.Xml;
namespace C1.Win.C1Chart3D
{

	/// <summary>
	/// Represents a collection of data used by <see cref="C1Chart3D"/> to render a chart.
	/// </summary>
	/// <exclude />
	/// <include file='Doc/Chart3DData.xml' path='/Class[@name="Chart3DData"]/Class/*' />
    [TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DData : INotifyChanges, IFunctionCollection
	{
		#region fields

		private Chart3DDataSet _ds;
		private double[,] mContourData;
		private double[] mStrContourData;
		private C1Chart3D _chart;

        #endregion

        #region IChartDataOwner Members

        [EditorBrowsable(EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public string TypeToString(object member)
        {
            if (member is Chart3DDataSetIrGrid)
                return "Chart3DDataSetIrGrid";
            else if (member is Chart3DDataSetGrid)
                return "Chart3DDataSetGrid";
            else if (member is Chart3DDataSetPoint)
                return "Chart3DDataSetPoint";
            else
                return string.Empty;
        }


        [EditorBrowsable(EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public Type StringToType(string member)
        {
            switch (member)
            {
                case "Chart3DDataSetIrGrid":
                    return typeof(Chart3DDataSetIrGrid);
                case "Chart3DDataSetGrid":
                    return typeof(Chart3DDataSetGrid);
                case "Chart3DDataSetPoint":
                    return typeof(Chart3DDataSetPoint);
            }

            return null;
        }
		#endregion // IChartDataOwner

		#region properties

		internal C1Chart3D Chart
		{
			get 
			{ 
				return this._chart; 
			}
			set 
			{ 
				this._chart = value; 
			}
		}
		#endregion // properties


		/// <summary>
		/// Create a new chart data object.
		/// </summary>
		internal Chart3DData()
		{
		}

		internal Chart3DData(Chart3DDataSet ds)
		{
			this.Set = ds;
		}

		#region public properties
		/// <summary>
		/// Gets or sets the type of layout for the chart data (grid or point).
		/// </summary>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="DataLayout"]/Docs'/>
		[LocalizedDescription("Gets or set data layout.")]
		[RefreshProperties(RefreshProperties.All)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public DataLayoutEnum Layout
		{
			get
			{
				if (Set == null && _chart != null && _chart.isLoaded)
					CreateDefaultGrid();

				if (Set == null)
					return DataLayoutEnum.GridData;

				return Set.DataLayout;
			}
			set
			{
				if (this._ds != null && value != Set.DataLayout)
				{
					bool confirm = false;
					if (Chart.IsDesignerHosted == true)
					{
						DialogResult dr = MessageBox.Show(LocalizationManager.GetString("Current data will be lost. Continue?"), LocalizationManager.GetString("Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning);
						if (dr == DialogResult.Yes)
							confirm = true;
					}
					else
						confirm = true;

					if (confirm)
					{
						if (value == DataLayoutEnum.PointData)
						{
							Chart3DDataSetPoint set = new Chart3DDataSetPoint();
							this.Set = set;
						}

						if (value == DataLayoutEnum.GridData)
						{
							_ds = null;
							CreateDefaultGrid();
						}

						if (value == DataLayoutEnum.IrGridData)
							CreateIrGridData();
					}
				}
			}
		}
		#endregion //public properties

		#region Contour

		/// <summary>
		/// Gets or sets the data array for contour (4D chart).
		/// </summary>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="ContourData"]/Docs'/>
		[LocalizedDescription("Gets or set data array for contour(4D-chart).")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[TypeConverter(typeof(System.ComponentModel.TypeConverter))]
		public double[,] ContourData
		{
			get 
			{
				ApplyPendingContourData();
				return mContourData; 
			}
			set 
			{
				if (_ds == null || _ds.DataLayout == DataLayoutEnum.PointData)
					return;

				Chart3DDataSetGrid ds = (Chart3DDataSetGrid)_ds;

				if (value == null)
					this.mContourData = null;
				else if (value.Rank == 2 && value.Length == ds.CountX * ds.CountY)
					this.mContourData = value;
				else if (value.Rank == 1 && value.Length == ds.CountX)
					SetJaggedContourData(value);
				NotifyChanges();
			} 
		}

		/// <summary>
		/// Gets contour data in jagged array format.
		/// </summary>
		/// <returns></returns>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="GetJaggedContourData"]/Docs'/>
		public Object GetJaggedContourData()
		{
			if (mContourData == null)
				return null;
			else
			{
				int count0 = mContourData.GetLength(0), count1 = mContourData.GetLength(1);
				double[][] ret = new double[mContourData.GetLength(0)][];
				for (int i=0; i<count0; i++)
				{
					ret[i] = new double[count1];
					for (int j=0; j<count1; j++)
						ret[i][j] = mContourData[i, j];
				}
				return ret;
			}
		}

		/// <summary>
		/// Sets jagged contour data.
		/// </summary>
		/// <param name="data">The contour dataset as two-dimensional or jagged array.</param>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="SetJaggedContourData"]/Docs'/>
		public void SetJaggedContourData(Object data)
		{
			if (data != null && data is System.Array)
			{
				System.Array ar = (System.Array)data;
				if (ar.Rank == 1)
				{
					double[][] value = _ds.AnyToJaggedDouble(data, false);
					if (value != null && value.Length != 0)
					{
						int count0 = value.Length;
						int count1 = 0;

						for (int i=0; i<count0; i++)
							if (count1 < value[i].Length)
								count1 = value[i].Length;

						if (count0 > 0 && count1 > 0)
						{
							mContourData = new double[count0, count1];
							for (int i=0; i<count0; i++)
							{
								int ccount1 = value[i].Length;
								for (int j=0; j<count1; j++)
								{
									if (j < ccount1)
										mContourData[i, j] = value[i][j];
									else						// Fill the rest of in the column
										mContourData[i, j] = j > 0 ? mContourData[i, j-1] : 0.0d;
								}
							}
							NotifyChanges();
						}
					}
				}
				else if (ar.Rank == 2)
				{
					double[,] value = _ds.AnyToTwoDimensionalDouble(data, false);
					if (value != null)
					{
						mContourData = value;
						NotifyChanges();
					}
				}
			}
		}

		/// <summary>
		/// Resets the contour data.
		/// </summary>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="ResetContourData"]/Docs'/>
		public void ResetContourData()
		{
			mContourData = null;
			NotifyChanges();
		}

		/// <summary>
		/// Gets or sets a string that contains contour data.
		/// </summary>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="ContourDataString"]/Docs'/>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[System.ComponentModel.Browsable(false)]
		[DefaultValue("")]
		public virtual string ContourDataString 
		{
			get 
			{
				if (ContourData == null)
					return "";
				
				double[] array = (double[])Array.CreateInstance(typeof(double), mContourData.Length);
				int index = 0;

				for (int i = 0; i < mContourData.GetLength(0); i++)
				{
					for (int j = 0; j < mContourData.GetLength(1); j++)
					{
						array[index] = mContourData[i, j];
						index++;
					}
				}


				return FormatDoubleArray(array);
			}
			set 
			{
				if (value != "")
				{
					mStrContourData = ParseDoubleArray(value);
				}
			}
		}

		internal void ApplyPendingContourData()
		{
			if (mStrContourData != null)
			{
				if (_ds == null || _ds.DataLayout == DataLayoutEnum.PointData)
					return;

				Chart3DDataSetGrid ds = (Chart3DDataSetGrid)_ds;
				mContourData = (double[,])Array.CreateInstance(typeof(double), ds.ColumnCount, ds.RowCount);
                int index = 0;
				for (int i = 0; i < mContourData.GetLength(0); i++)
				{
					for (int j = 0; j < mContourData.GetLength(1); j++)
					{
						if (index >= mStrContourData.Length)
							break;

						mContourData[i, j] = mStrContourData[index];
						index++;
					}
				}

				mStrContourData = null;

				if (_chart != null)
					_chart.ChartGroups[0].Contour. NotifyChanges();
			}
		}

		/// <summary>
		/// Create a datasets 11x11 from formula: z = 0.1*x^2 - 0.4*y^2 + 12
		/// </summary>
		internal void CreateDefaultGrid()
		{
			if (_ds == null)
			{
				Chart3DDataSetGrid set = new Chart3DDataSetGrid();
				double x = 0.0, y = 0.0;
				set.CreateGridDataSet(x, y, 1.0, 1.0, 11, 11);
				for (int i = 0; i < set.CountX; i++)
					for (int j = 0; j < set.CountY; j++)
					{
						double xx = x + i * set.RowDelta - 5;		// subtract 5 for centring data around axis
						double yy = y + j * set.ColumnDelta - 5;    // subtract 5 for centring data around axis

						double zz = .1f * xx * xx - .4f * yy * yy + 12;
						set.SetValue(i, j, zz);
					}
				Set = set;
			}
		}

		internal void CreateIrGridData()
		{
			double[] cp = new double[] { 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 };
			double[] rp = new double[] { 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 };
			double[,] gridData = null;

			if (_ds != null && Layout == DataLayoutEnum.GridData)
			{
				cp = (double[])Array.CreateInstance(typeof(double), SetGrid.CountX);
				rp = (double[])Array.CreateInstance(typeof(double), SetGrid.CountY);
				for (int i=0; i<cp.Length; i++)
					cp[i] = SetGrid.ColumnOrigin + i * SetGrid.ColumnDelta;
				for (int i=0; i<rp.Length; i++)
					rp[i] = SetGrid.RowOrigin + i * SetGrid.RowDelta;
				gridData = SetGrid.GridData;
			}
			else
				gridData = (double[,])Array.CreateInstance(typeof(double), cp.Length, rp.Length);

			Chart3DDataSetIrGrid set = new Chart3DDataSetIrGrid(cp, rp, gridData);
			Set = set;
		}

		#endregion

		#region public properties
		/// <summary>
		/// Gets or sets the dataset.
		/// </summary>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="Set"]/Docs'/>
        [LocalizedDescription("Gets or set dataset")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[TypeSerializationAttribute(C1.Win.C1ChartBase.TypeSerialization.Custom)]
		public Chart3DDataSet Set
		{
			get
			{
				return this._ds;
			}
			set
			{
				if (!Object.Equals(this._ds, value))
				{
					Chart3DDataSet oldds = this._ds;
					this._ds = value;
					if (_ds != null)
						this._ds.Data = this;

					if (oldds != null)
						oldds.Data = null;

					this.NotifyChanges();
				}

				if (this._ds is Chart3DDataSetPoint)
				{
					Chart3DDataSetPoint set = (Chart3DDataSetPoint)_ds;
					set.RebuildPoints();
					set.NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the regular grid dataset.
		/// </summary>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="SetGrid"]/Docs'/>
        [LocalizedDescription("Gets or set regular grid dataset")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[System.ComponentModel.Browsable(false)]
		public Chart3DDataSetGrid SetGrid
		{
			get
			{
				if (_ds.DataLayout == DataLayoutEnum.GridData)
					return (Chart3DDataSetGrid)_ds;
				else
					return null;
			}
			set 
			{  
				Set = value; 
			} 
		}

		/// <summary>
		/// Gets or sets the irregular grid dataset.
		/// </summary>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="SetIrGrid"]/Docs'/>
        [LocalizedDescription("Gets or set irregular grid dataset")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[System.ComponentModel.Browsable(false)]
		public Chart3DDataSetIrGrid SetIrGrid
		{
			get
			{
				if (_ds is Chart3DDataSetIrGrid)
					return (Chart3DDataSetIrGrid)_ds;
				else
					return null;
			}
			set 
			{  
				Set = value; 
			} 
		}

		/// <summary>
		/// Gets or sets the point dataset.
		/// </summary>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="SetPoint"]/Docs'/>
        [LocalizedDescription("Gets or set point dataset")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[System.ComponentModel.Browsable(false)]
		public Chart3DDataSetPoint SetPoint
		{
			get
			{
				if (_ds is Chart3DDataSetPoint)
					return (Chart3DDataSetPoint)_ds;
				else
					return null;
			}
			set 
			{  
				Set = value; 
			} 
		}
		#endregion


		#region internal methods

		/// <summary>
		/// Notify chart about changes with a chart areas, chart series, chart markers
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void NotifyChanges()
		{
			if (this._chart != null)
				this._chart.ChartGroups.NotifyChanges(new ChangeArgs());
		}

		/// <summary>
		/// Returns the coordinate minimum for specified axis.
		/// </summary>
		/// <param name="axisType">Axis.</param>
		/// <returns>The axis minimum.</returns>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="GetMin"]/Docs'/>
		public double GetMin(AxisTypeEnum axisType)
		{
			if (this.Set == null)
				return 0.0D;

			if (axisType == AxisTypeEnum.AxisX)
				return this._ds.MinX;
			else if (axisType == AxisTypeEnum.AxisY)
				return this._ds.MinY;
			else
			{
				if (Chart != null && Chart.ChartGroups[0].ChartType == Chart3DTypeEnum.Bar)
				{
					double min = Chart.ChartGroups[0].Bar.Origin;
					return Math.Min(min, this._ds.MinZ);
				}
				else
					return this._ds.MinZ;
			}
		}
		/// <summary>
		/// Returns the coordinate maximum for specified axis.
		/// </summary>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="GetMax"]/Docs'/>
		public double GetMax(AxisTypeEnum axisType)
		{
			if (this.Set == null)
				return 0.0D;

			if (axisType == AxisTypeEnum.AxisX)
				return this._ds.MaxX;
			else if (axisType == AxisTypeEnum.AxisY)
				return this._ds.MaxY;
			else
			{
                if (Chart != null && Chart.ChartGroups[0].ChartType == Chart3DTypeEnum.Bar)
				{
					double max = Chart.ChartGroups[0].Bar.Origin;
					return Math.Max(max, this._ds.MaxZ);
				}
				else
					return this._ds.MaxZ;
			}
		}

		internal double GetMaxContourValue()
		{
			if (mContourData == null)
				return GetMax(AxisTypeEnum.AxisZ);

			double valMax = double.MinValue;
			
			double[,] vArray = mContourData;
			int max0 = vArray.GetUpperBound(0), max1 = vArray.GetUpperBound(1);
			for (int i=vArray.GetLowerBound(0); i<=max0; i++)
				for (int j=vArray.GetLowerBound(1); j<=max1; j++)
				{
					double val = vArray[i, j];
					if (val > valMax)
						valMax = val;
				}

			return valMax;
		}

		internal double GetMinContourValue()
		{
			if (mContourData == null)
				return GetMin(AxisTypeEnum.AxisZ);

			double valMin = double.MaxValue;

			double[,] vArray = mContourData;
			int max0 = vArray.GetUpperBound(0), max1 = vArray.GetUpperBound(1);
			for (int i=vArray.GetLowerBound(0); i<=max0; i++)
				for (int j=vArray.GetLowerBound(1); j<=max1; j++)
				{
					double val = vArray[i, j];
					if (val < valMin)
						valMin = val;
				}

			return valMin;
		}

		internal int GetSeriesCount()
		{
			if (this.Set == null || this.Set is Chart3DDataSetGrid)
				return 1;
			else
				return ((Chart3DDataSetPoint)this.Set).SeriesCollection.Count;
		}

		#endregion // internal methods

		#region #Coord/DataCoord

		/// <summary>
		/// Gets the device coordinates x,y of chart decorator from data coordinates.
		/// </summary>
		/// <param name="x">The X-coordinate.</param>
		/// <param name="y">The Y-coordinate.</param>
		/// <param name="z">The Z-coordinate.</param>
		/// <param name="sx">[out] The device X-coordinate.</param>
		/// <param name="sy">[out] The device Y-coordinate.</param>
		/// <returns>True if successful; otherwise, false.</returns>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="DataCoordToCoord"]/Docs'/>
		public bool DataCoordToCoord(float x, float y, float z, ref int sx, ref int sy)
		{
			return DataCoordToCoord((double)x, (double)y, (double)z, ref sx, ref sy);
		}

		/// <summary>
		/// Retrieves the device coordinates x,y of chart decorator from data coordinates.
		/// </summary>
		/// <param name="x">The X-coordinate.</param>
		/// <param name="y">The Y-coordinate.</param>
		/// <param name="z">The Z-coordinate.</param>
		/// <param name="sx">[out] The device X-coordinate.</param>
		/// <param name="sy">[out] The device Y-coordinate.</param>
		/// <returns>True if successful; otherwise, false.</returns>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="DataCoordToCoord"]/Docs'/>
		public bool DataCoordToCoord(double x, double y, double z, ref int sx, ref int sy)
		{
			if (!this._chart.ChartArea.isInCube((double)x, (double)y, (double)z))
				return false;

			// convert data to screen
			Vector3D point = new Vector3D(x, y, z);
			point.Transform(_chart.ChartArea.View.ProjectionMatrix);
			Matrix transform = this._chart.ChartArea.View.ScreenMatrix;
			sx = (int)(point.ScreenX * transform.Elements[0] + transform.Elements[4]);
			sy = (int)(transform.Elements[5] + point.ScreenY * transform.Elements[3]);

			return this._chart.PtInRect(sx, sy ) == C1Chart3D.HitTestSection.ChartArea;
		}

		/// <summary>
		/// Gets the index of point.
		/// </summary>
		/// <param name="a">The device X-coordinate.</param>
		/// <param name="b">The device Y-coordinate.</param>
		/// <returns></returns>
		private int GetIndex(int a, int b)
		{
			Matrix m = _chart.ChartArea.View.InverseScreenMatrix;
			
			float x = a * m.Elements[0] + m.Elements[4];
			float y = m.Elements[5] + b * m.Elements[3];

			if (_chart.ChartGroups[0].ChartType == Chart3DTypeEnum.Surface)
				return _chart.ChartArea.SurfaceRenderer.FindNearestPoint(x, y);
			else if (_chart.ChartGroups[0].ChartType == Chart3DTypeEnum.Bar)
				return _chart.ChartArea.BarRenderer.FindNearestBar(x, y);
			else
			{
				float min = float.MaxValue;
				int minDex = 0;
				for (int i=0; i<_ds.Points.Length; i++)
				{
					float dx = _ds.Points[i].ScreenX - x;
					float dy = _ds.Points[i].ScreenY - y;
					float hypotenuse = dx*dx + dy*dy;
								
					if (hypotenuse < min)
					{
						min = hypotenuse;
						minDex = i;
					}
				}

				return minDex;
			}
		}


		/// <summary>
		/// Retrieves the data coordinates x,y of chart decorator from device coordinates.
		/// </summary>
		/// <param name="sx">The device X-coordinate.</param>
		/// <param name="sy">The device Y-coordinate.</param>
		/// <param name="x">[out] The X-coordinate.</param>
		/// <param name="y">[out] The Y-coordinate.</param>
		/// <param name="z">[out] The Z-coordinate.</param>
		/// <returns>True if successful; otherwise, false.</returns>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="CoordToDataCoord"]/Docs'/>
		public bool CoordToDataCoord(int sx, int sy, ref float x, ref float y, ref float z)
		{
			double X = x, Y = y, Z = z;
			bool ret = CoordToDataCoord(sx, sy, ref X, ref Y, ref Z);
			x = (float)X; y = (float)Y; z = (float)Z;
			return ret;
		}

		/// <summary>
		/// Gets the data coordinates x,y of chart decorator from device coordinates.
		/// </summary>
		/// <param name="sx">The device X-coordinate.</param>
		/// <param name="sy">The device Y-coordinate.</param>
		/// <param name="x">[out] The X-coordinate.</param>
		/// <param name="y">[out] The Y-coordinate.</param>
		/// <param name="z">[out] The Z-coordinate.</param>
		/// <returns>True if successful; otherwise, false.</returns>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="CoordToDataCoord"]/Docs'/>
		public bool CoordToDataCoord(int sx, int sy, ref double x, ref double y, ref double z)
		{
			if (this._chart.PtInRect(sx, sy ) != C1Chart3D.HitTestSection.ChartArea)
			{
				x = 0;
				y = 0;
				z = 0;
				return false;
			}

			int index = GetIndex(sx, sy);
			if (index == -1)
				return false;

			if (_chart.ChartGroups[0].ChartType == Chart3DTypeEnum.Bar)
			{
				Chart3DDataSetGrid set = (Chart3DDataSetGrid)Set;
				int row = index % set.RowCount;
				int column = ChartMath.IntegerDivide(index, set.RowCount);
				x = set.GetColumnValueInternal(column);
				y = set.GetRowValueInternal(row);
				z = set.GetValue(column, row);
			}
			else
			{
				x = _ds.Points[index].X;
				y = _ds.Points[index].Y;
				z = _ds.Points[index].Z;
			}

			return true;
		}
		#endregion		// #Coord/DataCoord


		#region CoordToDataIndex/DataIndexToCoord

		/// <summary>
		/// Gets the <see cref="Chart3DDataSetGrid.ColumnCount">ColumnCount</see> property and
		/// <see cref="Chart3DDataSetGrid.RowCount">RowCount</see> property indices from device coordinates.
		/// </summary>
		/// <param name="sx">The device X-coordinate.</param>
		/// <param name="sy">The device Y-coordinate.</param>
		/// <param name="columnIndex">[out] The column index.</param>
		/// <param name="rowIndex">[out] The row index.</param>
		/// <returns>True if successful; otherwise, false.</returns>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="CoordToDataIndex"]/Docs'/>
		public bool CoordToDataIndex(int sx, int sy, ref int columnIndex, ref int rowIndex)
		{
			if (this._chart.PtInRect(sx, sy ) != C1Chart3D.HitTestSection.ChartArea)
			{
				rowIndex = -1;
				columnIndex = -1;
				return false;
			}

			int index = GetIndex(sx, sy);
			if (index == -1)
				return false;

			if (_chart.ChartGroups[0].ChartType == Chart3DTypeEnum.Bar)
			{
				Chart3DDataSetGrid set = (Chart3DDataSetGrid)Set;
				rowIndex = index % set.RowCount;
				columnIndex = ChartMath.IntegerDivide(index, set.RowCount);
			}
			else
			{
				if (Layout == DataLayoutEnum.PointData)
				{
					columnIndex = Set.GetRowByPointIndex(index);
					rowIndex = Set.GetColumnByPointIndex(index);
				}
				else
				{
					rowIndex = Set.GetRowByPointIndex(index);
					columnIndex = Set.GetColumnByPointIndex(index);
				}
			}

			return true;
		}


		/// <summary>
		/// Retrieves the device coordinates x,y of chart decorator from 
		/// <see cref="Chart3DDataSetGrid.ColumnCount">ColumnCount</see> property and 
		/// <see cref="Chart3DDataSetGrid.RowCount">RowCount</see> property indices.
		/// </summary>
		/// <param name="columnIndex">The column index.</param>
		/// <param name="rowIndex">The row index.</param>
		/// <param name="sx">[out] The device X-coordinate.</param>
		/// <param name="sy">[out] The device Y-coordinate.</param>
		/// <returns>True if successful; otherwise, false.</returns>
		/// <include file='Doc/Chart3DData.xml' path='/Class/Member[@name="DataIndexToCoord"]/Docs'/>
		public bool DataIndexToCoord(int columnIndex, int rowIndex, ref int sx, ref int sy)
		{
			GridPoint point = Set.GetXYZ(columnIndex, rowIndex);
			if (point == null)
			{
				sx = -1;
				sy = -1;
				return false;
			}

			if (point.Index == -1 || IsHideInLegend(point))
			{
				sx = -1;
				sy = -1;
				return false;
			}

			// convert data to screen
			Matrix transform = this._chart.ChartArea.View.ScreenMatrix;
			sx = (int)(point.ScreenX * transform.Elements[0] + transform.Elements[4]);
			sy = (int)(transform.Elements[5] + point.ScreenY * transform.Elements[3]);

			return this._chart.PtInRect(sx, sy ) == C1Chart3D.HitTestSection.ChartArea;
		}

		/// <summary>
		/// Determines whether the point lies on a hole.
		/// </summary>
		/// <param name="point"></param>
		/// <returns></returns>
		private bool IsHideInLegend(GridPoint point)
		{
			if (Set.IsHole(point.Z))
				return true;
			if (Set.DataLayout == DataLayoutEnum.PointData)
				if (Set.IsHole(point.X) || Set.IsHole(point.Y))
					return true;

			return false;
		}
		#endregion
		
		#region internal methods

		/// <summary>
		/// Get the Z-sorted screen points
		/// </summary>
		/// <returns></returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public Array GetZSortedScreenPoints()
		{
			Array ret = null;
			switch (_chart.ChartGroups[0].ChartType)
			{
				case Chart3DTypeEnum.Scatter:
					ret = GetSortedScreenPointsForScatter();
					break;
				case Chart3DTypeEnum.Bar:
					ret = GetSortedScreenPointsForBar();
					break;
				default:
					break;
			}

			return ret;
		}

		private Array GetSortedScreenPointsForScatter()
		{
			if (Set == null || Set.Points == null || Set.Points.Length == 0)
				return null;

			Array ret = Array.CreateInstance(typeof(Point[]), Set.Points.Length);
			Hashtable sh = null;
			if (_chart.ChartGroups[0].Elevation.DepthCue == true)
				sh = _chart.ChartArea.PointSizes;

			for (int i = 0; i < Set.Points.Length; i++)
			{
				Point[] pt = new Point[3];			
				GridPoint d3p = Set.Points[i];

				bool isHole = Set.IsHole(d3p.X) || Set.IsHole(d3p.Y) || Set.IsHole(d3p.Z);
				bool visible = true;
				if (Layout == DataLayoutEnum.PointData)
					visible = d3p.Index < SetPoint.SeriesCollection.Count && SetPoint.SeriesCollection[d3p.Index].Visible;
				if (!isHole && visible)
				{
					Matrix transform = _chart.ChartArea.View.ScreenMatrix;
					int x = (int)(d3p.ScreenX * transform.Elements[0] + transform.Elements[4]);
					int y = (int)(transform.Elements[5] + d3p.ScreenY * transform.Elements[3]);
					int size = 0;
					if (sh != null)
					{	
						int ind;
						if (SetPoint != null)
							ind = SetPoint.ComputeFlatIndex(d3p.Index, d3p.SubIndex);
						else
							ind = d3p.Index;
						object tmp = sh[ind];
						if (tmp != null)
							size = (int)tmp;
					}
					else
					{
						size = Set.GetSStyleByHash(d3p.Index).Size;
					}
					
					pt[0].X = x - size / 2;
					pt[0].Y = y - size / 2;
					pt[1].X = size;
					pt[1].Y = size;
					if (Set.DataLayout == DataLayoutEnum.PointData)
					{
						pt[2].Y = Set.GetColumnByPointIndex(i);
						pt[2].X = Set.GetRowByPointIndex(i);
					}
					else
					{
						pt[2] = ScreenPointToIndex(d3p.Index); 
					}


					ret.SetValue(pt, i);
				}
			}
			return ret;
		}

		private Point ScreenPointToCoord(PointF p)
		{
			Matrix transform = _chart.ChartArea.View.ScreenMatrix;
			int x = (int)(p.X * transform.Elements[0] + transform.Elements[4]);
			int y = (int)(transform.Elements[5] + p.Y * transform.Elements[3]);
			return new Point(x, y);
		}

		private Point ScreenPointToIndex(int pointIndex)
		{
			int x = -1, y = -1;
			if (_ds is Chart3DDataSetGrid)
			{
				Chart3DDataSetGrid set = (Chart3DDataSetGrid)_ds;
				x = ChartMath.IntegerDivide(pointIndex, set.CountY);
				y = pointIndex % set.CountY;
			}
			return new Point(x, y);
		}

		private Array GetSortedScreenPointsForBar()
		{
			Array ret = null;

			Chart3DElevation elevation = _chart.ChartGroups.Group0.Elevation;
			Chart3DContour contour = _chart.ChartGroups.Group0.Contour;

			if (!elevation.IsMeshed &&
				!elevation.IsShaded &&
				!contour.IsContoured &&
				!contour.IsZoned)
				return null;

			ContourCell [] ePoints = _chart.ChartArea.BarRenderer.Cells;
			if (ePoints != null)
			{
				int count = _chart.ChartArea.BarRenderer.CellCount;
				ret = Array.CreateInstance(typeof(Point[]), count);
							
				for (int i = 0; i < count; i++)
				{
					if (ePoints[i].Depth != float.MaxValue)
					{
						Point[] pt = new Point[5];
						for (int j = 0; j < 4; j++)
						{
							pt[j] = ScreenPointToCoord(ePoints[i].Corners[j]);
						}

						pt[4] = ScreenPointToIndex(ePoints[i].Index);
						
						ret.SetValue(pt, i);
					}
				}
			}
			return ret;
		}

		/// <summary>
		/// Loads chart data from a file.
		/// </summary>
		/// <param name="filename">The load filename.</param>
		private void LoadFromFile(string filename)
		{
			StreamReader src = File.OpenText(filename);
			string dataStream = src.ReadToEnd();
			src.Close();
	
			MemoryStream ms = new MemoryStream();
			StreamWriter sw = new StreamWriter(ms);
			sw.Write(dataStream);
			sw.Flush();
			ms.Seek(0, SeekOrigin.Begin);

			ObjectXmlSerializer cnv = new ObjectXmlSerializer();
			Chart3DData obj = (Chart3DData)cnv.ReadFromStream(ms, GetType());
					
			sw.Close();
			ms.Close();

			this.Set = obj.Set;
			this.ContourData = obj.ContourData;
		}


		/// <summary>
		/// Saves chart data to a file.
		/// </summary>
		/// <param name="filename">The save filename.</param>
		private void SaveToFile(string filename)
		{
			MemoryStream outStream = new MemoryStream();
			ObjectXmlSerializer cnv = new ObjectXmlSerializer();
			cnv.OutputFormatting = Formatting.Indented;
			cnv.Indentation = 2;
			XmlTextWriter xmlWriter;
			string res = "";
			cnv.WriteToStreamWithWriter(outStream, this, null, out xmlWriter);
			outStream.Seek(0, SeekOrigin.Begin);
			StreamReader sr = new StreamReader(outStream);
			res = sr.ReadToEnd();
			sr.Close();

			xmlWriter.Close();

			StreamWriter sw = File.CreateText(filename);
			sw.Write(res);
			sw.Close();
		}

		/// <summary>
		/// Loads chart data from a file; files with the .dat extension are read in the legacy data format, others as XML.
		/// </summary>
		/// <param name="filename">The load filename.</param>
		public void LoadDataFromFile(string filename)
		{
			if (Path.GetExtension(filename) == ".dat")
				LoadDataFromFile(filename, DataFormatEnum.Chart7);
			else
				LoadDataFromFile(filename, DataFormatEnum.Xml);
		}

		/// <summary>
		/// Loads chart data from a file in the specified format.
		/// </summary>
		/// <param name="filename">The load filename.</param>
		/// <param name="dataFormat">The data format of the file.</param>
		public void LoadDataFromFile(string filename, DataFormatEnum dataFormat)
		{
			if (dataFormat == DataFormatEnum.Chart7)
			{
				Chart3DDataSet set = DataFileCodec.LoadDataSet(filename);
				if (set != null)
				{
					this.Set = set;
					this.ContourData = null;
				}
			}
			else
				LoadFromFile(filename);
		}

		/// <summary>
		/// Saves chart data to a file; files with the .dat extension are written in the legacy data format, others as XML.
		/// </summary>
		/// <param name="filename">The save filename.</param>
		public void SaveDataToFile(string filename)
		{
			if (Path.GetExtension(filename) == ".dat")
				SaveDataToFile(filename, DataFormatEnum.Chart7);
			else
				SaveDataToFile(filename, DataFormatEnum.Xml);
		}

		/// <summary>
		/// Saves chart data to a file in the specified format.
		/// </summary>
		/// <param name="filename">The save filename.</param>
		/// <param name="dataFormat">The data format of the file.</param>
		public void SaveDataToFile(string filename, DataFormatEnum dataFormat)
		{
			if (dataFormat == DataFormatEnum.Chart7)
				DataFileCodec.SaveToFile(Set, filename);
			else
				SaveToFile(filename);
		}
		#endregion

		#region private methods

		internal static string FormatFloatArray(float[] values)
		{
			return ChartMath.JoinFloatsWithFormat(values, ' ', "r");
		}

		internal static string FormatDoubleArray(double[] values)
		{
			return ChartMath.JoinDoublesWithFormat(values, ' ', "r");
		}

		internal static float[] ParseFloatArray(string valuesString)
		{
			return ChartMath.ParseFloats(valuesString, ' ');
		}

		internal static double[] ParseDoubleArray(string valuesString)
		{
			return ChartMath.ParseDoubles(valuesString, ' ');
		}
		#endregion
		#region internal
		/// <summary>
		/// Reads and writes chart data in the legacy data file format.
		/// </summary>
		internal class DataFileCodec
		{
			/// <summary>
			/// Gets data layout from a filename.
			/// </summary>
			/// <param name="layoutString">The layout.</param>
			/// <returns>Data layout enumeration.</returns>
			internal static DataLayoutEnum ParseLayout(string layoutString)
			{
				if (string.Compare(layoutString, GRID, true, CultureInfo.InvariantCulture) == 0)
					return DataLayoutEnum.GridData;
				else if (string.Compare(layoutString, IRGRID, true, CultureInfo.InvariantCulture) == 0)
					return DataLayoutEnum.IrGridData;			
				else if (string.Compare(layoutString, POINT, true, CultureInfo.InvariantCulture) == 0)
					return DataLayoutEnum.PointData;
				else
					throw new IOException(INVALID_MESSAGE);				
			}

			/// <summary>
			/// Parses file for tokens to use for parsing the chart file.
			/// </summary>
			/// <param name="filename">The load filename.</param>
			private static void LoadTokens(string filename)
			{
				c_tokens.Clear();
				StreamReader sr = File.OpenText(filename);
				string l;
				while ((l = sr.ReadLine()) != null)
				{
					l = l.Trim();

					if (l.Length == 0)
						continue;
					
					if (l.IndexOf(c_commentChar) == 0)
						continue;

					if (l.IndexOf(c_commentCharA) == 0)
						continue;

					string[] tokens = l.Split(splitChars);
					foreach (string s in tokens)
					{
						if (s.Length > 0)
							c_tokens.Add(s);
					}
				}
				sr.Close();
			}

			/// <summary>
			/// Loads point dataset from a file.
			/// </summary>
			/// <returns>An instance of <see cref="Chart3DDataSetPoint"/>.</returns>
			private static Chart3DDataSetPoint LoadPointData()
			{
				Chart3DDataSetPoint set = new Chart3DDataSetPoint();

				int vectors = int.Parse(c_tokens[1].ToString(), CultureInfo.InvariantCulture);
				set.Hole = double.Parse(c_tokens[2].ToString(), CultureInfo.InvariantCulture);
				int idx = 3;

				for (int i = 0; i < vectors; i++)
				{
					int curcount = int.Parse(c_tokens[idx].ToString(), CultureInfo.InvariantCulture);
					idx ++;

					Chart3DPoint[] values = new Chart3DPoint[curcount];

					for (int j = 0; j < curcount; j++)
					{
						if (idx + 2 + j < c_tokens.Count)
						{
							values[j].X = double.Parse(c_tokens[idx + j * 3].ToString(), CultureInfo.InvariantCulture);
							values[j].Y = double.Parse(c_tokens[idx + j * 3 + 1].ToString(), CultureInfo.InvariantCulture);
							values[j].Z = double.Parse(c_tokens[idx + j * 3 + 2].ToString(), CultureInfo.InvariantCulture);
						}
					}

					set.AddSeries(values);

					idx += curcount * 3;
				}

				return set;
			}


			/// <summary>
			/// Loads grid dataset.
			/// </summary>
			/// <returns>An instance of <see cref="Chart3DDataSetGrid"/>.</returns>
			private static Chart3DDataSetGrid LoadGridData()
			{
				Chart3DDataSetGrid set = new Chart3DDataSetGrid();

				int rows = int.Parse(c_tokens[1].ToString(), CultureInfo.InvariantCulture);
				int cols = int.Parse(c_tokens[2].ToString(), CultureInfo.InvariantCulture);
				int i, j;				

				double hole = double.Parse(c_tokens[3].ToString(), CultureInfo.InvariantCulture);
				double deltax = double.Parse(c_tokens[4].ToString(), CultureInfo.InvariantCulture);
				double deltay = double.Parse(c_tokens[5].ToString(), CultureInfo.InvariantCulture);
				double originx = float.Parse(c_tokens[6].ToString(), CultureInfo.InvariantCulture);
				double originy = float.Parse(c_tokens[7].ToString(), CultureInfo.InvariantCulture);

				set.CreateGridDataSet( originx, originy, deltax, deltay, rows, cols);
				double[,] dataGrid = (double[,])Array.CreateInstance(typeof(double), rows, cols);
				for (i = 0; i < rows; i++)
				{
					for (j = 0; j < cols; j++)
					{
						int index = i * cols + j + 8;
						if (index < c_tokens.Count)
						{
							double z = double.Parse(c_tokens[index].ToString(), CultureInfo.InvariantCulture);
							dataGrid[i, j] = z;
						}
						else
						{
							dataGrid[i, j] = hole;
						}
					}
				}

				set.Hole = hole;
				set.GridData = dataGrid;

				return set;
			}

			/// <summary>
			/// Loads irregular grid dataset.
			/// </summary>
			/// <returns>An instance of <see cref="Chart3DDataSetIrGrid"/>.</returns>
			private static Chart3DDataSetIrGrid LoadIrGridData()
			{
				Chart3DDataSetIrGrid set = new Chart3DDataSetIrGrid();

				int rows = int.Parse(c_tokens[1].ToString(), CultureInfo.InvariantCulture);
				int cols = int.Parse(c_tokens[2].ToString(), CultureInfo.InvariantCulture);
				int i, j;

				double hole = double.Parse(c_tokens[3].ToString(), CultureInfo.InvariantCulture);

				double[] cp = (double[])Array.CreateInstance(typeof(double), rows);
				for (i = 0; i < rows; i ++)
					cp[i] = double.Parse(c_tokens[4 + i].ToString(), CultureInfo.InvariantCulture);

				double[] rp = (double[])Array.CreateInstance(typeof(double), cols);
				for (j = 0; j < cols; j ++)
					rp[j] = double.Parse(c_tokens[4 + rows + j].ToString(), CultureInfo.InvariantCulture);

				double[,] dataGrid = (double[,])Array.CreateInstance(typeof(double), rows, cols);
				int k = 4 + rows + cols;
				for (i = 0; i < rows; i++)
				{
					for (j = 0; j < cols; j++)
					{
						int index = i * cols + j + k;
						if (index < c_tokens.Count)
						{
							double z = double.Parse(c_tokens[index].ToString(), CultureInfo.InvariantCulture);
							dataGrid[i, j] = z;
						}
						else
						{
							dataGrid[i, j] = hole;
						}
					}
				}

				set.Hole = hole;
				set.SetData(cp, rp, dataGrid);

				return set;
			}

			/// <summary>
			/// Loads chart data from a file.
			/// </summary>
			/// <param name="filename">The load filename.</param>
			/// <returns>An instance of <see cref="Chart3DDataSet"/>.</returns>
			public static Chart3DDataSet LoadDataSet(string filename)
			{
				Chart3DDataSet set = null;

				LoadTokens(filename);

				switch (ParseLayout(c_tokens[0].ToString()))
				{
					case DataLayoutEnum.GridData:
						set = LoadGridData();
						break;
					case DataLayoutEnum.IrGridData:
						set = LoadIrGridData();
						break;
					case DataLayoutEnum.PointData:
						set = LoadPointData();
						break;
				}

				c_tokens.Clear();
				return set;
			}

			/// <summary>
			/// Returns a string that contains the portion of the Chart file represented by the dataset.
			/// </summary>
			/// <param name="dat">An instance of <see cref="Chart3DDataSet"/> representing a portion of the Chart file.</param>
			/// <returns>A <see cref="string"/> that contains the portion of the Chart file represented by the dataset.</returns>
			public static string SaveToString(Chart3DDataSet dat)
			{
				MemoryStream outputStream = new MemoryStream();
				StreamWriter sw = new StreamWriter(outputStream);

				ConvertDataToFile(dat, sw);
				sw.Close();

				outputStream.Seek(0, SeekOrigin.Begin);
				StreamReader sr = new StreamReader(outputStream);
				string res = sr.ReadToEnd();
				sr.Close();

				return res;
			}

			/// <summary>
			/// Exports the portion of the Chart file represented by the dataset to a file.
			/// </summary>
			/// <param name="dat">An instance of <see cref="Chart3DDataSet"/> representing a portion of the Chart file.</param>
			/// <param name="filename">The filename to save to.</param>
			public static void SaveToFile(Chart3DDataSet dat, string filename)
			{
				using (StreamWriter sw = File.CreateText(filename))
				{
					ConvertDataToFile(dat, sw);
					sw.Close();
				}
			}

			/// <summary>
			/// Converts the portion of the Chart file represented by the dataset to file.
			/// </summary>
			/// <param name="dat">An instance of <see cref="Chart3DDataSet"/> representing a portion of the Chart file.</param>
			/// <param name="sw">An instance of <see cref="StreamWriter"/>.</param>
			private static void ConvertDataToFile(Chart3DDataSet dat, StreamWriter sw)
			{
				switch (dat.DataLayout)
				{
					case DataLayoutEnum.PointData:
						SavePointData((Chart3DDataSetPoint)dat, sw);
						break;
					case DataLayoutEnum.GridData:
						SaveGridData((Chart3DDataSetGrid)dat, sw);
						break;
					case DataLayoutEnum.IrGridData:
						SaveIrGridData((Chart3DDataSetIrGrid)dat, sw);
						break;
					default:
						break;
				}
			}

			/// <summary>
			/// Converts the strings to a stream.
			/// </summary>
			/// <param name="sw">An instance of <see cref="StreamWriter"/>.</param>
			private static void ConvertStringsToStream(StreamWriter sw)
			{
				int i;
				for (i = 0; i < c_tokens.Count; i ++)
				{
					if ((i % MAXCOLS == 0) && i != 0)
					{
						sw.WriteLine(c_tokens[i]);
					}
					else
					{
						sw.Write(c_tokens[i]);
						sw.Write("\t");
					}
				}

				if ((i-1) % MAXCOLS != 0)
					sw.WriteLine();

				c_tokens.Clear();
			}

			/// <summary>
			///  Exports point dataset to a file.
			/// </summary>
			/// <param name="dat">An instance of <see cref="Chart3DDataSetPoint"/> representing a portion of the Chart file.</param>
			/// <param name="sw">An instance of <see cref="StreamWriter"/>.</param>
			private static void SavePointData(Chart3DDataSetPoint dat, StreamWriter sw)
			{
				int seriesnum = dat.SeriesCollection.Count;
				sw.WriteLine("{0} {1}", POINT, seriesnum);
				sw.WriteLine(dat.Hole.ToString(CultureInfo.InvariantCulture));

				for (int i = 0; i < seriesnum; i++)
				{
					int ptnum = dat.SeriesCollection[i].Count;
					sw.WriteLine(ptnum);

					for (int j = 0; j < ptnum; j ++)
					{
						GridPoint p = dat.GetXYZ(i, j);
						sw.WriteLine("{0} {1} {2}", p.X.ToString(CultureInfo.InvariantCulture)	, p.Y.ToString(CultureInfo.InvariantCulture), p.Z.ToString(CultureInfo.InvariantCulture));
					}
				}	
			}

			/// <summary>
			/// Saves grid dataset to a file.
			/// </summary>
			/// <param name="dat">An instance of <see cref="Chart3DDataSetGrid"/> representing a portion of the Chart file.</param>
			/// <param name="sw">An instance of <see cref="StreamWriter"/>.</param>
			private static void SaveGridData(Chart3DDataSetGrid dat, StreamWriter sw)
			{
				sw.WriteLine("{0} {1} {2}", GRID, dat.CountX, dat.CountY);
				sw.WriteLine(dat.Hole.ToString(CultureInfo.InvariantCulture));
				sw.WriteLine("{0} {1}", dat.ColumnDelta.ToString(CultureInfo.InvariantCulture), dat.RowDelta.ToString(CultureInfo.InvariantCulture));
				sw.WriteLine("{0} {1}", dat.ColumnOrigin.ToString(CultureInfo.InvariantCulture), dat.RowOrigin.ToString(CultureInfo.InvariantCulture));

				for (int i = 0; i < dat.CountX; i++)
				{
					for (int j = 0; j < dat.CountY; j++)
					{
						c_tokens.Add(dat.GridData[i, j].ToString(CultureInfo.InvariantCulture));
					}
				}

				ConvertStringsToStream(sw);
			}

			/// <summary>
			/// Saves irregular grid dataset to a file.
			/// </summary>
			/// <param name="dat">An instance of <see cref="Chart3DDataSetIrGrid"/> representing a portion of the Chart file.</param>
			/// <param name="sw">An instance of <see cref="StreamWriter"/>.</param>
			private static void SaveIrGridData(Chart3DDataSetIrGrid dat, StreamWriter sw)
			{
				sw.WriteLine("{0} {1} {2}", IRGRID, dat.CountX, dat.CountY);
				sw.WriteLine(dat.Hole.ToString(CultureInfo.InvariantCulture));

				int i, j;

				double sum1 = dat.ColumnOrigin;
				for (i = 0 ; i < dat.CountX; i++)
				{
					sum1 += dat.ColumnDeltaArray[i];
					c_tokens.Add(sum1.ToString(CultureInfo.InvariantCulture));
				}
				
				ConvertStringsToStream(sw);
							
				double sum2 = dat.RowOrigin;
				for (j = 0 ; j < dat.CountY; j++)
				{
					sum2 += dat.RowDeltaArray[j];
					c_tokens.Add(sum2.ToString(CultureInfo.InvariantCulture));
				}
				
				ConvertStringsToStream(sw);

				for (i = 0; i < dat.CountX; i++)
					for (j = 0; j < dat.CountY; j++)
					{
						c_tokens.Add(dat.GridData[i, j].ToString(CultureInfo.InvariantCulture));
					}
				
				ConvertStringsToStream(sw);
			}

			#region constants, private

			const int MAXCOLS = 10;

			static char[] splitChars = new char[] { ' ', '\n', '|', '!', '\t' };

			static string INVALID_MESSAGE = LocalizationManager.GetString("Invalid data file.");
			const char c_commentChar = '!';
			const char c_commentCharA = '#';

			private static string POINT = "POINT";
			private static string GRID = "GRID";
			private static string IRGRID = "IRGRID";

			#endregion

			//- for data file loading/converting
			private static ArrayList c_tokens = new ArrayList();
		}


		#endregion
	}
}
