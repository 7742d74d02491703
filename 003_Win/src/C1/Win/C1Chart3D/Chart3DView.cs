using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Design;
using System.Xml.Serialization;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The view of the chart: rotation, scale and translation, and the transformations from data
	/// to view coordinates (Y up) and from view to device coordinates.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	[Editor(typeof(Chart3DViewEditor), typeof(UITypeEditor))]
	public class Chart3DView
	{
		#region fields
		internal const float DefaultRotationX = 30f;
		internal const float DefaultRotationY = 0f;
		internal const float DefaultRotationZ = 30f;
		// Height of the plot cube relative to its half width.
		internal const double ZScale = 0.7;

		private float _rotationX = DefaultRotationX;
		private float _rotationY = DefaultRotationY;
		private float _rotationZ = DefaultRotationZ;
		private float _hShift;
		private float _vShift;
		private float _scale = 1f;
		private RectangleF _viewRect = RectangleF.Empty;
		private bool _userRect;
		private Font _axisFont;
		private Font _axisTitleFont;
		private Color _backColor = Color.Transparent;
		private PreviewMethodEnum _preview = PreviewMethodEnum.Normal;

		internal Chart3DGroups m_chartGroups;
		internal Chart3DInteraction Interaction;
		private ActionCollection _actions;

		// Axis ranges used by the current transformations.
		private double[] _min = new double[] { -1, -1, -1 };
		private double[] _max = new double[] { 1, 1, 1 };
		private Matrix3D _perspective = new Matrix3D();
		private Matrix3D _perspectiveZRange = new Matrix3D();
		private RectangleF _autoViewRect = new RectangleF(-1, -1, 2, 2);
		private Matrix _screen = new Matrix();
		private Matrix _inverse = new Matrix();
		#endregion

		/// <summary>
		/// Creates a view with the default rotation.
		/// </summary>
		public Chart3DView()
		{
			_actions = new ActionCollection(this);
		}

		#region public properties
		/// <summary>
		/// Gets or sets the rotation about the X axis (the elevation), in degrees.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(DefaultRotationX)]
		[LocalizedDescription("Gets or sets the rotation about the X axis in degrees.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public float RotationX
		{
			get { return _rotationX; }
			set { _rotationX = value % 360; Changed(); }
		}

		/// <summary>
		/// Gets or sets the rotation about the Y axis, in degrees.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(DefaultRotationY)]
		[LocalizedDescription("Gets or sets the rotation about the Y axis in degrees.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public float RotationY
		{
			get { return _rotationY; }
			set { _rotationY = value % 360; Changed(); }
		}

		/// <summary>
		/// Gets or sets the rotation about the Z axis, in degrees.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(DefaultRotationZ)]
		[LocalizedDescription("Gets or sets the rotation about the Z axis in degrees.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public float RotationZ
		{
			get { return _rotationZ; }
			set { _rotationZ = value % 360; Changed(); }
		}

		/// <summary>
		/// Gets or sets the horizontal shift of the view, as a fraction of the view width.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0f)]
		[LocalizedDescription("Gets or sets the horizontal shift of the view.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public float ViewportHorizontalShift
		{
			get { return _hShift; }
			set { _hShift = value; Changed(); }
		}

		/// <summary>
		/// Gets or sets the vertical shift of the view, as a fraction of the view height.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0f)]
		[LocalizedDescription("Gets or sets the vertical shift of the view.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public float ViewportVerticalShift
		{
			get { return _vShift; }
			set { _vShift = value; Changed(); }
		}

		/// <summary>
		/// Gets or sets the magnification of the view.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(1f)]
		[LocalizedDescription("Gets or sets the magnification of the view.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public float ViewportScale
		{
			get { return _scale; }
			set
			{
				if (value > 0)
				{
					_scale = value;
					Changed();
				}
			}
		}

		/// <summary>
		/// Gets or sets the rectangle, in view coordinates, that fills the chart area; by default
		/// it is computed from the rotated plot cube.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public RectangleF ViewRect
		{
			get { return _userRect ? _viewRect : _autoViewRect; }
			set
			{
				_viewRect = value;
				_userRect = !value.IsEmpty;
				Changed();
			}
		}

		/// <summary>
		/// Gets or sets the font of the axis annotations.
		/// </summary>
		[LocalizedDescription("Gets or sets the font of the axis annotations.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Font AxisFont
		{
			get { return _axisFont != null ? _axisFont : System.Windows.Forms.Control.DefaultFont; }
			set { _axisFont = value; Changed(); }
		}

		/// <summary>
		/// Gets or sets the font of the axis titles.
		/// </summary>
		[LocalizedDescription("Gets or sets the font of the axis titles.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Font AxisTitleFont
		{
			get { return _axisTitleFont != null ? _axisTitleFont : AxisFont; }
			set { _axisTitleFont = value; Changed(); }
		}

		/// <summary>
		/// Gets or sets the background color of the plot.
		/// </summary>
		[LocalizedDescription("Gets or sets the background color of the plot.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color BackColor
		{
			get { return _backColor; }
			set { _backColor = value; Changed(); }
		}

		/// <summary>
		/// Gets or sets how the chart is drawn while it is moved with the mouse.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(PreviewMethodEnum.Normal)]
		[LocalizedDescription("Gets or sets how the chart is drawn while it is moved.")]
		public PreviewMethodEnum PreviewMethod
		{
			get { return _preview; }
			set { _preview = value; }
		}

		/// <summary>
		/// Gets the mouse and key bindings of the chart interaction.
		/// </summary>
		[LocalizedDescription("Gets the mouse and key bindings of the chart interaction.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Editor(typeof(ActionCollectionEditor), typeof(UITypeEditor))]
		public ActionCollection Actions
		{
			get { return _actions; }
		}
		#endregion

		#region transformations
		internal Matrix3D Perspective
		{
			get { return _perspective; }
		}

		internal Matrix3D PerspectiveZRange
		{
			get { return _perspectiveZRange; }
		}

		internal Matrix3D ProjectionMatrix
		{
			get { return _perspectiveZRange; }
		}

		internal Matrix ScreenMatrix
		{
			get { return _screen; }
		}

		internal Matrix InverseScreenMatrix
		{
			get { return _inverse; }
		}

		/// <summary>
		/// Unit vector from the plot toward the viewer, in world coordinates.
		/// </summary>
		internal Chart3DV3 Forward
		{
			get
			{
				// The third column of the rotation holds the world direction of view depth.
				Matrix3D r = Rotation();
				return new Chart3DV3(-r.m[0, 2], -r.m[1, 2], -r.m[2, 2]);
			}
		}

		/// <summary>
		/// Maps a data value of an axis to the plot cube: X and Y to -1..1, Z to -ZScale..ZScale.
		/// </summary>
		internal double ViewportZTransform(AxisTypeEnum axis, double value)
		{
			int i = axis == AxisTypeEnum.AxisX ? 0 : (axis == AxisTypeEnum.AxisY ? 1 : 2);
			double range = _max[i] - _min[i];
			double n = range != 0 ? (value - _min[i]) / range * 2 - 1 : 0;
			return i == 2 ? n * ZScale : n;
		}

		// World rotation: about Z (azimuth), then X (elevation), then Y; the result has X to the
		// right, Z toward the viewer and Y up.
		private Matrix3D Rotation()
		{
			Matrix3D r = Matrix3D.Multiply(Matrix3D.Rotation(2, (int)Math.Round(-_rotationZ)), Matrix3D.Rotation(0, (int)Math.Round(_rotationX)));
			r = Matrix3D.Multiply(r, Matrix3D.Rotation(1, (int)Math.Round(_rotationY)));
			// Swap to view axes: view x = x, view y = z, depth = y (positive is farther).
			Matrix3D swap = new Matrix3D();
			swap.m[1, 1] = 0; swap.m[1, 2] = 1;
			swap.m[2, 2] = 0; swap.m[2, 1] = 1;
			return Matrix3D.Multiply(r, swap);
		}

		/// <summary>
		/// Computes the transformations for the axis ranges and the device rectangle of the plot.
		/// </summary>
		internal void Update(double[] min, double[] max, Rectangle plot)
		{
			for (int i = 0; i < 3; i++)
			{
				_min[i] = min[i];
				_max[i] = max[i] > min[i] ? max[i] : min[i] + 1;
			}
			_perspective = Rotation();
			Matrix3D normalize = Matrix3D.Multiply(
				Matrix3D.Translation(-_min[0], -_min[1], -_min[2]),
				Matrix3D.Scaling(2 / (_max[0] - _min[0]), 2 / (_max[1] - _min[1]), 2 * ZScale / (_max[2] - _min[2])));
			normalize = Matrix3D.Multiply(normalize, Matrix3D.Translation(-1, -1, -ZScale));
			_perspectiveZRange = Matrix3D.Multiply(normalize, _perspective);

			// The base view rectangle holds the rotated cube with room for the axis annotations.
			float x0 = float.MaxValue, y0 = float.MaxValue, x1 = float.MinValue, y1 = float.MinValue;
			for (int k = 0; k < 8; k++)
			{
				PointF p = _perspective.Project((k & 1) == 0 ? -1 : 1, (k & 2) == 0 ? -1 : 1, (k & 4) == 0 ? -ZScale : ZScale);
				x0 = Math.Min(x0, p.X); x1 = Math.Max(x1, p.X);
				y0 = Math.Min(y0, p.Y); y1 = Math.Max(y1, p.Y);
			}
			float mx = (x1 - x0) * 0.15f, my = (y1 - y0) * 0.15f;
			_autoViewRect = new RectangleF(x0 - mx, y0 - my, x1 - x0 + 2 * mx, y1 - y0 + 2 * my);

			RectangleF v = ViewRect;
			v = new RectangleF(v.X + _hShift * v.Width, v.Y + _vShift * v.Height, v.Width / _scale, v.Height / _scale);
			float k0 = Math.Min(plot.Width / v.Width, plot.Height / v.Height);
			if (float.IsNaN(k0) || float.IsInfinity(k0) || k0 <= 0)
				k0 = 1;
			float dx = plot.Left + (plot.Width - v.Width * k0) / 2 - v.X * k0;
			float dy = plot.Bottom - (plot.Height - v.Height * k0) / 2 + v.Y * k0;
			_screen = new Matrix(k0, 0, 0, -k0, dx, dy);
			_inverse = _screen.Clone();
			_inverse.Invert();
		}

		/// <summary>
		/// Maps a point from view to device coordinates.
		/// </summary>
		internal PointF ToDevice(PointF p)
		{
			float[] e = _screen.Elements;
			return new PointF(p.X * e[0] + e[4], p.Y * e[3] + e[5]);
		}

		/// <summary>
		/// Projects a data point to device coordinates.
		/// </summary>
		internal PointF DataToDevice(double x, double y, double z)
		{
			return ToDevice(_perspectiveZRange.Project(x, y, z));
		}

		/// <summary>
		/// Depth of a data point in view coordinates; larger is farther.
		/// </summary>
		internal double DataDepth(double x, double y, double z)
		{
			return _perspectiveZRange.Depth(x, y, z);
		}
		#endregion

		#region interaction
		internal bool IsUserSet()
		{
			return _userRect;
		}

		/// <summary>
		/// Resets the rotation, the scale and the shift of the view.
		/// </summary>
		public void ResetTransformation()
		{
			_rotationX = DefaultRotationX;
			_rotationY = DefaultRotationY;
			_rotationZ = DefaultRotationZ;
			_hShift = 0;
			_vShift = 0;
			_scale = 1;
			Changed();
		}

		// Rotation in degrees for a mouse move: free rotation turns about Z with horizontal
		// moves and about X with vertical moves; a chosen axis takes the larger move.
		internal void RotationForDrag(float difX, float difY, AxisTypeEnum axis, ref float rotationX, ref float rotationY, ref float rotationZ)
		{
			const float degreesPerPixel = 0.5f;
			float d = Math.Abs(difX) > Math.Abs(difY) ? difX : difY;
			switch (axis)
			{
				case AxisTypeEnum.None:
					rotationZ = difX * degreesPerPixel;
					rotationX = difY * degreesPerPixel;
					break;
				case AxisTypeEnum.AxisX:
					rotationX = d * degreesPerPixel;
					break;
				case AxisTypeEnum.AxisY:
					rotationY = d * degreesPerPixel;
					break;
				case AxisTypeEnum.AxisZ:
					rotationZ = d * degreesPerPixel;
					break;
			}
		}

		// Applies a rotation step.
		internal void Rotate(RotateEventArgs e)
		{
			_rotationX = (_rotationX + e.RotationX) % 360;
			_rotationY = (_rotationY + e.RotationY) % 360;
			_rotationZ = (_rotationZ + e.RotationZ) % 360;
			Changed();
		}

		// Applies a new shift and scale.
		internal void SetViewport(ViewportState state)
		{
			_hShift = state.HorizontalShift;
			_vShift = state.VerticalShift;
			if (state.Scale > 0)
				_scale = state.Scale;
			Changed();
		}

		internal void CopyFrom(Chart3DView v)
		{
			_rotationX = v._rotationX;
			_rotationY = v._rotationY;
			_rotationZ = v._rotationZ;
			_hShift = v._hShift;
			_vShift = v._vShift;
			_scale = v._scale;
			_viewRect = v._viewRect;
			_userRect = v._userRect;
			_axisFont = v._axisFont;
			_axisTitleFont = v._axisTitleFont;
			_backColor = v._backColor;
			_preview = v._preview;
			Changed();
		}

		private void Changed()
		{
			if (m_chartGroups != null && m_chartGroups.m_c1C3D != null)
				m_chartGroups.m_c1C3D.Invalidate();
		}
		#endregion

		/// <summary>
		/// Returns the view as text.
		/// </summary>
		public override string ToString()
		{
			return "Chart3DView";
		}
	}
}
