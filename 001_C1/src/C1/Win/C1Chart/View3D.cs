/*
 * Holds the 3D view settings of one chart panel (elevation, rotation, depth as a percentage, and
 * shading) and turns them into the pixel displacement that gives plotted shapes their depth.
 * UpdateLayout has to run before any Build method, because those methods read only the cached
 * offsetX, offsetY, stepX and stepY and never the angles. BuildFaces, BuildWalls and BuildBars
 * pick a quadrant from the signs of the offsets and from whether the layout is inverted. They then
 * pass it to a quadrant routine that draws with GDI+ and returns the drawn outlines as
 * PolygonShape arrays. The public setters clamp their input and call NotifyChanges so labels,
 * layout and legend get recomputed.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// A class that can be used to specify the apperance of a chart in the 3D mode.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
	public class View3D
	{
		/// <summary>
		/// Elevation and rotation are angles in degrees, and depth is a percentage from 0 to 100.
		/// The setters and ClampElevation keep them in range.
		/// </summary>
		int elevation;
		int rotation;
		int depth;
		/// <summary>
		/// Total depth displacement in pixels, computed by UpdateLayout. The sign tells which way
		/// the extrusion points, and the Build methods branch on it.
		/// </summary>
		float offsetX;
		float offsetY;
		/// <summary>
		/// Each visible 3D group's share of the offsets. It is set to zero when no group is shown
		/// in 3D.
		/// </summary>
		float stepX;
		float stepY;
		int groupCount;
		/// <summary>
		/// Brightness factors for shaded faces. With ColorDark, vertical faces are scaled by 0.7
		/// and horizontal ones by 0.9. Other shading modes scale them by 1.3 and 1.1.
		/// </summary>
		const float VerticalShade = 0.3F;
		const float HorizontalShade = 0.1F;
		ShadingEnum shading = ShadingEnum.ColorDark;

		/// <summary>
		/// The owning panel. Most members dereference it without a check, and only NotifyChanges
		/// tests it for null.
		/// </summary>
		internal ChartPanel Context;

		/// <summary>
		/// A pie needs only a positive depth. Other chart types also need a nonzero angle, because
		/// with elevation and rotation both 0 the sines in UpdateLayout are 0, which leaves both
		/// offsets at 0.
		/// </summary>
		internal bool Has3DDepth
		{
			get
			{
				if (Context.Chart.ChartGroups[0].ChartType == Chart2DTypeEnum.Pie)
					return depth > 0;
				return depth > 0 && (elevation != 0 || rotation !=0);
			}
		}

		/// <summary>
		/// Reports whether the back face along the category direction is exposed. It is false
		/// whenever the chart has no 3D depth.
		/// </summary>
		internal bool ShowsBackFace
		{
			get
			{
				if (!Has3DDepth)
					return false;
				// When the layout is inverted, the roles of the X and Y offsets are swapped. A reversed x
				// axis flips which sign of the offset exposes the back face.
				if (Context.Layout.IsInverted) 
				{
					if (Context.Layout.AxisX.Reversed)
						return offsetY < 0;
					return offsetY > 0;
				}
				if (Context.Layout.AxisX.Reversed)
					return offsetX > 0;
				return offsetX < 0;
			}
		}

		/// <summary>
		/// Mirrors ShowsBackFace on the other offset. It tests offsetY in a normal layout and
		/// offsetX in an inverted one, and the axis's own Reversed flag flips the sign. Example: in
		/// a normal layout with a non-reversed axis, the axis is visible only when offsetY &gt; 0,
		/// which UpdateLayout produces for a negative elevation.
		/// </summary>
		internal bool IsAxisVisible(ChartAxis axis)
		{
			if (!Has3DDepth)
				return false;
			if (Context.Layout.IsInverted)
			{
				if (axis.Reversed)
					return offsetX > 0;
				return offsetX < 0;
			}
			if (axis.Reversed)
				return offsetY < 0;
			return offsetY > 0;
		}

		internal float OffsetX
		{
			get
			{
				return offsetX;
			}
		}

		internal float OffsetY
		{
			get
			{
				return offsetY;
			}
		}

		/// <summary>
		/// Per-group displacement. The Build methods multiply it by their minLabelHeight argument
		/// to get the extrusion they draw.
		/// </summary>
		internal float StepX
		{
			get
			{
				return stepX;
			}
		}

		internal float StepY
		{
			get
			{
				return stepY;
			}
		}

		internal int GroupCount
		{
			get
			{
				return groupCount;
			}
		}

		/// <summary>
		/// Offsets, steps and group count stay zero until UpdateLayout is called.
		/// </summary>
		internal View3D(ChartPanel panel) 
		{
			Context = panel;
		}

		/// <summary>
		/// Clears only the offsets. stepX, stepY and groupCount keep the values from the last
		/// UpdateLayout.
		/// </summary>
		internal void ResetOffsets()
		{
			offsetX = 0;
			offsetY = 0;
		}

		/// <summary>
		/// Projects the depth into pixels. Example with width 400, depth 20, rotation 30 and
		/// elevation 20: dd=0.5, df≈0.342 and dh≈0.940, so width = 400/(1+0.5·0.940·0.2)·0.2 ≈
		/// 73.1. That gives offsetX ≈ 34.4 and offsetY ≈ -25.0.
		/// </summary>
		internal void UpdateLayout()
		{
			// Elevation may have been stored unclamped by SetParameters, so it is clamped here
			// before its sine and cosine are used.
			ClampElevation();
			double dd = Math.Sin(rotation * Math.PI /180);
			double df = Math.Sin(elevation* Math.PI /180);
			double dh = Math.Cos(elevation* Math.PI /180);
			// Dividing by 1 plus the horizontal share shrinks the base width as rotation grows.
			// This keeps the front plane plus its depth offset within the panel width.
			double width = Context.Size.Width / (1 + Math.Abs(dd) * dh * depth * 0.01) * depth * 0.01;

			offsetX = (float)(width * dd * dh);
			offsetY = (float)(-width * df);
			// Caps the vertical displacement at 75% of the panel height and scales both offsets by
			// the same factor so the direction is kept. Example: height 100 and offsetY -90 give k
			// = 75/90, so offsetY becomes -75.
			float labelsHeight = (float)Math.Abs(offsetY);
			if(labelsHeight > Context.Size.Height * 0.75f)
			{
				float k = Context.Size.Height * 0.75f / labelsHeight;
				offsetY *= k;
				offsetX *= k;
			}

			ChartGroups smChartGroups = Context.Chart.ChartGroups;
			// Only groups whose Is3DView is true share the depth.
			int nVisibleGroups = 0;
			foreach (ChartGroup sf in smChartGroups.ChartGroupsCollection)
				if (sf.Is3DView)
					nVisibleGroups ++;
			// With no 3D group everything is zeroed, which keeps the division below from running
			// on a zero count and leaves the Build methods with flat geometry.
			if (nVisibleGroups == 0)
			{
				stepX = 0;
				stepY = 0;
				offsetY = 0;
				offsetX = 0;
			}
			else 
			{
				// Equal slices: with 2 visible groups and offsetX 34.4, stepX is 17.2.
				stepX = offsetX / nVisibleGroups;
				stepY = offsetY / nVisibleGroups;
			}
			groupCount = nVisibleGroups;
		}

		/// <summary>
		/// Invalidates every piece that depends on the 3D settings: the label arrangement (when
		/// labels exist), the layout and the legend.
		/// </summary>
		private void NotifyChanges()
		{
			if(Context != null)
			{
				C1Chart chart = Context.Chart;
				if(chart.ChartLabels != null)
					chart.ChartLabels.InvalidateArrangement();
				Context.Layout.NotifyChanges();
				chart.m_legend.NotifyChanges();
			}
		}

		/// <summary>
		/// Looks at the first two chart groups. If either is a pie, elevation is kept within 5..85
		/// degrees, otherwise within -45..45. Example: 60 on a bar chart becomes 45, and -10 on a
		/// pie becomes 5.
		/// </summary>
		internal void ClampElevation()
		{
			if (Context.Chart.ChartGroups[0].ChartType == Chart2DTypeEnum.Pie ||
				Context.Chart.ChartGroups[1].ChartType == Chart2DTypeEnum.Pie)
				elevation = Clamp(elevation, 5, 85);
			else 
				elevation = Clamp(elevation, -45, 45);
		}

		/// <summary>
		/// Gets or sets the apparent degree of inclination of the eye-point above the X-axis.
		/// </summary>
		[
		LocalizedDescription("Gets or sets the apparent degree of inclination of the eye-point above the X-axis."),
		RefreshProperties(RefreshProperties.Repaint)
		]
		public int Elevation
		{
			get
			{
				return elevation;
			}
			set
			{
				// The raw value is stored first and clamped afterwards, because the allowed range
				// depends on the chart type.
				elevation = value;
				ClampElevation();
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the apparent degree of rotation of the eye-point to the right of the Y-axis.
		/// </summary>
		[
		LocalizedDescription("Gets or sets the apparent degree of rotation of the eye-point to the right of the Y-axis."),
		RefreshProperties(RefreshProperties.Repaint)
		]
		public int Rotation
		{
			get
			{
				return rotation;
			}
			set
			{
				// Rotation has a fixed range of -45..45 whatever the chart type.
				rotation = Clamp(value, -45, 45);
				NotifyChanges();
			}
		}
	
		/// <summary>
		/// Gets or sets the apparent chart depth as a percentage of chart width.
		/// </summary>
		[
		LocalizedDescription("Gets or sets the apparent chart depth as a percentage of chart width."),
		RefreshProperties(RefreshProperties.Repaint)
		]
		public int Depth
		{
			get
			{
				return depth;
			}
			set
			{
				// Depth is a percentage of the width, clamped to 0..100. Elevation is clamped
				// again before observers are notified.
				depth = Clamp(value, 0, 100);
				ClampElevation();
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the type of shading applied to 3D areas of the chart.
		/// </summary>
		[
		LocalizedDescription("Gets or sets the type of shading applied to 3D areas of the chart."),
		RefreshProperties(RefreshProperties.Repaint)
		]
		public ShadingEnum Shading
		{
			get
			{
				return shading;
			}
			set
			{
				// Stored without validation. GetShadedColor and GetShadedBrush treat every value
				// other than None and ColorDark as lightening.
				shading = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Maps offset signs to quadrants: x≥0,y&lt;0 gives 0; x&lt;0,y&lt;0 gives 1; x≥0,y≥0 gives
		/// 2; x&lt;0,y≥0 gives 3. The four tests cover every pair of ordinary numbers, so null is
		/// returned only when an offset is NaN.
		/// </summary>
		internal PolygonShape[] BuildFaces(Graphics graphics, Pen pen, Brush brush, RectangleF rect, bool showAxes, float minLabelHeight)
		{
			if (offsetX >= 0 && offsetY < 0)
				return BuildFacesForQuadrant(graphics, pen, brush, rect, 0, showAxes, minLabelHeight);
			if (offsetX < 0 && offsetY < 0)
				return BuildFacesForQuadrant(graphics, pen, brush, rect, 1, showAxes, minLabelHeight);
			if (offsetX >= 0 && offsetY >= 0)
				return BuildFacesForQuadrant(graphics, pen, brush, rect, 2, showAxes, minLabelHeight);
			if (offsetX < 0 && offsetY >= 0)
				return BuildFacesForQuadrant(graphics, pen, brush, rect, 3, showAxes, minLabelHeight);
			return null;
		}

		#region 2D 3D drawing functions
		/// <summary>
		/// Draws the back planes of the plot area as extrusions of its edges. One plane runs along
		/// the horizontal edge and one along the vertical edge, both starting at the corner chosen
		/// by the quadrant.
		/// </summary>
		private PolygonShape[] BuildFacesForQuadrant(Graphics graphics, Pen pen, Brush brush, RectangleF rect, int nQuadrant, bool showAxes, float minLabelHeight)
		{
			// Extrusion vector of the planes: the per-group step scaled by minLabelHeight.
			float xDepth = stepX * minLabelHeight;
			float yDepth = stepY * minLabelHeight;
			PointF[] points = new PointF[5];
			PointF vertex = PointF.Empty;
			PointF vertexOpposite = PointF.Empty;
			// vertex is the corner the planes are extruded from, and vertexOpposite is the
			// diagonally opposite corner, where the back edges are drawn from.
			switch (nQuadrant)
			{
				case 0: 
					vertex = new PointF(rect.Right,rect.Top);
					vertexOpposite = new PointF(rect.Left,rect.Bottom);
					break;
				case 1: 
					vertex = new PointF(rect.Left,rect.Top);
					vertexOpposite = new PointF(rect.Right,rect.Bottom);
					break;
				case 2: 
					vertex = new PointF(rect.Right,rect.Bottom);
					vertexOpposite = new PointF(rect.Left,rect.Top);
					break;
				case 3: 
					vertex = new PointF(rect.Left,rect.Bottom);
					vertexOpposite = new PointF(rect.Right,rect.Top);
					break;
			}
			PolygonShape[] sides = null;
			// One slot per drawn plane. With a single plane, whichever plane is drawn lands in
			// slot 0, since faceCount-1 is also 0.
			int faceCount = 2;
			if (!showAxes)
				faceCount = 1;
			sides = new PolygonShape[faceCount];

			ShadedBrush shader = new ShadedBrush(brush);

			// Draws the three back edges. First comes the depth edge from the opposite corner.
			// Then come the far horizontal and vertical edges from its shifted position, with
			// their signs flipped so they run back across the rectangle. In quadrant 0 the corner
			// is bottom-left, the shift is up-right, and the edges go right and up.
			if (pen != null)
			{
				graphics.DrawLine(pen,vertexOpposite.X,vertexOpposite.Y,vertexOpposite.X+xDepth,vertexOpposite.Y+yDepth);
				vertexOpposite.X+=xDepth;
				vertexOpposite.Y+=yDepth;
				float width = rect.Width;
				float height = rect.Height;
				if (xDepth < 0)
					width = -width;
				if (yDepth >= 0)
					height = -height;
				graphics.DrawLine(pen,vertexOpposite.X,vertexOpposite.Y,vertexOpposite.X+width,vertexOpposite.Y);
				graphics.DrawLine(pen,vertexOpposite.X,vertexOpposite.Y,vertexOpposite.X,vertexOpposite.Y-height);
			}

			//YZ plane
			points[0].X = vertex.X;
			points[0].Y = vertex.Y;
			// The fifth point repeats the first so the drawn outline closes on the starting
			// corner.
			points[4].X = vertex.X;
			points[4].Y = vertex.Y;
			points[1].X = vertex.X+xDepth;
			points[1].Y = vertex.Y+yDepth;
			// When the layout is inverted and axes are hidden, only the horizontal plane is drawn, and
			// only the vertical plane otherwise.
			if (showAxes || Context.Layout.IsInverted)
			{
				if (offsetX >= 0)
				{
					// Points 2 and 3 move across the full rectangle width, away from the side the
					// depth leans to, which forms a parallelogram along the horizontal edge.
					points[2].X = points[1].X - rect.Width;
					points[3].X = points[0].X - rect.Width;
				}
				else
				{
					points[2].X = points[1].X + rect.Width;
					points[3].X = points[0].X + rect.Width;
				}
				points[2].Y = points[1].Y;
				points[3].Y = points[0].Y;
				// Callers skip the fill when GetShadedBrush returns null. A shaded brush that is
				// not the caller's brush is disposed right after use.
				Brush local_brush = GetShadedBrush(shader, ColorSlot.Horizontal2);
				if (local_brush != null)
				{
					graphics.FillPolygon(local_brush,points);
					if (!local_brush.Equals(brush))
						local_brush.Dispose();
				}
				if (pen != null)
					graphics.DrawPolygon(pen,points);
				// The clone is needed because the same points array is rewritten for the vertical
				// plane just below.
				sides[faceCount-1] = new PolygonShape((PointF[])points.Clone());
			}
			if (showAxes || !Context.Layout.IsInverted)
			{
				if (offsetY >= 0)
				{
					// Same construction along the vertical edge, moving the full height against
					// the direction of offsetY.
					points[2].Y = points[1].Y - rect.Height;
					points[3].Y = points[0].Y - rect.Height;
				}
				else
				{
					points[2].Y = points[1].Y + rect.Height;
					points[3].Y = points[0].Y + rect.Height;
				}
				points[2].X = points[1].X;
				points[3].X = points[0].X;
				Brush local_brush = GetShadedBrush(shader, ColorSlot.Vertical2);
				if (local_brush != null)
				{
					graphics.FillPolygon(local_brush,points);
					if (!local_brush.Equals(brush))
						local_brush.Dispose();
				}
				if (pen != null)
					graphics.DrawPolygon(pen,points);
				sides[0] = new PolygonShape(points);
			}
			// Called after the last GetShadedBrush request for both planes.
			shader.Reset();
			return sides;
		}

		internal PolygonShape[] BuildWalls(Graphics graphics, Pen pen, Brush brush, RectangleF rect, float minLabelHeight)
		{
			// A rectangle one pixel or smaller in either direction draws nothing and yields null.
			if (rect.Width <= 1 || rect.Height <= 1)
				return null;
			// Quadrant 1 or 3 is chosen by the sign of offsetX when the layout is inverted. Otherwise
			// quadrant 0 or 2 is chosen by the sign of offsetY.
			if (Context.Layout.IsInverted) 
			{
				if (offsetX >= 0 && offsetY < 0)
					return BuildWallsForQuadrant(graphics,pen,brush,rect,1, minLabelHeight);
				if (offsetX < 0 && offsetY < 0)
					return BuildWallsForQuadrant(graphics,pen,brush,rect,3, minLabelHeight);
				if (offsetX >= 0 && offsetY >= 0)
					return BuildWallsForQuadrant(graphics,pen,brush,rect,1, minLabelHeight);
				if (offsetX < 0 && offsetY >= 0)
					return BuildWallsForQuadrant(graphics,pen,brush,rect,3, minLabelHeight);
			}
			else 
			{
				if (offsetX >= 0 && offsetY < 0)
					return BuildWallsForQuadrant(graphics,pen,brush,rect,0, minLabelHeight);
				if (offsetX < 0 && offsetY < 0)
					return BuildWallsForQuadrant(graphics,pen,brush,rect,0, minLabelHeight);
				if (offsetX >= 0 && offsetY >= 0)
					return BuildWallsForQuadrant(graphics,pen,brush,rect,2, minLabelHeight);
				if (offsetX < 0 && offsetY >= 0)
					return BuildWallsForQuadrant(graphics,pen,brush,rect,2, minLabelHeight);
			}
			return null;
		}

		/// <summary>
		/// Draws a cylinder along the rectangle. An ellipse inscribed in a thin face is sheared
		/// into the depth direction to form one end cap, and a copy shifted by the rectangle's
		/// height or width forms the other cap. The side is the band between the two caps'
		/// silhouette halves. The result is the side outline followed by the filled cap.
		/// </summary>
		private PolygonShape[] BuildWallsForQuadrant(Graphics graphics, Pen pen, Brush brush, RectangleF rect, int nQuadrant, float minLabelHeight)
		{
			float cubeDx = stepX * minLabelHeight;
			float cubeDy = stepY * minLabelHeight;
			RectangleF cubeFace = RectangleF.Empty;
			Matrix transformSourceCoords = null;
			Matrix transformTargetCoords = new Matrix();
			float beginAngle = -90;
			switch (nQuadrant)
			{
				case 0:
					// EnsureMinimumSize keeps the face at least 1 pixel on each side, so the
					// rectangle-to-parallelogram mapping below is never built from a zero-sized
					// face.
					cubeFace = EnsureMinimumSize(new RectangleF(rect.X, rect.Y+cubeDy, rect.Width, Math.Abs(cubeDy)));

					/*converts original rect in the affine 2D cross-section*/
					transformSourceCoords = new Matrix(cubeFace,new PointF[]{new PointF(cubeFace.X+cubeDx,cubeFace.Y), new PointF(cubeFace.Right+cubeDx,cubeFace.Y),
						new PointF(cubeFace.Left,cubeFace.Bottom)});
					// Shift from the first cap to the second: the rectangle's height for quadrants
					// 0 and 2, its width for 1 and 3.
					transformTargetCoords.Translate(0,rect.Height);
					break;
				case 1:
					cubeFace = EnsureMinimumSize(new RectangleF(rect.X, rect.Y, Math.Abs(cubeDx), rect.Height));
					/*converts original rect in the affine 2D cross-section*/
					transformSourceCoords = new Matrix(cubeFace,new PointF[]{new PointF(cubeFace.X,cubeFace.Y), new PointF(cubeFace.Right,cubeFace.Y+cubeDy),
						new PointF(cubeFace.Left,cubeFace.Bottom)});
					transformTargetCoords.Translate(rect.Width,0);					
					// The start angle decides where the flattened ellipse's point index 0 falls.
					// The run taken between the two extreme points later never wraps past index 0,
					// so this angle selects which half of the ellipse becomes the visible side
					// edge.
					beginAngle = 0;
					break;
				case 2:
					cubeFace = EnsureMinimumSize(new RectangleF(rect.X, rect.Y, rect.Width, Math.Abs(cubeDy)));
					/*converts original rect in the affine 2D cross-section*/
					transformSourceCoords = new Matrix(cubeFace,new PointF[]{new PointF(cubeFace.X,cubeFace.Y), new PointF(cubeFace.Right,cubeFace.Y),
						new PointF(cubeFace.Left+cubeDx,cubeFace.Bottom)});
					transformTargetCoords.Translate(0,rect.Height);
					beginAngle = +90;
					break;
				case 3:
					cubeFace = EnsureMinimumSize(new RectangleF(rect.X+cubeDx, rect.Y, Math.Abs(cubeDx), rect.Height));
					/*converts original rect in the affine 2D cross-section*/
					transformSourceCoords = new Matrix(cubeFace,new PointF[]{new PointF(cubeFace.X, cubeFace.Y+cubeDy), new PointF(cubeFace.Right,cubeFace.Y),
						new PointF(cubeFace.Left,cubeFace.Bottom+cubeDy)});
					transformTargetCoords.Translate(rect.Width,0);
					beginAngle = 180;
					break;
				default: return null;
			}

			GraphicsPath pathToTransform = new GraphicsPath(FillMode.Winding);
			GraphicsPath targetPath = null;
			PointF[] intervalPoints = new PointF[4];

			// The start angles, measured clockwise in GDI+, put the run on the bottom half for
			// quadrant 0 (-90), the left for 1 (0), the top for 2 (90) and the right for 3 (180).
			pathToTransform.AddArc(cubeFace, beginAngle, 360);
			pathToTransform.Transform(transformSourceCoords);
			// Flattening turns the arc's Bezier segments into line points, so scanning PathPoints
			// below finds real points on the outline.
			pathToTransform.Flatten();
			
			PointF[] pathPoints = pathToTransform.PathPoints;
			byte[] pathTypes = pathToTransform.PathTypes;
			int begin_point_index = 0;
			int end_point_index = 0;
			switch (nQuadrant)
			{
				case 0:
				case 2:
					// For quadrants 0 and 2 the silhouette ends are the leftmost and rightmost
					// points. For quadrants 1 and 3 they are the topmost and bottommost. Ties keep
					// the first index found.
					for (int i=0; i<pathPoints.Length;i++)
					{
						/* calculating interval points*/
						if (i == 0 || pathPoints[i].X < intervalPoints[0].X )
						{ 
							intervalPoints[0].X=pathPoints[i].X;
							intervalPoints[0].Y=pathPoints[i].Y;
							begin_point_index = i;
						}
						if (i == 0 || pathPoints[i].X > intervalPoints[1].X )
						{
							intervalPoints[1].X=pathPoints[i].X;
							intervalPoints[1].Y=pathPoints[i].Y;
							end_point_index = i;
						}
					}
					intervalPoints[2] = new PointF(intervalPoints[1].X, intervalPoints[1].Y+rect.Height);
					intervalPoints[3] = new PointF(intervalPoints[0].X, intervalPoints[0].Y+rect.Height);
					break;
				case 1:
				case 3:
					for (int i=0; i<pathPoints.Length;i++)
					{
						/* calculating interval points*/
						if (i == 0 || pathPoints[i].Y < intervalPoints[0].Y)
						{ 
							intervalPoints[0].X=pathPoints[i].X;
							intervalPoints[0].Y=pathPoints[i].Y;
							begin_point_index = i;
						}
						if (i == 0 || pathPoints[i].Y > intervalPoints[1].Y)
						{
							intervalPoints[1].X=pathPoints[i].X;
							intervalPoints[1].Y=pathPoints[i].Y;
							end_point_index = i;
						}
					}
					intervalPoints[2] = new PointF(intervalPoints[1].X+rect.Width, intervalPoints[1].Y);
					intervalPoints[3] = new PointF(intervalPoints[0].X+rect.Width, intervalPoints[0].Y);
					break;
			}

			targetPath = (GraphicsPath)pathToTransform.Clone();

			// targetPath is the second cap, the first one shifted by the height or width.
			targetPath.Transform(transformTargetCoords);

			// After this swap, pathToTransform is the cap that is filled and returned: the shifted
			// one for quadrants 1 and 2, the original one for 0 and 3.
			if (nQuadrant == 1 || nQuadrant == 2)
			{
				GraphicsPath swapper2 = pathToTransform;
				pathToTransform = targetPath;
				targetPath = swapper2;
			}

			ArrayList points_al = new ArrayList();
			ArrayList types_al = new ArrayList();
			// Copies the contiguous run between the two extreme indexes, whichever of them comes
			// first, together with the point types.
			if (end_point_index < begin_point_index)
			{
				for (int i = end_point_index; i <= begin_point_index; i++)
				{
					points_al.Add(pathPoints[i]);
					types_al.Add(pathTypes[i]);
				}
			}
			else
			{
				for (int i = begin_point_index; i <= end_point_index; i++)
				{
					points_al.Add(pathPoints[i]);
					types_al.Add(pathTypes[i]);
				}
			}

			// The side band is the run, followed by the same run shifted and reversed, then
			// closed. Reversing keeps the combined outline going round in one direction.
			GraphicsPath sidePath1 = new GraphicsPath((PointF[])points_al.ToArray(typeof(PointF)),(byte[])types_al.ToArray(typeof(byte)));
			GraphicsPath sidePath2 = (GraphicsPath)sidePath1.Clone();
			sidePath2.Transform(transformTargetCoords);
			sidePath2.Reverse();
			sidePath1.AddPath(sidePath2,true);
			sidePath1.CloseFigure();

			if (pen != null)
				graphics.DrawPath(pen, targetPath);

			FillStyleBrush scol = null;
			// A FillStyleBrush is asked for a brush fitted to the side's bounds. The plain brush
			// is fetched again for the cap.
			if (brush != null && brush is FillStyleBrush)
			{
				scol = (FillStyleBrush)brush;
				brush = scol.GetBrushForRect(sidePath1.GetBounds());
			}
			if (brush != null)
				graphics.FillPath(brush, sidePath1);
			if (pen != null)
				graphics.DrawPath(pen, sidePath1);

			//draw end
			if (brush != null)
			{
				if (scol != null)
					brush = scol.GetBrush();
				ShadedBrush shader = new ShadedBrush(brush);
				shader.ShadeEnabled = false;
				Brush local_brush = GetShadedBrush(shader, ColorSlot.Horizontal2);
				if (local_brush != null)
				{
					graphics.FillPath(local_brush,pathToTransform);
					if (!local_brush.Equals(brush))
						local_brush.Dispose();
				}
				shader.Reset();
			}
			if (pen != null)
				graphics.DrawPath(pen, pathToTransform);

			// sidePath1 and pathToTransform are handed to the returned shapes, so only the other
			// paths and matrices are disposed here.
			targetPath.Dispose();
			transformSourceCoords.Dispose();
			transformTargetCoords.Dispose();
			sidePath2.Dispose();
			return new PolygonShape[]{new PathShape(sidePath1), new PathShape(pathToTransform)};
		}

		/// <summary>
		/// Same guard and quadrant choice as BuildWalls, with the bar's value-axis span and shape
		/// flags passed through.
		/// </summary>
		internal PolygonShape[] BuildBars(Graphics graphics, Pen pen, Brush brush, RectangleF rect, float minLabelHeight, 
			float valueAxisEnd, float valueAxisEnd2, bool isCube, bool notMinZero)
		{
			if (rect.Width <= 1 || rect.Height <= 1)
				return null;
			if (Context.Layout.IsInverted) 
			{
				if (offsetX >= 0 && offsetY < 0)
					return BuildBarsForQuadrant(graphics,pen,brush,rect,1, minLabelHeight, valueAxisEnd, valueAxisEnd2, isCube, notMinZero);
				if (offsetX < 0 && offsetY < 0)
					return BuildBarsForQuadrant(graphics,pen,brush,rect,3, minLabelHeight, valueAxisEnd, valueAxisEnd2, isCube, notMinZero);
				if (offsetX >= 0 && offsetY >= 0)
					return BuildBarsForQuadrant(graphics,pen,brush,rect,1, minLabelHeight, valueAxisEnd, valueAxisEnd2, isCube, notMinZero);
				if (offsetX < 0 && offsetY >= 0)
					return BuildBarsForQuadrant(graphics,pen,brush,rect,3, minLabelHeight, valueAxisEnd, valueAxisEnd2, isCube, notMinZero);
			}
			else 
			{
				if (offsetX >= 0 && offsetY < 0)
					return BuildBarsForQuadrant(graphics,pen,brush,rect,0, minLabelHeight, valueAxisEnd, valueAxisEnd2, isCube, notMinZero);
				if (offsetX < 0 && offsetY < 0)
					return BuildBarsForQuadrant(graphics,pen,brush,rect,0, minLabelHeight, valueAxisEnd, valueAxisEnd2, isCube, notMinZero);
				if (offsetX >= 0 && offsetY >= 0)
					return BuildBarsForQuadrant(graphics,pen,brush,rect,2, minLabelHeight, valueAxisEnd, valueAxisEnd2, isCube, notMinZero);
				if (offsetX < 0 && offsetY >= 0)
					return BuildBarsForQuadrant(graphics,pen,brush,rect,2, minLabelHeight, valueAxisEnd, valueAxisEnd2, isCube, notMinZero);
			}
			return null;
		}

		/// <summary>
		/// Returns the part of a flattened ellipse that faces an apex point, and fills
		/// intervalPoints with its ends plus those ends shifted by the rectangle size. For
		/// quadrants 0 and 2 the apex is the given point, moved up by the rectangle height unless
		/// notMinZero. The points with the smallest and largest Atan2 direction toward that apex
		/// are taken as the ends. For quadrants 1 and 3 the topmost and bottommost points are used,
		/// as in BuildWallsForQuadrant.
		/// </summary>
		private GraphicsPath GetVisibleArcSegment(RectangleF rect, GraphicsPath path, PointF oppositeVertex, ref PointF[] intervalPoints, int nQuadrant, bool notMinZero)
		{
			PointF[] pathPoints = path.PathPoints;
			byte[] pathTypes = path.PathTypes;
			int begin_point_index = 0;
			int end_point_index = 0;
			double lowest_angle = 0;
			double highest_angle = 0;
			switch (nQuadrant)
			{
				case 0:
				case 2:
					for (int i=0; i<pathPoints.Length;i++)
					{
						double angle = Math.Atan2(oppositeVertex.Y - pathPoints[i].Y - (notMinZero? 0:rect.Height), oppositeVertex.X - pathPoints[i].X);
						/* calculating interval points*/
						if (i == 0 || angle < lowest_angle)
						{ 
							intervalPoints[0].X=pathPoints[i].X;
							intervalPoints[0].Y=pathPoints[i].Y;
							begin_point_index = i;
							lowest_angle = angle;
						}
						if (i == 0 || angle > highest_angle)
						{
							intervalPoints[1].X=pathPoints[i].X;
							intervalPoints[1].Y=pathPoints[i].Y;
							end_point_index = i;
							highest_angle = angle;
						}
					}
					intervalPoints[2] = new PointF(intervalPoints[1].X, intervalPoints[1].Y+rect.Height);
					intervalPoints[3] = new PointF(intervalPoints[0].X, intervalPoints[0].Y+rect.Height);
					break;
				case 1:
				case 3:
					for (int i=0; i<pathPoints.Length;i++)
					{
						/* calculating interval points*/
						if (i == 0 || pathPoints[i].Y < intervalPoints[0].Y)
						{ 
							intervalPoints[0].X=pathPoints[i].X;
							intervalPoints[0].Y=pathPoints[i].Y;
							begin_point_index = i;
						}
						if (i == 0 || pathPoints[i].Y > intervalPoints[1].Y)
						{
							intervalPoints[1].X=pathPoints[i].X;
							intervalPoints[1].Y=pathPoints[i].Y;
							end_point_index = i;
						}
					}
					intervalPoints[2] = new PointF(intervalPoints[1].X+rect.Width, intervalPoints[1].Y);
					intervalPoints[3] = new PointF(intervalPoints[0].X+rect.Width, intervalPoints[0].Y);
					break;
			}
			ArrayList points_al = new ArrayList();
			ArrayList types_al = new ArrayList();
			// The returned run is contiguous in index order and never wraps around index 0.
			if (end_point_index < begin_point_index)
			{
				for (int i = end_point_index; i <= begin_point_index; i++)
				{
					points_al.Add(pathPoints[i]);
					types_al.Add(pathTypes[i]);
				}
			}
			else
			{
				for (int i = begin_point_index; i <= end_point_index; i++)
				{
					points_al.Add(pathPoints[i]);
					types_al.Add(pathTypes[i]);
				}
			}
			return new GraphicsPath((PointF[])points_al.ToArray(typeof(PointF)),(byte[])types_al.ToArray(typeof(byte)));
		}

		/// <summary>
		/// Raises width and height to at least 1, e.g. a width of 0.3 becomes 1. RectangleF is a
		/// value type, so the caller's rectangle is untouched.
		/// </summary>
		private RectangleF EnsureMinimumSize(RectangleF rect)
		{
			if (rect.Width < 1)
				rect.Width = 1;
			if (rect.Height < 1)
				rect.Height = 1;
			return rect;

		}

		/// <summary>
		/// Draws one 3D bar, either as a box or pyramid (isCube) or as a cylinder or cone. When the
		/// value-axis ends differ (isTwoPlane), the bar is cut by two planes whose size scales with
		/// their position along the value axis, which gives a frustum. Otherwise the bar narrows to
		/// an apex at the far end. notMinZero flips which end holds the base. The shapes returned
		/// are the end face first, followed by the side outlines.
		/// </summary>
		private PolygonShape[] BuildBarsForQuadrant(Graphics graphics, Pen pen, Brush brush, RectangleF rect, int nQuadrant, float minLabelHeight, float valueAxisEnd, float valueAxisEnd2, bool isCube, bool notMinZero)
		{
			float cubeDx = stepX * minLabelHeight;
			float cubeDy = stepY * minLabelHeight;
			RectangleF cubeFace = RectangleF.Empty;
			RectangleF extremeFace = RectangleF.Empty;
			Matrix transformSourceCoords = null;
			Matrix transformSourceCoords2 = null;
			Matrix transformTargetCoords = new Matrix();
			float beginAngle = -90f;
			bool isTwoPlane = valueAxisEnd != valueAxisEnd2;

			// Position of the bar's base along the value axis, as a fraction. Example:
			// valueAxisEnd 300, valueAxisEnd2 100 and rect.Bottom 250 give (250-300)/(100-300) =
			// 0.25. A ratio of exactly 0 is replaced by 1 so that base keeps full size.
			float bottomRatio = isTwoPlane? (float)(rect.Bottom-valueAxisEnd)/(float)(valueAxisEnd2-valueAxisEnd): 1;
			if (bottomRatio == 0) bottomRatio = 1;
			float topRatio = 1;
			if (isTwoPlane) topRatio = (float)(rect.Top - valueAxisEnd)/(float)(valueAxisEnd2 - valueAxisEnd);

			switch (nQuadrant)
			{
				case 0:
					cubeFace = EnsureMinimumSize(new RectangleF(rect.X, rect.Y+cubeDy+rect.Height, rect.Width, Math.Abs(cubeDy)));
					/*converts original rect in the affine 2D cross-section*/
					transformSourceCoords = new Matrix(cubeFace, new PointF[]{new PointF(cubeFace.X+cubeDx,cubeFace.Y), new PointF(cubeFace.Right+cubeDx,cubeFace.Y),
						new PointF(cubeFace.Left,cubeFace.Bottom)});
					// The face is shrunk about its centre to the ratio's share of its size. With
					// ratio 0.25 each side moves in by 0.375 of the size, leaving 25%. The matrix
					// was built from the full face first, so the shrunken face stays centred
					// inside the same sheared frame.
					cubeFace.Inflate(-0.5f*(1-bottomRatio)*cubeFace.Width, -0.5f*(1-bottomRatio)*cubeFace.Height);
					transformTargetCoords.Translate(0, rect.Height);
					if (isTwoPlane)
					{
						// The second plane sits at the other end of the bar, sized by topRatio in
						// the same way.
						extremeFace = EnsureMinimumSize(new RectangleF(rect.X, rect.Y+cubeDy, rect.Width, Math.Abs(cubeDy)));
						transformSourceCoords2 = new Matrix(extremeFace, new PointF[]{new PointF(extremeFace.X+cubeDx,extremeFace.Y), new PointF(extremeFace.Right+cubeDx,extremeFace.Y),
																						new PointF(extremeFace.Left,extremeFace.Bottom)});
						extremeFace.Inflate(-0.5f*(1-topRatio)*extremeFace.Width, -0.5f*(1-topRatio)*extremeFace.Height);
					}
					break;
				case 1:
					// In quadrants 1 and 3 the value axis runs horizontally, so the ratios come
					// from rect.Left and rect.Right. The replacement of 0 by 1 is not repeated
					// there.
					bottomRatio = isTwoPlane? (float)(rect.Left-valueAxisEnd)/(float)(valueAxisEnd2-valueAxisEnd): 1;
					cubeFace = EnsureMinimumSize(new RectangleF(rect.X, rect.Y, Math.Abs(cubeDx), rect.Height));
					/*converts original rect in the affine 2D cross-section*/
					transformSourceCoords = new Matrix(cubeFace,new PointF[]{new PointF(cubeFace.X,cubeFace.Y), new PointF(cubeFace.Right,cubeFace.Y+cubeDy),
																						  new PointF(cubeFace.Left,cubeFace.Bottom)});
					cubeFace.Inflate(-0.5f*(1-bottomRatio)*cubeFace.Width, -0.5f*(1-bottomRatio)*cubeFace.Height);
					transformTargetCoords.Translate(rect.Width,0);					
					beginAngle = 0;
					if (isTwoPlane) 
					{
						topRatio = isTwoPlane? (float)(rect.Right-valueAxisEnd)/(float)(valueAxisEnd2-valueAxisEnd): 1;
						extremeFace = EnsureMinimumSize(new RectangleF(rect.X+rect.Width, rect.Y, Math.Abs(cubeDx), rect.Height));
						transformSourceCoords2 = new Matrix(extremeFace,new PointF[]{new PointF(extremeFace.X,extremeFace.Y), new PointF(extremeFace.Right,extremeFace.Y+cubeDy),
							new PointF(extremeFace.Left,extremeFace.Bottom)});
						extremeFace.Inflate(-0.5f*(1-topRatio)*extremeFace.Width, -0.5f*(1-topRatio)*extremeFace.Height);
					}
					break;
				case 2:
					cubeFace = EnsureMinimumSize(new RectangleF(rect.X, rect.Y+rect.Height, rect.Width, Math.Abs(cubeDy)));
					/*converts original rect in the affine 2D cross-section*/
					transformSourceCoords = new Matrix(cubeFace,new PointF[]{new PointF(cubeFace.X,cubeFace.Y), new PointF(cubeFace.Right,cubeFace.Y),
																						  new PointF(cubeFace.Left+cubeDx,cubeFace.Bottom)});
					cubeFace.Inflate(-0.5f*(1-bottomRatio)*cubeFace.Width, -0.5f*(1-bottomRatio)*cubeFace.Height);
					if (isTwoPlane) 
					{
						extremeFace = EnsureMinimumSize(new RectangleF(rect.X, rect.Y, rect.Width, Math.Abs(cubeDy)));
						transformSourceCoords2 = new Matrix(extremeFace,new PointF[]{new PointF(extremeFace.X,extremeFace.Y), new PointF(extremeFace.Right,extremeFace.Y),
							new PointF(extremeFace.Left+cubeDx,extremeFace.Bottom)});
						extremeFace.Inflate(-0.5f*(1-topRatio)*extremeFace.Width, -0.5f*(1-topRatio)*extremeFace.Height);
					}
					transformTargetCoords.Translate(0,rect.Height);
					// Turning the start angle by 180 degrees selects the opposite half of the
					// ellipse when the base is flipped by notMinZero.
					beginAngle = notMinZero && !isTwoPlane ? 270 : 90;
					break;
				case 3:
					bottomRatio = isTwoPlane? (float)(rect.Left-valueAxisEnd)/(float)(valueAxisEnd2-valueAxisEnd): 1;
					cubeFace = EnsureMinimumSize(new RectangleF(rect.X+cubeDx, rect.Y, Math.Abs(cubeDx), rect.Height));
					/*converts original rect in the affine 2D cross-section*/
					transformSourceCoords = new Matrix(cubeFace,new PointF[]{new PointF(cubeFace.X, cubeFace.Y+cubeDy), new PointF(cubeFace.Right,cubeFace.Y),
																						  new PointF(cubeFace.Left, cubeFace.Bottom+cubeDy)});
					transformTargetCoords.Translate(rect.Width,0);
					beginAngle = notMinZero && !isTwoPlane ? 0 : 180;
					cubeFace.Inflate(-0.5f*(1-bottomRatio)*cubeFace.Width, -0.5f*(1-bottomRatio)*cubeFace.Height);
					if (isTwoPlane) 
					{
						topRatio = isTwoPlane? (float)(rect.Right-valueAxisEnd)/(float)(valueAxisEnd2-valueAxisEnd): 1;
						extremeFace = EnsureMinimumSize(new RectangleF(rect.X+rect.Width+cubeDx, rect.Y, Math.Abs(cubeDx), rect.Height));
						transformSourceCoords2 = new Matrix(extremeFace,new PointF[]{new PointF(extremeFace.X, extremeFace.Y+cubeDy), new PointF(extremeFace.Right,extremeFace.Y),
							new PointF(extremeFace.Left, extremeFace.Bottom+cubeDy)});
						extremeFace.Inflate(-0.5f*(1-topRatio)*extremeFace.Width, -0.5f*(1-topRatio)*extremeFace.Height);
					}
					break;

				default: return null;
			}

			GraphicsPath extremePath = null;
			GraphicsPath pathToTransform = new GraphicsPath(FillMode.Winding);
			GraphicsPath targetPath = null;
			GraphicsPath endPath = null;
			PointF[] intervalPoints = new PointF[4];

			// hintPoint begins as the centre of the base cross-section in screen coordinates. It
			// then becomes the apex. For two planes it is placed at valueAxisEnd plus half the
			// depth step. Otherwise it is moved a full bar length up, or to the right for
			// horizontal bars.
			PointF[] hintPoint = new PointF[]{new PointF(cubeFace.X+0.5f*cubeFace.Width, cubeFace.Y+0.5f*cubeFace.Height)};
			transformSourceCoords.TransformPoints(hintPoint);
			if (isTwoPlane)
			{
				if (nQuadrant == 0 || nQuadrant == 2) 
					hintPoint[0].Y = valueAxisEnd + cubeDy*0.5f;
				else
					hintPoint[0].X = valueAxisEnd + cubeDx*0.5f;
			}
			else
			{
				if (nQuadrant == 0 || nQuadrant == 2) hintPoint[0].Y -= rect.Height;
				else hintPoint[0].X += rect.Width;
			}
			// When the base ratio is 1 or 0 the extreme plane is used as the only face. Clearing
			// extremeFace makes its width 0, so the later two-plane branches, which need a width
			// above 1, are skipped and the bar is drawn to the apex.
			if(isTwoPlane && notMinZero)
			{
				if(bottomRatio == 1 || bottomRatio == 0)
				{
					cubeFace = extremeFace;
					transformSourceCoords = transformSourceCoords2;
					extremeFace = RectangleF.Empty;
				}
			}

			/*-------------- cube's YZ plane ---------------*/
			if (isCube)
			{
				// The face index comes from the signs of the step. Four is added when the layout is
				// inverted. Each entry in pointSubset gives the corner pairs of the two visible side
				// faces. A zero step in either direction keeps index 0.
				int cubeFace_nFace = 0;

				if (cubeDx > 0) 
				{
					if (cubeDy < 0) cubeFace_nFace = 0; else
					if (cubeDy > 0) cubeFace_nFace = 1;
				}
				else 
				if (cubeDx < 0) 
				{
					if (cubeDy > 0) cubeFace_nFace = 2; else
						if (cubeDy < 0) cubeFace_nFace = 3;
				}

				if (Context.Layout.IsInverted) cubeFace_nFace += 4;

				// list of faces to be removed, depending on the cube orientation.
				// i.e., if cube's right-bottom point is moved toward top-left corner
				// then visible faces will be [3] and [2], so it's adjacent points 
				// are 0-1 and 1-2; removed face consists of points 3-0, 0-1 and 1-2.
				int[][] pointSubset = new int[][]
					{	new int[]{3, 2, 2, 1},
						new int[]{0, 1, 1, 2},
						new int[]{1, 0, 0, 3},
						new int[]{2, 3, 3, 0},
						
						new int[]{0, 3, 1, 0},
						new int[]{3, 0, 2, 3}, 
						new int[]{2, 3, 1, 2},
						new int[]{1, 0, 2, 1}
					};
				// The face rectangle is sheared into the depth plane. Its four corner points are
				// then indexed by pointSubset.
				pathToTransform.AddRectangle(cubeFace);
				pathToTransform.Transform(transformSourceCoords);
				// With a flipped base, the face moves to the far end of the bar. The apex moves
				// back by the same amount, which returns it to the centre of the original base and
				// turns the pyramid upside down.
				if (notMinZero && !isTwoPlane)
				{
					using (Matrix temp = new Matrix())
					{
						if(nQuadrant % 2 == 0)
						{
							temp.Translate(0, -rect.Height);
							hintPoint[0].Y+=rect.Height;
						}
						else
						{
							temp.Translate(rect.Width, 0);
							hintPoint[0].X-=rect.Width;
						}
						pathToTransform.Transform(temp);
					}
				}
				PointF[] points = pathToTransform.PathPoints;
				targetPath = new GraphicsPath();
				int face1BeginIndex = pointSubset[cubeFace_nFace][0];
				int face1EndIndex   = pointSubset[cubeFace_nFace][1];
				int face2BeginIndex = pointSubset[cubeFace_nFace][2];
				int face2EndIndex   = pointSubset[cubeFace_nFace][3];

				endPath = new GraphicsPath();
				// With two planes, each visible side is a quadrilateral joining the matching
				// corners of both faces. With notMinZero the two point sets are swapped, so the
				// extreme plane becomes the end face that is drawn and returned.
				if (isTwoPlane && extremeFace.Width>1 && extremeFace.Height>1)
				{
					extremePath = new GraphicsPath();
					extremePath.AddRectangle(extremeFace);
					extremePath.Transform(transformSourceCoords2);
					PointF[] points2 = extremePath.PathPoints;
					if(notMinZero)
					{
						PointF[] temp = points2; 
						points2 = points;
						points = temp;
						pathToTransform.Dispose();
						pathToTransform = extremePath;
					}
					else
					{
						extremePath.Dispose();
					}
					targetPath.AddPolygon(new PointF[]{points[face1BeginIndex], points[face1EndIndex], 
						points2[face1EndIndex], points2[face1BeginIndex]});
					endPath.AddPolygon(new PointF[]{points[face2BeginIndex], points[face2EndIndex], 
						points2[face2EndIndex], points2[face2BeginIndex]});
				}
				else 
				{
					// Without a second plane, each visible side is a triangle from two corners of
					// the face to the apex.
					targetPath.AddPolygon(new PointF[]{points[face1BeginIndex], hintPoint[0], points[face1EndIndex]});
					endPath.AddPolygon(new PointF[]{points[face2BeginIndex], hintPoint[0], points[face2EndIndex]});
				}
				//draw figure
				FillStyleBrush scol = null;
				if (brush != null && brush is FillStyleBrush)
				{
					scol = (FillStyleBrush)brush;
					brush = scol.GetBrush();
				}
				// Paint order: the end face with the plain brush, then the first side with a brush
				// fitted to its bounds, then the second side through GetShadedBrush with the
				// Vertical2 slot.
				if (brush != null)
					graphics.FillPath(brush,pathToTransform);
				if (pen != null)
					graphics.DrawPath(pen, pathToTransform);
				if (brush != null)
				{
					if (scol != null)
						brush = scol.GetBrushForRect(targetPath.GetBounds());
					graphics.FillPath(brush, targetPath);
				}
				if (pen != null)
					graphics.DrawPath(pen, targetPath);

				if (brush != null)
				{
					if (scol != null)
						brush = scol.GetBrush();
					ShadedBrush shader = new ShadedBrush(brush);
					shader.ShadeEnabled = false;
					Brush local_brush = GetShadedBrush(shader, ColorSlot.Vertical2);
					if (local_brush != null)
					{
						graphics.FillPath(local_brush,endPath);
						if (!local_brush.Equals(brush))
							local_brush.Dispose();
					}
					shader.Reset();
				}
				if (pen != null)
					graphics.DrawPath(pen, endPath);

				return new PolygonShape[]{new PathShape(pathToTransform), new PathShape(targetPath),new PathShape(endPath)};
			}

			// The round-bar path flattens an ellipse in the sheared face and keeps the half facing
			// the apex, in the same way as BuildWallsForQuadrant.
			pathToTransform.AddArc(cubeFace, beginAngle, 360);
			pathToTransform.Transform(transformSourceCoords);
			pathToTransform.Flatten();
			targetPath = GetVisibleArcSegment(rect, pathToTransform, hintPoint[0], ref intervalPoints, nQuadrant, notMinZero);
			
			// With two planes, the second plane's visible half is reversed and appended, so the
			// side becomes a closed band between the two ellipses.
			if (isTwoPlane && extremeFace.Width>1 && extremeFace.Height>1)
			{
				extremePath = new GraphicsPath(FillMode.Winding);
				extremePath.AddArc(extremeFace, beginAngle, 360);
				extremePath.Transform(transformSourceCoords2);
				extremePath.Flatten();
				GraphicsPath plane2 = GetVisibleArcSegment(rect, extremePath, hintPoint[0], ref intervalPoints, nQuadrant, notMinZero);
				plane2.Reverse();
				targetPath.AddPath(plane2, true);
				targetPath.CloseFigure();

				if(notMinZero)
				{
					pathToTransform.Dispose();
					pathToTransform = extremePath;
				}
				else
					extremePath.Dispose();
			}
			else if (!pathToTransform.IsVisible(hintPoint[0]))
			{
				targetPath.AddLine(targetPath.GetLastPoint(), hintPoint[0]);
				targetPath.AddLine(hintPoint[0], targetPath.PathPoints[0]);
			}

			if(notMinZero)
			{
				// A single-plane bar with a flipped base: the side is rotated 180 degrees about
				// the middle of the bar, and the ellipse is moved to the other end. Example for
				// quadrant 0 or 2: the pivot is halfway down the bar, and the ellipse moves up by
				// rect.Height.
				if(!isTwoPlane)
				{
					float translateX = 0;
					float translateY = 0;
					Matrix temp = new Matrix();
					if (nQuadrant % 2 == 0)
					{
						translateY = rect.Height;
						temp.RotateAt(180, new PointF(hintPoint[0].X, hintPoint[0].Y + rect.Height*0.5f), MatrixOrder.Append);
					}
					else
					{
						translateX = rect.Width;
						temp.RotateAt(180, new PointF(hintPoint[0].X - rect.Width*0.5f, hintPoint[0].Y), MatrixOrder.Append);
					}
					targetPath.Transform(temp);
					temp.Reset();
					temp.Translate(translateX, -translateY);
					pathToTransform.Transform(temp);
					// The swaps below only decide which path is painted last. The one left in
					// targetPath gets the fitted brush and is painted over the other.
					if(nQuadrant != 2 && nQuadrant !=3)
					{
						GraphicsPath swapper = pathToTransform;
						pathToTransform = targetPath;
						targetPath = swapper;
					}
				}
			}
			else
				if(nQuadrant == 2)
				{
					GraphicsPath swapper = pathToTransform;
					pathToTransform = targetPath;
					targetPath = swapper;
				}

			//draw figure
			FillStyleBrush scol2 = null;
			// pathToTransform is always filled with the plain brush, and targetPath with the brush
			// fitted to its own bounds when a FillStyleBrush is given.
			if (brush != null && brush is FillStyleBrush)
			{
				scol2 = (FillStyleBrush)brush;
				brush = scol2.GetBrushForRect(targetPath.GetBounds());
			}
			if (brush != null)
				graphics.FillPath(scol2!=null ? scol2.GetBrush():  brush, pathToTransform);
			if (pen != null)
				graphics.DrawPath(pen,pathToTransform);
			//draw second brush
			if (brush != null)
				graphics.FillPath(brush, targetPath);
			if (pen != null)
			{
				graphics.DrawPath(pen, targetPath);
			}
			return new PolygonShape[]{new PathShape(pathToTransform),new PathShape(targetPath)};
		}

		/// <summary>
		/// Multiplies each RGB channel by the factor, drops the fraction, clamps to 0..255 and
		/// keeps alpha. Example: (250, 0, 128) with 1.3 becomes (255, 0, 166), and 128 with 0.7
		/// becomes 89.
		/// </summary>
		private Color ScaleColor(Color color, float multiply)
		{
			return Color.FromArgb(color.A, Clamp((int)(color.R * multiply), 0, 255), 
				Clamp((int)(color.G * multiply), 0, 255), 
				Clamp((int)(color.B * multiply), 0, 255));
		}
	
		/// <summary>
		/// Both bounds are inclusive, e.g. Clamp(120, 0, 100) returns 100.
		/// </summary>
		private int Clamp(int nValue, int nMin, int nMax)
		{
			if (nValue < nMin)
				return nMin;
			if (nValue > nMax)
				return nMax;
			return nValue;
		}

		/// <summary>
		/// Vertical2 uses the stronger 0.3 shade and Horizontal2 the 0.1 shade. Any other slot, and
		/// any color when shading is None, is returned unchanged.
		/// </summary>
		internal Color GetShadedColor(Color sourceColor, ColorSlot type)
		{
			if (shading == ShadingEnum.None)
				return sourceColor;
			if (type == ColorSlot.Vertical2)
			{
				if (shading == ShadingEnum.ColorDark)
					return ScaleColor(sourceColor, 1-VerticalShade);
				return ScaleColor(sourceColor, 1+VerticalShade);
			}
			else if (type == ColorSlot.Horizontal2)
			{
				if (shading == ShadingEnum.ColorDark)
					return ScaleColor(sourceColor, 1-HorizontalShade);
				return ScaleColor(sourceColor, 1+HorizontalShade);
			}
			return sourceColor;
		}

		/// <summary>
		/// Same factors as GetShadedColor, applied through the shader. With shading None the
		/// shader's own brush is returned. Any slot other than Vertical2 and Horizontal2 yields
		/// null, which callers treat as nothing to fill.
		/// </summary>
		internal Brush GetShadedBrush(ShadedBrush shader, ColorSlot type)
		{
			if (shading == ShadingEnum.None)
				return shader.Brush;
			if (type == ColorSlot.Vertical2)
			{
				if (shading == ShadingEnum.ColorDark)
					return shader.GetShadedBrush(1-VerticalShade);
				return shader.GetShadedBrush(1+VerticalShade);
			}
			else if (type == ColorSlot.Horizontal2)
			{
				if (shading == ShadingEnum.ColorDark)
					return shader.GetShadedBrush(1-HorizontalShade);
				return shader.GetShadedBrush(1+HorizontalShade);
			}
			return null;
		}
		#endregion

		/// <summary>
		/// Writes all four settings directly, without calling NotifyChanges. Elevation is stored
		/// unclamped here and only gets clamped on the next UpdateLayout or setter call.
		/// </summary>
		internal void SetParameters(int percentageDepth, int angleUp, int angleRotation, ShadingEnum shading)
		{
			depth = Clamp(percentageDepth, 0, 100);
			elevation = angleUp;
			rotation = Clamp(angleRotation, -45, 45);
			this.shading = shading;
		}
	}
}
