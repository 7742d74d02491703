/*
 * Holds the contour and zone settings of a 3D chart group: whether contours and zones are drawn,
 * the contour and zone methods, the number of levels and whether level spacing is distributed
 * automatically. Each setter ignores an unchanged value and otherwise stores it and raises a
 * property-changed notification. IsDefault compares every field with its default constant, and
 * AssignFrom copies all six fields from another contour. A static props table maps the name
 * constants to writer and reader delegates used for serialization.
 */
using System.ComponentModel;
using System.Drawing.Design;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Defines 3D chart contouring and zoning settings.
	/// </summary>
	public class Chart3DContour : ChartObject
	{
		/// <summary>
		/// These names double as notification names and as keys in the props table, so changing one
		/// changes both.
		/// </summary>
		private const string autoDistribution = "AutoDistribution";
		private const string contourMethod = "ContourMethod";
		private const string isContoured = "IsContoured";
		private const string isZoned = "IsZoned";
		private const string numLevels = "NumLevels";
		private const string zoneMethod = "ZoneMethod";

		/// <summary>
		/// The field initializers below use these constants, so a freshly built contour matches its
		/// defaults, and IsDefault and the writers compare against the same values.
		/// </summary>
		private const bool _DefAutoDist = true;
		private const Chart3DContourMethod _DefContourMethod = Chart3DContourMethod.Default;
		private const bool _DefIsContoured = false;
		private const bool _DefIsZoned = false;
		private const int _DefNumLevels = 10;
		private const Chart3DZoneMethod _DefZoneMethod = Chart3DZoneMethod.Contours;

		private bool _AutoDist = _DefAutoDist;
		private Chart3DContourMethod _ContourMethod = _DefContourMethod;
		private bool _IsContoured = _DefIsContoured;
		private bool _IsZoned = _DefIsZoned;
		private int _NumLevels = _DefNumLevels;
		private Chart3DZoneMethod _ZoneMethod = _DefZoneMethod;

		private Chart3DGroup _Chart3DGroup;

		/// <summary>
		/// Only the owning group is stored; this class has no collection to create or subscribe to.
		/// </summary>
		internal Chart3DContour(Chart3DGroup data)
		{
			_Chart3DGroup = data;
		}

		internal Chart3DGroup Group
		{
			get
			{
				return _Chart3DGroup;
			}
		}

		/// <summary>
		/// Indicates whether to use a linear distribution table to determine the spacing of contour levels. 
		/// If true, the chart automatically generates linear distribution table using <see cref="NumLevels"/> property.
		/// </summary>
		[
		C1Description("Chart3DContour.AutoDistribution", "Indicates whether to use a linear distribution table to determine the spacing of contour levels. If true, the chart automatically generates linear distribution table using NumLevels property."),
		DefaultValue(_DefAutoDist),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		internal bool AutoDistribution
		{
			get
			{
				return _AutoDist;
			}
			set
			{
				if (_AutoDist == value)
					return;
				_AutoDist = value;
				// This literal equals the autoDistribution constant; if either were changed alone,
				// the notification name and the serialized key would no longer match.
				OnPropertyChanged("AutoDistribution");
			}
		}

		/// <summary>
		/// Indicates the contour method.
		/// </summary>
		[
		C1Description("Chart3DContour.ContourMethod", "The contour calculation method."),
		DefaultValue(_DefContourMethod),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public Chart3DContourMethod ContourMethod
		{
			get
			{
				return _ContourMethod;
			}
			set
			{
				// An equal value returns early, so no notification fires for a no-op assignment;
				// every setter here uses the same guard.
				if (_ContourMethod == value)
					return;
				_ContourMethod = value;
				OnPropertyChanged(contourMethod);
			}
		}

		/// <summary>
		/// Indicates whether the chart is contoured.
		/// </summary>
		[
		C1Description("Chart3DContour.IsContoured", "Indicates whether the chart is contoured."),
		DefaultValue(_DefIsContoured),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool IsContoured
		{
			get
			{
				return _IsContoured;
			}
			set
			{
				if (_IsContoured == value)
					return;
				_IsContoured = value;
				OnPropertyChanged(isContoured);
			}
		}

		/// <summary>
		/// Indicates whether the chart is zoned.
		/// </summary>
		[
		C1Description("Chart3DContour.IsZoned", "Indicates whether the chart is zoned."),
		DefaultValue(_DefIsZoned),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool IsZoned
		{
			get
			{
				return _IsZoned;
			}
			set
			{
				if (_IsZoned == value)
					return;
				_IsZoned = value;
				OnPropertyChanged(isZoned);
			}
		}

		/// <summary>
		/// Indicates the number of contour levels.
		/// </summary>
		[
		C1Description("Chart3DContour.NumLevels", "The number of contour levels."),
		DefaultValue(_DefNumLevels),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public int NumLevels
		{
			get
			{
				return _NumLevels;
			}
			set
			{
				// No range check applies: zero or negative counts are stored as given. Setting 10
				// on a new contour returns here with no notification, while 20 is stored, raises
				// NumLevels and makes IsDefault false.
				if (_NumLevels == value)
					return;
				_NumLevels = value;
				OnPropertyChanged(numLevels);
			}
		}

		/// <summary>
		/// Indicates the zone method.
		/// </summary>
		[
		C1Description("Chart3DContour.ZoneMethod", "The zone method."),
		DefaultValue(_DefZoneMethod),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public Chart3DZoneMethod ZoneMethod
		{
			get
			{
				return _ZoneMethod;
			}
			set
			{
				if (_ZoneMethod == value)
					return;
				_ZoneMethod = value;
				OnPropertyChanged(zoneMethod);
			}
		}

		internal override bool IsDefault
		{
			get
			{
				// True only when the base part is default and each of the six fields equals its
				// default constant.
				return base.IsDefault &&
					_AutoDist == _DefAutoDist &&
					_ContourMethod == _DefContourMethod &&
					_IsContoured == _DefIsContoured &&
					_IsZoned == _DefIsZoned &&
					_NumLevels == _DefNumLevels &&
					_ZoneMethod == _DefZoneMethod;
			}
		}

		/// <summary>
		/// Assigns the formatting properties from the object specified.
		/// </summary>
		/// <param name="source">The <see cref="ChartObject"/> instance to assign formatting properties from.</param>
		public override void AssignFrom(ChartObject source)
		{
			// Base properties are copied before the type check, so a source of another ChartObject
			// type still transfers those before the early return.
			base.AssignFrom(source);
			Chart3DContour contour = source as Chart3DContour;
			if (contour == null)
				return;
			// Fields are assigned directly instead of through the setters, so no property-changed
			// notification fires even when values differ.
			_AutoDist = contour._AutoDist;
			_ContourMethod = contour._ContourMethod;
			_IsContoured = contour._IsContoured;
			_IsZoned = contour._IsZoned;
			_NumLevels = contour._NumLevels;
			_ZoneMethod = contour._ZoneMethod;
		}

		/// <summary>
		/// A single table is shared by all contours; its delegates take the contour as a parameter.
		/// </summary>
		private static readonly ContourPropsTable _Table = new ContourPropsTable();
		internal override IC1PropsTable GetPropsTable()
		{
			return _Table;
		}

		class ContourPropsTable : C1PropsTable<Chart3DContour>
		{
			public ContourPropsTable()
			{
				// Each writer receives the field's default constant with its current value, and
				// each reader writes the field directly, bypassing the setter and its
				// notification.
				RegisterProp(contourMethod,
					delegate(C1WriterBase w, Chart3DContour o) { w.WriteEnum(contourMethod, o._ContourMethod, _DefContourMethod); },
					delegate(C1ReaderBase r, Chart3DContour o) { o._ContourMethod = r.ReadEnum<Chart3DContourMethod>(); });
				RegisterProp(zoneMethod,
					delegate(C1WriterBase w, Chart3DContour o) { w.WriteEnum(zoneMethod, o._ZoneMethod, _DefZoneMethod); },
					delegate(C1ReaderBase r, Chart3DContour o) { o._ZoneMethod = r.ReadEnum<Chart3DZoneMethod>(); });
				RegisterProp(autoDistribution,
					delegate(C1WriterBase w, Chart3DContour o) { w.WriteBool(autoDistribution, o._AutoDist, _DefAutoDist); },
					delegate(C1ReaderBase r, Chart3DContour o) { o._AutoDist = r.ReadBool(); });
				RegisterProp(isContoured,
					delegate(C1WriterBase w, Chart3DContour o) { w.WriteBool(isContoured, o._IsContoured, _DefIsContoured); },
					delegate(C1ReaderBase r, Chart3DContour o) { o._IsContoured = r.ReadBool(); });
				RegisterProp(isZoned,
					delegate(C1WriterBase w, Chart3DContour o) { w.WriteBool(isZoned, o._IsZoned, _DefIsZoned); },
					delegate(C1ReaderBase r, Chart3DContour o) { o._IsZoned = r.ReadBool(); });
				// A level count read from storage goes straight into the field, with no range
				// check and no notification.
				RegisterProp(numLevels,
					delegate(C1WriterBase w, Chart3DContour o) { w.WriteInt(numLevels, o._NumLevels, _DefNumLevels); },
					delegate(C1ReaderBase r, Chart3DContour o) { o._NumLevels = r.ReadInt(); });
			}
		}
	}
}
