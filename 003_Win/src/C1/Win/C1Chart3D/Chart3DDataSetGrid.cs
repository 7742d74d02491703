using System;
using System.Drawing;
using System.ComponentModel;
using System.Xml.Serialization;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Defines the component for internal representation of regular grid data: columns run along
	/// X (ColumnCount values from ColumnOrigin, ColumnDelta apart), rows along Y.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DDataSetGrid : Chart3DDataSet
	{
		private double dDeltaX = 1.0;
		private double dDeltaY = 1.0;
		private double[] mStrGridData;

		/// <summary>
		/// Creates an empty grid data set.
		/// </summary>
		public Chart3DDataSetGrid() : base(DataLayoutEnum.GridData)
		{
		}

		/// <summary>
		/// Creates a grid data set.
		/// </summary>
		/// <param name="columnOrigin">X value of the first column.</param>
		/// <param name="rowOrigin">Y value of the first row.</param>
		/// <param name="columnDelta">Distance between columns.</param>
		/// <param name="rowDelta">Distance between rows.</param>
		/// <param name="data">Z values, indexed [column, row].</param>
		public Chart3DDataSetGrid(double columnOrigin, double rowOrigin, double columnDelta, double rowDelta, double[,] data) : this()
		{
			CreateGridDataSet(columnOrigin, rowOrigin, columnDelta, rowDelta, data.GetLength(0), data.GetLength(1));
			GridData = data;
		}

		internal void CreateGridDataSet(double originX, double originY, double deltaX, double deltaY, int countX, int countY)
		{
			dMinX = originX;
			dMinY = originY;
			dDeltaX = deltaX;
			dDeltaY = deltaY;
			fCountX = countX;
			fCountY = countY;
			arrValues = new double[countX, countY];
			_fPointsIsCorrect = false;
			_fExtremaIsCorrect = false;
		}

		#region public properties
		/// <summary>
		/// Gets or sets the number of columns (values along X).
		/// </summary>
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the number of columns.")]
		[RefreshProperties(RefreshProperties.All)]
		public int ColumnCount
		{
			get { return CountX; }
			set { CountX = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the number of rows (values along Y).
		/// </summary>
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the number of rows.")]
		[RefreshProperties(RefreshProperties.All)]
		public int RowCount
		{
			get { return CountY; }
			set { CountY = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the X value of the first column.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0.0)]
		[LocalizedDescription("Gets or sets the X value of the first column.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public double ColumnOrigin
		{
			get { return dMinX; }
			set { dMinX = value; Invalidate(); }
		}

		/// <summary>
		/// Gets or sets the Y value of the first row.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0.0)]
		[LocalizedDescription("Gets or sets the Y value of the first row.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public double RowOrigin
		{
			get { return dMinY; }
			set { dMinY = value; Invalidate(); }
		}

		/// <summary>
		/// Gets or sets the distance between columns.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(1.0)]
		[LocalizedDescription("Gets or sets the distance between columns.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public virtual double ColumnDelta
		{
			get { return dDeltaX; }
			set
			{
				if (value <= 0)
					throw new ArgumentException(LocalizationManager.GetString("Array members must have positive values"));
				dDeltaX = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets the distance between rows.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(1.0)]
		[LocalizedDescription("Gets or sets the distance between rows.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public virtual double RowDelta
		{
			get { return dDeltaY; }
			set
			{
				if (value <= 0)
					throw new ArgumentException(LocalizationManager.GetString("Array members must have positive values"));
				dDeltaY = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets the Z values, indexed [column, row].
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public double[,] GridData
		{
			get
			{
				ApplyPendingGridData();
				return arrValues;
			}
			set
			{
				if (value == null)
					return;
				int n0 = value.GetLength(0), n1 = value.GetLength(1);
				if (n0 != fCountX || n1 != fCountY)
				{
					CountX = n0;
					CountY = n1;
				}
				arrValues = (double[,])value.Clone();
				_fPointsIsCorrect = false;
				_fExtremaIsCorrect = false;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the Z values as text (column by column), for serialization.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		[DefaultValue("")]
		public string GridDataString
		{
			get
			{
				double[,] data = GridData;
				if (data == null)
					return "";
				double[] flat = new double[data.Length];
				int k = 0;
				for (int i = 0; i < data.GetLength(0); i++)
					for (int j = 0; j < data.GetLength(1); j++)
						flat[k++] = data[i, j];
				return Chart3DData.FormatDoubleArray(flat);
			}
			set
			{
				if (value != null && value.Length > 0)
				{
					mStrGridData = Chart3DData.ParseDoubleArray(value);
					_fPointsIsCorrect = false;
					_fExtremaIsCorrect = false;
				}
			}
		}

		/// <summary>
		/// Gets or sets a grid point: ser is the column index and num the row index.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Chart3DPoint this[int ser, int num]
		{
			get { return new Chart3DPoint(GetColumnValueInternal(ser), GetRowValueInternal(num), GetValue(ser, num)); }
			set { SetValue(ser, num, value.Z); }
		}
		#endregion

		#region methods
		/// <summary>
		/// Gets the Z value of a grid point.
		/// </summary>
		public double GetValue(int column, int row)
		{
			return GridData[column, row];
		}

		/// <summary>
		/// Sets the Z value of a grid point.
		/// </summary>
		public void SetValue(int column, int row, double value)
		{
			GridData[column, row] = value;
			if (arrPoints != null && _fPointsIsCorrect)
			{
				GridPoint p = arrPoints[column * fCountY + row];
				if (p != null)
					p.Z = value;
			}
			_fExtremaIsCorrect = false;
			NotifyChanges();
		}

		// Values from GridDataString are kept until the counts are known, then filled in.
		private void ApplyPendingGridData()
		{
			if (mStrGridData == null)
				return;
			double[] flat = mStrGridData;
			mStrGridData = null;
			arrValues = new double[fCountX, fCountY];
			int k = 0;
			for (int i = 0; i < fCountX; i++)
				for (int j = 0; j < fCountY && k < flat.Length; j++)
					arrValues[i, j] = flat[k++];
		}

		/// <exclude/>
		protected internal virtual int CountX
		{
			get { return fCountX; }
			set
			{
				if (value == fCountX || value <= 0)
					return;
				arrValues = Resize(GridData, value, fCountY);
				fCountX = value;
				_fPointsIsCorrect = false;
				_fExtremaIsCorrect = false;
			}
		}

		/// <exclude/>
		protected internal virtual int CountY
		{
			get { return fCountY; }
			set
			{
				if (value == fCountY || value <= 0)
					return;
				arrValues = Resize(GridData, fCountX, value);
				fCountY = value;
				_fPointsIsCorrect = false;
				_fExtremaIsCorrect = false;
			}
		}

		private static double[,] Resize(double[,] old, int n0, int n1)
		{
			double[,] ret = new double[Math.Max(n0, 0), Math.Max(n1, 0)];
			if (old != null)
				for (int i = 0; i < Math.Min(n0, old.GetLength(0)); i++)
					for (int j = 0; j < Math.Min(n1, old.GetLength(1)); j++)
						ret[i, j] = old[i, j];
			return ret;
		}

		/// <exclude/>
		protected internal override void SyncPoints()
		{
			ApplyPendingGridData();
			if (_fPointsIsCorrect)
				return;
			int n = fCountX * fCountY;
			if (arrPoints == null || arrPoints.Length != n)
				arrPoints = new GridPoint[n];
			for (int i = 0; i < fCountX; i++)
			{
				double x = GetColumnValueInternal(i);
				for (int j = 0; j < fCountY; j++)
				{
					int k = i * fCountY + j;
					if (arrPoints[k] == null)
						arrPoints[k] = new GridPoint();
					arrPoints[k].X = x;
					arrPoints[k].Y = GetRowValueInternal(j);
					arrPoints[k].Z = arrValues != null ? arrValues[i, j] : 0.0;
					arrPoints[k].HashValue = k;
				}
			}
			_fPointsIsCorrect = true;
			_fExtremaIsCorrect = false;
		}

		/// <exclude/>
		protected internal override void SyncProps()
		{
			ApplyPendingGridData();
			if (_fExtremaIsCorrect)
				return;
			dMaxX = dMinX + (fCountX - 1) * dDeltaX;
			dMaxY = dMinY + (fCountY - 1) * dDeltaY;
			dMinZ = double.NaN;
			dMaxZ = double.NaN;
			if (arrValues != null)
				foreach (double v in arrValues)
					AdaptMinMax(v, ref dMinZ, ref dMaxZ);
			if (double.IsNaN(dMinZ))
			{
				dMinZ = 0;
				dMaxZ = 0;
			}
			_fExtremaIsCorrect = true;
		}

		/// <summary>
		/// Returns the spacing around a grid point: X is the gap to the next column, Width the gap
		/// to the previous column, Y the gap to the previous row and Height the gap to the next row.
		/// </summary>
		protected internal virtual RectangleF GetRectById(int id)
		{
			return new RectangleF((float)dDeltaX, (float)dDeltaY, (float)dDeltaX, (float)dDeltaY);
		}

		/// <exclude/>
		protected internal virtual double GetRowValueInternal(int i)
		{
			if (i >= 0 && i < CountY)
				return dMinY + i * dDeltaY;
			return double.NaN;
		}

		/// <exclude/>
		protected internal virtual double GetColumnValueInternal(int j)
		{
			if (j >= 0 && j < CountX)
				return dMinX + j * dDeltaX;
			return double.NaN;
		}

		/// <exclude/>
		protected internal virtual double[] GetColumnValues()
		{
			double[] ret = new double[ColumnCount];
			for (int i = 0; i < ret.Length; i++)
				ret[i] = GetColumnValueInternal(i);
			return ret;
		}

		/// <exclude/>
		protected internal virtual double[] GetRowValues()
		{
			double[] ret = new double[RowCount];
			for (int i = 0; i < ret.Length; i++)
				ret[i] = GetRowValueInternal(i);
			return ret;
		}

		/// <exclude/>
		protected internal override object GetPointInternal(int serIndex, int num)
		{
			if (serIndex < 0 || serIndex >= fCountX || num < 0 || num >= fCountY)
				return null;
			SyncPoints();
			return arrPoints[serIndex * fCountY + num];
		}
		#endregion
	}
}
