using System.ComponentModel;

using C1.Win.Document.Serialization;
using C1.Win.FlexReport.Design;
using C1.Win.Interop;

namespace C1.Win.FlexReport.Chart
{
	#region ChartPolar

	/// <summary>
	/// Represents polar chart settings.
	/// </summary>
	public class ChartPolar : ChartObject
	{
		#region Propery name constants
		/// <summary>
		/// These names are both the keys written to report files and the names passed to change
		/// notification. Renaming one breaks loading files saved under the old key.
		/// </summary>
		private const string DegreesProp = "Degrees";
		private const string StartProp = "Start";
		private const string PiRatioAnnotationProp = "PiRatioAnnotation";
		#endregion

		#region Default property value constants
		/// <summary>
		/// Each default feeds DefaultValue, IsDefault and the serialization table. The field
		/// initializers below must hold the same values, or a new instance would not report
		/// IsDefault.
		/// </summary>
		private const bool DegreesDefault = true;
		private const bool PiRatioAnnotationDefault = true;
		private const double StartDefault = 0;
		#endregion

		#region Fields
		private bool _degrees = true;		//True
		private double _start;				//0
		private bool _piratioannotation = true;
		private Chart2DGroup _chart;
		#endregion

		/// <summary>
		/// The owning group is set only here and never reassigned.
		/// </summary>
		internal ChartPolar(Chart2DGroup chart)
		{
			_chart = chart;
		}

		internal Chart2DGroup Group
		{
			get { return _chart; }
		}

	#region Public Properties

		/// <summary>
		/// Gets or sets a value that determines whether the Start value is specified in Degrees or Radians.
		/// </summary>
		[
		C1Description("ChartPolar.Degrees", "Specifies whether the Start value is specified in degrees or radians."),
		DefaultValue(DegreesDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool Degrees
		{
			get
			{
				return _degrees;
			}

			set
			{
				// Assigning the current value raises no notification.
				if (_degrees == value)
					return;

				// Start keeps its stored number when the unit changes. Nothing here converts it
				// between degrees and radians.
				_degrees = value;
				OnPropertyChanged(DegreesProp);
			}
		}

		/// <summary>
		/// Gets or sets the starting angle, measured counter-clockwise from the 12 o'clock position, to use for plotting polar charts.
		/// </summary>
		[
		C1Description("ChartPolar.Start", "The starting angle, measured counter-clockwise from the 12 o'clock position."),
		DefaultValue(StartDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public double Start
		{
			get
			{
				return _start;
			}

			set
			{
				// Exact double comparison. NaN never equals itself, so assigning NaN notifies
				// every time.
				if (_start == value)
					return;

				_start = value;
				OnPropertyChanged(StartProp);
			}
		}

		/// <summary>
		/// Gets or sets a value that determines whether Polar charts measured in radians should be annotated with Pi ratios.  This property has no affect if the Degrees property is set to True.
		/// </summary>
		[
		C1Description("ChartPolar.PiRatioAnnotation", "Specifies whether polar charts measured in radians should be annotated with Pi ratios."),
		DefaultValue(PiRatioAnnotationDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool PiRatioAnnotation
		{
			get
			{
				return _piratioannotation;
			}

			set
			{
				if (_piratioannotation == value)
					return;

				_piratioannotation = value;
				OnPropertyChanged(PiRatioAnnotationProp);
			}
		}
		#endregion

		#region Static Serialization Table

		/// <summary>
		/// Built once into ms_propDict and shared by all instances. Readers assign fields directly,
		/// so loading a report raises no OnPropertyChanged.
		/// </summary>
		private class ChartPolarProps : C1PropsTable<ChartPolar>
		{
			public ChartPolarProps()
			{
				RegisterProp(DegreesProp,
					(w, o) => w.WriteBool(DegreesProp, o._degrees, DegreesDefault),
					(r, o) => o._degrees = r.ReadBool());
				RegisterProp(StartProp,
					(w, o) => w.WriteDouble(StartProp, o._start, StartDefault),
					(r, o) => o._start = r.ReadDouble());
				RegisterProp(PiRatioAnnotationProp,
					(w, o) => w.WriteBool(PiRatioAnnotationProp, o._piratioannotation, PiRatioAnnotationDefault),
					(r, o) => o._piratioannotation = r.ReadBool());
			}
		}

		private static readonly ChartPolarProps ms_propDict = new ChartPolarProps();

		#endregion

		/// <summary>
		/// Start is compared exactly, so -0.0 counts as default and NaN never does.
		/// </summary>
		internal override bool IsDefault
		{
			get
			{
				return base.IsDefault
					&& _degrees == DegreesDefault
					&& _start == StartDefault
					&& _piratioannotation == PiRatioAnnotationDefault;
			}
		}

		/// <summary>
		/// Fields are copied directly, so the copy raises no change notifications. A source of
		/// another ChartObject type copies only the base state.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			ChartPolar src = source as ChartPolar;

			if(src == null)
				return;

			this._degrees = src._degrees;
			this._start = src._start;
			this._piratioannotation = src._piratioannotation;
		}

		internal override IC1PropsTable GetPropsTable()
		{
			return ms_propDict;
		}
	}

	#endregion

	#region ChartRadar

	/// <summary>
	/// Represents radar chart settings.
	/// </summary>
	public class ChartRadar : ChartObject
	{
		#region Propery name constants
		/// <summary>
		/// These match the ChartPolar keys for Degrees and Start. Each class registers its own
		/// table, so the keys do not clash.
		/// </summary>
		private const string DegreesProp = "Degrees";
		private const string StartProp = "Start";
		private const string FilledProp = "Filled";
		private const string FlatGridLinesProp = "FlatGridLines";
		#endregion

		#region Default property value constants
		private const bool DegreesDefault = true;
		private const double StartDefault = 0;
		private const bool FilledDefault = false;
		private const bool FlatGridLinesDefault = false;
		#endregion

		#region Fields
		/// <summary>
		/// Initializers must match the defaults above so that a new instance reports IsDefault.
		/// </summary>
		private bool _degrees = true;		//True
		private double _start;			//0
		private bool _filled;					//False
		private bool _flatgridlines;			//False
		private Chart2DGroup _chart;
		#endregion

		internal ChartRadar(Chart2DGroup chart)
		{
			_chart = chart;
		}

		internal Chart2DGroup Group
		{
			get { return _chart; }
		}

	#region Public Properties

		/// <summary>
		/// Gets or sets a value that determines whether the Start value is specified in Degrees or Radians.
		/// </summary>
		[
		C1Description("ChartRadar.Degrees", "Specifies whether the Start value is specified in degrees or radians."),
		DefaultValue(DegreesDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool Degrees
		{
			get
			{
				return _degrees;
			}

			set
			{
				if (_degrees == value)
					return;

				_degrees = value;
				OnPropertyChanged(DegreesProp);
			}
		}

		/// <summary>
		/// Gets or sets a value that specifies the starting angle, measured counter-clockwise from the 12 o'clock position, to use for plotting Radar charts.
		/// </summary>
		[
		C1Description("ChartRadar.Start", "The starting angle, measured counter-clockwise from the 12 o'clock position."),
		DefaultValue(StartDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public double Start
		{
			get
			{
				return _start;
			}

			set
			{
				// As in ChartPolar, NaN never compares equal and notifies on every assignment.
				if (_start == value)
					return;

				_start = value;
				OnPropertyChanged(StartProp);
			}
		}

		/// <summary>
		/// Gets or sets a value that determines whether Radar charts should be filled.
		/// </summary>
		[
		C1Description("ChartRadar.Filled", "Specifies whether Radar charts should be filled."),
		DefaultValue(FilledDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool Filled
		{
			get
			{
				return _filled;
			}

			set
			{
				if (_filled == value)
					return;

				_filled = value;
				OnPropertyChanged(FilledProp);
			}
		}

		/// <summary>
		/// Gets or sets a value that determines whether Radar charts should use flat Y coordinate gridlines.
		/// </summary>
		[
		C1Description("ChartRadar.FlatGridLines", "Specifies whether Radar charts should use flat Y coordinate gridlines."),
		DefaultValue(FlatGridLinesDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool FlatGridLines
		{
			get
			{
				return _flatgridlines;
			}

			set
			{
				if (_flatgridlines == value)
					return;

				_flatgridlines = value;
				OnPropertyChanged(FlatGridLinesProp);
			}
		}
		#endregion

		#region Static Serialization Table

		/// <summary>
		/// Readers set fields directly, bypassing the setters and their notifications.
		/// </summary>
		private class ChartRadarProps : C1PropsTable<ChartRadar>
		{
			public ChartRadarProps()
			{
				RegisterProp(DegreesProp,
					(w, o) => w.WriteBool(DegreesProp, o._degrees, DegreesDefault),
					(r, o) => o._degrees = r.ReadBool());
				RegisterProp(StartProp,
					(w, o) => w.WriteDouble(StartProp, o._start, StartDefault),
					(r, o) => o._start = r.ReadDouble());
				RegisterProp(FilledProp,
					(w, o) => w.WriteBool(FilledProp, o._filled, FilledDefault),
					(r, o) => o._filled = r.ReadBool());
				RegisterProp(FlatGridLinesProp,
					(w, o) => w.WriteBool(FlatGridLinesProp, o._flatgridlines, FlatGridLinesDefault),
					(r, o) => o._flatgridlines = r.ReadBool());
			}
		}

		private static readonly ChartRadarProps ms_propDict = new ChartRadarProps();
		#endregion

		internal override bool IsDefault
		{
			get
			{
				// Every serialized field must appear here, or an instance differing only in that
				// field would still report IsDefault.
				return base.IsDefault
					&& _degrees == DegreesDefault
					&& _start == StartDefault
					&& _filled == FilledDefault
					&& _flatgridlines == FlatGridLinesDefault;
			}
		}

		/// <summary>
		/// Direct field copy without notification. A source that is not a ChartRadar leaves these
		/// fields unchanged.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			ChartRadar src = source as ChartRadar;

			if (src == null)
				return;

			this._degrees = src._degrees;
			this._start = src._start;
			this._filled = src._filled;
			this._flatgridlines = src._flatgridlines;
		}

		internal override IC1PropsTable GetPropsTable()
		{
			return ms_propDict;
		}
	}

	#endregion
}
