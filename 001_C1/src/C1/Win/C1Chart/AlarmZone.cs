using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	#region AlarmZone
	/// <summary>
	/// The AlarmZone class holds the parameters of a coordinate zone within the chart PlotArea containing scale ranges and a background brush.
	/// </summary>
	[TypeConverter(typeof(HiddenPropsTypeConverter))]
	public class AlarmZone : iNotifyChanges
	{
		// members
		private ChartPanel m_owner;
		private string m_name;
		private Color m_background;
		private Color m_foreground;
		private HatchStyle m_patternStyle;
		private LayoutRect m_zone;
		private AlarmZoneShapeEnum m_zoneShape;
		private int m_GroupIndex;
		private int m_minWidth;
		private int m_minHeight;
		private PolygonData m_polygonData;
		private bool m_bpatternVisible;
		private bool m_visible;
		internal PolygonSettings polygonSettings;
		private object m_objDrawCoords;

		/// <summary>
		/// Initializes a new AlarmZone class instance.
		/// </summary>
		public AlarmZone()
		{
			m_background = Color.Empty;
			m_foreground = Color.Empty;
			m_patternStyle = HatchStyle.BackwardDiagonal;
			m_zone = LayoutRect.Zero;
			// Polygon data is created with this zone as parent so edits to it reach the owner's
			// change notifications.
			m_polygonData = new PolygonData(this);
		}

		internal AlarmZone(ChartPanel owner)
		{
			this.m_background = Color.Empty;
			this.m_foreground = Color.Empty;
			m_patternStyle = HatchStyle.BackwardDiagonal;
			this.m_zone = LayoutRect.Zero;
			this.m_owner = owner;
			m_polygonData = new PolygonData(this);
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		internal PolygonSettings PolygonSettings
		{
			// Each read builds a fresh snapshot of the current polygon data, so the serialized
			// settings always match the live polygon.
			get
			{
				if (polygonSettings != null)
					polygonSettings = null;
				if (m_polygonData != null)
					polygonSettings = new PolygonSettings(m_polygonData);
				return polygonSettings;
			}
			set { polygonSettings = value; }
		}

		internal void CopyFrom(AlarmZone src)
		{
			if (null == src)
				return;
			m_name = src.m_name;
			m_background = src.m_background;
			m_foreground = src.m_foreground;
			m_patternStyle = src.m_patternStyle;
			// Only the LayoutRect value returned by ExtentsInfo is copied; the owner and draw
			// coordinates stay as they were.
			m_zone = src.ExtentsInfo;
			m_bpatternVisible = src.m_bpatternVisible;
			m_visible = src.m_visible;
			m_zoneShape = src.m_zoneShape;
			m_GroupIndex = src.m_GroupIndex;
			m_minWidth = src.m_minWidth;
			m_minHeight= src.m_minHeight;
			if (null == m_polygonData)
				m_polygonData = new PolygonData(this);
			// Pending deserialized settings are applied once and then dropped, so a later copy
			// does not apply them again.
			if (src.polygonSettings != null)
			{
				src.polygonSettings.ApplyTo(m_polygonData);
				src.polygonSettings = null;
			}

		}

		internal void Attach(ChartPanel owner, string name)
		{
			this.m_owner = owner;
			// A zone keeps its own name only when no zone in the owner already uses it; otherwise
			// the supplied default name replaces it.
			if (null == m_name || !isInternalZoneNameValid(m_name))
				m_name = name;
		}

		/// <summary>
		/// Returns false when any zone in the owner's collection has this name, including the zone
		/// itself if it is already a member.
		/// </summary>
		private bool isInternalZoneNameValid(string zoneName)
		{
			// check for duplicate name.
			if (null != m_owner && null != m_owner.AlarmZones)
			{
				foreach (AlarmZone azone in m_owner.AlarmZones)
				{
					if (string.Equals(azone.Name, zoneName))
					{
						return false;
					}
				}
			}
			return true;
		}

		internal ChartPanel Chart
		{
			get { return this.m_owner; }
		}

		internal ChartGroup OwnerGroup
		{
			get
			{
				// Only group indexes 0 and 1 map to a chart group; any other index yields null.
				if (null != m_owner && m_GroupIndex >= 0 && m_GroupIndex <= 1)
					return m_owner.Chart.ChartGroups[m_GroupIndex];
				return null;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void NotifyChanges()
		{
			if (null != m_owner)
				m_owner.NotifyChanges();
		}

		/// <summary>
		/// Returns null when the zone is hidden. With a pattern, the hatch lines use ForeColor over
		/// BackColor. The caller owns and must dispose the brush.
		/// </summary>
		internal Brush CreateBrush()
		{
			Brush brshZone = null;
			if (m_visible)
			{
				if (m_bpatternVisible)
					brshZone = new HatchBrush(m_patternStyle, this.ForeColor, this.BackColor);				
				else
					brshZone = new SolidBrush(this.BackColor);
			}
			return brshZone;
		}

		/// <summary>
		/// Returns null when hidden; the caller disposes the pen.
		/// </summary>
		internal Pen CreatePen()
		{
			Pen penZone = null;
			if (m_visible)				
				penZone = new Pen(this.ForeColor);
			return penZone;
		}

		internal LayoutRect ExtentsInfo
		{
			get { return m_zone; }
		}

		#region properties
		/// <summary>
		/// Gets or sets the name of the AlarmZone.  The name can be used for indexing or simple identification
		/// </summary>
		[LocalizedDescription("Gets or sets the name of the AlarmZone.  The name can be used for indexing or simple identification")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public string Name
		{
			get { return m_name; }
			set
			{
				// Assigning the current name again skips the uniqueness check, which would
				// otherwise fail against the zone itself.
				if (!string.Equals(m_name, value))
				{
					// new value must be unique
					if (!isInternalZoneNameValid(value))
					{
						throw new ArgumentException(LocalizationManager.GetString("Alarm zones must have unique names."));
					}
					m_name = value;
				}
			}
		}

		/// <summary>
		/// An empty colour inherits the owner's style colour, or the given default when there is no
		/// owner.
		/// </summary>
		private Color OwnerBackColor(Color defaultColor, Color defaultBackColor)
		{
			if (defaultColor.IsEmpty)
			{
				if (m_owner == null)
					defaultColor = defaultBackColor;
				else
					defaultColor = m_owner.ChartStyle.BackColor;
			}
			return defaultColor;
		}
		private Color OwnerForeColor(Color defaultColor, Color defaultForeColor)
		{
			if (defaultColor.IsEmpty)
			{
				if (m_owner == null)
					defaultColor = defaultForeColor;
				else
					defaultColor = m_owner.ChartStyle.ForeColor;
			}
			return defaultColor;
		}

		/// <summary>
		/// Returns the polygon points without holes, or null when fewer than three usable points
		/// would remain. Example: 5 points with 3 holes gives null, because 3 &gt;= 5 - 2.
		/// </summary>
		internal DataPoint[] GetVisiblePoints(ChartData chartData)
		{
			DataPoint[] result = null;
			int i;
			int countHoles = 0;
			DataPoint[] scaledCoords = m_polygonData.GetPoints();
			if (null == scaledCoords)
				return null;
			if (null == scaledCoords ||
				null != scaledCoords && scaledCoords.Length < 3)
				return null;
			for (i = 0; i < scaledCoords.Length; i++)
			{
				if (chartData.IsHole(scaledCoords[i].X) || chartData.IsHole(scaledCoords[i].Y))
					++countHoles;
			}
			// This drops any polygon that would be left with fewer than three vertices.
			if (countHoles >= scaledCoords.Length - 2)
				return null;
			if (countHoles > 0)
			{
				int j = 0;
				result = new DataPoint[scaledCoords.Length - countHoles];
				for (i = 0; i < scaledCoords.Length; i++)
				{
					if (!(chartData.IsHole(scaledCoords[i].X) || chartData.IsHole(scaledCoords[i].Y)))
						result[j++] = scaledCoords[i];
				}
				scaledCoords = result;
				result = null;
			}
			return scaledCoords;
		}

		/// <summary>
		/// Gets or sets the background color of the AlarmZone.  Inherits from PlotArea
		/// </summary>
		[LocalizedDescription("Gets or sets the background color of the AlarmZone.  Inherits from PlotArea")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public Color BackColor
		{
			get { return this.OwnerBackColor(m_background, Color.LightGray); }
			set
			{
				m_background = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the foreground color of the AlarmZone.  Inherits from PlotArea
		/// </summary>
		[LocalizedDescription("Gets or sets the foreground color of the AlarmZone.  Inherits from PlotArea")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public Color ForeColor
		{
			get { return this.OwnerForeColor(m_foreground, Color.Black); }
			set
			{
				m_foreground = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets whether the specified PatternStyle should be used to brush the background of the AlarmZone
		/// </summary>
		[LocalizedDescription("Gets or sets whether the specified PatternStyle should be used to brush the background of the AlarmZone")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool PatternVisible
		{
			get { return this.m_bpatternVisible; }
			set
			{
				this.m_bpatternVisible = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the pattern style to be used if PatternVisible is true.  The PatternStyle is penned in the AlarmZone ForeColor
		/// </summary>
		[LocalizedDescription("Gets or sets the pattern style to be used if PatternVisible is true.  The PatternStyle is penned in the AlarmZone ForeColor")]
		[Editor(typeof(HatchStyleEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(HatchStyle.BackwardDiagonal)]
		[XmlAttribute]
		public HatchStyle PatternStyle
		{
			get { return this.m_patternStyle; }
			set
			{
				m_patternStyle = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the visibility of the AlarmZone
		/// </summary>
		[LocalizedDescription("Gets or sets the visibility of the AlarmZone")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool Visible
		{
			get { return this.m_visible; }
			set
			{
				this.m_visible = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the near extent of the AlarmZone in X axis data coordinates.
		/// </summary>
		[LocalizedDescription("Gets or sets the near extent of the AlarmZone in X axis data coordinates.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public double NearExtent
		{
			get { return this.m_zone.MinX; }
			set
			{
				this.m_zone.MinX = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the far extent of the AlarmZone in X axis data coordinates.
		/// </summary>
		[LocalizedDescription("Gets or sets the far extent of the AlarmZone in X axis data coordinates.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public double FarExtent
		{
			get { return this.m_zone.MaxX; }
			set
			{
				this.m_zone.MaxX = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the lower extent of the AlarmZone in Y axis data coordinates.
		/// </summary>
		[LocalizedDescription("Gets or sets the lower extent of the AlarmZone in Y axis data coordinates.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public double LowerExtent
		{
			get { return this.m_zone.MinY; }
			set
			{
				this.m_zone.MinY = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the upper extent of the AlarmZone in Y axis data coordinates.
		/// </summary>
		[LocalizedDescription("Gets or sets the upper extent of the AlarmZone in Y axis data coordinates.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[XmlAttribute]
		public double UpperExtent
		{
			get { return this.m_zone.MaxY; }
			set
			{
				this.m_zone.MaxY = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the shape of the AlarmZone.
		/// </summary>
		[LocalizedDescription("Gets or sets the shape of the AlarmZone.")]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(AlarmZoneShapeEnum.Rectangle)]
		[XmlAttribute]
		public AlarmZoneShapeEnum Shape
		{
			get { return this.m_zoneShape; }
			set
			{
				this.m_zoneShape = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the index of the data group of the AlarmZone.
		/// </summary>
		[LocalizedDescription("Gets or sets the index of the data group of the AlarmZone.")]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(0)]
		[XmlAttribute]
		public int GroupIndex
		{
			get { return this.m_GroupIndex; }
			set
			{
				this.m_GroupIndex = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the AlarmZone minimum pixel width.
		/// </summary>
		[LocalizedDescription("Gets or sets the AlarmZone minimum pixel width.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(0)]
		[XmlAttribute]
		public int MinWidth
		{
			get { return this.m_minWidth; }
			set
			{
				// Values outside 0..1000 are ignored, but listeners are still notified.
				if (value != this.MinWidth)
				{
					if (value >= 0 && value <= 1000)
					{
						this.m_minWidth = value;
					}
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the AlarmZone minimum pixel height.
		/// </summary>
		[LocalizedDescription("Gets or sets the AlarmZone minimum pixel height.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DefaultValue(0)]
		[XmlAttribute]
		public int MinHeight
		{
			get { return this.m_minHeight; }
			set
			{
				if (value != this.m_minHeight)
				{
					if (value >= 0 && value <= 1000)
					{
						this.m_minHeight = value;
					}
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets PolygonData object.
		/// </summary>
		[LocalizedDescription("Gets PolygonData object.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public PolygonData PolygonData
		{
			get { return this.m_polygonData; }
		}
		#endregion

		/// <summary>
		/// Fills the zone: the X range from NearExtent to FarExtent and the Y range from
		/// LowerExtent to UpperExtent of its group's axes (Y for group 0, Y2 for group 1), as a
		/// rectangle or an ellipse at least MinWidth by MinHeight pixels, or the polygon of its
		/// data. The drawn geometry is kept for hit testing.
		/// </summary>
		internal void Draw(Graphics g, Rectangle plot)
		{
			SetGeometry(null);
			if (!m_visible || m_owner == null || m_GroupIndex < 0 || m_GroupIndex > 1)
				return;
			ChartAreaCore area = m_owner.Chart.ChartObject;
			ChartAxis yAxis = m_GroupIndex == 0 ? area.AxisY : area.AxisY2;
			using (Brush brush = CreateBrush())
			{
				if (m_zoneShape == AlarmZoneShapeEnum.Polygon)
				{
					ChartGroup group = OwnerGroup;
					DataPoint[] points = group != null ? GetVisiblePoints(group.ChartData) : null;
					if (points == null)
						return;
					PointF[] pixels = new PointF[points.Length];
					for (int i = 0; i < points.Length; i++)
						pixels[i] = area.ValueToPixel(yAxis, points[i].X, points[i].Y);
					if (brush != null)
						g.FillPolygon(brush, pixels);
					SetGeometry(pixels);
					return;
				}
				RectangleF rect = area.ValueToPixel(yAxis, m_zone.MinX, m_zone.MinY, m_zone.MaxX, m_zone.MaxY);
				if (rect.Width < m_minWidth)
					rect.Inflate((m_minWidth - rect.Width) / 2f, 0);
				if (rect.Height < m_minHeight)
					rect.Inflate(0, (m_minHeight - rect.Height) / 2f);
				if (brush != null)
				{
					if (m_zoneShape == AlarmZoneShapeEnum.Ellipse)
						g.FillEllipse(brush, rect);
					else
						g.FillRectangle(brush, rect);
				}
				SetGeometry(rect);
			}
		}

		/// <summary>
		/// Stores the last drawn geometry: a PointF array for polygons, or a LayoutRect or
		/// RectangleF for other shapes. Hit testing uses only this stored geometry.
		/// </summary>
		internal void SetGeometry(Object cds)
		{
			m_objDrawCoords = cds;
		}
		/// <summary>
		/// Determines if specified coordinates are inside alarm zone.
		/// </summary>
		/// <param name="XCoord">Screen or pixel-based X coordinate</param>
		/// <param name="YCoord">Screen or pixel-based Y coordinate</param>
		public bool IsInsideZone(int XCoord, int YCoord)
		{
			// Hidden zones and zones with a group index outside 0..1 never report a hit.
			if (!this.m_visible || m_GroupIndex < 0 || m_GroupIndex > 1)
				return false;
			if (m_zoneShape == AlarmZoneShapeEnum.Polygon)
			{
				PointF[] plotPoints = m_objDrawCoords as PointF[];
				if (null != plotPoints && plotPoints.Length > 2)
					return ChartMath.IsPointInPolygon(plotPoints.Length, plotPoints, XCoord, YCoord);
			}
			else
			{
				RectangleF plotRect = RectangleF.Empty;
				if (this.m_objDrawCoords is LayoutRect)
					plotRect = ((LayoutRect)m_objDrawCoords).ToRectangleF();
				else if (this.m_objDrawCoords is RectangleF)
					plotRect = (RectangleF)(this.m_objDrawCoords);
				// The bounding rectangle is tested first, so the ellipse test only runs for points
				// inside it.
				if (!plotRect.IsEmpty && plotRect.Contains(XCoord, YCoord))
				{
					if (this.m_zoneShape == AlarmZoneShapeEnum.Rectangle)
						return true;
					else if (m_zoneShape == AlarmZoneShapeEnum.Ellipse)
					{
						double xCoord = XCoord;
						double yCoord = YCoord;
						double halfWidth = 0.5 * plotRect.Width;
						double halfHeight = 0.5 * plotRect.Height;
						double ellipseCenterA = plotRect.X + halfWidth;
						double ellipseCenterB = plotRect.Y + halfHeight;
						// Normalised ellipse equation: the point is inside when (dx/a)^2 +
						// (dy/b)^2 <= 1. For a 100x50 rect, a point 25 right of centre gives 0.25.
						double xterm = (xCoord - ellipseCenterA) / halfWidth;
						yCoord = (yCoord - ellipseCenterB) / halfHeight;
						return ((xterm * xterm + yCoord * yCoord) <= 1);
					}
				}
			}
			return false;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] GetHiddenProperties()
		{
			//only if shape == polygon
			string[] propertyNames = null;
			// PolygonData is hidden from the property grid unless the shape is a polygon; null
			// means nothing is hidden.
			if (this.m_zoneShape != AlarmZoneShapeEnum.Polygon)
				propertyNames = new string[] { "PolygonData" };
			return propertyNames;
		}
	}
	#endregion
}
