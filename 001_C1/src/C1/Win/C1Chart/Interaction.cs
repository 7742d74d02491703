/*
 * Turns mouse drags on the chart into translate, scale, zoom and rotate operations on the owning
 * chart area. Setting Enabled hooks the chart's MouseDown, MouseMove and MouseUp events. A press
 * inside the plot area is matched against the action collection; a match starts an action with
 * StartAction, each move runs the matching Do method, and the release goes through EndAction,
 * which applies a zoom only at that point. Translate, scale and zoom build a TransformEventArgs
 * from the current axis limits, adjust it and pass it to the chart's OnTransform; if that throws,
 * the saved limits are put back. The four action objects also round-trip their settings through
 * string properties for serialization.
 */
namespace C1.Win.C1Chart
{
	using System;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Drawing.Design;


	/// <summary>
	/// Defines the user interaction settings of the chart: translate, scale, zoom and rotate.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Interaction
	{
		/// <summary>
		/// Chart area whose axes, plot area, 3D view and chart are read and changed by every
		/// action.
		/// </summary>
		private ChartAreaCore owner;
		/// <summary>
		/// Set by StartAction and cleared by EndAction; each Do method returns at once unless it is
		/// set.
		/// </summary>
		private bool isDragging;
		/// <summary>
		/// ActionResult.None while idle; mouse move and mouse up only do work when it is something
		/// else.
		/// </summary>
		private ActionResult currentAction;
		private bool enabled;
		private GdiChartCanvas canvas;
		private InteractionAppearance appearance;
		/// <summary>
		/// Last processed mouse position; translate and scale measure each step from it and then
		/// move it up to the pointer, so every move applies only the change since the previous one.
		/// </summary>
		private Point startPoint = new Point(0, 0);
		private Point currentPoint = new Point(0, 0);
		/// <summary>
		/// Press position. Scaling keeps the data point under it fixed, and zooming uses it as the
		/// fixed corner of the selection rectangle.
		/// </summary>
		private Point anchorPoint = Point.Empty;
		/// <summary>
		/// Zoom frame in client coordinates; empty when none is drawn, and cleared again by
		/// ApplyZoom.
		/// </summary>
		internal Rectangle selectionRectangle = Rectangle.Empty;
		/// <summary>
		/// Holds the same four objects that the action fields below reference.
		/// </summary>
		private ActionCollection actions = new ActionCollection();
		internal bool allowDataLoad = true;
		// Cleared while an editor edits the actions, so that they do not run meanwhile.
		internal bool m_editing = true;
		/// <summary>
		/// Axis limits captured by SaveValues before each transform, so RestoreValues can undo a
		/// transform that throws.
		/// </summary>
		private double savedMinX, savedMaxX, savedMinY, savedMaxY, savedMinY2, savedMaxY2;
		/// <summary>
		/// Smallest allowed axis spans, set by Calc when an action starts; for log axes they are in
		/// natural-log units.
		/// </summary>
		private double minSizeX, minSizeY, minSizeY2;
		private bool highPrecision;
		/// <summary>
		/// Created once in Init and never replaced; the Data properties and IsInteractionDefault
		/// read these fields directly.
		/// </summary>
		private Action translateAction;
		private Action scaleAction;
		private Action zoomAction;
		private Action rotateAction;

		/// <summary>
		/// Creates a new instance of <see cref="Interaction"/> class.
		/// </summary>
		/// <param name="owner">Target chart area object.</param>
		internal Interaction(ChartAreaCore owner)
		{
			this.owner = owner;
			// Init must run here because the Data properties and IsDefault dereference the action
			// fields without null checks.
			Init();
		}

		// action collection
		/// <summary>
		/// Gets a collection that contains transformation actions.
		/// </summary>
		[LocalizedDescription("Gets the collection of actions."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(ActionCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public ActionCollection Actions
		{
			get
			{
				return actions;
			}
		}

		/// <summary>
		/// Gets or sets a value that determines whether interaction is enabled.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the chart interaction is enabled."), DefaultValue(false), DesignerSerializationVisibility(
			 DesignerSerializationVisibility.Visible)]
		public bool Enabled
		{
			get
			{
				return enabled;
			}
			set
			{
				if (value != enabled)
				{
					enabled = value;
					// Because only an actual change reaches here, each change adds or removes the
					// three handlers exactly once and never subscribes them twice.
					EnableInteraction(enabled);
				}
			}
		}

		/// <summary>
		/// Gets or sets the interaction appearance.
		/// </summary>
		[DefaultValue(InteractionAppearance.Default), LocalizedDescription("Gets or sets the interaction appearance."), 
		Editor(typeof(AppearanceEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public InteractionAppearance Appearance
		{
			get
			{
				return appearance;
			}
			set
			{
				appearance = value;
			}
		}

		/// <summary>
		/// Gets a value that determines whether to use default user interaction settings.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the interaction settings are default."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsDefault
		{
			get
			{
				return IsInteractionDefault();
			}
			set
			{
				// Assigning false does nothing; assigning true restores the default button,
				// modifier and axes of all four actions.
				if (value)
					ResetInteractions();
			}
		}

		/// <summary>
		/// Gets or sets the string with information about translation actions .
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string TranslationData
		{
			get
			{
				// The string has the form Axis;Modifier;MouseButton, for example AxesXY;Shift;Left
				// with the defaults.
				return translateAction.ToString();
			}
			set
			{
				// While allowDataLoad is false, loaded strings are ignored and the current
				// settings stay.
				if (!allowDataLoad)
					return;

				// LoadState parses the fields in order and swallows any error, so a string that
				// fails on the modifier still updates the axis.
				if (translateAction != null)
					translateAction.LoadState(value);
			}
		}

		/// <summary>
		/// Returns a value that indicates whether the <see cref="TranslationData"/> should be serialized.
		/// </summary>
		/// <returns></returns>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeTranslationData()
		{
			// All four ShouldSerialize methods return the same test, so the four strings are
			// written together or not at all.
			return !IsInteractionDefault();
		}

		/// <summary>
		/// Gets or sets the string with information about scaling actions .
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string ScaleData
		{
			get
			{
				return scaleAction.ToString();
			}
			set
			{
				if (!allowDataLoad)
					return;

				if (scaleAction != null)
					scaleAction.LoadState(value);
			}
		}

		/// <summary>
		/// Returns a value that indicates whether the <see cref="ScaleData"/> should be serialized.
		/// </summary>
		/// <returns></returns>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeScaleData()
		{
			return !IsInteractionDefault();
		}

		/// <summary>
		/// Gets or sets the string with information about zooming actions .
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string ZoomData
		{
			get
			{
				return zoomAction.ToString();
			}
			set
			{
				if (!allowDataLoad)
					return;

				if (zoomAction != null)
					zoomAction.LoadState(value);
			}
		}

		/// <summary>
		/// Returns a value that indicates whether the <see cref="ZoomData"/> should be serialized.
		/// </summary>
		/// <returns></returns>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeZoomData()
		{
			return !IsInteractionDefault();
		}

		/// <summary>
		/// Gets or sets the string with information about rotation actions .
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string RotateData
		{
			get
			{
				return rotateAction.ToString();
			}
			set
			{
				if (!allowDataLoad)
					return;

				if (rotateAction != null)
					rotateAction.LoadState(value);
			}
		}

		/// <summary>
		/// Returns a value that indicates whether the <see cref="RotateData"/> should be serialized.
		/// </summary>
		/// <returns></returns>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeRotateData()
		{
			return !IsInteractionDefault();
		}

#region internals

		// target chart accessor
		internal ChartAreaCore ChartContext
		{
			get
			{
				return owner;
			}
			set
			{
				owner = value;
			}
		}

		internal bool IsDragActive
		{
			get
			{
				return isDragging;
			}
		}
		#region calculation minimum sizes 
		/// <summary>
		/// The minimum span is a fixed fraction of the data range: a range of 0 to 100 gives 0.1,
		/// or 1e-7 when highPrecision is set.
		/// </summary>
		private double GetMinSize(double d1, double d2)
		{
			if (highPrecision)
				return 1e-9 * (d2 - d1);
			else
				return 1E-3 * (d2 - d1);
		}

		private void PrepareMinAxis(ChartAxis axis, ref double d1, ref double d2)
		{
			PrepareMinAxis(axis, ref d1, ref d2, double.NaN);
		}
		/// <summary>
		/// On a log axis both limits and the optional value are moved to natural-log space, so
		/// spans and positions become proportional; a NaN value is passed back unchanged.
		/// </summary>
		private double PrepareMinAxis(ChartAxis axis, ref double d1, ref double d2, double val)
		{
			if (axis.LogScale)
			{
				d1 = Math.Log(d1);
				d2 = Math.Log(d2);
				if (!double.IsNaN(val))
					val = Math.Log(val);
			}
			return val;
		}

		/// <summary>
		/// Reverses PrepareMinAxis by raising e to each limit, so results computed in log space
		/// become axis values again.
		/// </summary>
		private void PrepareAxis(ChartAxis axis, ref double d1, ref double d2)
		{
			if (axis.LogScale)
			{
				d1 = Math.Pow(Math.E, d1);
				d2 = Math.Pow(Math.E, d2);
			}
		}

		private void Calc()
		{
			// The minimum sizes come from the full data extent of the two groups, not from the
			// current axis limits; the X and Y ranges use group 0 and the AxisY2 range uses group
			// 1's Y data.
			ChartGroup group1 = owner.Chart.ChartGroups[0];
			ChartGroup group2 = owner.Chart.ChartGroups[1];
			double old_x_min, old_x_max, old_y_min, old_y_max, old_z_min, old_z_max;
			// X and Y limits come from the first group's data. The AxisY2 limits come from the
			// second group's Y data.
			old_x_min = group1.ChartData.ComputeMinX(true);
			old_x_max = group1.ChartData.ComputeMaxX(true);
			old_y_min = group1.ChartData.ComputeMinY(true);
			old_y_max = group1.ChartData.ComputeMaxY(true);
			old_z_min = group2.ChartData.ComputeMinY(true);
			old_z_max = group2.ChartData.ComputeMaxY(true);

			// Tiny spans (1e-9 of the range) are allowed only when both groups are XY plots or
			// area charts; otherwise the limit is 1e-3 of the range.
			highPrecision =
					(group1.ChartType == Chart2DTypeEnum.XYPlot || group1.ChartType == Chart2DTypeEnum.Area) &&
					(group2.ChartType == Chart2DTypeEnum.XYPlot || group2.ChartType == Chart2DTypeEnum.Area);

			PrepareMinAxis(owner.AxisX, ref old_x_min, ref old_x_max);
			PrepareMinAxis(owner.AxisY, ref old_y_min, ref old_y_max);
			PrepareMinAxis(owner.AxisY2, ref old_z_min, ref old_z_max);

			minSizeX = GetMinSize(old_x_min, old_x_max);
			minSizeY = GetMinSize(old_y_min, old_y_max);
			minSizeY2 = GetMinSize(old_z_min, old_z_max);
		}
		#endregion

		/// <summary>
		/// The event arguments start out equal to the current limits, so any axis an action leaves
		/// untouched keeps its values when OnTransform runs.
		/// </summary>
		private TransformEventArgs SaveValues()
		{
			savedMinX = owner.AxisX.Minimum;
			savedMaxX = owner.AxisX.Maximum;
			savedMinY = owner.AxisY.Minimum;
			savedMaxY = owner.AxisY.Maximum;
			savedMinY2 = owner.AxisY2.Minimum;
			savedMaxY2 = owner.AxisY2.Maximum;
			return new TransformEventArgs(savedMinX, savedMinY, savedMinY2, savedMaxX, savedMaxY, savedMaxY2);
		}

		/// <summary>
		/// Writes back the six limits captured by the last SaveValues call.
		/// </summary>
		private void RestoreValues()
		{
			owner.AxisX.Minimum = savedMinX;
			owner.AxisX.Maximum = savedMaxX;
			owner.AxisY.Minimum = savedMinY;
			owner.AxisY.Maximum = savedMaxY;
			owner.AxisY2.Minimum = savedMinY2;
			owner.AxisY2.Maximum = savedMaxY2;
		}

		private void ChartMouseDown(object sender, MouseEventArgs e)
		{
			// Presses outside the plot area, or while an editor has cleared m_editing, start
			// nothing.
			if (!owner.PlotArea.Bounds.Contains(e.X, e.Y) || !m_editing)
				return;
			ActionResult act = actions.Raise(e);

			// When several groups are in use, only rotation can start.
			if (act != ActionResult.Rotate && owner.Chart.ChartGroups.MultipleGroups)
				return;
			if (act != ActionResult.None)
				StartAction(act, e);
		}

		private void ChartMouseUp(object sender, MouseEventArgs e)
		{
			if (currentAction != ActionResult.None)
				EndAction(e);
		}

		private void ChartMouseMove(object sender, MouseEventArgs e)
		{
			// The pointer position is tracked even while idle, because StartAction falls back to
			// it when it is not given mouse arguments.
			currentPoint.X = e.X;
			currentPoint.Y = e.Y;
			if (currentAction != ActionResult.None)
				UpdateAction(e);
		}

		private void EnableInteraction(bool enable)
		{
			// Removal with a new delegate works because delegates to the same method on the same
			// instance compare equal.
			if (enable)
			{
				((Control)owner.Chart).MouseDown += new MouseEventHandler(ChartMouseDown);
				((Control)owner.Chart).MouseUp += new MouseEventHandler(ChartMouseUp);
				((Control)owner.Chart).MouseMove += new MouseEventHandler(ChartMouseMove);
			}
			else
			{
				((Control)owner.Chart).MouseDown -= new MouseEventHandler(ChartMouseDown);
				((Control)owner.Chart).MouseUp -= new MouseEventHandler(ChartMouseUp);
				((Control)owner.Chart).MouseMove -= new MouseEventHandler(ChartMouseMove);
			}
		}

		/// <summary>
		/// Each move is sent to the handler of the action chosen at press time, whatever keys are
		/// held later.
		/// </summary>
		private void UpdateAction(EventArgs e)
		{
			switch (currentAction)
			{
				case ActionResult.Translate:
					DoTranslate(e);
					break;
				case ActionResult.Scale:
					DoScale(e);
					break;
				case ActionResult.Zoom:
					DoZoom(e);
					break;
				case ActionResult.Rotate:
					DoRotate(e);
					break;
			}
		}

		/// <summary>
		/// Translate, scale and zoom need a Cartesian X axis; rotation does not.
		/// </summary>
		private bool UseTransformActions
		{
			get
			{
				return owner.AxisX.IsCartesian;
			}
		}

		private void StartAction(ActionResult action, EventArgs e)
		{
			if (action != ActionResult.Rotate && !UseTransformActions)
				return;
			// Rotation needs a nonzero 3D depth and at least one group drawn in 3D.
			if (action == ActionResult.Rotate)
				if (owner.PlotArea.view3D.Depth == 0 || !owner.Chart.ChartGroups[0].Use3D && !owner.Chart.ChartGroups[1].Use3D)
					return;

			currentAction = action;

			// For a sticky zoom, a canvas of the chart is taken before dragging; DoZoom copies
			// from it to repaint the areas the rectangle leaves.
			if (currentAction == ActionResult.Zoom)
				if ((Appearance & InteractionAppearance.Sticky) > 0)
				{
					if (canvas != null)
						canvas.Dispose();
					canvas = new GdiChartCanvas(owner.Chart);
				}

			MouseEventArgs ev = null;

			if (e is MouseEventArgs)
				ev = (MouseEventArgs)e;

			// The start and anchor points are set only on the first start of a drag, and the
			// anchor only when mouse coordinates are available.
			if (!isDragging)
			{
				isDragging = true;
				if (ev != null)
				{
					startPoint.X = ev.X;
					startPoint.Y = ev.Y;
					anchorPoint = startPoint;
				}
				else
				{
					startPoint.X = currentPoint.X;
					startPoint.Y = currentPoint.Y;
				}
			}
			// Minimum sizes are recomputed on every start, so they follow the data and chart types
			// as they are at that moment.
			Calc();
		}

		private void EndAction(EventArgs e)
		{
			MouseEventArgs ev = null;

			if (e is MouseEventArgs)
				ev = (MouseEventArgs)e;

			if (isDragging)
			{
				if (ev != null)
				{
					currentPoint.X = ev.X;
					currentPoint.Y = ev.Y;
				}
				isDragging = false;
				// Zooming changes the axes only on release; the other actions already changed them
				// while moving.
				if (currentAction == ActionResult.Zoom)
					ApplyZoom();
				owner.Chart.Invalidate();
			}

			// The canvas is released whether or not a drag was in progress.
			if (canvas != null)
			{
				canvas.Dispose();
				canvas = null;
			}

			currentAction = ActionResult.None;
		}

		/// <summary>
		/// Shifts the axis limits by the data distance the pointer moved since the last step.
		/// </summary>
		private void DoTranslate(EventArgs e)
		{
			if (isDragging)
			{
				MouseEventArgs ev = null;

				if (e is MouseEventArgs)
					ev = (MouseEventArgs)e;

				if (ev != null)
				{
					// find out axis flags
					AxisFlagEnum translateAxes = translateAction.Axis;
					bool transX = (translateAxes & AxisFlagEnum.X) != 0,
						transY = (translateAxes & AxisFlagEnum.Y) != 0,
						transZ = (translateAxes & AxisFlagEnum.Z) != 0;

					bool translated = false;
					double xc = 0, yc = 0, yc1 = 0, xc1 = 0, d;
					TransformEventArgs ea = SaveValues();

					try
					{
						// first group
						if ((transX || transY) &&
							owner.Chart.ChartGroups[0].CoordToDataCoord(ev.X, ev.Y, ref xc, ref yc)
							&& owner.Chart.ChartGroups[0].CoordToDataCoord(startPoint.X, startPoint.Y, ref xc1, ref yc1))
						{

							if (transX)
							{
								// The delta is subtracted so the content follows the pointer: when
								// a drag right gives xc - xc1 = 5, limits 10 to 20 become 5 to 15.
								d = xc - xc1;
								ea.MinX -= d;
								ea.MaxX -= d;
								translated = true;
							}

							if (transY)
							{
								d = yc - yc1;
								ea.MinY -= d;
								ea.MaxY -= d;
							}

						}

						// second group
						if (transZ || (transX && !translated))
							if (owner.Chart.ChartGroups[1].CoordToDataCoord(ev.X, ev.Y, ref xc, ref yc)
								&& owner.Chart.ChartGroups[1].CoordToDataCoord(startPoint.X, startPoint.Y, ref xc1, ref yc1))
							{

								if (transX && !translated)
								{
									d = xc - xc1;
									ea.MinX -= d;
									ea.MaxX -= d;
								}

								d = yc - yc1;
								ea.MinY2 -= d;
								ea.MaxY2 -= d;
							}

						// OnTransform applies the new limits; any exception leads to the saved
						// limits being restored and a repaint.
						owner.Chart.OnTransform(this, ea);
					}
					catch
					{
						// something is wrong, restore values and repaint
						RestoreValues();
						owner.Chart.Repaint = true;
					}

					// The reference point moves to the pointer even after a failure, so the next
					// step does not repeat the same delta.
					startPoint.X = ev.X;
					startPoint.Y = ev.Y;
				}
			}
		}

		/// <summary>
		/// Rescales the chosen axes around the press point according to the vertical mouse
		/// movement.
		/// </summary>
		private void DoScale(EventArgs e)
		{
			if (isDragging)
			{
				MouseEventArgs ev = null;

				if (e is MouseEventArgs)
					ev = (MouseEventArgs)e;

				if (ev != null)
				{
					double dy = ev.Y - startPoint.Y;
					if (dy != 0)
					{
						// find out axis flags
						AxisFlagEnum scalingAxes = scaleAction.Axis;
						bool scalingX = (scalingAxes & AxisFlagEnum.X) != 0,
							scalingY = (scalingAxes & AxisFlagEnum.Y) != 0,
							scalingZ = (scalingAxes & AxisFlagEnum.Z) != 0;
						bool scalingIsDone = false;

						// With a height of 400, dragging down 400 pixels gives k = 10 and spans
						// grow tenfold; dragging up 400 gives k = 0.1. Since each step is
						// incremental, the total factor is 10 raised to the total movement divided
						// by the height.
						double k = Math.Pow(10, dy / owner.Height);
						double xc = 0, yc = 0;

						double min, max, val, siz;

						TransformEventArgs ea = SaveValues();

						try
						{
							// firstly - changing first group
							if ((scalingX || scalingY) && owner.Chart.ChartGroups[0].CoordToDataCoord(anchorPoint.X, anchorPoint.Y, ref xc, ref yc))
							{
								if (scalingX)
								{
									min = owner.AxisX.Minimum;
									max = owner.AxisX.Maximum;
									xc = PrepareMinAxis(owner.AxisX, ref min, ref max, xc);
									siz = max - min;
									// val keeps the anchor at the same fraction of the axis:
									// limits 0 to 100, anchor 25 and k = 0.5 give val 0.25, span
									// 50 and new limits 12.5 to 62.5, with 25 still a quarter of
									// the way along.
									val = (xc - min) / siz;
									siz *= k;

									// checking for minimum size
									if (siz < minSizeX)
										siz = minSizeX;

									min = xc - val * siz;
									max = min + siz;

									PrepareAxis(owner.AxisX, ref min, ref max);

									ea.MinX = min;
									ea.MaxX = max;

									scalingIsDone = true;
								}
								if (scalingY)
								{
									min = owner.AxisY.Minimum;
									max = owner.AxisY.Maximum;
									yc = PrepareMinAxis(owner.AxisY, ref min, ref max, yc);
									siz = max - min;
									val = (yc - min) / siz;
									siz *= k;

									// checking for minimum size
									if (siz < minSizeY)
										siz = minSizeY;

									min = yc - val * siz;
									max = min + siz;

									PrepareAxis(owner.AxisY, ref min, ref max);

									ea.MinY = min;
									ea.MaxY = max;

								}
							}

							// second group
							if (scalingZ || (scalingX && !scalingIsDone))
							{
								if (owner.Chart.ChartGroups[1].CoordToDataCoord(anchorPoint.X, anchorPoint.Y, ref xc, ref yc))
								{
									if (scalingX && !scalingIsDone)
									{
										min = owner.AxisX.Minimum;
										max = owner.AxisX.Maximum;
										xc = PrepareMinAxis(owner.AxisX, ref min, ref max, xc);
										siz = max - min;
										val = (xc - min) / siz;
										siz *= k;

										// checking for minimum size
										if (siz < minSizeX)
											siz = minSizeX;

										min = xc - val * siz;
										max = min + siz;

										PrepareAxis(owner.AxisX, ref min, ref max);

										ea.MinX = min;
										ea.MaxX = max;

									}
									min = owner.AxisY2.Minimum;
									max = owner.AxisY2.Maximum;
									yc = PrepareMinAxis(owner.AxisY2, ref min, ref max, yc);
									siz = max - min;
									val = (yc - min) / siz;
									siz *= k;

									// checking for minimum size
									if (siz < minSizeY2)
										siz = minSizeY2;

									min = yc - val * siz;
									max = min + siz;

									PrepareAxis(owner.AxisY2, ref min, ref max);

									ea.MinY2 = min;
									ea.MaxY2 = max;

								}
							}

							owner.Chart.OnTransform(this, ea);
						}
						catch
						{
							RestoreValues();
							owner.Chart.Repaint = true;
						}
					}

					startPoint.X = ev.X;
					startPoint.Y = ev.Y;
				}
			}
		}

		/// <summary>
		/// Converts a client rectangle to screen coordinates, as DrawReversibleFrame needs, and
		/// multiplies it by the screen scale factor.
		/// </summary>
		private Rectangle ShowRect(Rectangle rt)
		{
			Rectangle sr = ((Control)owner.Chart).RectangleToScreen(rt);
			float ratio = GdiChartCanvas.GetScreenScaleFactor();

			sr.X = (int)(sr.X * ratio);
			sr.Y = (int)(sr.Y * ratio);
			sr.Height = (int)(sr.Height * ratio);
			sr.Width = (int)(sr.Width * ratio);
			return sr;
		}

		/// <summary>
		/// Updates the zoom selection frame while dragging; the axes are changed later by
		/// ApplyZoom.
		/// </summary>
		private void DoZoom(EventArgs e)
		{
			if (isDragging)
			{
				MouseEventArgs ev = null;

				if (e is MouseEventArgs)
					ev = (MouseEventArgs)e;

				if (ev != null)
				{
					Rectangle old_rect = selectionRectangle;

					if (!selectionRectangle.IsEmpty)
					{
						// Drawing a reversible frame again at the same place erases it, so the old
						// frame is removed before the new one is drawn.
						ControlPaint.DrawReversibleFrame(ShowRect(old_rect), owner.PlotArea.ChartStyle.BackColor, FrameStyle.Dashed);
					}

					// correct new coordinates
					currentPoint.X = ev.X;
					currentPoint.Y = ev.Y;

					AxisFlagEnum zoomingAxes = zoomAction.Axis;
					bool zoomingX = (zoomingAxes & AxisFlagEnum.X) != 0,
						zoomingY = (zoomingAxes & AxisFlagEnum.Y) != 0,
						zoomingZ = (zoomingAxes & AxisFlagEnum.Z) != 0;

					C1.Win.C1ChartBase.baseChartRect plot = owner.PlotArea;

					// The pointer is clamped to the plot edges so the selection never leaves the
					// plot area.
					if (currentPoint.X > plot.RightEdge)
						currentPoint.X = plot.RightEdge;
					if (currentPoint.X < plot.LeftEdge)
						currentPoint.X = plot.LeftEdge;
					if (currentPoint.Y < plot.TopEdge)
						currentPoint.Y = plot.TopEdge;
					if (currentPoint.Y > plot.BottomEdge)
						currentPoint.Y = plot.BottomEdge;

					// A direction whose axis is not zoomed spans the whole plot. With an inverted
					// chart, X runs vertically, so the comparison with IsInverted picks the
					// matching screen direction.
					if (zoomingX == owner.IsInverted)
					{
						currentPoint.X = plot.RightEdge;
						anchorPoint.X = plot.LeftEdge;
					}
					if ((zoomingY || zoomingZ) == owner.IsInverted)
					{
						currentPoint.Y = plot.TopEdge;
						anchorPoint.Y = plot.BottomEdge;
					}

					// Normalizing the rectangle lets the drag go in any direction from the anchor.
					selectionRectangle.X = Math.Min(currentPoint.X, anchorPoint.X);
					selectionRectangle.Width = Math.Abs(currentPoint.X - anchorPoint.X);
					selectionRectangle.Y = Math.Min(currentPoint.Y, anchorPoint.Y);
					selectionRectangle.Height = Math.Abs(currentPoint.Y - anchorPoint.Y);


					// draw new rectangle
					if (canvas != null && (Appearance & InteractionAppearance.Sticky) > 0)
					{
						using (Graphics gr = ((Control)owner.Chart).CreateGraphics())
						{
							// draw rectangle
							if (!selectionRectangle.IsEmpty)
							{
								// The union minus the intersection of the old and new rectangles
								// is exactly the area that changed; copying it from the canvas and
								// filling the new rectangle inside that clip avoids repainting the
								// whole chart.
								RectangleF old_reg = old_rect, new_reg = selectionRectangle;
								new_reg = RectangleF.Union(old_reg, new_reg);
								Region reg = new Region(new_reg);

								new_reg = RectangleF.Intersect(old_rect, selectionRectangle);
								reg.Exclude(new_reg);

								if (canvas != null)
									canvas.BlitRegionTo(gr, reg);

								gr.Clip = reg;

								// Without a second back color, the fill is a translucent black on
								// bright backgrounds and a translucent white on dark ones.
								Color fill = owner.PlotArea.ChartStyle.BackColor2;
								if (fill.IsEmpty)
								{
									if (owner.PlotArea.ChartStyle.BackColor.GetBrightness() > .5)
										fill = Color.FromArgb(32, Color.Black);
									else
										fill = Color.FromArgb(32, Color.White);
								}
								using (SolidBrush brush = new SolidBrush(fill))
									gr.FillRectangle(brush, selectionRectangle);
								gr.ResetClip();
							}
						}
					}

					// draw current frame
					ControlPaint.DrawReversibleFrame(ShowRect(selectionRectangle), owner.PlotArea.ChartStyle.BackColor,
						FrameStyle.Dashed);
				}
			}
		}

		/// <summary>
		/// Turns the final selection into new axis limits, widening spans that are too small, and
		/// sends them through OnTransform.
		/// </summary>
		private void ApplyZoom()
		{
			selectionRectangle = Rectangle.Empty;
			// A release at the press point is a click, not a zoom, and leaves the axes alone.
			if (currentPoint.X == startPoint.X && currentPoint.Y == startPoint.Y)
				return;

			double old_min_x = 0, old_max_x = 0, old_min_y = 0, old_max_y = 0;

			// find out axis flags
			AxisFlagEnum zoomingAxes = zoomAction.Axis;
			bool zoomingX = (zoomingAxes & AxisFlagEnum.X) != 0,
				zoomingY = (zoomingAxes & AxisFlagEnum.Y) != 0,
				zoomingZ = (zoomingAxes & AxisFlagEnum.Z) != 0;

			bool zoomed = false;

			TransformEventArgs ea = SaveValues();


			try
			{
				if ((zoomingX || zoomingY) &&
					owner.Chart.ChartGroups[0].CoordToDataCoord(currentPoint.X, currentPoint.Y, ref old_min_x, ref old_min_y) &&
					owner.Chart.ChartGroups[0].CoordToDataCoord(startPoint.X, startPoint.Y, ref old_max_x, ref old_max_y))
				{
					// Caps the widening loop: its condition is checked with counts 5 down to 0, so
					// the body runs at most six times.
					int timer_out = 5;

					if (zoomingX)
					{
						// swap and correct 
						double cx, cy, salt;
						// Taking the minimum and maximum makes the range independent of the drag
						// direction.
						cx = Math.Min(old_min_x, old_max_x);
						cy = Math.Max(old_min_x, old_max_x);

						PrepareMinAxis(owner.AxisX, ref cx, ref cy);

						do
						{
							salt = cy - cx;
							if (salt <= minSizeX)
							{
								// Each pass widens a span that is too small: with a minimum of 1
								// and a span of 0.2, the lower limit drops by 0.4 and the upper
								// rises by 1, giving 1.6, which ends the loop.
								cx -= .5 * (minSizeX - salt);
								cy += minSizeX;
							}
						}
						while (salt <= minSizeX && timer_out-- > 0);

						// Returning here abandons the whole zoom, including limits already set for
						// other axes.
						if (salt <= minSizeX) return;

						// prepare for logarithmic axis
						PrepareAxis(owner.AxisX, ref cx, ref cy);
						ea.MinX = cx;
						ea.MaxX = cy;

						zoomed = true;
					}

					if (zoomingY)
					{
						timer_out = 5;
						double cx, cy, salt;
						cx = Math.Min(old_min_y, old_max_y);
						cy = Math.Max(old_min_y, old_max_y);

						PrepareMinAxis(owner.AxisY, ref cx, ref cy);

						do
						{
							salt = cy - cx;
							if (salt <= minSizeY)
							{
								cx -= .5 * (minSizeY - salt);
								cy += minSizeY;
							}
						}
						while (salt <= minSizeY && timer_out-- > 0);

						if (salt <= minSizeY) return;

						// prepare for logarithmic axis

						PrepareAxis(owner.AxisY, ref cx, ref cy);

						ea.MinY = cx;
						ea.MaxY = cy;
					}
				}

				// group for z-axes
				if (zoomingZ || (zoomingX && !zoomed))
				{
					if (owner.Chart.ChartGroups[1].CoordToDataCoord(currentPoint.X, currentPoint.Y, ref old_min_x, ref old_min_y) &&
						owner.Chart.ChartGroups[1].CoordToDataCoord(startPoint.X, startPoint.Y, ref old_max_x, ref old_max_y))
					{
						int timer_out = 5;

						if (zoomingX && !zoomed)
						{
							// swap and correct
							double cx, cy, salt;
							cx = Math.Min(old_min_x, old_max_x);
							cy = Math.Max(old_min_x, old_max_x);

							PrepareMinAxis(owner.AxisX, ref cx, ref cy);

							do
							{
								salt = cy - cx;
								if (salt <= minSizeX)
								{
									cx -= .5 * (minSizeX - salt);
									cy += minSizeX;
								}
							}
							while (salt <= minSizeX && timer_out-- > 0);

							if (salt <= minSizeX) return;

							// prepare for logarithmic axis
							PrepareAxis(owner.AxisX, ref cx, ref cy);
							ea.MinX = cx;
							ea.MaxX = cy;
						}

						timer_out = 5;
						double cc, cd, salt0;
						cc = Math.Min(old_min_y, old_max_y);
						cd = Math.Max(old_min_y, old_max_y);

						PrepareMinAxis(owner.AxisY2, ref cc, ref cd);

						do
						{
							salt0 = cd - cc;
							if (salt0 <= minSizeY2)
							{
								cc -= .5 * (minSizeY2 - salt0);
								cd += minSizeY2;
							}
						}
						while (salt0 <= minSizeY2 && timer_out-- > 0);

						if (salt0 <= minSizeY2) return;

						// prepare for logarithmic axis
						PrepareAxis(owner.AxisY2, ref cc, ref cd);
						ea.MinY2 = cc;
						ea.MaxY2 = cd;
					}
				}

				// fire event
				owner.Chart.OnTransform(this, ea);
			}
			catch
			{
				RestoreValues();
				owner.Chart.Repaint = true;
			}

			// Afterwards the start point equals the release point, so a repeated call would be
			// treated as a click.
			startPoint.X = currentPoint.X;
			startPoint.Y = currentPoint.Y;
		}

		/// <summary>
		/// Changes the 3D view's rotation and elevation by the mouse movement since the previous
		/// step.
		/// </summary>
		private void DoRotate(EventArgs e)
		{
			if (isDragging)
			{
				MouseEventArgs ev = null;

				if (e is MouseEventArgs)
					ev = (MouseEventArgs)e;

				if (ev != null)
				{
					float dx = ev.X - startPoint.X;
					float dy = ev.Y - startPoint.Y;
					// find out axis flags
					AxisFlagEnum rotatingAxes = rotateAction.Axis;
					bool rotatingX = (rotatingAxes & AxisFlagEnum.X) != 0,
						rotatingY = (rotatingAxes & AxisFlagEnum.Y) != 0,
						rotatingZ = (rotatingAxes & AxisFlagEnum.Z) != 0;

					// Horizontal movement turns the view when Y or Z is chosen on a normal chart,
					// or X on an inverted one.
					if (dx != 0 && (rotatingY || rotatingZ) && !owner.IsInverted || rotatingX && owner.IsInverted)
					{
						// A drag of half the chart height turns the view by 90 degrees; with a
						// height of 360, dx = 36 gives -18.
						double rotate = -dx / owner.Height * 180f;
						owner.PlotArea.view3D.Rotation += ChartMath.DoubleToInt(rotate);
					}
					if (dy != 0)
					{
						if (rotatingX && !owner.IsInverted || (rotatingY || rotatingZ) && owner.IsInverted)
						{
							// Vertical movement changes the elevation relative to the width: with
							// a width of 600, dy = 30 adds 9 degrees.
							double elevate = dy / owner.Width * 180f;
							owner.PlotArea.view3D.Elevation += ChartMath.DoubleToInt(elevate);
						}
					}
				}

				// ChartMouseMove stored the pointer in currentPoint before this call, so this
				// matches the event position.
				startPoint.X = currentPoint.X;
				startPoint.Y = currentPoint.Y;
			}
		}

		// set some initial values
		private void Init()
        {
			// Defaults all use the left button: no modifier rotates, Control scales, Shift
			// translates and Alt zooms.
			rotateAction = new RotateAction(MouseButtons.Left, Keys.None);
			actions.Add(rotateAction);
			scaleAction = new ScaleAction(MouseButtons.Left, Keys.Control);
			actions.Add(scaleAction);
			translateAction = new TranslateAction(MouseButtons.Left, Keys.Shift);
			actions.Add(translateAction);
			zoomAction = new ZoomAction(MouseButtons.Left, Keys.Alt);
			actions.Add(zoomAction);
			// ResetInteractions repeats these settings and adds the axes, so IsInteractionDefault
			// is true right after construction.
			ResetInteractions();            
        }
		/// <summary>
		/// Resets transformation actions.
		/// </summary>
		private void ResetInteractions()
		{
            // The existing objects are changed in place, so the fields and the collection keep
            // pointing at the same instances.
            zoomAction.Axis = AxisFlagEnum.AxesXY;
			zoomAction.Modifier = Keys.Alt;
			zoomAction.MouseButton = MouseButtons.Left;
            scaleAction.Axis = AxisFlagEnum.AxesXY;
			scaleAction.Modifier = Keys.Control;
			scaleAction.MouseButton = MouseButtons.Left;
            translateAction.Axis = AxisFlagEnum.AxesXY;
            translateAction.Modifier = Keys.Shift;
            translateAction.MouseButton = MouseButtons.Left;
            rotateAction.Axis = AxisFlagEnum.AxesXY;
            rotateAction.Modifier = Keys.None;
            rotateAction.MouseButton = MouseButtons.Left;
        }

        
		// check for default values
		/// <summary>
		/// Checks if action settings are default.
		/// </summary>
		/// <returns></returns>
		private bool IsInteractionDefault()
		{
            // Must list the same values as ResetInteractions, or serialization would write or skip
            // settings wrongly.
            return translateAction.Axis == AxisFlagEnum.AxesXY
                    && translateAction.Modifier == Keys.Shift
                    && translateAction.MouseButton == MouseButtons.Left
                    && scaleAction.Axis == AxisFlagEnum.AxesXY
                    && scaleAction.Modifier == Keys.Control
                    && scaleAction.MouseButton == MouseButtons.Left
                    && zoomAction.Axis == AxisFlagEnum.AxesXY
                    && zoomAction.Modifier == Keys.Alt
                    && zoomAction.MouseButton == MouseButtons.Left
                    && rotateAction.Axis == AxisFlagEnum.AxesXY
                    && rotateAction.Modifier == Keys.None
                    && rotateAction.MouseButton == MouseButtons.Left;

		}

#endregion
	}
}
