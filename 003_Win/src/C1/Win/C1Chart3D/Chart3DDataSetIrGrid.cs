using System;
using System.Drawing;
using System.ComponentModel;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Defines the component for internal representation of grid data in the IrGrid.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DDataSetIrGrid : Chart3DDataSetGrid
	{
		/// <summary>
		/// Per-column spacing. Index 0 is the offset of the first column from dMinX, and index i
		/// &gt; 0 is the distance from column i-1 to column i.
		/// </summary>
		private double[] arrColumnDelta;
		private double[] arrRowDelta;

		/// <summary>
		/// Leaves the delta arrays null until SetData or the CountX/CountY setters fill them.
		/// </summary>
		internal Chart3DDataSetIrGrid()
		{
			fDataLayout = DataLayoutEnum.IrGridData;
		}
		/// <summary>
		/// Creates an instance of an <see cref="Chart3DDataSetIrGrid"/> object with data specified by x, y, and z values. 
		/// The x, y, and z values cannot be NULL and must be of the same length (xvalues.Length = yvalues.Length = zvalues.Length).
		/// </summary>
		/// <param name="xvalues">List of X values.</param>
		/// <param name="yvalues">List of Y values.</param>
		/// <param name="zvalues">Array of Z values.</param>
		public Chart3DDataSetIrGrid(double[] xvalues, double[] yvalues, double[,] zvalues)
		{
			fDataLayout = DataLayoutEnum.IrGridData;
			SetData(xvalues, yvalues, zvalues);
		}
		/// <summary>
		/// Creates an instance of a <see cref="Chart3DDataSetIrGrid"/> object with data specified by x, y, and z values. 
		/// The x, y, and z values cannot be NULL and must be of the same length (xvalues.Length = yvalues.Length = zvalues.Length).
		/// </summary>
		/// <param name="xvalues">List of X values.</param>
		/// <param name="yvalues">List of Y values.</param>
		/// <param name="zvalues">Array of Z values.</param>
		public Chart3DDataSetIrGrid(float[] xvalues, float[] yvalues,	float[,] zvalues)
		{
			fDataLayout = DataLayoutEnum.IrGridData;

			// Returns silently on any null input, leaving the delta arrays and values unset.
			if(xvalues==null || yvalues==null || zvalues==null)
				return;

			int i, j;

			// Widens the float input to double so that all data goes through the double SetData
			// path.
			double[] dXv	= (double[])Array.CreateInstance(typeof(double), xvalues.Length);
			for(i=0; i<dXv.Length; i++)
				dXv[i]		= (double)xvalues[i];
			double[] dYv	= (double[])Array.CreateInstance(typeof(double),	yvalues.Length);
			for(i=0; i<dYv.Length; i++)
				dYv[i]		= (double)yvalues[i];

			double[,] dZv = (double[,])Array.CreateInstance(typeof(double),	zvalues.GetLength(0), zvalues.GetLength(1));
			for(i=0; i<zvalues.GetLength(0); i++)
				for(j=0; j<zvalues.GetLength(1); j++)
					dZv[i,j] = (double)zvalues[i,j];
			
			SetData(dXv, dYv, dZv);
		}
		/// <summary>
		/// Creates an instance of a <see cref="Chart3DDataSetIrGrid"/> object with data specified by x and y values. 
		/// The zvalues are determined by the third parameter - 2-dimensional array, bidimensional array of estranged subarrays, or row of subarrays.
		/// </summary>
		/// <param name="xvalues">List of X values.</param>
		/// <param name="yvalues">List of Y values.</param>
		/// <param name="zvalues">List of Z values.</param>
		public Chart3DDataSetIrGrid(double[] xvalues, double[] yvalues, object zvalues)
		{
			fDataLayout = DataLayoutEnum.IrGridData;

			double[,] zValues = null;

			Array dataValues = zvalues as Array;
			if(dataValues != null)
			{
				// A one-dimensional array holds subarrays, possibly of differing lengths. They are
				// packed into a rectangle as wide as the longest subarray, and the missing or hole
				// cells become Hole.
				if (dataValues.Rank == 1)
				{
					double[][] dataArray = ConvertToBidimensionalArray(zvalues, true);
					if(dataArray != null)
					{
						int i,j;
						// The subarray index becomes the first z dimension, which SetData requires
						// to equal the number of x values.
						int countRow = dataArray.Length;
						int countCol = 0;
						for (i = 0; i < countRow; i++)
						{
							if (countCol < dataArray[i].Length)
								countCol = dataArray[i].Length;
						}
						zValues = new double[countRow, countCol];
						for (i = 0; i < countRow; i++)
						{
							int countColRow = dataArray[i].Length;
							for (j = 0; j < countCol; j++)
							{
								if (j < countColRow && !IsHole(dataArray[i][j]))
									zValues[i, j] = dataArray[i][j];
								else 
									zValues[i, j] = Hole;
							}
						}
					}
				}
				else if(dataValues.Rank == 2)
				{
					zValues = ConvertToTwoBidimensionalArray(zvalues, true);
				}
			}
			// If the conversion fails, zValues stays null and SetData ignores the call.
			SetData(xvalues, yvalues, zValues);
		}
		// Serialization support
		///<exclude/>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string ColumnDeltaData
		{
			// String forms of the delta arrays for designer serialization, since the arrays
			// themselves are hidden from the designer.
			get {return Chart3DData.FormatDoubleArray(arrColumnDelta);}
			set {arrColumnDelta = Chart3DData.ParseDoubleArray(value);}
		}
		///<exclude/>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string RowDeltaData
		{
			get {return Chart3DData.FormatDoubleArray(arrRowDelta);}
			set {arrRowDelta = Chart3DData.ParseDoubleArray(value);} 
		}

		// region of public properties

		///<exclude/>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override double ColumnDelta
		{
			get	{return base.ColumnDelta;}
			set	{base.ColumnDelta = value;}
		}
		///<exclude/>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override double RowDelta
		{
			get	{return base.RowDelta;}
			set	{base.RowDelta = value;}
		}
		/// <summary>
		/// Array of distances between columns (data points must be specified without exceptions - set Hole value instead).
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[TypeConverter(typeof(System.ComponentModel.TypeConverter))] //update property grid after changed
		[LocalizedDescription("Gets or set array of distances between data columns.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public double[] ColumnDeltaArray
		{
			get {return arrColumnDelta;}
			set 
			{
				// Element 0 may be zero because it is the offset of the first column, not a gap.
				// Every later element must be greater than zero.
				if (!IsPositive(value))
					throw new ArgumentException(LocalizationManager.GetString("Array members must have positive values"));
				// The length has to stay equal to the column count. The grid size is changed
				// through CountX, not through this array.
				if (arrColumnDelta.Length == value.Length)
				{
					arrColumnDelta = value;
					// Clears the flag first so that SyncPoints recomputes the coordinates from the
					// new deltas.
					_fPointsIsCorrect = false;
					SyncPoints();
					NotifyChanges();
				}
				else
					throw new ArgumentException((LocalizationManager.GetString("Array length must be ") + ColumnCount.ToString()));
			}
		}
		/// <summary>
		///  Array of distances between rows (data points must be specified without exceptions - set Hole value instead).
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[TypeConverter(typeof(System.ComponentModel.TypeConverter))] //update property grid after changed
		[LocalizedDescription("Gets or set array of distances between data rows.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public double[] RowDeltaArray
		{
			get {return arrRowDelta;}
			set 
			{
				if (!IsPositive(value))
					throw new ArgumentException(LocalizationManager.GetString("Array members must have positive values"));
				if (arrRowDelta.Length == value.Length)
				{
					arrRowDelta = value;
					_fPointsIsCorrect = false;
					SyncPoints();
					NotifyChanges();
				}
				else
					throw new ArgumentException((LocalizationManager.GetString("Array length must be ") + RowCount.ToString()));
			}
		}

		// endregion of public properties

		///<exclude/>
		protected internal override int CountX
		{
			get {return base.CountX;}
			set 
			{
				// On resize, the existing deltas are kept and new slots are filled with arrTmp[0].
				// That is the copied first delta, or 0 if there was none. For example, deltas
				// {0,2,3} resized to 5 give {0,2,3,0,0}.
				if (value != CountX && value > 0)
				{
					double[] arrTmp = (double[])Array.CreateInstance(typeof(double), value);
					for(int k=0; k<arrTmp.Length; k++)
						if (arrColumnDelta != null && k < arrColumnDelta.Length)
							arrTmp[k] = arrColumnDelta[k];
						else 
							arrTmp[k] = arrTmp[0];
					arrColumnDelta = arrTmp;
				}
				base.CountX = value;
			}
		}
		///<exclude/>
		protected internal override int CountY
		{
			get {return base.CountY;}
			set 
			{
				// Same resize rule as CountX, applied to the row deltas.
				if (value != CountY && value > 0)
				{
					double[] arrTmp = (double[])Array.CreateInstance(typeof(double), value);
					for(int k=0; k<arrTmp.Length; k++)
						if (arrRowDelta != null && k < arrRowDelta.Length)
							arrTmp[k] = arrRowDelta[k];
						else 
							arrTmp[k] = arrTmp[0];
					arrRowDelta = arrTmp;
				}
				base.CountY = value;
			}
		}
		/// <summary>
		/// Negative values fail anywhere. Zero fails except at index 0, which is the offset.
		/// </summary>
		private bool IsPositive(double[] arr)
		{
			for (int i=0; i<arr.Length; i++)
			{
				if (arr[i] < 0)
					return false;
				if (i != 0)
					if (arr[i] == 0)
						return false;
			}
			return true;
		}
		/// <summary>
		/// Gets value of row specified by index.
		/// </summary>
		/// <param name="row">Number of row.</param>
		/// <returns>Value of row.</returns>
		public double GetRowValue(int row)
		{
			return GetRowValueInternal(row);
		}
		/// <summary>
		/// Gets value of column specified by index.
		/// </summary>
		/// <param name="col">Number of column.</param>
		/// <returns>Value of column.</returns>
		public double GetColumnValue(int col)
		{
			return GetColumnValueInternal(col);
		}
		///<exclude/>
		protected internal override void Refresh()
		{
			if (arrPoints == null)
				SyncPoints();
			base.Refresh();
		}

		private double[] CheckAndSortArrayMembers(double[] arr)
		{
			// Sorts the caller's array in place, so callers see xvalues and yvalues reordered.
			// Duplicate values are rejected because they would give a zero gap.
			Array.Sort(arr);
			for (int i = 1; i < arr.Length; i++)
				if (arr[i - 1] == arr[i])
					throw new ArgumentException(LocalizationManager.GetString("Array members must be different."));
			return arr;
		}
		/// <summary>
		/// The z values are matched to the sorted x and y values by index, so zvalues[i,j] belongs
		/// to the i-th smallest x and the j-th smallest y.
		/// </summary>
		internal void SetData(double[] xvalues, double[] yvalues,	double[,] zvalues)
		{
			if (xvalues == null || yvalues == null || zvalues == null)
				return;

			double[] arrX = CheckAndSortArrayMembers(xvalues);
			double[] arrY = CheckAndSortArrayMembers(yvalues);
			// dMinX is the smallest x and delta[0] stays 0. For example, x {1,3,7} gives dMinX 1
			// and deltas {0,2,4}, so the columns sit at 1, 3 and 7.
			dMinX =  arrX[0];
			dMinY =  arrY[0];
			fCountX = arrX.Length;
			fCountY = arrY.Length;

			arrColumnDelta = (double[])Array.CreateInstance(typeof(double), fCountX);
			arrRowDelta = (double[])Array.CreateInstance(typeof(double), fCountY);
			
			int i;
			for (i=1; i<arrColumnDelta.Length; i++)
				arrColumnDelta[i] = arrX[i]-arrX[i-1];
			for (i=1; i<arrRowDelta.Length; i++)
				arrRowDelta[i] = arrY[i]-arrY[i-1];
			
			UpdateMaxX();
			UpdateMaxY();

			// If the z dimensions don't match the x and y counts, the axes and deltas are still
			// updated but the old values and points are kept.
			if (zvalues.GetLength(0) == fCountX && zvalues.GetLength(1) == fCountY)
			{
				arrValues = (double[,])Array.CreateInstance(typeof(double), fCountX, fCountY);
				for (i=0; i<fCountX; i++)
					for (int j=0; j<fCountY; j++)
						arrValues[i,j] = zvalues[i,j];

				_fPointsIsCorrect = false;
				_fExtremaIsCorrect = false;
				SyncPoints();		
			}
		}
		
		///<exclude/>
		protected internal override void SyncPoints()
		{
			if(_fPointsIsCorrect == false)
			{
				// Points are stored column-major. The flat index is i*fCountY+j, and that same
				// number is stored as HashValue so GetRectById can decode it.
				if (arrPoints == null || arrPoints.Length != fCountX * fCountY)
					arrPoints = (GridPoint[])Array.CreateInstance(typeof(GridPoint), fCountX * fCountY);

				double X = dMinX;

				for (int i=0; i<fCountX; i++)
				{
					// The deltas are added before use, so column i sits at dMinX plus the sum of
					// delta[0..i].
					X = X + arrColumnDelta[i];
					double Y = dMinY;
					for (int j=0; j<fCountY; j++)
					{
						if (arrPoints[i*fCountY+j] == null)
							arrPoints[i*fCountY+j] = new GridPoint(); 
						Y = Y + arrRowDelta[j];
						arrPoints[i*fCountY+j].X = X;
						arrPoints[i*fCountY+j].Y = Y;
						if (arrValues != null)
							arrPoints[i*fCountY+j].Z = arrValues[i,j];

						arrPoints[i*fCountY+j].HashValue = i*fCountY+j;
					}
				}

				_fPointsIsCorrect = true;
				_fExtremaIsCorrect = false;
			}
		}

		///<exclude/>
		protected internal override RectangleF GetRectById(int id)
		{
			int idX = ChartMath.IntegerDivide(id, fCountY);
			int idY = id % fCountY;

			double dw, dw2, dh, dh2;
			// Index 0 of the delta array is the offset, not a gap, so the first column borrows
			// delta[1]. A single column uses its offset if it is positive, and 1 otherwise.
			if (idX == 0)									
			{
				if (arrColumnDelta.Length == 1)
				{
					if (arrColumnDelta[0] > 0)
					{
						dw = arrColumnDelta[0];
						dw2 = arrColumnDelta[0];
					}
					else
					{
						dw = 1;
						dw2 = 1;
					}
				}
				else
				{
					dw = arrColumnDelta[1];
					dw2 = arrColumnDelta[1];
				}
			}
			else if (idX == CountX-1)			
			{
				dw = arrColumnDelta[idX];
				dw2 = arrColumnDelta[idX];
			}
			else
			{
				dw = arrColumnDelta[idX];	
				dw2 = arrColumnDelta[idX+1]; 
			}

			if (idY == 0)									
			{
				if (arrRowDelta.Length == 1)
				{
					if (arrRowDelta[0] > 0)
					{
						dh = arrRowDelta[0];
						dh2 = arrRowDelta[0];
					}
					else
					{
						dh = 1;
						dh2 = 1;
					}
				}
				else
				{
					dh = arrRowDelta[1];
					dh2 = arrRowDelta[1];
				}
			}
			else if (idY == CountY-1)			
			{
				dh = arrRowDelta[idY];
				dh2 = arrRowDelta[idY];
			}
			else
			{
				dh = arrRowDelta[idY];		
				dh2 = arrRowDelta[idY+1];	
			}

			return new RectangleF((float)dw2, (float)dh, (float)dw, (float)dh2);
		}

		///<exclude/>
		protected internal override double GetRowValueInternal(int i)
		{
			// Out-of-range indexes return NaN instead of throwing.
			if ( i >= 0 && i < CountY)
			{
				double tmp = dMinY;
				for (int j=0; j<=i; j++)
					tmp += arrRowDelta[j];
				return tmp;
			}
			return double.NaN;
		}
		///<exclude/>
		protected internal override double GetColumnValueInternal(int j)
		{
			if ( j >= 0 && j < CountX)
			{
				double tmp = dMinX;
				for (int i=0; i<=j; i++)
					tmp += arrColumnDelta[i];
				return tmp;
			}
			return double.NaN;

		}
		internal void UpdateMaxX()
		{
			// The maximum is dMinX plus every delta, including the offset in delta[0], which gives
			// the last column's coordinate.
			dMaxX = dMinX;
			if (arrColumnDelta != null)
				for (int i=0; i<arrColumnDelta.Length; i++)
					dMaxX += arrColumnDelta[i];
		}
		internal void UpdateMaxY()
		{
			dMaxY = dMinY;
			if (arrRowDelta != null)
				for (int i=0; i<arrRowDelta.Length; i++)
					dMaxY = dMaxY + arrRowDelta[i];
		}

		// sync properties
		///<exclude/>
		protected internal override void SyncProps()
		{
			if (!_fExtremaIsCorrect)
			{
				// Recomputes the maxima after the base class so the irregular spacing decides the
				// axis range. This runs only while the extrema are marked stale.
				base.SyncProps();
				UpdateMaxX();
				UpdateMaxY();
			}
		}
		///<exclude/>
		public override double MinX
		{
			// The stored dMinX does not include the offset in delta[0], so it is added here to
			// give the first column's real coordinate.
			get {return base.MinX + arrColumnDelta[0];	}
		}
		///<exclude/>
		public override double MinY
		{
			get {return base.MinY + arrRowDelta[0];	}		
		}

		///<exclude/>
		protected internal override double[] GetColumnValues()
		{
			// Produces the same coordinates as SyncPoints. For deltas {0,2,4} and dMinX 1 the
			// result is {1,3,7}. This needs ColumnCount of at least 1.
			double[] arrList = (double[])Array.CreateInstance(typeof(double), ColumnCount);
			arrList[0] = dMinX + arrColumnDelta[0];
			for(int i=1; i<ColumnCount; i++)
				arrList[i] = arrList[i-1] + arrColumnDelta[i];

			return arrList;
		}
		///<exclude/>
		protected internal override double[] GetRowValues()
		{
			double[] arrList = (double[])Array.CreateInstance(typeof(double), RowCount);
			arrList[0] = dMinY + arrRowDelta[0];
			for(int i=1; i<RowCount; i++)
				arrList[i] = arrList[i-1] + arrRowDelta[i];

			return arrList;
		}

	}

}
