using System;
using System.ComponentModel;
using System.Drawing;
using System.Xml.Serialization;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// A chart group: the chart type, the data and how the data is drawn.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DGroup : INotifyChanges
	{
		#region fields
		private Chart3DTypeEnum _chartType = Chart3DTypeEnum.Surface;
		private Chart3DData _data;
		private Chart3DElevation _elevation;
		private Chart3DContour _contour;
		private Chart3DBar _bar;
		private Chart3DSurface _surface;
		private string _name = "";
		internal C1Chart3D _ownerChart;
		internal Chart3DGroups m_chartGroups;
		#endregion

		/// <summary>
		/// Creates a surface group with an empty data set.
		/// </summary>
		public Chart3DGroup()
		{
			_data = new Chart3DData();
			_elevation = new Chart3DElevation(this);
			_contour = new Chart3DContour();
			_bar = new Chart3DBar();
			_surface = new Chart3DSurface();
		}

		#region properties
		/// <summary>
		/// Gets or sets the name of the group.
		/// </summary>
		[XmlAttribute]
		[DefaultValue("")]
		[LocalizedDescription("Gets or sets the name of the chart group.")]
		public string Name
		{
			get { return _name; }
			set { _name = value == null ? "" : value; }
		}

		/// <summary>
		/// Gets or sets the chart type.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(Chart3DTypeEnum.Surface)]
		[LocalizedDescription("Gets or sets the chart type.")]
		[RefreshProperties(RefreshProperties.All)]
		public Chart3DTypeEnum ChartType
		{
			get { return _chartType; }
			set
			{
				if (_chartType != value)
				{
					_chartType = value;
					NotifyLegendEntryChanges();
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the chart data.
		/// </summary>
		[LocalizedDescription("Gets or sets the chart data.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Chart3DData ChartData
		{
			get { return _data; }
			set
			{
				if (value == null)
					return;
				_data = value;
				Initialize();
				_contour.NotifyChanges();
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets how the elevation (the surface, bars or points) is drawn.
		/// </summary>
		[LocalizedDescription("Gets the elevation settings.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Chart3DElevation Elevation
		{
			get { return _elevation; }
			set
			{
				if (value == null)
					return;
				_elevation = value;
				_elevation.owner = this;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the contour and zone settings.
		/// </summary>
		[LocalizedDescription("Gets the contour settings.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Chart3DContour Contour
		{
			get { return _contour; }
			set
			{
				if (value == null)
					return;
				_contour = value;
				Initialize();
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the bar settings.
		/// </summary>
		[LocalizedDescription("Gets the bar settings.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Chart3DBar Bar
		{
			get { return _bar; }
			set
			{
				if (value == null)
					return;
				_bar = value;
				Initialize();
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the surface mesh settings.
		/// </summary>
		[LocalizedDescription("Gets the surface settings.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Chart3DSurface Surface
		{
			get { return _surface; }
			set
			{
				if (value == null)
					return;
				_surface = value;
				Initialize();
				NotifyChanges();
			}
		}

		internal C1.Win.C1ChartBase.baseChart m_baseChart
		{
			get { return _ownerChart; }
		}
		#endregion

		#region methods
		/// <summary>
		/// Links the parts of the group to the group, its data and its chart.
		/// </summary>
		internal void Initialize()
		{
			if (m_chartGroups != null)
				_ownerChart = m_chartGroups.m_c1C3D;
			_data.Chart = _ownerChart;
			_elevation.owner = this;
			_bar.OwnerGroup = this;
			_bar.OwnerData = _data;
			_bar.Colors.list = this;
			_surface.Group = this;
			_contour.Data = _data;
			if (_ownerChart != null)
				_contour.Group = this;
			_contour.Levels.Owner = _contour;
		}

		/// <summary>
		/// Tells the chart that the group changed.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void NotifyChanges()
		{
			if (m_chartGroups != null)
				m_chartGroups.NotifyChanges(new ChangeArgs());
		}

		internal void NotifyLegendEntryChanges()
		{
			if (_ownerChart != null && _ownerChart.fLegend != null)
				_ownerChart.fLegend.Sync();
		}

		// Called when the bars' origin or the contour method changes. The chart keeps no drawing
		// of the group: the next paint draws it anew, so there is nothing to mark.
		internal void SetChanged()
		{
		}

		internal void _initializeTriangleStrip()
		{
		}

		/// <summary>
		/// Returns the name of the group.
		/// </summary>
		public override string ToString()
		{
			return _name.Length > 0 ? _name : "Chart3DGroup";
		}
		#endregion
	}

	/// <summary>
	/// Defines how the elevation of the data is drawn: the mesh, the shading and the depth cue.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DElevation
	{
		private bool _isMeshed = true;
		private bool _isShaded = true;
		private bool _depthCue;
		private bool _dropLines;
		private Color _meshTopColor = Color.Black;
		private Color _meshBottomColor = Color.DimGray;
		private Color _shadedTopColor = Color.FromArgb(112, 160, 224);
		private Color _shadedBottomColor = Color.FromArgb(160, 160, 160);
		private byte _transparency;
		private SolidBrush _surfaceBrush;
		internal Chart3DGroup owner;

		/// <summary>
		/// Creates the default elevation settings.
		/// </summary>
		public Chart3DElevation()
		{
		}

		internal Chart3DElevation(Chart3DGroup group)
		{
			owner = group;
		}

		/// <summary>
		/// Gets or sets whether the mesh lines are drawn.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether the mesh lines are drawn.")]
		public bool IsMeshed
		{
			get { return _isMeshed; }
			set { _isMeshed = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether the surface or the bars are filled with the shading colors.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether the elevation is shaded.")]
		public bool IsShaded
		{
			get { return _isShaded; }
			set { _isShaded = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether points farther away are drawn smaller (scatter charts).
		/// </summary>
		[XmlAttribute]
		[DefaultValue(false)]
		[LocalizedDescription("Gets or sets whether farther points are drawn smaller.")]
		public bool DepthCue
		{
			get { return _depthCue; }
			set { _depthCue = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether lines are dropped from the points to the floor (scatter charts).
		/// </summary>
		[XmlAttribute]
		[DefaultValue(false)]
		[LocalizedDescription("Gets or sets whether lines are dropped from the points to the floor.")]
		public bool DropLines
		{
			get { return _dropLines; }
			set { _dropLines = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the mesh color of the top side.
		/// </summary>
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the mesh color of the top side.")]
		public Color MeshTopColor
		{
			get { return _meshTopColor; }
			set { _meshTopColor = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the mesh color of the bottom side.
		/// </summary>
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the mesh color of the bottom side.")]
		public Color MeshBottomColor
		{
			get { return _meshBottomColor; }
			set { _meshBottomColor = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the shading color of the top side.
		/// </summary>
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the shading color of the top side.")]
		public Color ShadedTopColor
		{
			get { return _shadedTopColor; }
			set
			{
				_shadedTopColor = value;
				if (_surfaceBrush != null)
					_surfaceBrush.Color = ApplyTransparency(value);
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the shading color of the bottom side.
		/// </summary>
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the shading color of the bottom side.")]
		public Color ShadedBottomColor
		{
			get { return _shadedBottomColor; }
			set { _shadedBottomColor = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the transparency of the shading, from 0 (opaque) to 255.
		/// </summary>
		[XmlAttribute]
		[DefaultValue((byte)0)]
		[LocalizedDescription("Gets or sets the transparency of the shading.")]
		public byte Transparency
		{
			get { return _transparency; }
			set
			{
				_transparency = value;
				if (_surfaceBrush != null)
					_surfaceBrush.Color = ApplyTransparency(_shadedTopColor);
				NotifyChanges();
			}
		}

		internal Color ApplyTransparency(Color c)
		{
			return Color.FromArgb(255 - _transparency, c);
		}

		internal Brush SurfaceBrush
		{
			get
			{
				if (_surfaceBrush == null)
					_surfaceBrush = new SolidBrush(ApplyTransparency(_shadedTopColor));
				return _surfaceBrush;
			}
		}

		private void NotifyChanges()
		{
			if (owner != null)
				owner.NotifyChanges();
		}

		/// <summary>
		/// Returns the settings as text.
		/// </summary>
		public override string ToString()
		{
			return "Chart3DElevation";
		}
	}

	/// <summary>
	/// One cell of the grid as it is drawn: its four corners (in ring order), the corner left out
	/// when one is a hole (CellType 1..4, 0 for a full cell), and the triangle being drawn, with
	/// its corners sorted by value from the highest.
	/// </summary>
	internal class Chart3DTriangleStrip
	{
		internal GridPoint Corner1;
		internal GridPoint Corner2;
		internal GridPoint Corner3;
		internal GridPoint Corner4;
		internal int CellType;
		internal GridPoint[] angles = new GridPoint[3];
		// The triangle's corners projected onto a floor or ceiling plane.
		internal PointF[] department = new PointF[3];
		// Fill the cell with the surface brush rather than the given brush.
		internal bool numBarrel;
		// Fill the other half of the cell (corners 1, 4, 3).
		internal bool reverseBarrelColorDir;

		internal void SetCorners(GridPoint c1, GridPoint c2, GridPoint c3, GridPoint c4, int cellType)
		{
			Corner1 = c1;
			Corner2 = c2;
			Corner3 = c3;
			Corner4 = c4;
			CellType = cellType;
		}

		// Sorts the three corners of a triangle by vZ, highest first.
		internal void SetTriangle(GridPoint a, GridPoint b, GridPoint c)
		{
			if (a.vZ < b.vZ) { GridPoint t = a; a = b; b = t; }
			if (b.vZ < c.vZ) { GridPoint t = b; b = c; c = t; }
			if (a.vZ < b.vZ) { GridPoint t = a; a = b; b = t; }
			angles[0] = a;
			angles[1] = b;
			angles[2] = c;
		}
	}
}
