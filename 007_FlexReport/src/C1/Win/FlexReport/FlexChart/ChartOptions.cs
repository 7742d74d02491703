/*
 * Holds the chart-wide options of a FlexChart field: null interpolation, cluster size, the bubble
 * size range and the histogram settings, each with a default that Reset restores and
 * ShouldSerialize compares against. Setters store a changed value and notify the owning field
 * through OnPropertyChanged. Serialization, AssignFrom and CopyTo work on the backing fields
 * directly, so they raise no notification. A static properties table passes each option's default
 * to the writer, and CopyTo pushes the values into the document-side ChartOptions.
 */
using System.ComponentModel;
using C1.Win.Document.Serialization;
using C1.Chart;

namespace C1.Win.FlexReport.FlexChart
{
	public class ChartOptions : ChartObject
	{
		internal ChartOptions(FlexChartFieldBase field)
		{
			// The field passed in becomes the Owner that Field returns and that OnPropertyChanged
			// notifies; null leaves the options unattached.
			this.Owner = field;
		}

		#region  prorperty containers

		#region *** common

		private bool _interpolateNulls;
		private const bool _interpolateNullsDef = false;
		/// <summary>
		/// Cluster size starts as an absolute 70. Null is also allowed: ShouldSerializeClusterSize
		/// treats it as the default, and CopyTo sends it as an absolute 70.
		/// </summary>
		private ElementSize _clusterSize = new ElementSize() { SizeType = ElementSizeType.Absolute, Value = _clusterSizeDef };
		private const double _clusterSizeDef = 70;
		/// <summary>
		/// Bubble sizes default to a minimum of 5 and a maximum of 30.
		/// </summary>
		private double _bubbleMinSize = _bubbleMinSizeDef;
		private const double _bubbleMinSizeDef = 5;
		private double _bubbleMaxSize = _bubbleMaxSizeDef;
		private const double _bubbleMaxSizeDef = 30;

		#endregion

		#region *** histogram

		private const bool _HistogramNormalCurveDef = false;
		private bool _HistogramNormalCurve = _HistogramNormalCurveDef;
		/// <summary>
		/// NaN marks a bin width that is not set. ShouldSerialize tests it with double.IsNaN
		/// because NaN never compares equal to itself, and Reset restores NaN.
		/// </summary>
		private double m_HistogramBinWidth = double.NaN;
		private const HistogramAppearance _HistogramAppearanceDef = HistogramAppearance.Bar;
		private HistogramAppearance _HistogramAppearance = _HistogramAppearanceDef;
		private const bool _HistogramCumulativeModeDef = false;
		private bool m_HistogramCumulativeMode = _HistogramCumulativeModeDef;

		#endregion

		#endregion 

		#region * ShouldSerialize

		internal bool ShouldSerializeClusterSize()
		{
			// True only when a cluster size exists and differs from an absolute 70 in either part;
			// for example, a percentage of 70 or an absolute 80 is written, while null or an
			// absolute 70 is not.
			return _clusterSize != null && (_clusterSize.SizeType != ElementSizeType.Absolute || _clusterSize.Value != _clusterSizeDef);
		}

		internal void ResetClusterSize()
		{
			// A new instance replaces the old one instead of editing it, so an ElementSize handed
			// out earlier by the ClusterSize getter is left as it was.
			_clusterSize = new ElementSize() { SizeType = ElementSizeType.Absolute, Value = _clusterSizeDef };
		}

		internal virtual bool ShouldSerialize()
		{
			// True when at least one option differs from its default; the bin width counts as set
			// whenever it is not NaN.
			return ShouldSerializeClusterSize()
				|| _interpolateNulls != _interpolateNullsDef
				|| _bubbleMinSize != _bubbleMinSizeDef
				|| _bubbleMaxSize != _bubbleMaxSizeDef
				|| _HistogramNormalCurve != _HistogramNormalCurveDef
				|| !double.IsNaN(m_HistogramBinWidth)
				|| _HistogramAppearance != _HistogramAppearanceDef
				|| m_HistogramCumulativeMode != _HistogramCumulativeModeDef;
		}

		#endregion

		#region Reset

		internal virtual void Reset()
		{
			// Sets every option back to the value its initializer gives, without calling
			// OnPropertyChanged.
			ResetClusterSize();
			_interpolateNulls = _interpolateNullsDef;
			_bubbleMinSize = _bubbleMinSizeDef;
			_bubbleMaxSize = _bubbleMaxSizeDef;
			_HistogramNormalCurve = _HistogramNormalCurveDef;
			m_HistogramBinWidth = double.NaN;
			_HistogramAppearance = _HistogramAppearanceDef;
			m_HistogramCumulativeMode = _HistogramCumulativeModeDef;
		}

		#endregion

		#region ** serialization

		#region *** properties table

		/// <summary>
		/// A single static table is shared by every ChartOptions instance, since it holds only
		/// property names and delegates.
		/// </summary>
		internal override IC1PropsTable GetPropsTable() { return PropsTable; }
		static readonly OptionsPropsTable PropsTable = new OptionsPropsTable();
		class OptionsPropsTable : C1PropsTable<ChartOptions>
		{
			// common
			static readonly string InterpolateNullsProp = "InterpolateNulls";
			static readonly string ClusterSizeProp = "ClusterSize";
			static readonly string BubbleMinSizeProp = "BubbleMinSize";
			static readonly string BubbleMaxSizeProp = "BubbleMaxSize";
			// histogram
			static readonly string HistogramNormalCurveProp = "HistogramNormalCurve";
			static readonly string HistogramBinWidthProp = "HistogramBinWidth";
			static readonly string HistogramAppearanceProp = "HistogramAppearance";
			static readonly string HistogramCumulativeModeProp = "HistogramCumulativeMode";

			/// <summary>
			/// Each entry pairs a writer, which receives the option's current value and its
			/// default, with a reader that assigns straight into the backing field.
			/// </summary>
			public OptionsPropsTable()
			{
				#region common

				RegisterProp(InterpolateNullsProp,
					delegate(C1WriterBase w, ChartOptions o) { w.WriteBool(InterpolateNullsProp, o._interpolateNulls, _interpolateNullsDef); },
					delegate(C1ReaderBase r, ChartOptions o) { o._interpolateNulls = r.ReadBool(); });
				RegisterProp(BubbleMinSizeProp,
					delegate(C1WriterBase w, ChartOptions o) { w.WriteDouble(BubbleMinSizeProp, o._bubbleMinSize, _bubbleMinSizeDef); },
					delegate(C1ReaderBase r, ChartOptions o) { o._bubbleMinSize = r.ReadDouble(); });
				RegisterProp(BubbleMaxSizeProp,
					delegate(C1WriterBase w, ChartOptions o) { w.WriteDouble(BubbleMaxSizeProp, o._bubbleMaxSize, _bubbleMaxSizeDef); },
					delegate(C1ReaderBase r, ChartOptions o) { o._bubbleMaxSize = r.ReadDouble(); });
				// ClusterSize is written only when ShouldSerializeClusterSize is true. The reader
				// passes the field by ref, so ReadStruct can fill or replace the instance this
				// object holds.
				RegisterProp(ClusterSizeProp,
					delegate(C1WriterBase w, ChartOptions o) { if(o.ShouldSerializeClusterSize()) w.WriteStruct(ClusterSizeProp, o._clusterSize); },
					delegate(C1ReaderBase r, ChartOptions o) { r.ReadStruct(ref o._clusterSize); });

				#endregion
				#region histogram

				RegisterProp(HistogramNormalCurveProp,
					delegate(C1WriterBase w, ChartOptions o) { w.WriteBool(HistogramNormalCurveProp, o._HistogramNormalCurve, _HistogramNormalCurveDef); },
					delegate(C1ReaderBase r, ChartOptions o) { o._HistogramNormalCurve = r.ReadBool(); });
				// The default passed for the bin width is NaN, the same marker that means not set.
				RegisterProp(HistogramBinWidthProp,
					delegate(C1WriterBase w, ChartOptions o) { w.WriteDouble(HistogramBinWidthProp, o.m_HistogramBinWidth, double.NaN); },
					delegate(C1ReaderBase r, ChartOptions o) { o.m_HistogramBinWidth = r.ReadDouble(); });
				RegisterProp(HistogramAppearanceProp,
					delegate(C1WriterBase w, ChartOptions o) { w.WriteEnum<HistogramAppearance>(HistogramAppearanceProp, o._HistogramAppearance, _HistogramAppearanceDef); },
					delegate(C1ReaderBase r, ChartOptions o) { o._HistogramAppearance = r.ReadEnum<HistogramAppearance>(); });
				RegisterProp(HistogramCumulativeModeProp,
					delegate(C1WriterBase w, ChartOptions o) { w.WriteBool(HistogramCumulativeModeProp, o.m_HistogramCumulativeMode, _HistogramCumulativeModeDef); },
					delegate (C1ReaderBase r, ChartOptions o) { o.m_HistogramCumulativeMode = r.ReadBool(); });
				#endregion
			}
		}

		#endregion

		#region *** Assign

		public override void AssignFrom(object source)
		{
			// The cast requires a ChartOptions source: any other type fails the cast, and null
			// fails at the first field access. Owner is not copied, so the target stays attached
			// to its own field.
			ChartOptions co = (ChartOptions)source;
			this._bubbleMinSize = co._bubbleMinSize;
			this._bubbleMaxSize = co._bubbleMaxSize;
			this._interpolateNulls = co._interpolateNulls;
			// The ElementSize is copied into a new instance, so the two objects do not share it.
			this._clusterSize = co._clusterSize == null ? null : new ElementSize() { SizeType = co._clusterSize.SizeType, Value = co._clusterSize.Value };
			this._HistogramNormalCurve = co._HistogramNormalCurve;
			this.m_HistogramBinWidth = co.m_HistogramBinWidth;
			this._HistogramAppearance = co._HistogramAppearance;
			this.m_HistogramCumulativeMode = co.m_HistogramCumulativeMode;
		}

		public override object CreateSame()
		{
			// The new instance has a null Owner, and AssignFrom does not copy owners, so its
			// setters notify no field until Owner is set.
			return new ChartOptions(null);
		}

		#endregion

		/// <summary>
		/// Copies options from the <see cref="ChartOptions"/> into the <see cref="C1.Win.Document.FlexChart.ChartOptions"/> .
		/// </summary>
		/// <param name="dst">The object, into which options must be copied.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void CopyTo(C1.Win.Document.FlexChart.ChartOptions dst)
		{
			// dst must be non-null, and its ClusterSize must already exist, because only that
			// object's SizeType and Value are set; dst keeps its own ElementSize instance.
			dst.BubbleMaxSize = _bubbleMaxSize;
			dst.BubbleMinSize = _bubbleMinSize;
			// A null cluster size is sent as the default, an absolute 70.
			if (_clusterSize == null)
			{
				dst.ClusterSize.SizeType = ElementSizeType.Absolute;
				dst.ClusterSize.Value = _clusterSizeDef;
			}
			else
			{
				dst.ClusterSize.SizeType = _clusterSize.SizeType;
				dst.ClusterSize.Value  = _clusterSize.Value;
			}


			dst.InterpolateNulls = _interpolateNulls;
			dst.HistogramNormalCurve = _HistogramNormalCurve;
			dst.HistogramBinWidth = m_HistogramBinWidth;
			dst.HistogramAppearance = _HistogramAppearance;
			dst.HistogramCumulativeMode = m_HistogramCumulativeMode;
		}

		#endregion

		#region ** public properties

		public override FlexChartFieldBase Field
		{
			// The cast expects the owner, when set, to be a FlexChartFieldBase, which is what the
			// constructor assigns.
			get { return (FlexChartFieldBase)Owner; }
		}

		#region  ** prorperty accessors

		#region *** common
		[DefaultValue(_interpolateNullsDef)]
		public bool InterpolateNulls
		{
			get { return _interpolateNulls; }
			set
			{
				// Each setter returns early on an unchanged value, so OnPropertyChanged fires only
				// when a value actually changes.
				if (_interpolateNulls == value)
					return;
				_interpolateNulls = value;
				OnPropertyChanged();
			}
		}
		/// <summary>
		/// There is no DefaultValue attribute here, because ElementSize is an object;
		/// ShouldSerializeClusterSize and ResetClusterSize hold the default logic for this
		/// property.
		/// </summary>
		public ElementSize ClusterSize
		{
			get { return _clusterSize; }
			set
			{
				// The given object itself is stored, not copied. Null is accepted and is treated
				// as the default by ShouldSerializeClusterSize and CopyTo.
				if (_clusterSize == value)
					return;
				_clusterSize = value;
				OnPropertyChanged();
			}
		}
		[DefaultValue(_bubbleMinSizeDef)]
		public double BubbleMinSize
		{
			get { return _bubbleMinSize; }
			set
			{
				if (_bubbleMinSize == value)
					return;
				_bubbleMinSize = value;
				OnPropertyChanged();
			}
		}
		[DefaultValue(_bubbleMaxSizeDef)]
		public double BubbleMaxSize
		{
			get { return _bubbleMaxSize; }
			set
			{
				if (_bubbleMaxSize == value)
					return;
				_bubbleMaxSize = value;
				OnPropertyChanged();
			}
		}
		#endregion

		#region histogram

		[DefaultValue(_HistogramNormalCurveDef)]
		public bool HistogramNormalCurve
		{
			get { return _HistogramNormalCurve; }
			set
			{
				if (_HistogramNormalCurve == value)
					return;
				_HistogramNormalCurve = value;
				OnPropertyChanged();
			}
		}
		/// <summary>
		/// The designer default is NaN, the same marker the field starts with and Reset restores.
		/// </summary>
		[DefaultValue(double.NaN)]
		public double HistogramBinWidth
		{
			get { return m_HistogramBinWidth; }
			set
			{
				if (m_HistogramBinWidth == value)
					return;
				m_HistogramBinWidth = value;
				OnPropertyChanged();
			}
		}
		[DefaultValue(_HistogramAppearanceDef)]
		public HistogramAppearance HistogramAppearance
		{
			get { return _HistogramAppearance; }
			set
			{
				if (_HistogramAppearance == value)
					return;
				_HistogramAppearance = value;
				OnPropertyChanged();
			}
		}
		[DefaultValue(_HistogramCumulativeModeDef)]
		public bool HistogramCumulativeMode
		{
			get { return m_HistogramCumulativeMode; }
			set
			{
				if (m_HistogramCumulativeMode == value)
					return;
				m_HistogramCumulativeMode = value;
				OnPropertyChanged();
			}
		}
		#endregion

		#endregion <- end accessors

		#endregion
	}
}
