/*
 * Holds the bar settings of a 3D chart group: column and row format, column and row width, the Z
 * origin and a collection of bar colors. Each setter stores a changed value and raises a
 * property-changed notification under the matching name constant, and any change to the colors
 * collection is reported under "Colors". IsDefault compares every field with its default constant.
 * A static props table ties the same name constants to writer and reader delegates, so each name
 * is both a notification name and a serialized key.
 */
using System.ComponentModel;
using System.Drawing.Design;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Defines bar settings for a 3D chart.
	/// </summary>
	public class Chart3DBar : ChartObject
	{
		/// <summary>
		/// These names go to OnPropertyChanged and serve as keys in the props table, so renaming
		/// one changes both the notification and the stored key.
		/// </summary>
		private const string clr = "Colors";
		private const string colFormat = "ColumnFormat";
		private const string colWidth = "ColumnWidth";
		private const string origin = "Origin";
		private const string rowFormat = "RowFormat";
		private const string rowWidth = "RowWidth";

		/// <summary>
		/// IsDefault checks against these defaults, and each writer gets one alongside the current
		/// value; the field initializers below must stay equal to them for a new bar to report
		/// itself as default.
		/// </summary>
		private const Chart3DBarFormat _DefColFormat = Chart3DBarFormat.Fixed;
		private const float _DefColWidth = 80;
		private const double _DefOrigin = 0;
		private const Chart3DBarFormat _DefRowFormat = Chart3DBarFormat.Fixed;
		private const float _DefRowWidth = 80;

		private Chart3DBarFormat _ColFormat = Chart3DBarFormat.Fixed;
		private float _ColWidth = 80;
		private double _Origin = 0;
		private Chart3DBarFormat _RowFormat = Chart3DBarFormat.Fixed;
		private float _RowWidth = 80;

		/// <summary>
		/// Created once in InitExtend and never replaced, so the handler attached there stays
		/// attached for the bar's lifetime.
		/// </summary>
		private Chart3DBarColorsCollection _Colors;

		private Chart3DGroup _Chart3DGroup;

		/// <summary>
		/// InitExtend must run here because Colors, IsDefault, AssignFrom and the serializer all
		/// dereference _Colors.
		/// </summary>
		internal Chart3DBar(Chart3DGroup data)
		{
			_Chart3DGroup = data;

			InitExtend();
		}

		void InitExtend()
		{
			_Colors = new Chart3DBarColorsCollection();
			// Any add, remove or reset in the colors collection surfaces as a change of the Colors
			// property, the same way each setter reports its own property.
			_Colors.CollectionChanged += (s, e) => { OnPropertyChanged(clr); };
		}

		internal Chart3DGroup Group
		{
			get
			{
				return _Chart3DGroup;
			}
		}

		/// <summary>
		/// Contains the collection of <see cref="Chart3DBarColor"/> objects that determine 
		/// the colors of the bars.
		/// </summary>
		[
		C1Description("Chart3DBar.Colors", "The collection of Chart3DBarColor objects."),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public Chart3DBarColorsCollection Colors
		{
			get
			{
				return _Colors;
			}
		}

		/// <summary>
		/// An empty collection counts as default and is not written; one color or more makes the
		/// bar non-default.
		/// </summary>
		private bool ShouldSerializeColors()
		{
			return _Colors.Count > 0;
		}

		/// <summary>
		/// Indicates the column format.
		/// </summary>
		[
		C1Description("Chart3DBar.ColumnFormat", "The column format."),
		DefaultValue(_DefColFormat),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public Chart3DBarFormat ColumnFormat
		{
			get
			{
				return _ColFormat;
			}
			set
			{
				// An equal value returns early so a no-op assignment raises no notification; every
				// setter in this class uses the same guard.
				if (_ColFormat == value)
					return;
				_ColFormat = value;
				OnPropertyChanged(colFormat);
			}
		}

		/// <summary>
		/// Indicates the width of the columns. Measured as a percentage of the total amount of space available.
		/// </summary>
		[
		C1Description("Chart3DBar.ColumnWidth", "The column width, measured as a percentage of the total amount of space available."),
		DefaultValue(_DefColWidth),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public float ColumnWidth
		{
			get
			{
				return _ColWidth;
			}
			set
			{
				// The float comparison is exact: setting 80 on a new bar returns here and raises
				// nothing, while 60 is stored, raises ColumnWidth and makes IsDefault false.
				if (_ColWidth == value)
					return;
				_ColWidth = value;
				OnPropertyChanged(colWidth);
			}
		}

		/// <summary>
		/// Indicates the Z-origin of the Bar chart. Defines the Z-value from which bars are filled.
		/// </summary>
		[
		C1Description("Chart3DBar.Origin", "The origin of Z-axis for the bar chart. Defines the Z-value from which bars are filled."),
		DefaultValue(_DefOrigin),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public double Origin
		{
			get
			{
				return _Origin;
			}
			set
			{
				// No range check applies, so any double, including a negative one, is stored as
				// given.
				if (_Origin == value)
					return;
				_Origin = value;
				OnPropertyChanged(origin);
			}
		}

		/// <summary>
		/// Indicates the row format.
		/// </summary>
		[
		C1Description("Chart3DBar.RowFormat", "The row format."),
		DefaultValue(_DefRowFormat),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public Chart3DBarFormat RowFormat
		{
			get
			{
				return _RowFormat;
			}
			set
			{
				if (_RowFormat == value)
					return;
				
				_RowFormat = value;
				OnPropertyChanged(rowFormat);
			}
		}

		/// <summary>
		/// Indicates the width of the rows. 
		/// Measured as a percentage of the total amount of space available
		/// </summary>
		[
		C1Description("Chart3DBar.RowWidth", "The row width, measured as a percentage of the total amount of space available."),
		DefaultValue(_DefRowWidth),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public float RowWidth
		{
			get
			{
				return _RowWidth;
			}
			set
			{
				if (_RowWidth == value)
					return;
				_RowWidth = value;
				OnPropertyChanged(rowWidth);
			}
		}

		internal override bool IsDefault
		{
			get
			{
				// True only when the base part is default, Colors is empty and each scalar field
				// equals its default constant.
				return base.IsDefault &&
					!ShouldSerializeColors() &&
					_ColFormat == _DefColFormat &&
					_ColWidth == _DefColWidth &&
					_Origin == _DefOrigin &&
					_RowFormat == _DefRowFormat &&
					_RowWidth == _DefRowWidth;
			}
		}

		/// <summary>
		/// Assigns the formatting properties from the object specified.
		/// </summary>
		/// <param name="source">The <see cref="ChartObject"/> instance to assign formatting properties from.</param>
		public override void AssignFrom(ChartObject source)
		{
			// Base properties are copied first, so a source of another ChartObject type still
			// transfers those before the early return below.
			base.AssignFrom(source);
			Chart3DBar bar = source as Chart3DBar;
			if (bar == null)
				return;
			_Colors.AssignFrom(bar._Colors);
			// Fields are assigned directly rather than through the setters, so no property-changed
			// notification fires for these values.
			_ColFormat = bar._ColFormat;
			_ColWidth = bar._ColWidth;
			_Origin = bar._Origin;
			_RowFormat = bar._RowFormat;
			_RowWidth = bar._RowWidth;
		}

		/// <summary>
		/// A single table is shared by all bars; its delegates take the bar as a parameter.
		/// </summary>
		private static readonly BarPropsTable _Table = new BarPropsTable();
		internal override IC1PropsTable GetPropsTable()
		{
			return _Table;
		}

		class BarPropsTable : C1PropsTable<Chart3DBar>
		{
			public BarPropsTable()
			{
				// Colors is written only when non-empty, and reading loads items into the existing
				// collection, so the handler attached in InitExtend stays in place.
				RegisterProp(clr,
					delegate(C1WriterBase w, Chart3DBar o) { if (o.ShouldSerializeColors()) { w.WriteCollection(clr, o._Colors, false, false, false, true); } },
					delegate(C1ReaderBase r, Chart3DBar o) { r.ReadCollection(o._Colors); });
				// Each scalar writer receives its default constant with the value; each reader
				// assigns the field directly, skipping setter notifications.
				RegisterProp(colFormat,
					delegate(C1WriterBase w, Chart3DBar o) { w.WriteEnum(colFormat, o._ColFormat, _DefColFormat); },
					delegate(C1ReaderBase r, Chart3DBar o) { o._ColFormat = r.ReadEnum<Chart3DBarFormat>(); });
				RegisterProp(rowFormat,
					delegate(C1WriterBase w, Chart3DBar o) { w.WriteEnum(rowFormat, o._RowFormat, _DefRowFormat); },
					delegate(C1ReaderBase r, Chart3DBar o) { o._RowFormat = r.ReadEnum<Chart3DBarFormat>(); });
				RegisterProp(colWidth,
					delegate(C1WriterBase w, Chart3DBar o) { w.WriteFloat(colWidth, o._ColWidth, _DefColWidth); },
					delegate(C1ReaderBase r, Chart3DBar o) { o._ColWidth = r.ReadFloat(); });
				RegisterProp(rowWidth,
					delegate(C1WriterBase w, Chart3DBar o) { w.WriteFloat(rowWidth, o._RowWidth, _DefRowWidth); },
					delegate(C1ReaderBase r, Chart3DBar o) { o._RowWidth = r.ReadFloat(); });
				RegisterProp(origin,
					delegate(C1WriterBase w, Chart3DBar o) { w.WriteDouble(origin, o._Origin, _DefOrigin); },
					delegate(C1ReaderBase r, Chart3DBar o) { o._Origin = r.ReadDouble(); });
			}
		}
	}
}
