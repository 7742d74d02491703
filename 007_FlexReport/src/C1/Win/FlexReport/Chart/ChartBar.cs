using System.ComponentModel;
using System.Drawing;

using C1.Win.Document.Serialization;
using C1.Win.Interop;
using C1.Win.FlexReport.Design;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Represents bar chart settings.
	/// </summary>
	public class ChartBar : ChartObject
	{
		#region Propery name constants
		/// <summary>
		/// These names are both the file keys and the change-notification names. Renaming one
		/// breaks reading reports saved with the old key.
		/// </summary>
		private const string AppearanceProp = "Appearance";
		private const string BarLineColorProp = "BarLineColor";
		private const string BarLinesProp = "BarLines";
		private const string BarLineThicknessProp = "BarLineThickness";
		private const string ClusterOverlapProp = "ClusterOverlap";
		private const string ClusterWidthProp = "ClusterWidth";
		private const string MixedStackingProp = "MixedStacking";
		private const string MultiRowProp = "MultiRow";
		#endregion

		#region Default property value constants
		/// <summary>
		/// Color is not a compile-time constant, so this is static readonly. BarLineColor therefore
		/// uses ShouldSerialize/Reset methods instead of a DefaultValue attribute.
		/// </summary>
		private static readonly Color BarLineColorDefault = C1Colors.Transparent;
		private const ChartBarAppearance AppearanceDefault = ChartBarAppearance.Default;
		private const bool BarLinesDefault = false;
		/// <summary>
		/// In twips: at 1440 twips per inch, 15 twips is 1/96 inch, which is one pixel at 96 DPI.
		/// </summary>
		private const double BarLineThicknessDefault = 15;
		private const int ClusterOverlapDefault = 0;
		private const int ClusterWidthDefault = 50;
		private const bool MixedStackingDefault = false;
		private const bool MultiRowDefault = false;
		#endregion

		#region Fields
		/// <summary>
		/// Initializers must equal the defaults above so that a new instance reports IsDefault.
		/// </summary>
		private ChartBarAppearance _appearance = ChartBarAppearance.Default;
		private Color _barline = C1Colors.Transparent;
		private bool _barlines;
		private double _barthickness = 15;
		private int _clusteroverlap;
		private int _clusterwidth = 50;
		private bool _mixedstacking;
		private bool _multirow;

		private Chart2DGroup _chart;
		#endregion

		internal ChartBar(Chart2DGroup chart)
		{
			_chart = chart;
		}

		internal Chart2DGroup Group
		{
			get { return _chart; }
		}

		#region Public Properties
		/// <summary>
		/// Gets or sets a value indicating what the bar appearance of a bar chart.
		/// </summary>
		[
		C1Description("ChartBar.Appearance", "The appearance of a bar chart."),
		DefaultValue(AppearanceDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public ChartBarAppearance Appearance
		{
			get
			{
				return _appearance;
			}

			set
			{
				if (_appearance == value)
					return;

				_appearance = value;
				OnPropertyChanged(AppearanceProp);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating color used to rendering BarLines indicated by the BarLines property (only applies to stacked bar and column charts).
		/// </summary>
		[
		C1Description("ChartBar.BarLineColor", "Color used to rendering BarLines indicated by the BarLines property (only applies to stacked bar and column charts)."),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public Color BarLineColor
		{
			get
			{
				return _barline;
			}

			set
			{
				// The same AreColorsEqual test is used here and in ShouldSerializeBarLineColor,
				// and through it in IsDefault. Change detection and default detection therefore
				// agree.
				if (C1Colors.AreColorsEqual(_barline, value))
					return;

				_barline = value;
				OnPropertyChanged(BarLineColorProp);
			}
		}
		/// <summary>
		/// The Windows Forms designer finds this method by name through reflection, so it may stay
		/// private. It replaces DefaultValue for the grid's bold/reset behaviour.
		/// </summary>
		private bool ShouldSerializeBarLineColor()
		{
			return !C1Colors.AreColorsEqual(_barline, BarLineColorDefault);
		}

		/// <summary>
		/// Goes through the setter, so resetting a non-default color raises a change notification,
		/// while resetting an already-default color raises none.
		/// </summary>
		private void ResetBarLineColor()
		{
			BarLineColor = BarLineColorDefault;
		}

		/// <summary>
		/// Gets or sets a value that determines whether 2D stacked Bar and Column charts render lines from common Series rectangles from one point to the next.
		/// </summary>
		[
		C1Description("ChartBar.BarLines", "Specifies whether 2D stacked bar and column charts render lines from common series rectangles from one point to the next."),
		DefaultValue(BarLinesDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool BarLines
		{
			get
			{
				return _barlines;
			}

			set
			{
				if (_barlines == value)
					return;

				_barlines = value;
				OnPropertyChanged(BarLinesProp);
			}
		}

		/// <summary>
		/// Gets or sets a value that indicates the thickness of bar lines indicated by the BarLines property, in twips.
		/// </summary>
		[
		C1Description("ChartBar.BarLineThickness", "Thickness of bar lines indicated by the BarLines property, in twips."),
		DefaultValue(BarLineThicknessDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All),
		TypeConverter(typeof(PageUnitConverter))
		]
		public double BarLineThickness
		{
			get
			{
				return _barthickness;
			}

			set
			{
				// Exact double comparison. Assigning NaN notifies every time, and such an instance
				// never reports IsDefault.
				if (_barthickness == value)
					return;

				_barthickness = value;
				OnPropertyChanged(BarLineThicknessProp);
			}
		}

		/// <summary>
		/// Gets or sets the percentage by which bar elements in the same cluster overlap.
		/// </summary>
		[
		C1Description("ChartBar.ClusterOverlap", "The percentage by which bar elements in the same cluster overlap."),
		DefaultValue(ClusterOverlapDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public int ClusterOverlap
		{
			get
			{
				return _clusteroverlap;
			}

			// Any int is stored as given. This class does not clamp it to a percentage range.
			set
			{
				if (_clusteroverlap == value)
					return;

				_clusteroverlap = value;
				OnPropertyChanged(ClusterOverlapProp);
			}
		}

		/// <summary>
		/// Gets or sets the percentage that each bar cluster occupies.
		/// </summary>
		[
		C1Description("ChartBar.ClusterWidth", "The percentage that each bar cluster occupies."),
		DefaultValue(ClusterWidthDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public int ClusterWidth
		{
			get
			{
				return _clusterwidth;
			}

			set
			{
				if (_clusterwidth == value)
					return;

				_clusterwidth = value;
				OnPropertyChanged(ClusterWidthProp);
			}
		}

		/// <summary>
		/// Gets or sets a value that determines whether bar charts with mixed positive and negative values display both stacks at each point.  Always True for 3D bars.
		/// </summary>
		[
		C1Description("ChartBar.MixedStacking", "Specifies whether bar charts with mixed positive and negative values display both stacks at each point. Always True for 3D bars."),
		DefaultValue(MixedStackingDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool MixedStacking
		{
			get
			{
				return _mixedstacking;
			}

			set
			{
				if (_mixedstacking == value)
					return;

				_mixedstacking = value;
				OnPropertyChanged(MixedStackingProp);
			}
		}

		/// <summary>
		/// Gets or sets a value that determines whether the 3D Bar chart is plotted using multiple rows.
		/// </summary>
		[
		C1Description("ChartBar.MultiRow", "Specifies whether the 3D bar chart is plotted using multiple rows."),
		DefaultValue(MultiRowDefault),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public bool MultiRow
		{
			get
			{
				return _multirow;
			}

			set
			{
				if (_multirow == value)
					return;

				_multirow = value;
				OnPropertyChanged(MultiRowProp);
			}
		}
		#endregion

		#region Static Serialization Table

		/// <summary>
		/// Readers assign fields directly, so loading raises no OnPropertyChanged. The color reader
		/// also skips the AreColorsEqual check.
		/// </summary>
		private class ChartBarProps : C1PropsTable<ChartBar>
		{
			public ChartBarProps()
			{
				RegisterProp(AppearanceProp,
					(w, o) => w.WriteEnum<ChartBarAppearance>(AppearanceProp, o._appearance, AppearanceDefault),
					(r, o) => o._appearance = r.ReadEnum<ChartBarAppearance>());
				RegisterProp(BarLineColorProp,
					(w, o) => w.WriteColor(BarLineColorProp, o._barline, BarLineColorDefault),
					(r, o) => o._barline = r.ReadColor());
				RegisterProp(BarLinesProp,
					(w, o) => w.WriteBool(BarLinesProp, o._barlines, BarLinesDefault),
					(r, o) => o._barlines = r.ReadBool());
				RegisterProp(MixedStackingProp,
					(w, o) => w.WriteBool(MixedStackingProp, o._mixedstacking, MixedStackingDefault),
					(r, o) => o._mixedstacking = r.ReadBool());
				RegisterProp(MultiRowProp,
					(w, o) => w.WriteBool(MultiRowProp, o._multirow, MultiRowDefault),
					(r, o) => o._multirow = r.ReadBool());
				RegisterProp(BarLineThicknessProp,
					(w, o) => w.WriteDouble(BarLineThicknessProp, o._barthickness, BarLineThicknessDefault),
					(r, o) => o._barthickness = r.ReadDouble());
				RegisterProp(ClusterOverlapProp,
					(w, o) => w.WriteInt(ClusterOverlapProp, o._clusteroverlap, ClusterOverlapDefault),
					(r, o) => o._clusteroverlap = r.ReadInt());
				RegisterProp(ClusterWidthProp,
					(w, o) => w.WriteInt(ClusterWidthProp, o._clusterwidth, ClusterWidthDefault),
					(r, o) => o._clusterwidth = r.ReadInt());
			}
		}

		/// <summary>
		/// One table per type, shared by every ChartBar instance.
		/// </summary>
		private static readonly ChartBarProps s_instance = new ChartBarProps();
		#endregion

		internal override bool IsDefault
		{
			get
			{
				// The color is tested through ShouldSerializeBarLineColor rather than ==, so it
				// uses the same equality as the designer.
				return base.IsDefault
					&& _appearance == AppearanceDefault
					&& !ShouldSerializeBarLineColor()
					&& _barlines == BarLinesDefault
					&& _barthickness == BarLineThicknessDefault
					&& _clusteroverlap == ClusterOverlapDefault
					&& _clusterwidth == ClusterWidthDefault
					&& _mixedstacking == MixedStackingDefault
					&& _multirow == MultiRowDefault;
			}
		}

		/// <summary>
		/// Copies fields directly without notification. A source that is not a ChartBar copies only
		/// base state, and the owning group is never copied.
		/// </summary>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			ChartBar src = source as ChartBar;

			if(src == null)
				return;

			this._appearance = src._appearance;
			this._barline = src._barline;
			this._barlines = src._barlines;
			this._barthickness = src._barthickness;
			this._clusteroverlap = src._clusteroverlap;
			this._clusterwidth = src._clusterwidth;
			this._mixedstacking = src._mixedstacking;
			this._multirow = src._multirow;
		}

		internal override IC1PropsTable GetPropsTable()
		{
			return s_instance;
		}
	}
}
