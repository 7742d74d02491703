/*
 * Draws pie charts into the plot area, either as a grid with one pie per point index or, when the
 * chart is stacked, as concentric rings in one cell, and records slice geometry in a PieSeries
 * that becomes ChartCore.Mapper for hit testing. DrawSeries drives everything: it picks a grid
 * with CalculateLayout, which measures value labels through MeasureValueLabels, sizes each pie,
 * and turns each series' share of the point total into a slice angle. Slices are then painted
 * directly with GDI+, queued in a ClipBatch handed to ChartOverlay at the end, or, in 3D, gathered
 * as PieSlice objects, projected onto an ellipse and drawn as sorted side shapes followed by top
 * faces. ApplyDirection sets the sign of every sweep, and the graphics state saved at the start is
 * restored on both normal exits.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

[TypeConverter(typeof(c1ChartTypeConverter))]
internal class PieChartRenderer : ChartRendererBase
{
	private const int PlotMargin = 5;

	public PieChartRenderer(ChartPanel panel, ChartGroup group) : base(panel, group)
	{
	}

	private int StartAngle { get { return ChartCore.Pie.Start; } }
	private int OtherOffset { get { return ChartCore.Pie.OtherOffset; } }
	private int InnerRadius { get { return ChartCore.Pie.InnerRadius; } }

	/// <summary>
	/// Tries every column count from 1 to count and keeps the grid giving the largest square pie,
	/// then returns that pie's side and reports the grid, the label box relative to a pie, and the
	/// even gap between cells. Returns 0, with one row of count columns, when count is not positive
	/// or bounds has no area, and DrawSeries then draws nothing. Example with no labels, count 3
	/// and bounds 300 by 100: one column gives 3 rows of 300 by 33 (side 33), two give 2 rows of
	/// 150 by 50 (side 50), three give one row of 100 by 100 (side 100), so three columns win.
	/// </summary>
	private int CalculateLayout(Graphics graphics, int count, Rectangle bounds, int gap, out Rectangle labelRect, out int rows, out int columns, out Size spacing)
	{
		labelRect = Rectangle.Empty;
		spacing = Size.Empty;
		columns = count;
		rows = 1;
		if (count <= 0)
		{
			return 0;
		}
		if (bounds.Height <= 0 || bounds.Width <= 0)
		{
			return 0;
		}
		bool vertical = !ChartLayout.AnnotationAxis.IsHorizontal;
		bool hideLabels = ChartCore.HideValueLabels;
		int size = 0;
		for (int i = 1; i <= count; i++)
		{
			// Rows needed to hold count pies in i columns, rounded up: count 5 with 2 columns
			// gives 6 / 2 = 3 rows.
			int rowCount = IntegerDivide(count + i - 1, i);
			int width = IntegerDivide(bounds.Width, i);
			int height = IntegerDivide(bounds.Height, rowCount);
			Size labelSize = hideLabels ? Size.Empty : this.MeasureValueLabels(graphics, new Size(width, height));
			if (!labelSize.IsEmpty)
			{
				// With a vertical annotation axis the labels sit beside each pie and take width;
				// otherwise they sit above or below and take height.
				if (vertical)
				{
					width -= labelSize.Width + gap;
				}
				else
				{
					height -= labelSize.Height + gap;
				}
			}
			// A pie is square, so the smaller cell side is its size; only a strictly larger size
			// replaces the best so far, so ties keep the fewer columns.
			if (height < width)
			{
				width = height;
			}
			if (width > size)
			{
				size = width;
				columns = i;
				rows = rowCount;
				labelRect.Size = labelSize;
			}
		}
		// The size is recomputed from the whole cell of the chosen grid, before labels; label
		// space is then taken out of the leftover spacing instead.
		Size cellSize = new Size(IntegerDivide(bounds.Width, columns), IntegerDivide(bounds.Height, rows));
		size = ((cellSize.Width < cellSize.Height) ? cellSize.Width : cellSize.Height);
		// spacing starts as the room left after placing rows by columns pies of this size.
		spacing = bounds.Size;
		spacing.Width -= columns * size;
		spacing.Height -= rows * size;
		if (!labelRect.Size.IsEmpty)
		{
			if (vertical)
			{
				spacing.Width -= columns * (labelRect.Width + gap);
				// If the labels do not fit in the leftover width, each pie gives up its share of
				// the overflow: shrink is negative, so size drops and the freed height goes back
				// into the vertical spacing. Example: spacing.Width of -30 over 3 columns shrinks
				// each pie by 10 and adds 10 per row to spacing.Height.
				if (spacing.Width < 0)
				{
					int shrink = spacing.Width / columns;
					size += shrink;
					spacing.Height -= shrink * rows;
					spacing.Width = 0;
				}
			}
			else
			{
				spacing.Height -= rows * (labelRect.Height + gap);
				if (spacing.Height < 0)
				{
					int shrink = spacing.Height / rows;
					size += shrink;
					spacing.Width -= shrink * columns;
					spacing.Height = 0;
				}
			}
			// labelRect becomes an offset from a pie's top-left corner: North puts the box above,
			// South below, East to the right and West to the left, each half a gap from the pie
			// edge; any other position leaves it at 0, 0.
			switch (ChartLayout.AnnotationAxis.AxisPosition)
			{
			case CompassEnum.North:
				labelRect.Y = -labelRect.Height - gap / 2;
				break;
			case CompassEnum.South:
				labelRect.Y = size + gap / 2;
				break;
			case CompassEnum.East:
				labelRect.X = size + gap / 2;
				break;
			case CompassEnum.West:
				labelRect.X = -labelRect.Width - gap / 2;
				break;
			}
		}
		// The leftover is split into one gap more than there are cells, so the outer margins equal
		// the gaps between pies; DrawSeries adds these per-gap values to each cell position.
		spacing.Width /= columns + 1;
		spacing.Height /= rows + 1;
		return size;
	}

	/// <summary>
	/// Returns a box big enough for every non-empty value label on the annotation axis, taking the
	/// largest width and the largest height separately, each measured within available. Returns
	/// Size.Empty when the axis is hidden, not annotated with value labels, or has no labels, when
	/// the largest width or height is zero, or when measuring throws.
	/// </summary>
	private Size MeasureValueLabels(Graphics graphics, Size available)
	{
		Size result = Size.Empty;
		ChartAxis axis = ChartLayout.AnnotationAxis;
		if (axis.Visible && axis.AnnotationMethod == AnnotationMethodEnum.ValueLabels && axis.ValueLabels.Count > 0)
		{
			Graphics measureGraphics = null;
			try
			{
				// Without a caller's Graphics, one is created from the chart control and disposed
				// on both the normal and the failure path; a Graphics passed in is not disposed
				// here.
				measureGraphics = ((graphics != null) ? graphics : ((Control)ChartDrawer).CreateGraphics());
				Size size = result;
				foreach (object obj in axis.ValueLabels)
				{
					ValueLabel valueLabel = (ValueLabel)obj;
					string text = valueLabel.Text;
					if (text != null && text.Length > 0)
					{
						Size contentSize = axis.m_ChartStyle.GetContentSize(measureGraphics, available, text, null);
						if (contentSize.Width > size.Width)
						{
							size.Width = contentSize.Width;
						}
						if (contentSize.Height > size.Height)
						{
							size.Height = contentSize.Height;
						}
					}
				}
				if (size.Width <= 0 || size.Height <= 0)
				{
					size = Size.Empty;
				}
				result = size;
				if (graphics == null && measureGraphics != null)
				{
					measureGraphics.Dispose();
					measureGraphics = null;
				}
			}
			catch
			{
				if (graphics == null && measureGraphics != null)
				{
					measureGraphics.Dispose();
					measureGraphics = null;
				}
				result = Size.Empty;
			}
		}
		return result;
	}

	/// <summary>
	/// Returns angle unchanged for counterclockwise pies and negated for clockwise ones. Callers
	/// pass -value, so a slice of value degrees gets a GDI+ sweep of -value (counterclockwise on
	/// screen) or +value (clockwise).
	/// </summary>
	private double ApplyDirection(double angle)
	{
		if (!ChartCore.Pie.Clockwise)
		{
			return angle;
		}
		return -angle;
	}

	/// <summary>
	/// Moves rect outward along the bisector of the slice. offset is a percentage of the radius,
	/// because width * 0.005 is half the width over 100. Example: width 200 and offset 10 move the
	/// slice 10 pixels; with start 0 and sweep 90 the bisector is at 45 degrees, a shift of about 7
	/// by 7.
	/// </summary>
	private Rectangle OffsetSlice(Rectangle rect, int offset, double startAngle, double sweepAngle)
	{
		double angle = (startAngle + sweepAngle / 2.0) * 3.141592653589793 / 180.0;
		double distance = (double)offset * (double)rect.Width * 0.005;
		rect.Offset(this.Round(distance * Math.Cos(angle)), this.Round(distance * Math.Sin(angle)));
		return rect;
	}

	/// <summary>
	/// For a doughnut hole of innerRadius percent, shrinks rect in place to the hole's ellipse and
	/// XORs the current clip with that ellipse, returning the clip from before the change so the
	/// caller can restore it and then draw the inner edge on the updated rect. Returns null and
	/// leaves rect alone when innerRadius is zero or less. Example: width 200 and innerRadius 40
	/// inflate by -60 on each side, leaving an 80 wide hole, 40 percent of the pie.
	/// </summary>
	private Region ExcludeInnerCircle(Graphics graphics, ref RectangleF rect, int innerRadius)
	{
		if (innerRadius <= 0)
		{
			return null;
		}
		Region savedClip = graphics.Clip;
		float insetX = -rect.Width * 0.005f * (float)(100 - innerRadius);
		float insetY = -rect.Height * 0.005f * (float)(100 - innerRadius);
		rect = RectangleF.Inflate(rect, insetX, insetY);
		GraphicsPath graphicsPath = new GraphicsPath();
		graphicsPath.AddEllipse(rect);
		Region clip = graphics.Clip;
		clip.Xor(graphicsPath);
		graphics.Clip = clip;
		graphicsPath.Dispose();
		return savedClip;
	}

	public override void DrawSeries(Graphics graphics, Rectangle bounds)
	{
		// Mapper is cleared first so a hidden plot area or an empty layout leaves no stale hit
		// data; it is set to the new PieSeries only once pies are laid out.
		ChartCore.Mapper = null;
		if (ChartPlotArea.Visible)
		{
			GraphicsState state = graphics.Save();
			bool use3D = false;
			bool stacked = ChartCore.Stacked;
			PieSliceList slices = null;
			// 3D needs both a view with depth and the chart's Use3D; only then are slices
			// collected in a PieSliceList instead of being drawn as they are computed.
			use3D = (ChartPlotArea.view3D.Has3DDepth && ChartCore.Use3D);
			if (use3D)
			{
				slices = new PieSliceList();
				ChartPlotArea.view3D.UpdateLayout();
			}
			Rectangle plotRect = ChartPlotArea.Bounds;
			ChartPlotArea.ApplyMargins(ref plotRect, 5);
			graphics.SetClip(plotRect);
			ChartData chartData = ChartCore.ChartData;
			int seriesCount = chartData.SeriesList.Count;
			int pieCount = 0;
			int maxOffset = this.OtherOffset;
			int innerRadius = this.InnerRadius;
			Rectangle firstPie = Rectangle.Empty;
			// One pie per point index: the longest non-excluded series sets the pie count, and the
			// largest explode offset among the chart default, the series and the point styles sets
			// how much every grid pie is shrunk later.
			foreach (ChartDataSeries series in chartData.SeriesList)
			{
				if (series.Display != SeriesDisplayEnum.Exclude)
				{
					int pointCount = series.PointData.Length;
					if (pointCount > 0)
					{
						if (pointCount > pieCount)
						{
							pieCount = pointCount;
						}
						if (series.Offset > maxOffset)
						{
							maxOffset = series.Offset;
						}
					}
				}
			}
			int styleOffset = chartData.PointStylesList.MaxOffset();
			if (styleOffset > maxOffset)
			{
				maxOffset = styleOffset;
			}
			Rectangle labelRect = Rectangle.Empty;
			Size spacing = Size.Empty;
			int gap = 10;
			// A stacked chart lays out one cell and draws every point index as a ring inside it.
			int count = stacked ? 1 : pieCount;
			int rows;
			int columns;
			int pieSize = this.CalculateLayout(graphics, count, plotRect, gap, out labelRect, out rows, out columns, out spacing);
			// A zero size means no pies or no room, so the saved state is restored before leaving.
			if (pieSize <= 0)
			{
				graphics.Restore(state);
				return;
			}
			bool hasLabels = !labelRect.Size.IsEmpty;
			Rectangle cell = new Rectangle(plotRect.X, plotRect.Y, pieSize, pieSize);
			float stackCenterY = 0f;
			PieSeries hitInfo = new PieSeries(ChartPlotArea, ChartCore, this.ConvertRectangle(plotRect), rows, columns, seriesCount, pieCount);
			ChartCore.Mapper = hitInfo;
			bool raiseDraw = ChartDrawer.isHandleDrawDataSeries;
			ClipBatch batch = UseClipBatch ? new ClipBatch() : null;
			// Each pass builds pie i from the i-th value of every series; a series shorter than i
			// is read as the hole value.
			for (int i = 0; i < pieCount; i++)
			{
				double total = 0.0;
				int seriesIndex = 0;
				double value;
				foreach (ChartDataSeries pointSeries in chartData.SeriesList)
				{
					if (pointSeries.Display != SeriesDisplayEnum.Exclude)
					{
						int pointCount = pointSeries.PointData.Length;
						if (pointCount > 0)
						{
							if (i < pointCount)
							{
								value = pointSeries.Y.GetDoubleElement(i);
							}
							else
							{
								value = chartData.Hole;
							}
							// Only positive, non-hole values count toward the total, so negative
							// or missing values get no slice.
							if (!pointSeries.IsHole(value) && value > 0.0)
							{
								total += value;
							}
							seriesIndex++;
						}
					}
				}
				hitInfo.SetTotal(i, total);
				double angle = 0.0;
				Rectangle pieRect = cell;
				if (stacked)
				{
					// Rings shrink evenly from the full cell toward the hole edge. Example:
					// pieSize 200 with 4 pies and no hole gives insets 0, 25, 50 and 75, so
					// diameters 200, 150, 100 and 50; an inner radius of 40 scales the step by
					// 0.6, giving 200, 170, 140 and 110, all wider than the 80 hole. The hole is
					// ignored in 3D.
					int radius = use3D ? 0 : innerRadius;
					double inset = (double)i * (double)pieSize * (1.0 - 0.01 * radius) / (2.0 * pieCount);
					pieRect.Inflate(-(int)inset, -(int)inset);
					pieRect.X += spacing.Width;
					pieRect.Y += spacing.Height;
					if (i == 0)
					{
						// The outer ring is kept because the 2D hole for every ring is cut
						// relative to it.
						firstPie = pieRect;
					}
				}
				else
				{
					// Cell stride: the pie plus its gap, plus the label box and a gap when labels
					// lie along that axis; a nonzero labelRect.X means labels beside, a nonzero Y
					// means above or below.
					Size size = new Size(pieSize + spacing.Width + ((labelRect.X != 0) ? (labelRect.Width + gap) : 0), pieSize + spacing.Height + ((labelRect.Y != 0) ? (labelRect.Height + gap) : 0));
					// A label on the left or top pushes the pie right or down by the label size
					// plus one and a half gaps, because labelRect.X or Y is then -(size + gap /
					// 2).
					pieRect.X += i % columns * size.Width + spacing.Width - ((labelRect.X < 0) ? (labelRect.X - gap) : 0);
					pieRect.Y += IntegerDivide(i, columns) * size.Height + spacing.Height - ((labelRect.Y < 0) ? (labelRect.Y - gap) : 0);
					// Each pie is inset by a twentieth of its size on every side, so 200 becomes
					// 180, leaving a margin inside its cell.
					pieRect.Inflate(IntegerDivide(-pieSize, 20), IntegerDivide(-pieSize, 20));
				}
				// Centers are stored before the explode shrink below, which keeps the same center.
				hitInfo.centers[i].X = pieRect.X + pieRect.Width / 2;
				hitInfo.centers[i].Y = pieRect.Y + pieRect.Height / 2;
				// Labels are drawn only in grid layout; the box spans the pie's width above or
				// below it, or its height beside it, and label i goes with pie i.
				if (!stacked && hasLabels)
				{
					Rectangle layoutRectangle = pieRect;
					if (labelRect.X == 0)
					{
						layoutRectangle.Y += ((labelRect.Y > 0) ? (pieRect.Height + gap / 2) : (labelRect.Y - gap / 2));
						layoutRectangle.Height = labelRect.Height;
					}
					else if (labelRect.Y == 0)
					{
						layoutRectangle.X += ((labelRect.X > 0) ? (pieRect.Width + gap / 2) : (labelRect.X - gap / 2));
						layoutRectangle.Width = labelRect.Width;
					}
					ChartAxis axis = ChartLayout.AnnotationAxis;
					if (axis.ValueLabels.Count > i)
					{
						ValueLabel valueLabel = axis.ValueLabels[i];
						if (valueLabel != null && !string.IsNullOrEmpty(valueLabel.Text))
						{
							axis.ChartStyle.DrawContent(graphics, layoutRectangle, valueLabel.Text, null);
						}
					}
				}
				// Exploded slices must stay inside the original circle: shrinking radius r by r *
				// m / (m + 100) leaves room for an offset of m percent. Example: width 180 and
				// maxOffset 20 shrink by 15 per side to 150, and a 20 percent offset of the new 75
				// radius moves a slice 15 pixels, back to the old edge.
				if (maxOffset > 0 && !stacked)
				{
					int shrink = this.Round((double)pieRect.Width * 0.5 * ((double)maxOffset / ((double)maxOffset + 100.0)));
					pieRect.Inflate(-shrink, -shrink);
				}
				// Stacked rings each have their own radius in the hit map; grid pies share one
				// default radius.
				if (stacked)
				{
					hitInfo.SetPointValue(i, this.Half(pieRect.Width));
				}
				else
				{
					hitInfo.SetDefaultValue(this.Half(pieRect.Width));
				}
				seriesIndex = 0;
				// seriesIndex counts every series, excluded ones too, so it stays the series'
				// position in SeriesList for point styles, hit data and events.
				foreach (ChartDataSeries sliceSeries in chartData.SeriesList)
				{
					if (sliceSeries.Display != SeriesDisplayEnum.Exclude)
					{
						int pointCount = sliceSeries.PointData.Length;
						if (pointCount > 0)
						{
							if (i < pointCount)
							{
								value = sliceSeries.Y.GetDoubleElement(i);
							}
							else
							{
								value = chartData.Hole;
							}
							if (!chartData.IsHole(value) && value > 0.0 && total != 0.0)
							{
								// The last series in the list takes the angle left over, 360 minus
								// the angle already used, so rounding leaves no gap; earlier
								// series get value * 360 / total. Example: values 1, 1, 1 give 120
								// and 120, then 360 - 240 = 120 for the last.
								if (seriesIndex < seriesCount - 1)
								{
									value = value * 360.0 / total;
								}
								else
								{
									value = 360.0 + this.ApplyDirection(angle);
								}
								Brush brush = null;
								Pen pen = null;
								// The configured start angle is subtracted from the running angle,
								// so slices begin there and follow on from each other.
								double startAngle = angle - (double)this.StartAngle;
								Rectangle sliceRect = pieRect;
								PointStyle pointStyle = chartData.PointStylesList.GetPointStyleAt(seriesIndex, i);
								// A point style's offset overrides the series offset; stacked
								// rings are never exploded.
								int offset = (pointStyle != null) ? pointStyle.Offset : sliceSeries.Offset;
								if (offset > 0 && !stacked)
								{
									sliceRect = this.OffsetSlice(pieRect, offset, startAngle, this.ApplyDirection(-value));
									// In 3D the vertical part of the offset is scaled by the sine
									// of the elevation to match the tilted ellipse; hit areas for
									// 3D slices are set later from the projected geometry.
									if (use3D)
									{
										float shift = (float)(pieRect.Y - sliceRect.Y);
										shift = (float)(Math.Sin(ChartPlotArea.view3D.Elevation * 3.141592653589793 / 180.0) * (double)shift);
										sliceRect.Y = (int)((float)pieRect.Y - shift);
									}
									else
									{
										hitInfo.SetSlice(seriesIndex, i, sliceRect.X + this.Half(sliceRect.Width), sliceRect.Y + this.Half(sliceRect.Height), startAngle, this.ApplyDirection(-value));
									}
								}
								else if (!use3D)
								{
									hitInfo.SetSlice(seriesIndex, i, pieRect.X + this.Half(pieRect.Width), pieRect.Y + this.Half(pieRect.Height), startAngle, this.ApplyDirection(-value));
								}
								RectangleF sliceBounds = new RectangleF((float)sliceRect.X, (float)sliceRect.Y, (float)sliceRect.Width, (float)sliceRect.Height);
								DrawDataSeriesEventArgs drawArgs = null;
								if (raiseDraw)
								{
									drawArgs = new DrawDataSeriesEventArgs(ChartSender, seriesIndex, sliceBounds);
								}
								// Series with other Display values still use up their angle but
								// get no brush or pen, leaving a gap.
								if (sliceSeries.Display == SeriesDisplayEnum.Show || sliceSeries.Display == SeriesDisplayEnum.ExcludeHoles)
								{
									// A DrawDataSeries handler may supply the brush; its brush
									// wins over a point style fill, which wins over the series
									// fill. In 3D the event is raised later, for the top faces.
									if (!use3D && raiseDraw)
									{
										ChartDrawer.OnDrawDataSeries(sliceSeries, drawArgs);
									}
									if (drawArgs != null && drawArgs.Brush != null)
									{
										brush = drawArgs.Brush;
									}
									else if (pointStyle != null)
									{
										brush = pointStyle.FillStyle.GetFillBrush(sliceBounds);
									}
									else
									{
										brush = sliceSeries.FillStyle.GetFillBrush(sliceBounds);
									}
									// Without an outline color the outline uses the fill brush, so
									// edges blend into the slice.
									if (this.HasOutlineColor)
									{
										this.CreatePen(ref pen, sliceSeries.FillStyle);
									}
									else
									{
										pen = new Pen(brush);
									}
								}
								// 3D slices are only collected here; batched slices record a color
								// and shape for the overlay; otherwise the slice is painted now.
								if (use3D)
								{
									slices.Add(new PieSlice(seriesIndex, i, pen, brush, sliceRect, (float)startAngle, (float)this.ApplyDirection(-value), innerRadius));
								}
								else if (batch != null)
								{
									Color color = this.GetBrushColor(brush);
									if (innerRadius > 0 && !stacked)
									{
										float insetX = -(float)sliceRect.Width * 0.005f * (float)(100 - innerRadius);
										float insetY = -(float)sliceRect.Height * 0.005f * (float)(100 - innerRadius);
										RectangleF holeBounds = RectangleF.Inflate(sliceRect, insetX, insetY);
										batch.Add(new ArcItem(color, sliceRect, holeBounds, (float)startAngle, (float)this.ApplyDirection(-value)));
									}
									else
									{
										batch.Add(new PieItem(color, sliceRect, (float)startAngle, (float)this.ApplyDirection(-value)));
									}
								}
								else
								{
									Region savedClip = null;
									RectangleF holeRect = sliceRect;
									// Stacked rings cut the hole from the first, outermost ring,
									// so the hole is the same size for every ring.
									if (innerRadius > 0)
									{
										if (stacked)
										{
											holeRect = firstPie;
										}
										savedClip = this.ExcludeInnerCircle(graphics, ref holeRect, innerRadius);
									}
									if (brush != null)
									{
										graphics.FillPie(brush, sliceRect, (float)startAngle, (float)this.ApplyDirection(-value));
									}
									if (pen != null)
									{
										graphics.DrawPie(pen, sliceRect, (float)startAngle, (float)this.ApplyDirection(-value));
									}
									// The fill was clipped around the hole, so the previous clip
									// is put back and the inner arc drawn along the hole edge to
									// close the outline.
									if (savedClip != null)
									{
										Region clip = graphics.Clip;
										graphics.Clip = savedClip;
										clip.Dispose();
										if (pen != null)
										{
											graphics.DrawArc(pen, holeRect, (float)startAngle, (float)this.ApplyDirection(-value));
										}
									}
								}
								angle += this.ApplyDirection(-value);
								// In 3D the PieSlice keeps the pen and brush for later drawing, so
								// only 2D slices release the pen and the event's own objects here.
								if (slices == null)
								{
									if (pen != null)
									{
										pen.Dispose();
									}
									if (brush != null && drawArgs != null)
									{
										drawArgs.DisposeOwnedObjects();
									}
								}
							}
							else
							{
								// Zero, negative or hole values, or a zero total, register an
								// empty slice at the hole value so the hit map still has an entry
								// for this series and point.
								hitInfo.SetSlice(seriesIndex, i, chartData.Hole, chartData.Hole, 0.0, 0.0);
							}
						}
					}
					seriesIndex++;
				}
				if (slices != null)
				{
					// The side depth is Depth percent of the width, and the top ellipse's height
					// is the pie height times the sine of the elevation; if both exceed the pie
					// height, scale shrinks them to fit. Example: a 200 square pie with Depth 20
					// at 30 degrees gives depth 40 * cos 30 = 34.6 and height 100, total 134.6, so
					// scale stays 1 and top = 32.7 centers the pie vertically.
					float depth = (float)(ChartPlotArea.view3D.Depth * pieRect.Width / 100 * Math.Cos(ChartPlotArea.view3D.Elevation * 3.141592653589793 / 180.0));
					float height = (float)(Math.Sin(ChartPlotArea.view3D.Elevation * 3.141592653589793 / 180.0) * (double)pieRect.Height);
					float totalHeight = height + depth;
					float scale = 1f;
					if (totalHeight > (float)pieRect.Height)
					{
						scale = (float)pieRect.Height / totalHeight;
						depth *= scale;
						totalHeight *= scale;
					}
					float top = ((float)pieRect.Height - totalHeight) / 2f;
					if (stacked)
					{
						hitInfo.SetPointRadiusAndAngle(i, pieRect.Width * scale / 2.0, height * scale / 2f);
					}
					else
					{
						hitInfo.SetDefaultRadiusAndAngle(pieRect.Width * scale / 2.0, height * scale / 2f);
					}
					hitInfo.labelOffset = (int)top;
					HitShapeList shapes = new HitShapeList();
					foreach (PieSlice slice in slices)
					{
						// Each slice's bounds become the flattened ellipse: its own X and width,
						// the top ellipse height, moved down by top, and, when scaled, shrunk and
						// re-centered horizontally.
						RectangleF sliceBounds = new RectangleF((float)slice.Bounds.X, (float)slice.Bounds.Y, (float)slice.Bounds.Width, height);
						sliceBounds.Y += top;
						if (scale != 1f)
						{
							sliceBounds.X += (float)pieRect.Width * (1f - scale) / 2f;
							sliceBounds.Height *= scale;
							sliceBounds.Width *= scale;
						}
						// Stacked rings are all centered on the first ring's vertical center.
						if (stacked)
						{
							if (i == 0)
							{
								stackCenterY = sliceBounds.Y + sliceBounds.Height / 2f;
							}
							else
							{
								sliceBounds.Y = stackCenterY - sliceBounds.Height / 2f;
							}
						}
						// Flat start and end angles are projected onto the ellipse; an end below
						// the start has wrapped and is moved up one turn, and a full 360 degree
						// slice is forced to a full turn so it does not collapse to zero.
						double start = hitInfo.GetAngleForPoint(i, (double)slice.StartAngle * 3.141592653589793 / 180.0, true);
						double end = hitInfo.GetAngleForPoint(i, (double)(slice.StartAngle + slice.SweepAngle) * 3.141592653589793 / 180.0, true);
						if (end < start)
						{
							end += 6.283185307179586;
						}
						if (slice.SweepAngle == 360f)
						{
							end = start + 6.283185307179586;
						}
						float projectedStart = (float)(start * 180.0 / 3.141592653589793);
						float projectedSweep = (float)((end - start) * 180.0 / 3.141592653589793);
						hitInfo.SetSlice(slice.CenterX, slice.CenterY, sliceBounds.X + sliceBounds.Width / 2f, sliceBounds.Y + sliceBounds.Height / 2f, (double)projectedStart, (double)projectedSweep);
						slice.StartAngle = projectedStart;
						slice.SweepAngle = projectedSweep;
						slice.BoundsF = sliceBounds;
						// Only grid pies and the outermost stacked ring get side surfaces, and for
						// stacked charts only the ArcSurface shapes are kept below.
						if (!stacked || i <= 0)
						{
							if (!slice.BaseColor.IsEmpty || slice.colors != null)
							{
								// Direct drawing shades the side colors with the view's Vertical2
								// slot, and the outline takes the side color or turns transparent
								// when no outline color is set; RestoreColors puts the top colors
								// back before the top face is filled.
								if (batch == null)
								{
									if (slice.colors != null)
									{
										Color[] sideColors = slice.GetColors();
										for (int j = 0; j < sideColors.Length; j++)
										{
											sideColors[j] = ChartPlotArea.view3D.GetShadedColor(sideColors[j], ColorSlot.Vertical2);
										}
										slice.SetColors(sideColors);
										if (!this.HasOutlineColor && slice.OutlinePen != null)
										{
											slice.OutlinePen.Color = Color.Transparent;
										}
									}
									else
									{
										Color sideColor = ChartPlotArea.view3D.GetShadedColor(slice.BaseColor, ColorSlot.Vertical2);
										slice.SetSolidColor(sideColor);
										if (!this.HasOutlineColor && slice.OutlinePen != null)
										{
											slice.OutlinePen.Color = sideColor;
										}
									}
								}
							}
							shapes.AddRange(slice.CreateSegments(sliceBounds, projectedStart, projectedSweep, depth));
						}
					}
					if (stacked)
					{
						for (int k = shapes.Count - 1; k >= 0; k--)
						{
							if (!(shapes[k] is ArcSurface))
							{
								shapes.RemoveAt(k);
							}
						}
					}
					// Side shapes are sorted, then drawn or queued as colored paths; a queued
					// path's bounds grow by the overlay edge width so the edge lies inside them.
					shapes.Sort();
					foreach (HitShape shape in shapes)
					{
						if (batch != null)
						{
							GraphicsPath graphicsPath = shape.GetPath();
							if (graphicsPath != null)
							{
								Color shapeColor = this.GetBrushColor(shape.FillBrush);
								if (!shapeColor.IsEmpty)
								{
									ColoredPath coloredPath = new ColoredPath(shapeColor, graphicsPath);
									RectangleF pathBounds = graphicsPath.GetBounds();
									pathBounds.Height += ChartOverlay.ScaleIfEnabled(ChartOverlay.EdgeWidth);
									coloredPath.bound = pathBounds;
									batch.Add(coloredPath);
								}
							}
						}
						else
						{
							shape.Draw(graphics);
						}
					}
					// Hidden shapes are dropped and the rest reversed before going to the hit map
					// for slice labels.
					shapes.RemoveHidden();
					shapes.Reverse();
					hitInfo.SetSliceLabels(i, shapes);
					// Top faces are drawn after all side shapes so they cover them.
					foreach (PieSlice slice in slices)
					{
						if (batch != null)
						{
							Color topColor = this.GetBrushColor(slice.FillBrush);
							if (!topColor.IsEmpty)
							{
								if (innerRadius > 0 && !stacked)
								{
									float insetX = -slice.BoundsF.Width * 0.005f * (float)(100 - innerRadius);
									float insetY = -slice.BoundsF.Height * 0.005f * (float)(100 - innerRadius);
									RectangleF holeBounds = RectangleF.Inflate(slice.BoundsF, insetX, insetY);
									batch.Add(new ArcItem(topColor, slice.BoundsF, holeBounds, slice.StartAngle, slice.SweepAngle));
								}
								else
								{
									batch.Add(new PieItem(topColor, slice.BoundsF, slice.StartAngle, slice.SweepAngle));
								}
							}
						}
						else
						{
							Region savedClip = null;
							RectangleF holeRect = RectangleF.Empty;
							if (slice.FillBrush != null)
							{
								DrawDataSeriesEventArgs drawArgs = null;
								if (raiseDraw)
								{
									drawArgs = new DrawDataSeriesEventArgs(ChartSender, slice.CenterX, slice.BoundsF);
									// The event is raised once per top face, with slice.CenterX
									// used as the series index.
									ChartDrawer.OnDrawDataSeries(ChartCore.ChartData.SeriesList[slice.CenterX], drawArgs);
								}
								if (innerRadius > 0 && !stacked)
								{
									holeRect = slice.BoundsF;
									savedClip = this.ExcludeInnerCircle(graphics, ref holeRect, innerRadius);
								}
								Brush topBrush = null;
								if (drawArgs != null && drawArgs.Brush != null)
								{
									topBrush = drawArgs.Brush;
								}
								else
								{
									slice.RestoreColors();
									topBrush = slice.FillBrush;
								}
								graphics.FillPie(topBrush, slice.BoundsF.X, slice.BoundsF.Y, slice.BoundsF.Width, slice.BoundsF.Height, slice.StartAngle, slice.SweepAngle);
								if (drawArgs != null)
								{
									drawArgs.DisposeOwnedObjects();
								}
							}
							if (slice.OutlinePen != null)
							{
								// Without an outline color the outline matches the slice's base
								// color.
								if (!this.HasOutlineColor && !slice.BaseColor.IsEmpty)
								{
									slice.OutlinePen.Color = slice.BaseColor;
								}
								graphics.DrawPie(slice.OutlinePen, slice.BoundsF, slice.StartAngle, slice.SweepAngle);
							}
							if (savedClip != null)
							{
								Region clip = graphics.Clip;
								graphics.Clip = savedClip;
								clip.Dispose();
								savedClip = null;
								if (slice.OutlinePen != null)
								{
									graphics.DrawArc(slice.OutlinePen, holeRect, slice.StartAngle, slice.SweepAngle);
								}
							}
						}
						// The outline pen belongs to the slice and is disposed after its top is
						// drawn or queued.
						if (slice.OutlinePen != null)
						{
							slice.OutlinePen.Dispose();
						}
					}
					// The list is reused for the next pie.
					slices.Clear();
				}
			}
			// Batched items are drawn together once all pies are done; 3D batches go through
			// DrawItems with the overlay bounds.
			if (batch != null)
			{
				if (use3D)
				{
					ChartOverlay.DrawItems(graphics, batch, ChartOverlay.Bounds, PaintOptions.Default);
				}
				else
				{
					ChartOverlay.Draw(graphics, batch);
				}
				batch.Dispose();
			}
			graphics.Restore(state);
		}
	}

	public override void PostRender(Graphics graphics, Rectangle bounds)
	{
	}
}
