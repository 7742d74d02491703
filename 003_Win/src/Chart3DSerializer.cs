using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Text;
using C1.Win.C1Chart3D;
using System.Xml;
using C1.Win.C1Chart3DBase;

using CompassEnum = C1.Win.C1ChartBase.CompassEnum;
using StyleAttributesEnum = C1.Util.Styles.StyleAttributesEnum;
using AlignHorzEnum = C1.Util.Styles.AlignHorzEnum;
using AlignVertEnum = C1.Util.Styles.AlignVertEnum;
using AlignImageEnum = C1.Util.Styles.AlignImageEnum;
using GradientStyleEnum = C1.Util.Styles.GradientStyleEnum;
using HatchStyleEnum = C1.Util.Styles.HatchStyleEnum;
using RotationEnum = C1.Util.Styles.RotationEnum;

#region Serialized object wrappers

/// <summary>
/// Mirrors the chart's settings as XML-serializable properties. When bound to a chart, getters read
/// live chart state for saving; when unbound, setters fill private fields that initChart later
/// pushes onto the target chart.
/// </summary>
[Browsable(false)]
internal class ChartSerializer : SerializableChart
{
	#region ** fields
	// complex chart properties
	private C1Chart3D _chart = null;
	/// <summary>
	/// Holds the X axis read from XML when unbound; initChart sets its AxisType before handing it to
	/// the chart axes.
	/// </summary>
	private Chart3DAxis _dummyAxisX = null;
	private Chart3DAxis _dummyAxisY = null;
	private Chart3DAxis _dummyAxisZ = null;
	private Chart3DView _dummyView = null;
	private Chart3DContourStyles _dummyContourStyles = null;

	/// <summary>
	/// Only this collection is also kept when bound, because its getter rebuilds it from the
	/// chart's groups.
	/// </summary>
	private Chart3DGroupsCollectionSerializer _groupsCol = null;
	private Chart3DLabelsCollection _labelsCol = null;
	private Chart3DStylesCollection _stylesCol = null;
	private Chart3DDataLabelsCollection _rowLabels = null;
	private Chart3DDataLabelsCollection _columnLabels = null;

	/// <summary>
	/// Created in both constructors; the StyleCollection getter depends on it never being null.
	/// </summary>
	private StyleItemCollection _styleCol = null;

	private bool _useAntiAliased = false;
	private bool _useAntiAliasedGraphics = false;
	private bool _useGrayscale = false;

	private string _version = string.Empty;

	private LegendSettings _legendData = new LegendSettings();
	private ChartRectData _headerData = new ChartRectData();
	private ChartRectData _footerData = new ChartRectData();
	private AreaSettings _areaData = new AreaSettings();
	#endregion ** fields

	#region ** ctors
	/// <summary>
	/// Initializes a new instance of <see cref="ChartSerializer"/> class that is bound to an owner.
	/// </summary>
	/// <param name="owner">The owner <see cref="C1Chart3D"/> object.</param>
	public ChartSerializer(C1Chart3D owner)
	{
		// Only the bound form has an owner; initChart dereferences _chart, so it must be called on
		// a bound instance.
		_chart = owner;
		_styleCol = new StyleItemCollection(owner);
	}
	/// <summary>
	/// Initializes a new instance of <see cref="ChartSerializer"/> class that is not bound to a chart.
	/// </summary>
	public ChartSerializer() : base()
	{
		// Unbound instances start with defaults, so elements missing from the XML keep their
		// default values on load.
		_dummyAxisX = new Chart3DAxis();
		_dummyAxisY = new Chart3DAxis();
		_dummyAxisZ = new Chart3DAxis();
		_dummyView = new Chart3DView();
		_dummyContourStyles = new Chart3DContourStyles();
		_groupsCol = new Chart3DGroupsCollectionSerializer();
		_labelsCol = new Chart3DLabelsCollection();
		_stylesCol = new Chart3DStylesCollection();
		_rowLabels = new Chart3DDataLabelsCollection();
		_columnLabels = new Chart3DDataLabelsCollection();
		_styleCol = new StyleItemCollection();
	}
	#endregion ** ctors

	#region ** public

	public override void adjustSerializer(ObjectXmlSerializer host)
	{
		host.ExcludedPrefixes = "C1.Win.C1Chart";
	}
	#endregion ** public

	#region ** serialized object properties

	/// <summary>
	/// Gets or sets the version string used during serialization. It may affect which properties get serialized.
	/// </summary>
	[XmlAttribute()]
	[DefaultValue("")]
	public string Version
	{
		get
		{
			// A bound serializer always writes the chart's own version, so anything assigned
			// through the setter is ignored.
			if (_chart != null)
				return _chart.BaseVersionSR();
			return _version;
		}
		set
		{
			_version = value;
		}
	}

	/// <summary>
	/// Gets or sets the X <see cref="Chart3DAxis" /> of the chart area.
	/// </summary>
	public Chart3DAxis AxisX
	{
		get
		{
			if (this._chart != null)
				return this._chart.ChartArea.AxisX;
			return _dummyAxisX;
		}
		set
		{
			this._dummyAxisX = value;
		}
	}

	public bool HasAxisX()
	{
		// Lets the serializer leave out an axis that still has default settings.
		return !AxisX.IsDefault();
	}

	/// <summary>
	/// Gets or sets the Y <see cref="Chart3DAxis" /> of the chart area.
	/// </summary>
	public Chart3DAxis AxisY
	{
		get
		{
			if (this._chart != null)
				return this._chart.ChartArea.AxisY;
			return _dummyAxisY;
		}
		set
		{
			this._dummyAxisY = value;
		}
	}

	public bool HasAxisY()
	{
		return !AxisY.IsDefault();
	}

	/// <summary>
	/// Gets or sets the Z <see cref="Chart3DAxis" /> of the chart area.
	/// </summary>
	public Chart3DAxis AxisZ
	{
		get
		{
			if (this._chart != null)
				return this._chart.ChartArea.AxisZ;
			return _dummyAxisZ;
		}
		set
		{
			this._dummyAxisZ = value;
		}
	}

	public bool HasAxisZ()
	{
		return !AxisZ.IsDefault();
	}

	/// <summary>
	/// Gets or sets the <see cref="Chart3DView" /> of the chart area.
	/// </summary>
	public Chart3DView View
	{
		get
		{
			if (this._chart != null)
				return this._chart.ChartArea.View;
			return _dummyView;
		}
		set
		{
			this._dummyView = value;
		}
	}

	/// <summary>
	/// Gets or sets the ViewRect.
	/// </summary>
	[DefaultValue("")]
	public string ViewRect
	{
		get
		{
			string s = "";
			// Returns an empty string when the view rectangle was not set by the user, which
			// matches the DefaultValue, so nothing is written. Example: a rectangle at 10,20 of
			// size 300x200 gives "10 20 300 200".
			if (View.IsUserSet())
			{
				RectangleF r = View.ViewRect;
				s = r.X.ToString(CultureInfo.InvariantCulture);
				s += ' ';
				s += r.Y.ToString(CultureInfo.InvariantCulture);
				s += ' ';
				s += r.Width.ToString(CultureInfo.InvariantCulture);
				s += ' ';
				s += r.Height.ToString(CultureInfo.InvariantCulture);
			}
			return s;
		}
		set
		{
			// Input that is empty or does not split into exactly four space-separated parts is
			// ignored. A malformed number makes float.Parse throw.
			if (value != null && value.Length > 0)
			{
				string[] xywh = value.Split(' ');
				if (xywh.Length == 4)
				{
					float x = float.Parse(xywh[0], CultureInfo.InvariantCulture);
					float y = float.Parse(xywh[1], CultureInfo.InvariantCulture);
					float w = float.Parse(xywh[2], CultureInfo.InvariantCulture);
					float h = float.Parse(xywh[3], CultureInfo.InvariantCulture);
					// The ViewRect element is read after View, so this writes to the view that
					// initChart later assigns.
					View.ViewRect = new RectangleF(x, y, w, h);
				}
			}
		}
	}

	/// <summary>
	/// Gets or sets the collection of <see cref="Chart3DGroup"/>s of the chart.
	/// </summary>
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
	[SerializedType(typeof(Chart3DGroup))]
	public Chart3DGroupsCollectionSerializer ChartGroupsCollection
	{
		get
		{
			if (this._chart != null)
			{
				Chart3DGroupsCollection cgc = this._chart.ChartGroups.ChartGroupsCollection;
				if (this._groupsCol == null)
					this._groupsCol = new Chart3DGroupsCollectionSerializer();
				// Rebinds the wrapper whenever the chart's base group has been replaced since the
				// last read.
				if (this._groupsCol.Groups != cgc.BaseGroup)
					this._groupsCol.Groups = cgc.BaseGroup;

				// Refills the list when its first entry no longer matches the chart's first group.
				// An empty list is also filled. Otherwise the cached contents are returned as they
				// are.
				if (_groupsCol.Count > 0 && cgc.Count > 0 && !_groupsCol[0].Equals(cgc[0]))
					this._groupsCol.Clear();
				if (this._groupsCol.Count == 0)
					foreach (Chart3DGroup cg in cgc)
						this._groupsCol.Add(cg);
			}
			return this._groupsCol;
		}
		set
		{
			this._groupsCol = value;
		}
	}

	/// <summary>
	/// Gets or sets the collection of <see cref="Chart3DStyle"/>s of the chart groups.
	/// </summary>
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
	[SerializedType(typeof(Chart3DStyle))]
	public Chart3DStylesCollection ChartStyles
	{
		get
		{
			if (this._chart != null)
				return this._chart.ChartGroups.ChartStyles;
			return _stylesCol;
		}
		set
		{
			this._stylesCol = value;
		}
	}

	/// <summary>
	/// Gets or sets the contour styles of the chart groups.
	/// </summary>
	public Chart3DContourStyles ContourStyles
	{
		get
		{
			if (this._chart != null)
				return this._chart.ChartGroups.ContourStyles;
			return _dummyContourStyles;
		}
		set
		{
			this._dummyContourStyles = value;
		}
	}

	public bool HasContourStyles()
	{
		return !ContourStyles.IsDefault();
	}

	/// <summary>
	/// Gets or sets the <see cref="Chart3DLabel"/> collection of the chart.
	/// </summary>
	[SerializedType(typeof(Chart3DLabel))]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
	public Chart3DLabelsCollection LabelsCollection
	{
		get
		{
			if (this._chart != null)
				return this._chart.ChartLabels.LabelsCollection;
			return this._labelsCol;
		}
		set
		{
			this._labelsCol = value;
		}
	}

	/// <summary>
	/// Gets or sets the <see cref="Chart3DDataLabel"/> collection used to label the rows.
	/// </summary>
	[SerializedType(typeof(Chart3DDataLabel))]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
	public Chart3DDataLabelsCollection RowLabels
	{
		get
		{
			if (this._chart != null)
				return this._chart.ChartGroups.RowLabels;
			return this._rowLabels;
		}
		set
		{
			this._rowLabels = value;
		}
	}

	/// <summary>
	/// Gets or sets the <see cref="Chart3DDataLabel"/> collection used to label the columns.
	/// </summary>
	[SerializedType(typeof(Chart3DDataLabel))]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
	public Chart3DDataLabelsCollection ColumnLabels
	{
		get
		{
			if (this._chart != null)
				return this._chart.ChartGroups.ColumnLabels;
			return this._columnLabels;
		}
		set
		{
			this._columnLabels = value;
		}
	}

	/// <summary>
	/// Gets the style items used by the control.
	/// </summary>
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
	[SerializedType(typeof(StyleItem))]
	public StyleItemCollection StyleCollection
	{
		get
		{
			// Rebuilt from the current style set on every read, so the list always reflects the
			// live styles.
			_styleCol.LoadFromChart();
			return this._styleCol;
		}
	}

	#region legend/footer/header/area data
	/// <summary>
	/// Gets or sets the legend settings.
	/// </summary>
	public LegendSettings LegendData
	{
		get
		{
			// Refreshes the snapshot from the chart on each get, so a bound serializer writes
			// current legend values.
			if (this._chart != null)
				this._legendData.ReadFrom(_chart.Legend);
			return this._legendData;
		}
		set
		{
			this._legendData = value;
		}
	}

	/// <summary>
	/// Gets or sets the footer settings.
	/// </summary>
	public ChartRectData FooterData
	{
		get
		{
			if (this._chart != null)
				this._footerData.ReadFrom(_chart.Footer.Label);
			return this._footerData;
		}
		set
		{
			this._footerData = value;
		}
	}

	/// <summary>
	/// Gets or sets the header settings.
	/// </summary>
	public ChartRectData HeaderData
	{
		get
		{
			if (this._chart != null)
				this._headerData.ReadFrom(_chart.Header.Label);
			return this._headerData;
		}
		set
		{
			this._headerData = value;
		}
	}

	/// <summary>
	/// Gets or sets the chart area settings.
	/// </summary>
	public AreaSettings AreaData
	{
		get
		{
			if (this._chart != null)
				this._areaData.ReadFrom(this._chart.ChartArea);
			return this._areaData;
		}
		set
		{
			this._areaData = value;
		}
	}

	public bool HasAreaSettings()
	{
		return !AreaData.IsDefault();
	}
	#endregion

	/// <summary>
	/// Gets or sets whether to use anti-aliased graphics for this <see cref="C1Chart3D"/>.
	/// </summary>
	[DefaultValue(false)]
	[XmlAttribute]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
	public bool UseAntiAliasedGraphics
	{
		get
		{
			if (this._chart != null)
				return this._chart.UseAntiAliasedGraphics;
			return this._useAntiAliasedGraphics;
		}
		set
		{
			this._useAntiAliasedGraphics = value;
		}
	}

	/// <summary>
	/// Gets or sets whether to use the anti-aliased GDI+ text rendering for text drawn on this <see cref="C1Chart3D"/>.
	/// </summary>
	[DefaultValue(false)]
	[XmlAttribute]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
	public bool UseAntiAliasedText
	{
		get
		{
			if (this._chart != null)
				return this._chart.UseAntiAliasedText;
			return this._useAntiAliased;
		}
		set
		{
			this._useAntiAliased = value;
		}
	}

	/// <summary>
	/// Gets or sets whether to use grayscale rendering for this <see cref="C1Chart3D"/>.
	/// </summary>
	[DefaultValue(false)]
	[XmlAttribute]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
	public bool UseGrayscale
	{
		get
		{
			if (this._chart != null)
				return this._chart.UseGrayscale;
			return this._useGrayscale;
		}
		set
		{
			this._useGrayscale = value;
		}
	}
	#endregion

	/// <summary>
	/// Called when serialized object is deserialized into a chart.
	/// </summary>
	protected override void initChart(SerializableChart c)
	{
		ChartSerializer typedSource = null;
		if (c is ChartSerializer)
			typedSource = (ChartSerializer)c;
		if (typedSource == null)
			return;

		// Everything between BeginInit and EndInit is applied as one batch on the chart.
		this._chart.BeginInit();
		_chart.UseAntiAliasedText = typedSource._useAntiAliased;
		_chart.UseAntiAliasedGraphics = typedSource._useAntiAliasedGraphics;
		_chart.UseGrayscale = typedSource._useGrayscale;

		_chart.ChartGroups.ChartStyles = typedSource._stylesCol;
		_chart.ChartGroups.ChartStyles.ChartGroups = _chart.ChartGroups;

		_chart.ChartGroups.ContourStyles = typedSource._dummyContourStyles;
		// An empty contour style list in the XML would leave nothing to draw, so the defaults are
		// restored.
		if (_chart.ChartGroups.ContourStyles.Styles.Count == 0)
			_chart.ChartGroups.ContourStyles.Styles.ResetDefaults();

		// Clears the existing groups first so loaded groups replace them rather than being
		// appended.
		_chart.ChartGroups.ChartGroupsCollection.ResetDefault();
		_chart.ChartGroups.ChartGroupsCollection.BaseGroup = _chart.ChartGroups;
		foreach (Chart3DGroup f in typedSource._groupsCol)
			_chart.ChartGroups.ChartGroupsCollection.Add(f);

		// With no groups loaded, a default group is created. ChartGroups[0] is used just below and
		// requires at least one group.
		if (_chart.ChartGroups.ChartGroupsCollection.Count == 0)
		{
			_chart.ChartGroups.Initialize();
		}

		_chart.ChartGroups[0].Initialize();

		// AssignView would replace the interaction state, so it is saved here and restored
		// afterwards.
		string tempView = _chart.InteractionData;

		_chart.ChartArea.AssignView(typedSource._dummyView);

		_chart.InteractionData = tempView;


		// Deserialized axes do not carry their type, so each one is tagged before Axes.Initialize.
		typedSource._dummyAxisX.AxisType = AxisTypeEnum.AxisX;
		typedSource._dummyAxisY.AxisType = AxisTypeEnum.AxisY;
		typedSource._dummyAxisZ.AxisType = AxisTypeEnum.AxisZ;

		_chart.ChartArea.Axes.SetAxes(typedSource._dummyAxisX, typedSource._dummyAxisY, typedSource._dummyAxisZ);


		_chart.ChartGroups.RowLabels = typedSource._rowLabels;
		_chart.ChartGroups.RowLabels.Owner = _chart.ChartGroups;

		_chart.ChartGroups.ColumnLabels = typedSource._columnLabels;
		_chart.ChartGroups.ColumnLabels.Owner = _chart.ChartGroups;

		// The labels must be in place before ChartLabels.Initialize binds them to the chart.
		_chart.ChartLabels._coll = typedSource._labelsCol;
		// ApplyToStyles returns the unbound collection's own StyleSheet, so the chart takes
		// ownership of that set.
		_chart.ChartStyles = typedSource._styleCol.ApplyToStyles();
		_chart.ChartLabels.Initialize(_chart);
		_chart.ChartGroups[0].Contour.NotifyChanges();

		// typedSource is unbound, so these getters return the stored snapshots without reading
		// from a chart.
		typedSource.FooterData.WriteTo(_chart.Footer.Label);
		typedSource.HeaderData.WriteTo(_chart.Header.Label);
		typedSource.LegendData.WriteTo(_chart.Legend);
		typedSource.AreaData.WriteTo(_chart.ChartArea);

		if (typedSource.LegendData.Visible)
		{
			_chart.Legend.Visible = true;
		}
		else
		{
			_chart.Legend.Visible = false;
		}
		// An empty format string keeps the chart's current format instead of clearing it.
		if (!string.IsNullOrEmpty(typedSource.LegendData.FormatString))
			_chart.Legend.FormatString = typedSource.LegendData.FormatString;

		// The control's colors and font are brought in line with the style set that was just
		// loaded.
		if (_chart.BackColor != _chart.Style.BackColor)
			_chart.BackColor = _chart.Style.BackColor;
		if (_chart.ForeColor != _chart.Style.ForeColor)
			_chart.ForeColor = _chart.Style.ForeColor;
		if (_chart.Font != _chart.Style.Font)
			_chart.Font = _chart.Style.Font;

		this._chart.EndInit();
	}

	/// <summary>
	/// Called when the object has been serialized.
	/// </summary>
	protected override void endLoad()
	{
		// Clears the chart's deserialization counter once serialization finishes.
		if (this._chart != null)
			this._chart._deserializing = 0;
	}
}

/// <summary>
/// Snapshot of a text rectangle's settings. A value of -1,-1 for location and size marks them as
/// unset, which matches the DefaultValue attributes.
/// </summary>
internal class ChartRectData
{
	public void ReadFrom(C1.Win.C1ChartBase.baseChartRect l)
	{
		TextValue = l.Text;
		IsVisible = l.Visible;
		CompassValue = l.Compass;
		LocationDefaultValue = l.LocationDefault;
		SizeDefaultValue = l.SizeDefault;
	}
	public void WriteTo(C1.Win.C1ChartBase.baseChartRect l)
	{
		l.Text = TextValue;
		l.Visible = IsVisible;
		l.Compass = CompassValue;
		l.LocationDefault = LocationDefaultValue;
		l.SizeDefault = SizeDefaultValue;
	}

	[XmlAttribute]
	[DefaultValue("")]
	public string Text
	{
		get { return TextValue; }
		set { TextValue = value; }
	}

	[XmlAttribute]
	[DefaultValue(false)]
	public bool Visible
	{
		get { return IsVisible; }
		set { IsVisible = value; }
	}

	[XmlAttribute]
	public CompassEnum Compass
	{
		get { return CompassValue; }
		set { CompassValue = value; }
	}
	[XmlAttribute]
	[DefaultValue(typeof(Point), "-1,-1")]
	public Point LocationDefault
	{
		get { return LocationDefaultValue; }
		set { LocationDefaultValue = value; }
	}
	[XmlAttribute]
	[DefaultValue(typeof(Size), "-1,-1")]
	public Size SizeDefault
	{
		get { return SizeDefaultValue; }
		set { SizeDefaultValue = value; }
	}

	internal bool IsVisible;
	protected CompassEnum CompassValue;

	protected string TextValue = "";
	protected System.Drawing.Point Location = new System.Drawing.Point(-1, -1);
	protected System.Drawing.Point LocationDefaultValue = new System.Drawing.Point(-1, -1);
	protected System.Drawing.Size Size = new System.Drawing.Size(-1, -1);
	protected System.Drawing.Size SizeDefaultValue = new System.Drawing.Size(-1, -1);
}

/// <summary>
/// Extends the rectangle snapshot with legend-only fields. ReadFrom and WriteTo hide the base
/// versions, so the call resolves through the static argument type.
/// </summary>
internal class LegendSettings : ChartRectData
{
	public void ReadFrom(Chart3DLegend l)
	{
		base.ReadFrom(l);
		Type = l.Type;
		Orientation = l.Orientation;
		Visible = l.Visible;
		FormatString = l.FormatString;
		Separator = l.Separator;
	}
	public void WriteTo(Chart3DLegend l)
	{
		base.WriteTo(l);
		l.Type = Type;
		l.Orientation = Orientation;
		l.Visible = Visible;
		l.FormatString = FormatString;
		l.Separator = Separator;
	}

	[XmlAttribute]
	[DefaultValue(LegendTypeEnum.Continuous)]
	public LegendTypeEnum Type
	{
		get { return _legendType; }
		set { _legendType = value; }
	}
	[XmlAttribute]
	[DefaultValue(LegendOrientationEnum.Auto)]
	public LegendOrientationEnum Orientation
	{
		get { return _legendOrientation; }
		set { _legendOrientation = value; }
	}

	[XmlAttribute]
	[DefaultValue("")]
	public string FormatString
	{
		get { return _formatString; }
		set { _formatString = value; }
	}
	[XmlAttribute]
	[DefaultValue(LegendSeparatorEnum.Ellipsis)]
	public LegendSeparatorEnum Separator
	{
		get { return _separator; }
		set { _separator = value; }
	}
	private LegendOrientationEnum _legendOrientation;
	private LegendSeparatorEnum _separator;
	private LegendTypeEnum _legendType = LegendTypeEnum.Continuous;
	private string _formatString = string.Empty;
}

/// <summary>
/// The chart area starts visible and does not save its compass position; HiddenCompass is excluded
/// from designer serialization.
/// </summary>
internal class AreaSettings : ChartRectData
{
	public AreaSettings()
	{
		this.IsVisible = true;
	}

	[XmlAttribute]
	[DefaultValue(true)]
	public new bool Visible
	{
		get { return IsVisible; }
		set { IsVisible = value; }
	}

	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public CompassEnum HiddenCompass
	{
		get { return CompassValue; }
		set { CompassValue = value; }
	}

	public void ReadFrom(Chart3DArea label)
	{
		TextValue = label.Text;
		IsVisible = label.Visible;
		LocationDefaultValue = label.LocationDefault;
		SizeDefaultValue = label.SizeDefault;
	}
	public void WriteTo(Chart3DArea label)
	{
		label.Text = TextValue;
		label.Visible = IsVisible;
		label.LocationDefault = LocationDefaultValue;
		label.SizeDefault = SizeDefaultValue;
	}

	/// <summary>
	/// True only when every value equals its constructor default, which lets HasAreaSettings skip
	/// writing the element.
	/// </summary>
	internal bool IsDefault()
	{
		return IsVisible && TextValue.Length == 0 &&
			LocationDefaultValue.X == -1 && LocationDefaultValue.Y == -1 && SizeDefaultValue.Width == -1 && SizeDefaultValue.Height == -1;
	}
}

#endregion

#region serializeable objects used for style collection
/// <summary>
/// One named style saved as text. While a live style is attached, the getters read from it;
/// otherwise they return the values read from XML.
/// </summary>
internal class StyleItem
{
	private Style2 _style;
	private string _name = string.Empty;
	private string _styleData = string.Empty;
	private string _parentName = string.Empty;

	public StyleItem()
	{
	}

	public StyleItem(string name, Style2 style)
	{
		_name = name;
		_style = style;
	}

	[XmlAttribute]
	public string Name
	{
		get
		{
			if (_style != null)
				return _style.GetName();
			return _name;
		}
		set
		{
			_name = value;
		}
	}

	[XmlAttribute]
	public string ParentName
	{
		get
		{
			if (_style != null)
			{
				Style2 parent = _style.GetParent();
				if (parent != null)
					return parent.GetName();
			}
			return _parentName;
		}
		set
		{
			_parentName = value;
		}
	}

	[XmlAttribute]
	[DefaultValue("")]
	public string StyleData
	{
		get
		{
			if (_style != null)
				return StyleToString(_style);
			return _styleData;
		}
		set
		{
			_styleData = value;
		}
	}

	/// <summary>
	/// Serializes the border data: type, color and width separated by commas.
	/// </summary>
	/// <param name="value">The border.</param>
	/// <returns>Serialized data.</returns>
	internal string BorderToString(object value)
	{
		Border2 b = (Border2)value;
		StringBuilder tempValue = new StringBuilder();
		if (b != null)
		{
			tempValue.Append(ToInvariantString(b.BorderStyle));
			tempValue.Append(',');
			tempValue.Append(ToInvariantString(b.Color));
			tempValue.Append(',');
			// Example output: "Solid,Black,1". The color text may contain commas, and ParseBorder
			// handles that.
			tempValue.Append(b.Scale);
		}
		return tempValue.ToString();
	}

	/// <summary>
	/// Serializes the specified style.
	/// </summary>
	/// <param name="style">The style.</param>
	/// <returns>Serialized data.</returns>
	internal string StyleToString(Style2 style)
	{
		string result = "";
		string rounding = string.Empty;
		// Sorting makes the output order stable. Each key must parse as StyleAttributesEnum or
		// Enum.Parse throws.
		IDictionaryEnumerator en = new SortedList((IDictionary)style.Attributes).GetEnumerator();
		while (en.MoveNext())
		{
			string name = ToInvariantString(en.Key);
			object value = en.Value;
			if ((StyleAttributesEnum)Enum.Parse(typeof(StyleAttributesEnum), name) == StyleAttributesEnum.Border)
			{
				if (value is Border2)
				{
					Border2 border = (Border2)value;
					if (border.HasRoundedCorners)
						rounding = string.Format("{0} {1} {2} {3}", border.TopLeftRadius2, border.TopRightRadius2, border.BottomRightRadius2, border.BottomLeftRadius2);
				}
				value = BorderToString(value);
				// A border that converts to an empty string is left out entirely.
				if (((string)value).Length == 0)
					continue;
			}
			else if (value.GetType().Equals(typeof(SolidBrush)))
			{
				value = ((SolidBrush)value).Color;
			}
			result = result + name + "=" + ToInvariantString(value) + ";";
		}
		// Rounding is written after every attribute. ApplyStyle stores it and applies it only
		// after the border has been parsed.
		if (rounding.Length > 0)
			result = result + "Rounding=" + rounding + ";";
		return result;
	}

	/// <summary>
	/// Deserializes the border data
	/// </summary>
	/// <param name="borderData">The serialized string formatted data.</param>
	/// <returns>Deserialized data.</returns>
	internal object ParseBorder(string borderData)
	{
		string[] bc = borderData.Split(',');
		C1.Win.C1Chart3D.BorderStyleEnum bs = (C1.Win.C1Chart3D.BorderStyleEnum)ConvertFromText(bc[0], typeof(C1.Win.C1Chart3D.BorderStyleEnum));

		// The first field is the style and the last is the width. Everything in between is joined
		// again as the color, so "Solid,10,20,30,2" gives the color text "10,20,30".
		string bName = bc[1];
		if (bc.Length > 3)
			for (int i = 2; i < bc.Length - 1; i++)
				bName = bName + "," + bc[i];
		Color bColor = (Color)ConvertFromText(bName, typeof(Color));
		int bs2 = (int)ConvertFromText(bc[bc.Length - 1], typeof(int));

		return BorderFactory.Create((C1.Util.Styles.Borders.BorderStyleEnum)bs, bColor, bs2);
	}

	/// <summary>
	/// Deserializes the style rounding.
	/// </summary>
	/// <param name="b">The current border.</param>
	/// <param name="values">The serialized string formatted data.</param>
	internal void ParseRounding(Border2 b, string values)
	{
		// Splits on whitespace. Anything other than four radii is ignored; the order is top-left,
		// top-right, bottom-right, bottom-left.
		string[] vals = values.Split((char[])null);
		if (vals.Length != 4)
			return;
		b.TopLeftRadius2 = int.Parse(vals[0]);
		b.TopRightRadius2 = int.Parse(vals[1]);
		b.BottomRightRadius2 = int.Parse(vals[2]);
		b.BottomLeftRadius2 = int.Parse(vals[3]);
	}

	/// <summary>
	/// Applies the serialized style data to a style.
	/// </summary>
	/// <param name="style">The style to set.</param>
	internal void ApplyStyle(Style2 style)
	{
		string temp = StyleData;
		string name;
		Border2 bs = null;
		string val = string.Empty;
		// Every entry must have the form name=value; with a trailing ';'. Input without that
		// terminator makes the substring calls throw.
		while (temp.Length > 0)
		{
			int eq = temp.IndexOf('='); // index of "="
			name = temp.Substring(0, eq);
			int end = temp.IndexOf(';');
			string value = temp.Substring(eq + 1, end - eq - 1);
			temp = temp.Substring(end + 1);
			if (name == "Rounding")
			{
				val = value;
				continue;
			}

			StyleAttributesEnum key = (StyleAttributesEnum)ConvertFromText(name, typeof(StyleAttributesEnum));
			object oval = null;
			switch (key)
			{
				case StyleAttributesEnum.BackColor:
				case StyleAttributesEnum.ForeColor:
					oval = new SolidBrush((Color)ConvertFromText(value, typeof(Color)));
					break;
				case StyleAttributesEnum.Opaque:
					oval = ConvertFromText(value, typeof(bool)); break;
				case StyleAttributesEnum.Font:
					oval = ConvertFromText(value, typeof(Font)); break;
				case StyleAttributesEnum.Trimming:
					oval = ConvertFromText(value, typeof(StringTrimming)); break;
				case StyleAttributesEnum.Wrap:
					oval = ConvertFromText(value, typeof(bool)); break;
				case StyleAttributesEnum.VerticalText:
					oval = ConvertFromText(value, typeof(bool)); break;
				case StyleAttributesEnum.Margins:
					oval = ConvertFromText(value, typeof(System.Drawing.Printing.Margins)); break;
				case StyleAttributesEnum.Padding:
					oval = ConvertFromText(value, typeof(System.Drawing.Printing.Margins)); break;
				case StyleAttributesEnum.Border:
					bs = (Border2)ParseBorder(value);
					oval = bs;
					break;
				case StyleAttributesEnum.AlignHorz:
					oval = ConvertFromText(value, typeof(AlignHorzEnum)); break;
				case StyleAttributesEnum.AlignVert:
					oval = ConvertFromText(value, typeof(AlignVertEnum)); break;
				case StyleAttributesEnum.AlignImage:
					oval = ConvertFromText(value, typeof(AlignImageEnum)); break;
				case StyleAttributesEnum.Spacing:
					oval = ConvertFromText(value, typeof(int)); break;
				case StyleAttributesEnum.BackColor2:
					oval = ConvertFromText(value, typeof(Color)); break;
				case StyleAttributesEnum.GradientStyle:
					oval = ConvertFromText(value, typeof(GradientStyleEnum)); break;
				case StyleAttributesEnum.HatchStyle:
					oval = ConvertFromText(value, typeof(HatchStyleEnum)); break;
				case StyleAttributesEnum.Rotation:
					oval = ConvertFromText(value, typeof(RotationEnum)); break;
			}

			// Attributes with no case in the switch, or that convert to null, are skipped.
			if (oval != null)
				style.SetAttribute(key, oval);
		}

		if (bs != null && val.Length > 0)
			ParseRounding(bs, val);
	}

	/// <summary>
	/// Converts any value to string, using invariant culture. If there is no converter for the object's type, ToString is used.
	/// </summary>
	/// <param name="value">Value to convert.</param>
	/// <returns>Converted value.</returns>
	internal string ToInvariantString(object value)
	{
		// Margins are written with commas: Mono's MarginsConverter separates them with ';', which
		// ends an entry of the style data.
		System.Drawing.Printing.Margins m = value as System.Drawing.Printing.Margins;
		if (m != null)
			return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3}", m.Left, m.Right, m.Top, m.Bottom);
		TypeConverter converter = TypeDescriptor.GetConverter(value);
		if (converter != null && converter.CanConvertTo(null, typeof(string)))
			return converter.ConvertToString(null, CultureInfo.InvariantCulture, value);
		return value.ToString();
	}
	/// <summary>
	/// Converts any string back to an object, using a TypeConverter. If there is no converter, "null" is returned.
	/// </summary>
	/// <param name="value">The value to convert.</param>
	/// <param name="type">The expected type of the object.</param>
	/// <returns>Converted value, or null if no converter is found.</returns>
	internal object ConvertFromText(string value, Type type)
	{
		if (type == typeof(System.Drawing.Printing.Margins))
		{
			string[] v = value.Split(',');
			return new System.Drawing.Printing.Margins(int.Parse(v[0], CultureInfo.InvariantCulture), int.Parse(v[1], CultureInfo.InvariantCulture),
				int.Parse(v[2], CultureInfo.InvariantCulture), int.Parse(v[3], CultureInfo.InvariantCulture));
		}
		TypeConverter converter = TypeDescriptor.GetConverter(type);
		if (converter != null && converter.CanConvertFrom(null, typeof(string)))
			return converter.ConvertFromString(null, CultureInfo.InvariantCulture, value);
		return null;
	}
}

/// <summary>
/// Serializable collection of the style items of a chart.
/// </summary>
internal class StyleItemCollection : CollectionBase
{
	C1Chart3D _owner;
	StyleSheet _defaultCollection;

	/// <summary>
	/// Initializes a new instance that is not bound to a chart.
	/// </summary>
	public StyleItemCollection()
	{
		_defaultCollection = new StyleSheet();
		// The unbound base style is centered on all three alignments before the loaded styles are
		// applied.
		Style2 baseStyle = _defaultCollection.GetBaseStyle();
		baseStyle.SetAttribute(StyleAttributesEnum.AlignVert, AlignVertEnum.Center);
		baseStyle.SetAttribute(StyleAttributesEnum.AlignHorz, AlignHorzEnum.Center);
		baseStyle.SetAttribute(StyleAttributesEnum.AlignImage, AlignImageEnum.Center);
	}
	/// <summary>
	/// Initializes a new instance bound to a chart.
	/// </summary>
	/// <param name="o">The owner.</param>
	public StyleItemCollection(C1Chart3D o)
	{
		this._owner = o;
	}
	/// <summary>
	/// The style set of the owner, or the one owned by this class.
	/// </summary>
	private StyleSheet DefaultCollection
	{
		get
		{
			if (this._owner == null)
				return _defaultCollection;
			return this._owner.ChartStyles;
		}
	}

	/// <summary>
	/// Copies the styles of DefaultCollection into this collection.
	/// </summary>
	public void LoadFromChart()
	{
		this.Clear();
		foreach (Style2 style in this.DefaultCollection.GetStyleValues())
			List.Add(new StyleItem(style.GetName(), style));
	}

	/// <summary>
	/// Indexer on names.
	/// </summary>
	[IndexerName("Item")]
	public StyleItem this[string name]
	{
		get
		{
			foreach (StyleItem d in List)
				if (d.Name == name)
					return d;
			return null;
		}
	}

	/// <summary>
	/// Applies the style items to the styles and returns the style set owned by this class.
	/// </summary>
	public StyleSheet ApplyToStyles()
	{
		// First pass creates or fills every named style. Parents are linked in a second pass so
		// that a parent listed later still resolves.
		foreach (StyleItem r in this)
		{
			if (r != null && r.Name != null && r.Name.Length > 0)
			{
				Style2 style = this.DefaultCollection.AddStyle(r.Name);
				r.ApplyStyle(style);
			}
		}
		// do again to assign all parents
		foreach (StyleItem r in this)
		{
			if (r != null && r.ParentName != null && r.ParentName.Length > 0)
			{
				Style2 style = this.DefaultCollection.GetStyle(r.Name);
				Style2 parStyle = this.DefaultCollection.GetStyle(r.ParentName);
				style.SetParent(parStyle, false);
			}
		}
		// When bound, this is null even though the styles were applied to the owner's set.
		return this._defaultCollection;
	}

}
#endregion
