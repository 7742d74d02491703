using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The chart area: the plot cube with the data, the axes and the view.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DArea : baseChartArea
	{
		#region fields
		internal C1Chart3D m_chart;
		private Chart3DView _view;
		private Chart3DAxisCollection _axes;
		internal Chart3DAxis XAxis, YAxis, ZAxis;
		internal SurfaceRenderer SurfaceRenderer;
		internal BarRenderer BarRenderer;
		internal ScatterRenderer ScatterRenderer;
		internal Hashtable PointSizes = new Hashtable();
		// Set by the contours when they change; the area draws everything anew on each paint, so
		// nothing reads it.
		internal bool _renderFull = true;
		private Rectangle _plot;
		#endregion

		internal Chart3DArea(baseChartStyle style, C1Chart3D chart) : base(style, chart)
		{
			m_chart = chart;
			m_visible = true;
			_view = new Chart3DView();
			_view.m_chartGroups = chart.ChartGroups;
			_view.Interaction = new Chart3DInteraction(this, _view);
			_view.Actions.Sync();
			_axes = new Chart3DAxisCollection(this);
			XAxis = new Chart3DAxis(AxisTypeEnum.AxisX, this);
			YAxis = new Chart3DAxis(AxisTypeEnum.AxisY, this);
			ZAxis = new Chart3DAxis(AxisTypeEnum.AxisZ, this);
			_axes.AddAxis(XAxis);
			_axes.AddAxis(YAxis);
			_axes.AddAxis(ZAxis);
			SurfaceRenderer = new SurfaceRenderer(this);
			BarRenderer = new BarRenderer(this);
			ScatterRenderer = new ScatterRenderer(this);
		}

		#region properties
		/// <summary>
		/// Gets the view: rotation, scale and shift.
		/// </summary>
		[LocalizedDescription("Gets the view of the chart.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Chart3DView View
		{
			get { return _view; }
		}

		/// <summary>
		/// Gets the axes.
		/// </summary>
		[LocalizedDescription("Gets the axes of the chart.")]
		[Editor(typeof(Chart3DAxisCollectionEditor), typeof(UITypeEditor))]
		public Chart3DAxisCollection Axes
		{
			get { return _axes; }
		}

		/// <summary>
		/// Gets the X axis.
		/// </summary>
		[Browsable(false)]
		public Chart3DAxis AxisX
		{
			get { return XAxis; }
		}

		/// <summary>
		/// Gets the Y axis.
		/// </summary>
		[Browsable(false)]
		public Chart3DAxis AxisY
		{
			get { return YAxis; }
		}

		/// <summary>
		/// Gets the Z axis.
		/// </summary>
		[Browsable(false)]
		public Chart3DAxis AxisZ
		{
			get { return ZAxis; }
		}

		internal C1Chart3D Chart
		{
			get { return m_chart; }
		}

		internal baseChart m_baseChart
		{
			get { return m_chart; }
		}

		internal Chart3DLegend Legend
		{
			get { return m_chart != null ? m_chart.fLegend : null; }
		}
		#endregion

		#region methods
		/// <summary>
		/// Takes the settings of a view (read from a chart file), keeping this view's links.
		/// </summary>
		internal void AssignView(Chart3DView view)
		{
			if (view != null && view != _view)
				_view.CopyFrom(view);
		}

		internal bool isInCube(double x, double y, double z)
		{
			return Inside(x, XAxis) && Inside(y, YAxis) && Inside(z, ZAxis);
		}

		private static bool Inside(double v, Chart3DAxis axis)
		{
			return v >= Math.Min(axis.Min, axis.Max) && v <= Math.Max(axis.Min, axis.Max);
		}

		private static double Clamp(double v, Chart3DAxis axis)
		{
			return ChartMath.ClampDouble(v, Math.Min(axis.Min, axis.Max), Math.Max(axis.Min, axis.Max));
		}

		/// <summary>
		/// Returns the data coordinates of the point where the annotated edge of an axis sits
		/// (the coordinate of the axis itself is left at its minimum): X and Y run along the
		/// front edges of the floor, Z up the leftmost vertical edge.
		/// </summary>
		internal double[] GetAxisEdge(AxisTypeEnum axis)
		{
			double x0 = XAxis.Min, x1 = XAxis.Max, y0 = YAxis.Min, y1 = YAxis.Max, z0 = ZAxis.Min;
			switch (axis)
			{
				case AxisTypeEnum.AxisX:
				{
					double y = _view.DataDepth((x0 + x1) / 2, y0, z0) < _view.DataDepth((x0 + x1) / 2, y1, z0) ? y0 : y1;
					return new double[] { x0, y, z0 };
				}
				case AxisTypeEnum.AxisY:
				{
					double x = _view.DataDepth(x0, (y0 + y1) / 2, z0) < _view.DataDepth(x1, (y0 + y1) / 2, z0) ? x0 : x1;
					return new double[] { x, y0, z0 };
				}
				case AxisTypeEnum.AxisZ:
				{
					double bx = x0, by = y0;
					float left = float.MaxValue;
					foreach (double x in new double[] { x0, x1 })
						foreach (double y in new double[] { y0, y1 })
						{
							PointF p = _view.DataToDevice(x, y, z0);
							if (p.X < left - 0.5f)
							{
								left = p.X;
								bx = x;
								by = y;
							}
						}
					return new double[] { bx, by, z0 };
				}
			}
			return null;
		}

		/// <summary>
		/// Takes the plotted coordinates, the contour values and the view positions of the points.
		/// </summary>
		private void PreparePoints(Chart3DData data)
		{
			Chart3DDataSet set = data.Set;
			if (set == null || set.Points == null)
				return;
			double[,] contour = data.ContourData;
			Chart3DDataSetGrid grid = set as Chart3DDataSetGrid;
			if (contour != null && (grid == null || contour.GetLength(0) != grid.ColumnCount || contour.GetLength(1) != grid.RowCount))
				contour = null;
			int rows = grid != null ? grid.RowCount : 1;
			Matrix3D m = _view.PerspectiveZRange;
			GridPoint[] points = set.Points;
			for (int k = 0; k < points.Length; k++)
			{
				GridPoint p = points[k];
				if (p == null)
					continue;
				p.x = Clamp(p.X, XAxis);
				p.y = Clamp(p.Y, YAxis);
				p.z = set.IsHole(p.Z) ? p.Z : Clamp(p.Z, ZAxis);
				p.vZ = contour != null ? contour[k / rows, k % rows] : p.Z;
				PointF v = m.Project(p.x, p.y, p.z);
				p.pX = v.X;
				p.pY = v.Y;
			}
		}

		/// <summary>
		/// Draws the area: background, plot cube, data, axes, labels and the zoom rectangle.
		/// </summary>
		public override void Draw(Graphics g, Rectangle r)
		{
			if (!Visible || m_chart == null)
				return;
			base.Draw(g, r);
			Rectangle bounds = new Rectangle(m_location, m_size);
			int margin = Math.Max(4, Math.Min(bounds.Width, bounds.Height) / 50);
			_plot = Rectangle.Inflate(bounds, -margin, -margin);
			if (_plot.Width <= 0 || _plot.Height <= 0)
				return;

			Chart3DGroup group = m_chart.ChartGroups.Group0;
			Chart3DData data = group != null ? group.ChartData : null;
			if (data != null && data.Set != null)
				data.Set.Refresh();
			foreach (Chart3DAxis axis in _axes)
				axis.UpdateAutomaticAxis(m_chart, this);
			_view.Update(new double[] { XAxis.Min, YAxis.Min, ZAxis.Min }, new double[] { XAxis.Max, YAxis.Max, ZAxis.Max }, _plot);

			GraphicsState state = g.Save();
			g.SetClip(bounds);
			if (m_chart.UseAntiAliasedGraphics)
				g.SmoothingMode = SmoothingMode.AntiAlias;
			if (_view.BackColor.A != 0)
				using (SolidBrush b = new SolidBrush(_view.BackColor))
					g.FillRectangle(b, _plot);
			DrawCube(g, true);

			if (data != null && data.Set != null)
			{
				PreparePoints(data);
				group.Contour.RefreshCache();
				switch (group.ChartType)
				{
					case Chart3DTypeEnum.Surface:
						SurfaceRenderer.Draw(g, group);
						break;
					case Chart3DTypeEnum.Bar:
						BarRenderer.Draw(g, group);
						break;
					case Chart3DTypeEnum.Scatter:
						ScatterRenderer.Draw(g, group);
						break;
				}
			}
			DrawCube(g, false);
			g.Restore(state);

			_axes.DrawAxes(g, false);
			if (m_chart.ChartLabels != null)
				m_chart.ChartLabels.Draw(g, this);
			_view.Interaction.DrawZoomRectangle(g);
		}

		// The edges of the plot cube: the walls facing away from the viewer (with their grid
		// lines) before the data, the three front edges of the floor after it.
		private void DrawCube(Graphics g, bool back)
		{
			double[] lo = new double[] { XAxis.Min, YAxis.Min, ZAxis.Min };
			double[] hi = new double[] { XAxis.Max, YAxis.Max, ZAxis.Max };
			Chart3DV3 f = _view.Forward;
			double[] fw = new double[] { f.x, f.y, f.z };
			Color color = m_chart.ForeColor;
			using (Pen pen = new Pen(Color.FromArgb(128, color)))
			using (Pen grid = new Pen(Color.FromArgb(64, color)))
			{
				grid.DashStyle = DashStyle.Dot;
				for (int axis = 0; axis < 3; axis++)
				{
					for (int side = 0; side < 2; side++)
					{
						// A wall is at the back when its outward normal points away from the viewer.
						double sign = side == 0 ? -1 : 1;
						bool isBack = sign * fw[axis] < 0;
						if (!back || !isBack)
							continue;
						int a1 = (axis + 1) % 3, a2 = (axis + 2) % 3;
						double[] c = new double[3];
						c[axis] = side == 0 ? lo[axis] : hi[axis];
						PointF[] poly = new PointF[4];
						for (int k = 0; k < 4; k++)
						{
							c[a1] = (k == 1 || k == 2) ? hi[a1] : lo[a1];
							c[a2] = (k >= 2) ? hi[a2] : lo[a2];
							poly[k] = _view.DataToDevice(c[0], c[1], c[2]);
						}
						g.DrawPolygon(pen, poly);
						foreach (int ga in new int[] { a1, a2 })
						{
							Chart3DAxis gaxis = _axes[ga];
							if (!gaxis.MajorGrid)
								continue;
							int other = ga == a1 ? a2 : a1;
							foreach (double v in gaxis.GetTicks())
							{
								c[ga] = v;
								c[other] = lo[other];
								PointF p0 = _view.DataToDevice(c[0], c[1], c[2]);
								c[other] = hi[other];
								PointF p1 = _view.DataToDevice(c[0], c[1], c[2]);
								g.DrawLine(grid, p0, p1);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Returns the part of the chart area at a device point, or -1 outside the plot.
		/// </summary>
		internal bool PlotContains(int x, int y)
		{
			return Visible && new Rectangle(m_location, m_size).Contains(x, y);
		}

		/// <summary>
		/// Invalidates the area.
		/// </summary>
		public override void Invalidate()
		{
			if (m_chart != null && m_chart.m_PreventChartAreaInvalidation > 0)
				return;
			if (m_chart != null)
				m_chart.Invalidate();
		}
		#endregion

		/// <summary>
		/// Returns the area as text.
		/// </summary>
		public override string ToString()
		{
			return "Chart3DArea";
		}
	}

	/// <summary>
	/// Shared parts of the renderers: access to the area, the view and the styles.
	/// </summary>
	internal abstract class Chart3DRenderer
	{
		protected Chart3DArea area;

		protected Chart3DRenderer(Chart3DArea area)
		{
			this.area = area;
		}

		protected Chart3DView View
		{
			get { return area.View; }
		}

		// Unit normal of a triangle in the plot cube.
		protected double[] Normal(GridPoint a, GridPoint b, GridPoint c)
		{
			Chart3DView v = View;
			double ax = v.ViewportZTransform(AxisTypeEnum.AxisX, a.x), ay = v.ViewportZTransform(AxisTypeEnum.AxisY, a.y), az = v.ViewportZTransform(AxisTypeEnum.AxisZ, a.z);
			double bx = v.ViewportZTransform(AxisTypeEnum.AxisX, b.x) - ax, by = v.ViewportZTransform(AxisTypeEnum.AxisY, b.y) - ay, bz = v.ViewportZTransform(AxisTypeEnum.AxisZ, b.z) - az;
			double cx = v.ViewportZTransform(AxisTypeEnum.AxisX, c.x) - ax, cy = v.ViewportZTransform(AxisTypeEnum.AxisY, c.y) - ay, cz = v.ViewportZTransform(AxisTypeEnum.AxisZ, c.z) - az;
			double nx = by * cz - bz * cy, ny = bz * cx - bx * cz, nz = bx * cy - by * cx;
			double len = Math.Sqrt(nx * nx + ny * ny + nz * nz);
			if (len == 0)
				return new double[] { 0, 0, 1 };
			return new double[] { nx / len, ny / len, nz / len };
		}

		// Lambert shading with the light at the viewer: 40% ambient, 60% diffuse.
		protected Color Shade(Color c, double[] normal)
		{
			Chart3DV3 f = View.Forward;
			double d = Math.Abs(normal[0] * f.x + normal[1] * f.y + normal[2] * f.z);
			double k = 0.4 + 0.6 * d;
			return Color.FromArgb(c.A, (int)(c.R * k), (int)(c.G * k), (int)(c.B * k));
		}

		protected static double Depth(Chart3DView view, GridPoint p)
		{
			return view.DataDepth(p.x, p.y, p.z);
		}

		internal abstract void Draw(Graphics g, Chart3DGroup group);
	}

	/// <summary>
	/// Draws grid data as a surface: cells sorted back to front, filled with the shading or the
	/// contour zones, with contour lines and mesh lines on top.
	/// </summary>
	internal class SurfaceRenderer : Chart3DRenderer
	{
		private struct Cell
		{
			public int I, J, Type;
			public double Depth;
		}

		private GridPoint[] _points;

		internal SurfaceRenderer(Chart3DArea area) : base(area)
		{
		}

		/// <summary>
		/// Returns the index of the point nearest to a position in view coordinates, or -1.
		/// </summary>
		internal int FindNearestPoint(float x, float y)
		{
			if (_points == null)
				return -1;
			int best = -1;
			float min = float.MaxValue;
			for (int i = 0; i < _points.Length; i++)
			{
				GridPoint p = _points[i];
				if (p == null)
					continue;
				float dx = p.pX - x, dy = p.pY - y, d = dx * dx + dy * dy;
				if (d < min)
				{
					min = d;
					best = i;
				}
			}
			return best;
		}

		internal override void Draw(Graphics g, Chart3DGroup group)
		{
			Chart3DDataSetGrid set = group.ChartData.Set as Chart3DDataSetGrid;
			_points = group.ChartData.Set.Points;
			if (set == null || _points == null)
				return;
			int nx = set.ColumnCount, ny = set.RowCount;
			if (nx < 2 || ny < 2)
				return;
			Chart3DView view = View;

			// Cells, with the corner left out when one corner is a hole.
			ArrayList list = new ArrayList();
			for (int i = 0; i < nx - 1; i++)
				for (int j = 0; j < ny - 1; j++)
				{
					GridPoint[] c = Corners(i, j, ny);
					int holes = 0, type = 0;
					double depth = 0;
					for (int k = 0; k < 4; k++)
					{
						if (set.IsHole(c[k].Z))
						{
							holes++;
							type = k == 0 ? 3 : (k == 1 ? 2 : (k == 2 ? 1 : 4));
						}
						else
							depth += Depth(view, c[k]);
					}
					if (holes > 1)
						continue;
					Cell cell = new Cell();
					cell.I = i;
					cell.J = j;
					cell.Type = type;
					cell.Depth = depth / (4 - holes);
					list.Add(cell);
				}
			Cell[] cells = (Cell[])list.ToArray(typeof(Cell));
			ArraySorter.QuickSortArrayBy(cells, delegate(Cell a, Cell b) { return b.Depth.CompareTo(a.Depth); });

			Matrix old = g.Transform;
			Matrix m = old.Clone();
			m.Multiply(view.ScreenMatrix);
			g.Transform = m;
			Chart3DElevation elev = group.Elevation;
			Chart3DContour contour = group.Contour;
			Chart3DSurface surface = group.Surface;
			bool contoured = contour.IsContoured && contour.HasVisibleLevels;
			bool zoned = contour.IsZoned && contour.HasVisibleLevels;
			Chart3DTriangleStrip tri = new Chart3DTriangleStrip();
			using (SolidBrush shade = new SolidBrush(Color.Empty))
			using (Pen mesh = new Pen(Color.Black, 0))
			{
				foreach (Cell cell in cells)
				{
					GridPoint[] c = Corners(cell.I, cell.J, ny);
					tri.SetCorners(c[0], c[1], c[2], c[3], cell.Type);
					GridPoint[][] triangles = Triangles(c, cell.Type);
					bool top = IsTopFacing(triangles[0]);
					SolidBrush brush = null;
					if (elev.IsShaded)
					{
						Color baseColor = top ? elev.ShadedTopColor : elev.ShadedBottomColor;
						shade.Color = elev.ApplyTransparency(Shade(baseColor, Normal(triangles[0][0], triangles[0][1], triangles[0][2])));
						brush = shade;
					}
					if (zoned && contour.ZoneMethod == ZoneMethodEnum.Cells)
					{
						double v = 0;
						int n = 0;
						foreach (GridPoint p in c)
							if (!set.IsHole(p.Z)) { v += p.vZ; n++; }
						shade.Color = contour.GetLevelColor(v / n, shade.Color);
						brush = shade;
					}
					if (contoured || zoned)
						DrawContours(g, view, contour, tri, triangles, brush, contoured, zoned);
					else if (brush != null)
						foreach (GridPoint[] t in triangles)
							g.FillPolygon(brush, new PointF[] { P(t[0]), P(t[1]), P(t[2]) });
					if (elev.IsMeshed)
					{
						mesh.Color = top ? elev.MeshTopColor : elev.MeshBottomColor;
						bool columns = surface.IsColumnMeshShowing && (surface.ColumnMeshFilter <= 1 || cell.I % surface.ColumnMeshFilter == 0);
						bool rows = surface.IsRowMeshShowing && (surface.RowMeshFilter <= 1 || cell.J % surface.RowMeshFilter == 0);
						contour.DrawCellEdges(g, tri, mesh, columns, rows);
					}
				}
			}
			g.Transform = old;
		}

		private void DrawContours(Graphics g, Chart3DView view, Chart3DContour contour, Chart3DTriangleStrip tri, GridPoint[][] triangles, SolidBrush brush, bool contoured, bool zoned)
		{
			int levels = contour.Levels.Count;
			SolidBrush first = zoned && levels > 0 ? contour.Levels[0].Style.FillBrush : brush;
			switch (contour.ContourMethod)
			{
				case ContourMethodEnum.Lines:
					if (zoned)
						contour.DrawContourBands(g, view, brush, tri, float.MaxValue, false, true, true, first);
					else if (brush != null)
						foreach (GridPoint[] t in triangles)
							g.FillPolygon(brush, new PointF[] { P(t[0]), P(t[1]), P(t[2]) });
					if (contoured && tri.CellType == 0)
						contour.DrawContourLines(g, view, brush, tri, float.MaxValue, true, true, zoned, first);
					break;
				case ContourMethodEnum.Bands:
					if (!zoned && brush != null)
						foreach (GridPoint[] t in triangles)
							g.FillPolygon(brush, new PointF[] { P(t[0]), P(t[1]), P(t[2]) });
					if (tri.CellType == 0)
						contour.DrawContourBands(g, view, brush, tri, float.MaxValue, contoured, zoned, zoned, first);
					break;
				default:
					foreach (GridPoint[] t in triangles)
					{
						tri.SetTriangle(t[0], t[1], t[2]);
						contour.DrawZones(g, view, zoned ? null : brush, tri, float.MaxValue, contoured, zoned, zoned, zoned ? first : brush);
					}
					break;
			}
		}

		private static PointF P(GridPoint p)
		{
			return new PointF(p.pX, p.pY);
		}

		private GridPoint[] Corners(int i, int j, int ny)
		{
			return new GridPoint[] { _points[i * ny + j], _points[(i + 1) * ny + j], _points[(i + 1) * ny + j + 1], _points[i * ny + j + 1] };
		}

		// The triangles of a cell: both halves of a full cell, or the three corners that are not
		// holes.
		private static GridPoint[][] Triangles(GridPoint[] c, int type)
		{
			switch (type)
			{
				case 1: return new GridPoint[][] { new GridPoint[] { c[0], c[1], c[3] } };
				case 2: return new GridPoint[][] { new GridPoint[] { c[0], c[2], c[3] } };
				case 3: return new GridPoint[][] { new GridPoint[] { c[1], c[2], c[3] } };
				case 4: return new GridPoint[][] { new GridPoint[] { c[0], c[1], c[2] } };
			}
			return new GridPoint[][] { new GridPoint[] { c[0], c[1], c[2] }, new GridPoint[] { c[0], c[2], c[3] } };
		}

		// A triangle wound counterclockwise (seen from +Z) is the top side when it still winds
		// counterclockwise in view coordinates.
		private static bool IsTopFacing(GridPoint[] t)
		{
			double area = (t[1].pX - t[0].pX) * (t[2].pY - t[0].pY) - (t[2].pX - t[0].pX) * (t[1].pY - t[0].pY);
			return area >= 0;
		}
	}

	/// <summary>
	/// Draws grid data as bars standing on the bar origin, sorted back to front.
	/// </summary>
	internal class BarRenderer : Chart3DRenderer
	{
		private ContourCell[] _cells;
		private int _count;

		internal BarRenderer(Chart3DArea area) : base(area)
		{
		}

		// The top faces of the bars in view coordinates.
		internal ContourCell[] Cells
		{
			get { return _cells; }
		}

		internal int CellCount
		{
			get { return _count; }
		}

		/// <summary>
		/// Returns the grid index of the bar whose top contains (or is nearest to) a position in
		/// view coordinates, or -1.
		/// </summary>
		internal int FindNearestBar(float x, float y)
		{
			if (_cells == null)
				return -1;
			int best = -1;
			float min = float.MaxValue;
			for (int i = _count - 1; i >= 0; i--)
			{
				ContourCell c = _cells[i];
				if (c.Corners == null)
					continue;
				if (ChartMath.IsPointInPolygon(4, c.Corners, x, y))
					return c.Index;
				float cx = (c.Corners[0].X + c.Corners[2].X) / 2 - x, cy = (c.Corners[0].Y + c.Corners[2].Y) / 2 - y;
				float d = cx * cx + cy * cy;
				if (d < min)
				{
					min = d;
					best = c.Index;
				}
			}
			return best;
		}

		internal override void Draw(Graphics g, Chart3DGroup group)
		{
			Chart3DDataSetGrid set = group.ChartData.Set as Chart3DDataSetGrid;
			if (set == null || set.Points == null)
				return;
			Chart3DView view = View;
			GridPoint[] points = set.Points;
			int ny = set.RowCount;
			Chart3DBar bar = group.Bar;
			Chart3DElevation elev = group.Elevation;
			Chart3DContour contour = group.Contour;
			bool zoned = contour.IsZoned && contour.HasVisibleLevels;
			bool contoured = contour.IsContoured && contour.HasVisibleLevels;
			double origin = ChartMath.ClampDouble(bar.Origin, Math.Min(area.AxisZ.Min, area.AxisZ.Max), Math.Max(area.AxisZ.Min, area.AxisZ.Max));

			// Draw order: farthest bar first.
			int[] order = new int[points.Length];
			double[] depth = new double[points.Length];
			for (int k = 0; k < points.Length; k++)
			{
				order[k] = k;
				depth[k] = points[k] == null ? 0 : Depth(view, points[k]);
			}
			ArraySorter.QuickSortArrayBy(order, delegate(int a, int b) { return depth[b].CompareTo(depth[a]); });

			_cells = new ContourCell[points.Length];
			_count = 0;
			Chart3DV3 f = view.Forward;
			Matrix old = g.Transform;
			Matrix m = old.Clone();
			m.Multiply(view.ScreenMatrix);
			g.Transform = m;
			using (SolidBrush brush = new SolidBrush(Color.Empty))
			using (Pen pen = new Pen(elev.MeshTopColor, 0))
			{
				foreach (int k in order)
				{
					GridPoint p = points[k];
					if (p == null || set.IsHole(p.Z))
						continue;
					int col = k / ny, row = k % ny;
					double[] x = new double[2], y = new double[2];
					Extent(set, bar, k, p, out x[0], out x[1], out y[0], out y[1]);
					double z0 = origin, z1 = p.z;
					Color color = bar.GetBarColor(col, row);
					if (color.IsEmpty)
						color = elev.ShadedTopColor;
					if (zoned)
						color = contour.GetLevelColor(p.vZ, color);
					color = elev.ApplyTransparency(color);

					// Faces: -X, +X, -Y, +Y, bottom, top; a face is drawn when it faces the viewer.
					double[] fw = new double[] { f.x, f.y, f.z };
					for (int face = 0; face < 6; face++)
					{
						int axis = face / 2;
						double sign = (face % 2 == 0) ? -1 : 1;
						if (axis == 2 && z1 < z0)
							sign = -sign;
						if (sign * fw[axis] <= 0)
							continue;
						PointF[] poly = Face(view, face, x, y, z0, z1);
						if (elev.IsShaded || zoned)
						{
							double[] n = new double[3];
							n[axis] = 1;
							brush.Color = Shade(color, n);
							g.FillPolygon(brush, poly);
						}
						if (axis < 2 && (zoned || contoured))
						{
							// The side is banded at the contour levels between the bar's origin
							// and its top.
							PointF b1 = Base(view, face, x, y, 1);
							PointF[] pts = new PointF[] { Base(view, face, x, y, 0), b1, b1 };
							double zMin = view.ViewportZTransform(AxisTypeEnum.AxisZ, Math.Min(z0, z1));
							double zMax = view.ViewportZTransform(AxisTypeEnum.AxisZ, Math.Max(z0, z1));
							contour.DrawContourSegments(g, view, pts, zMin, zMax, zoned);
						}
						if (elev.IsMeshed)
						{
							pen.Color = elev.MeshTopColor;
							g.DrawPolygon(pen, poly);
						}
						if (axis == 2)
						{
							ContourCell cell = new ContourCell();
							cell.Corners = poly;
							cell.Depth = (float)depth[k];
							cell.Index = k;
							_cells[_count++] = cell;
						}
					}
				}
			}
			g.Transform = old;
		}

		// The X and Y extent of a bar: a fixed share of the cell (ColumnWidth and RowWidth in
		// percent) or, for the histogram format, the whole cell.
		private void Extent(Chart3DDataSetGrid set, Chart3DBar bar, int k, GridPoint p, out double x0, out double x1, out double y0, out double y1)
		{
			RectangleF gaps = set.GetRectById(k);
			double left = gaps.Width / 2, right = gaps.X / 2, back = gaps.Height / 2, front = gaps.Y / 2;
			if (bar.ColumnFormat == BarFormatEnum.Fixed)
			{
				double w = Math.Min(left, right) * bar.ColumnWidth / 100;
				left = right = w;
			}
			if (bar.RowFormat == BarFormatEnum.Fixed)
			{
				double w = Math.Min(back, front) * bar.RowWidth / 100;
				back = front = w;
			}
			x0 = Clamp(p.X - left, area.AxisX);
			x1 = Clamp(p.X + right, area.AxisX);
			y0 = Clamp(p.Y - front, area.AxisY);
			y1 = Clamp(p.Y + back, area.AxisY);
		}

		private static double Clamp(double v, Chart3DAxis a)
		{
			return ChartMath.ClampDouble(v, Math.Min(a.Min, a.Max), Math.Max(a.Min, a.Max));
		}

		private static PointF[] Face(Chart3DView view, int face, double[] x, double[] y, double z0, double z1)
		{
			double[][] c = new double[4][];
			int axis = face / 2, side = face % 2;
			for (int k = 0; k < 4; k++)
			{
				int u = (k == 1 || k == 2) ? 1 : 0, w = k >= 2 ? 1 : 0;
				switch (axis)
				{
					case 0: c[k] = new double[] { x[side], y[u], w == 0 ? z0 : z1 }; break;
					case 1: c[k] = new double[] { x[u], y[side], w == 0 ? z0 : z1 }; break;
					default: c[k] = new double[] { x[u], y[w], side == 0 ? z0 : z1 }; break;
				}
			}
			PointF[] poly = new PointF[4];
			for (int k = 0; k < 4; k++)
				poly[k] = view.PerspectiveZRange.Project(c[k][0], c[k][1], c[k][2]);
			return poly;
		}

		// A bottom corner of a side face, in plot cube coordinates (for the contour bands).
		private static PointF Base(Chart3DView view, int face, double[] x, double[] y, int u)
		{
			int axis = face / 2, side = face % 2;
			double px = axis == 0 ? x[side] : x[u], py = axis == 0 ? y[u] : y[side];
			return new PointF((float)view.ViewportZTransform(AxisTypeEnum.AxisX, px), (float)view.ViewportZTransform(AxisTypeEnum.AxisY, py));
		}
	}

	/// <summary>
	/// Draws the points of the data as symbols, with connecting lines and drop lines.
	/// </summary>
	internal class ScatterRenderer : Chart3DRenderer
	{
		internal ScatterRenderer(Chart3DArea area) : base(area)
		{
		}

		internal override void Draw(Graphics g, Chart3DGroup group)
		{
			Chart3DData data = group.ChartData;
			Chart3DDataSet set = data.Set;
			GridPoint[] points = set.Points;
			if (points == null)
				return;
			Chart3DView view = View;
			Chart3DDataSetPoint pset = set as Chart3DDataSetPoint;
			Chart3DElevation elev = group.Elevation;
			area.PointSizes.Clear();

			// Connecting lines of the series that ask for them.
			if (pset != null)
			{
				for (int s = 0; s < pset.SeriesCollection.Count; s++)
				{
					Chart3DPointSeries series = pset.SeriesCollection[s];
					if (!series.Visible || !series.Connected || series.Count < 2)
						continue;
					Chart3DLineStyle ls = set.GetLStyleByHash(s);
					if (ls.Pattern == LinePatternEnum.None)
						continue;
					using (Pen pen = ls.CreatePen())
					{
						PointF? prev = null;
						for (int k = 0; k < points.Length; k++)
						{
							GridPoint p = points[k];
							if (p.Index != s)
								continue;
							if (set.IsHole(p.X) || set.IsHole(p.Y) || set.IsHole(p.Z))
							{
								prev = null;
								continue;
							}
							PointF d = view.ToDevice(new PointF(p.pX, p.pY));
							if (prev.HasValue)
								g.DrawLine(pen, prev.Value, d);
							prev = d;
						}
					}
				}
			}

			int[] order = new int[points.Length];
			double[] depth = new double[points.Length];
			double dmin = double.MaxValue, dmax = double.MinValue;
			for (int k = 0; k < points.Length; k++)
			{
				order[k] = k;
				depth[k] = Depth(view, points[k]);
				dmin = Math.Min(dmin, depth[k]);
				dmax = Math.Max(dmax, depth[k]);
			}
			ArraySorter.QuickSortArrayBy(order, delegate(int a, int b) { return depth[b].CompareTo(depth[a]); });
			double zFloor = Math.Min(area.AxisZ.Min, area.AxisZ.Max);
			foreach (int k in order)
			{
				GridPoint p = points[k];
				if (set.IsHole(p.X) || set.IsHole(p.Y) || set.IsHole(p.Z))
					continue;
				if (pset != null && (p.Index >= pset.SeriesCollection.Count || !pset.SeriesCollection[p.Index].Visible))
					continue;
				Chart3DSymbolStyle ss = set.GetSStyleByHash(p.Index);
				int size = ss.Size;
				if (elev.DepthCue && dmax > dmin)
				{
					// Farther points shrink to half size.
					size = (int)Math.Round(size * (1 - 0.5 * (depth[k] - dmin) / (dmax - dmin)));
					area.PointSizes[pset != null ? pset.ComputeFlatIndex(p.Index, p.SubIndex) : p.Index] = size;
				}
				PointF d = view.ToDevice(new PointF(p.pX, p.pY));
				if (elev.DropLines)
					using (Pen pen = new Pen(ss.Color))
						g.DrawLine(pen, d, view.DataToDevice(p.x, p.y, zFloor));
				ss.Draw(g, (int)Math.Round(d.X), (int)Math.Round(d.Y), size);
			}
		}
	}
}
