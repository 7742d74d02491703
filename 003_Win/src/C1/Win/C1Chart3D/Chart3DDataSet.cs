using System;
using System.Drawing;
using System.ComponentModel;
using System.Globalization;
using System.Xml.Serialization;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Base class of the data sets: holds the points, the extrema and the hole value.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public abstract class Chart3DDataSet
	{
		#region fields
		internal GridPoint[] arrPoints;
		internal double[,] arrValues;
		internal int fCountX;
		internal int fCountY;
		internal double dMinX, dMaxX, dMinY, dMaxY, dMinZ, dMaxZ;
		internal bool _fPointsIsCorrect;
		internal bool _fExtremaIsCorrect;
		internal DataLayoutEnum fDataLayout;
		internal Chart3DData fParent;
		private double _hole = double.NaN;
		#endregion

		internal Chart3DDataSet()
		{
		}

		internal Chart3DDataSet(DataLayoutEnum layout)
		{
			fDataLayout = layout;
		}

		#region properties
		/// <summary>
		/// Gets the layout of the data set.
		/// </summary>
		[Browsable(false)]
		public DataLayoutEnum DataLayout
		{
			get { return fDataLayout; }
		}

		/// <summary>
		/// Gets the kind of the data set.
		/// </summary>
		[Browsable(false)]
		public Chart3DSetTypeEnum Type
		{
			get { return Chart3DSetTypeEnum.Unbound; }
		}

		/// <summary>
		/// Gets or sets the value that marks a missing data value.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(double.NaN)]
		[LocalizedDescription("Gets or sets the value that marks missing data.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public double Hole
		{
			get { return _hole; }
			set
			{
				_hole = value;
				_fExtremaIsCorrect = false;
				NotifyChanges();
			}
		}

		internal virtual Chart3DData Data
		{
			get { return fParent; }
			set { fParent = value; }
		}

		internal Chart3DGroup m_group
		{
			get
			{
				if (fParent != null && fParent.Chart != null)
					return fParent.Chart.ChartGroups[0];
				return null;
			}
		}

		internal GridPoint[] Points
		{
			get
			{
				SyncPoints();
				return arrPoints;
			}
		}

		/// <summary>Gets the minimum X value.</summary>
		[Browsable(false)]
		public virtual double MinX { get { SyncProps(); return dMinX; } }
		/// <summary>Gets the minimum Y value.</summary>
		[Browsable(false)]
		public virtual double MinY { get { SyncProps(); return dMinY; } }
		/// <summary>Gets the minimum Z value.</summary>
		[Browsable(false)]
		public virtual double MinZ { get { SyncProps(); return dMinZ; } }
		/// <summary>Gets the maximum X value.</summary>
		[Browsable(false)]
		public virtual double MaxX { get { SyncProps(); return dMaxX; } }
		/// <summary>Gets the maximum Y value.</summary>
		[Browsable(false)]
		public virtual double MaxY { get { SyncProps(); return dMaxY; } }
		/// <summary>Gets the maximum Z value.</summary>
		[Browsable(false)]
		public virtual double MaxZ { get { SyncProps(); return dMaxZ; } }

		/// <summary>
		/// Gets or sets a point: the column and row for grid data, the series and point index
		/// for point data.
		/// </summary>
		public abstract Chart3DPoint this[int ser, int num] { get; set; }
		#endregion

		#region methods
		/// <summary>
		/// Returns true if the value marks missing data.
		/// </summary>
		public bool IsHole(double value)
		{
			return value == _hole || double.IsNaN(value);
		}

		/// <summary>
		/// Tells the chart that the data changed.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void NotifyChanges()
		{
			if (fParent != null)
				fParent.NotifyChanges();
		}

		/// <summary>
		/// Marks points and extrema as stale and tells the chart.
		/// </summary>
		public void Invalidate()
		{
			_fPointsIsCorrect = false;
			_fExtremaIsCorrect = false;
			NotifyChanges();
		}

		internal void AdaptMinMax(double value, ref double min, ref double max)
		{
			if (IsHole(value))
				return;
			if (double.IsNaN(min) || value < min)
				min = value;
			if (double.IsNaN(max) || value > max)
				max = value;
		}

		internal GridPoint GetXYZ(int ser, int num)
		{
			return GetPointInternal(ser, num) as GridPoint;
		}

		internal GridPoint TryGetPoint(int ser, int num)
		{
			GridPoint point = GetXYZ(ser, num);
			if (point == null)
				throw new IndexOutOfRangeException();
			return point;
		}

		/// <exclude/>
		protected internal virtual void Refresh()
		{
			SyncPoints();
			SyncProps();
		}

		/// <exclude/>
		protected internal virtual void SyncPoints()
		{
		}

		/// <exclude/>
		protected internal virtual void SyncProps()
		{
		}

		/// <exclude/>
		protected internal abstract object GetPointInternal(int serIndex, int num);

		/// <exclude/>
		protected internal virtual int GetColumnByPointIndex(int pointIndex)
		{
			return pointIndex / (fCountY > 0 ? fCountY : 1);
		}

		/// <exclude/>
		protected internal virtual int GetRowByPointIndex(int pointIndex)
		{
			return pointIndex % (fCountY > 0 ? fCountY : 1);
		}

		/// <exclude/>
		protected internal virtual Chart3DSymbolStyle GetSStyleByHash(int hashvalue)
		{
			return DefaultStyle.SymbolStyle;
		}

		/// <exclude/>
		protected internal virtual Chart3DLineStyle GetLStyleByHash(int hashvalue)
		{
			return DefaultStyle.LineStyle;
		}

		private Chart3DStyle DefaultStyle
		{
			get
			{
				if (fParent != null && fParent.Chart != null)
					return fParent.Chart.ChartGroups.ChartStyles.GetStyle(0);
				return new Chart3DStyle();
			}
		}
		#endregion

		#region array conversion
		private double ToDouble(object o, bool useHole)
		{
			if (o == null || o is DBNull)
				return useHole ? _hole : 0.0;
			try
			{
				return Convert.ToDouble(o, CultureInfo.InvariantCulture);
			}
			catch (Exception)
			{
				return useHole ? _hole : 0.0;
			}
		}

		/// <summary>
		/// Converts a one-dimensional array of arrays (of any numeric type) to a jagged array of
		/// doubles. Values that cannot be converted become Hole when useHole is set, else 0.
		/// </summary>
		internal double[][] AnyToJaggedDouble(object data, bool useHole)
		{
			Array ar = data as Array;
			if (ar == null || ar.Rank != 1)
				return null;
			double[][] ret = new double[ar.Length][];
			for (int i = 0; i < ar.Length; i++)
			{
				Array sub = ar.GetValue(i) as Array;
				if (sub == null || sub.Rank != 1)
				{
					ret[i] = new double[0];
					continue;
				}
				ret[i] = new double[sub.Length];
				for (int j = 0; j < sub.Length; j++)
					ret[i][j] = ToDouble(sub.GetValue(j), useHole);
			}
			return ret;
		}

		/// <summary>
		/// Converts a two-dimensional array (of any numeric type) to doubles.
		/// </summary>
		internal double[,] AnyToTwoDimensionalDouble(object data, bool useHole)
		{
			Array ar = data as Array;
			if (ar == null || ar.Rank != 2)
				return null;
			int n0 = ar.GetLength(0), n1 = ar.GetLength(1);
			int l0 = ar.GetLowerBound(0), l1 = ar.GetLowerBound(1);
			double[,] ret = new double[n0, n1];
			for (int i = 0; i < n0; i++)
				for (int j = 0; j < n1; j++)
					ret[i, j] = ToDouble(ar.GetValue(i + l0, j + l1), useHole);
			return ret;
		}

		internal double[][] ConvertToBidimensionalArray(object data, bool useHole)
		{
			return AnyToJaggedDouble(data, useHole);
		}

		internal double[,] ConvertToTwoBidimensionalArray(object data, bool useHole)
		{
			return AnyToTwoDimensionalDouble(data, useHole);
		}
		#endregion
	}
}
