using System;
using System.Drawing;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.Win32;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1Chart;
using System.Collections;
using C1.Win.C1ChartBase;
using System.Linq;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The ChartLabels class (contained by the <see cref="C1Chart"/>) manages the behavior
	/// of the labels that can be placed over the data.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
	public class ChartLabels
	{
		private C1Chart m_chart;
		private C1.Win.C1ChartBase.baseChartStyle m_chartStyle;
		private LabelsCollection m_labels;

		internal AutoLabelArrangement autoArrangement = new AutoLabelArrangement();
		private System.Drawing.Rectangle lastTime_plotArea = System.Drawing.Rectangle.Empty;
		internal ArrayList extraItems = new ArrayList();
		internal ArrayList extraRects = new ArrayList();

		#region Constructors

		/// <summary>
		/// Creates a new <see cref="ChartLabels"/> object.
		/// </summary>
		public ChartLabels()
		{
			m_labels = new LabelsCollection(this);
			autoArrangement.owner = this;
		}

		/// <summary>
		/// Creates a new <see cref="ChartLabels"/> object with specified chart control.
		/// </summary>
		/// <param name="chart"><see cref="C1Chart"/> control.</param>
		public ChartLabels(C1Chart chart)
		{
			// This constructor creates a second arrangement object and sets its owner at the end,
			// like the parameterless constructor.
			autoArrangement = new AutoLabelArrangement();

			m_chart = chart;

			// style default
			m_chartStyle = new C1.Win.C1ChartBase.baseChartStyle(m_chart.GetDefaultStyle("LabelStyleDefault", m_chart.Style.m_chartStyle));
			// The default label style starts with a transparent background and is marked as the
			// default style.
			m_chartStyle.BackColor = System.Drawing.Color.Transparent;
			m_chartStyle.setAsDefaultStyle();
			// Changes to the default style invalidate the arrangement and repaint the chart.
			m_chartStyle.StyleChanged += new ChartStyleChangedHandler(ChartLabels_StyleChanged);

			m_labels = new LabelsCollection(this);
			autoArrangement.owner = this;
		}
		#endregion

		#region Internal

		private int m_chartLabelIdCntr;
		internal int NextId()
		{
			int id = m_chartLabelIdCntr;
			m_chartLabelIdCntr++;
			return id;
		}

		internal void SetChart(C1Chart chart)
		{
			m_chart = chart;
		}
		internal void ApplyStyle(Style2 style)
		{
			// The handler is detached while copying so that the copy does not raise a burst of
			// notifications.
			m_chartStyle.StyleChanged -= new ChartStyleChangedHandler(ChartLabels_StyleChanged);
			m_chartStyle.CopyFrom(style);
			m_chartStyle.StyleChanged += new ChartStyleChangedHandler(ChartLabels_StyleChanged);
		}

		internal void ApplyDefaultStyle(C1.Win.C1ChartBase.baseChartStyle anotherstyle)
		{
			m_chartStyle.SetData(anotherstyle.XmlEncode());
		}

		internal C1Chart Chart
		{
			get { return m_chart; }
		}

		internal int Count
		{
			get 
			{
				return m_labels.Count;
			}
		}

		#endregion

		/// <summary>
		/// LabelFromCoord( ) uses the label's absolute client coordinates
		/// to return the index of the label that hit the point, if any. This
		/// method should only called when the label is on the screen.
		/// </summary>
		/// <param name="XCoord">Input X coordinate of point to hit test labels.</param>
		/// <param name="YCoord">Input Y coordinate of point to hit test labels.</param>
		/// <param name="LabelIndex">Index of label containing point, or -1 if not found.</param>
		/// <returns>A bool value denoting whether the label is present in the tested point.</returns>
		public bool LabelFromCoord(int XCoord, int YCoord, ref int LabelIndex)
		{
            int val;
            LabelIndex = HitTest(XCoord, YCoord, out val);
			return LabelIndex >= 0;
		}

		internal int HitTest(int XCoord, int YCoord, out int TargetRectanlePoints)
		{
			int count = Count;
			if (count > 0)
			{
				// Scans from last to first so the label drawn on top wins on overlap. The nonzero
				// code that label.HitTest returns is passed back through the out parameter.
				for (int pos = count-1; pos >= 0; pos--)
				{
					ChartLabelCore label = this[pos].LabelState;
					if (label != null && label.Visible)
					{
						int result = label.HitTest(XCoord, YCoord);
						if (result != 0) 
						{
							TargetRectanlePoints = result;
							return pos;
						}
					}
				}
			}

			TargetRectanlePoints = 0;
			return -1;
		}

        internal int HitTestIndex(int XCoord, int YCoord)
		{
            int target;
            HitTest(XCoord, YCoord, out target);
            // Returns the hit-test code from the label under the point, not the label's index; it
            // is 0 when no label is hit.
            return target;
		}

		internal void SetCollection(LabelsCollection labels)
		{
			m_labels = labels;
		}
		internal void Draw(System.Drawing.Graphics g, Rectangle r)
		{
			int count = m_labels.Count;
			// Extra items alone are enough to trigger arrangement, even when the collection is
			// empty.
			if (count > 0 || extraItems.Count > 0)
			{
				// Arrangement runs first so hidden labels get an empty size and moved labels get
				// their new locations before drawing. Labels with a fixed compass are then
				// positioned by AutoPositionLabels.
				ArrangeLabels(g, r, true);
				AutoPositionLabels(g, r);

				for (int pos = 0; pos < count; pos++)
				{
					ChartLabelCore label = this[pos].LabelState;
					if (label.Visible) label.Draw(g, r);
				}
			}
		}

		internal void AutoPositionLabels(System.Drawing.Graphics g, System.Drawing.Rectangle r)
		{
			for (int pos = 0, count = m_labels.Count; pos < count; pos++)
			{
				Label label = this[pos];
				ChartLabelCore blabel = label.LabelState;
				// Auto-compass labels are skipped here because the arranger has already placed
				// them.
				if (blabel.Visible && blabel.Compass2 != LabelCompassEnum.Auto)
				{
					blabel.AutoPosition(g, r);
					label.sizeSet = false;
				}
			}
		}

		internal void LayoutLabels(System.Drawing.Graphics g, System.Drawing.Rectangle r)
		{	
			int count = m_labels.Count;
			if (count > 0)
			{
				// With updateAll false, only Auto-compass labels are repositioned during
				// arrangement.
				ArrangeLabels(g, r, false);

				for (int pos = 0; pos < count; pos++)
				{
					Label label = this[pos];
					ChartLabelCore blabel = label.LabelState;
					if (blabel.Visible)
					{
						if (label.sizeSet)
						{
							blabel.AutoPosition(g, r);
						}
						blabel.DrawWithLeader(g, r);
					}
				}
			}
		}

		internal void NotifyChanges()
		{
			InvalidateArrangement();
			// No repaint is requested when the chart has not been set, for example when the
			// object was made with the parameterless constructor.
			if (m_chart != null)
				m_chart.Invalidate();
		}


		void ChartLabels_StyleChanged(object sender, StyleChangeEventArgs e)
		{
			NotifyChanges();
		}

		#region Properties

		internal C1.Win.C1ChartBase.baseChartStyle StyleBase
		{
			get { return m_chartStyle; }
			set
			{
				m_chartStyle = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets the DefaultLabelStyle.  All labels inherit from this Style.
		/// </summary>
		[LocalizedDescription("Gets the DefaultLabelStyle.  All labels inherit from this Style.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Style DefaultLabelStyle
		{
			get 
			{
				return new Style(m_chartStyle); 
			}
		}

		/// <summary>
		/// Gets the LabelsCollection
		/// </summary>
		[LocalizedDescription("Gets the LabelsCollection")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[Editor(typeof(LabelsCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public LabelsCollection LabelsCollection
		{
			get { return m_labels; }
		}

		/// <summary>
		/// Gets the specified label from the collection by numerical index.
		/// </summary>
		[LocalizedDescription("Gets the specified label from the collection by numerical index")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Label this[int index]
		{
			get {return m_labels[index];}
		}
		#endregion

		/// <summary>
		/// Gets the specified label from the collection by name.
		/// </summary>
		[LocalizedDescription("Gets the specified label from the collection by name")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Label this[string name]
		{
			get {return m_labels[name];}
		}

        // Check last time.
		internal void CheckPlotChanged()
		{
			ChartAreaCore area = Chart.ChartObject;
			ChartAxis x = area.AxisX;
			ChartAxis y = area.AxisY;
			ChartAxis y2 = area.AxisY2;

			// Any change in axis scale or offset, or in label clipping, moves the data points in
			// pixels, so the cached arrangement is thrown away.
			if (lastTime_xScale != x.PixelsPerUnit ||
				lastTime_xOffset != x.PixelOffset ||
				lastTime_yScale != y.PixelsPerUnit ||
				lastTime_yOffset != y.PixelOffset ||
				lastTime_y2Scale != y2.PixelsPerUnit ||
				lastTime_y2Offset != y2.PixelOffset ||
				lastTime_ClipLabel != area.ClipLabel)
			{
				lastTime_xScale = x.PixelsPerUnit;
				lastTime_xOffset = x.PixelOffset;
				lastTime_yScale = y.PixelsPerUnit;
				lastTime_yOffset = y.PixelOffset;
				lastTime_y2Scale = y2.PixelsPerUnit;
				lastTime_y2Offset = y2.PixelOffset;
				lastTime_ClipLabel = area.ClipLabel;

				InvalidateArrangement();
			}
		}

		private double lastTime_xScale, lastTime_xOffset;
		private double lastTime_yScale, lastTime_yOffset;
		private double lastTime_y2Scale, lastTime_y2Offset;
		private bool lastTime_ClipLabel = false;

		internal void InvalidateArrangement()
		{
			// A null value makes the next ArrangeLabels call recompute the arrangement from
			// scratch.
			m_arrangedDataLabels = null;
		}

		/// <summary>
		/// Gets the AutoLabelArrangement object which controls label arrangement.
		/// </summary>
		[LocalizedDescription("Gets the AutoLabelArrangement object which controls label arrangement.")]
		public AutoLabelArrangement AutoArrangement
		{
			get { return autoArrangement; }
		}

		/// <exclude/>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void Arrange()
		{
			InvalidateArrangement();
			NotifyChanges();
		}

		internal void ArrangeLabels(System.Drawing.Graphics g, System.Drawing.Rectangle rect, bool updateAll)
		{
			// Computes the auto arrangement of labels.
			// Ensures the latest axes.
			Rectangle plotArea = Chart.ChartArea.PlotArea.core.Bounds;
			// A plot-area change already invalidates the arrangement, so the axis check is only
			// needed when the area is unchanged.
			if (lastTime_plotArea != plotArea)
			{
				lastTime_plotArea = plotArea;
				InvalidateArrangement();
			}
			else
			{
				CheckPlotChanged();
			}

			// The arrangement is cached; it is recomputed only after invalidation, but the cached
			// result is reapplied on every call.
			if (m_arrangedDataLabels == null)
			{
                ArrayList labelLabels = new ArrayList();
                ArrayList obstacleRects = new ArrayList();

				// Make all labels' latest locations and sizes
				int count = this.m_labels.Count;
				for (int i = 0; i < count; i++)
				{
					ChartLabelCore label = this[i].LabelState;
					if (label.Visible)
					{
						if (updateAll || label.Compass2 == LabelCompassEnum.Auto)
						{
							label.AutoPosition(g, rect);
						}

						// The item is anchored at anchorPoints[1] and uses the label's current
						// size, so AutoPosition must run first.
						ArrangeItem lbItem = new ArrangeItem(label.anchorPoints[1], label.Size, autoArrangement.m_direction);
						lbItem.Tag = label;

						// Labels that have not been positioned take no part at all, neither as
						// movable items nor as obstacles.
						if (label.isPositioned)
						{
							if (label.Compass2 == LabelCompassEnum.Auto)
							{
                                labelLabels.Add(lbItem);
							}
							else
							{
								// Labels with a fixed compass are treated as rectangles for the
								// Auto labels to avoid.
								obstacleRects.Add(((C1.Win.C1ChartBase.baseChartRect)label).Bounds);
							}
						}
					}
				}

				int num = labelLabels.Count + extraItems.Count;
                if (num == 0)
                {
                    // An empty result is cached so no arrangement is run until the next
                    // invalidation.
                    m_arrangedDataLabels = new ArrangeItem[0];
                    return;
                }

				ArrangeItem[] labels = new ArrangeItem[num];
				labelLabels.CopyTo(labels);
				foreach (ArrangeItem lbItem in extraItems)
				{
					// Extra items take the current direction setting on each recompute.
					lbItem.Direction = autoArrangement.m_direction;
				}
				// The labels come first and the extra items follow, for example 3 labels and 2
				// extra items give array slots 0 to 2 and 3 to 4.
				extraItems.CopyTo(labels, labelLabels.Count);

				LabelArranger algorithm = new LabelArranger(labels);

				int rectNum = obstacleRects.Count + extraRects.Count;
				if (rectNum > 0)
				{
					System.Drawing.Rectangle[] rects = new System.Drawing.Rectangle[rectNum];
					obstacleRects.CopyTo(rects);
					extraRects.CopyTo(rects, obstacleRects.Count);
					algorithm.Obstacles = rects;
				}

				algorithm.Boundary = plotArea;
				algorithm.ApplySettings(autoArrangement);
				// Plotted points act as point obstacles only with Decimation and the option to
				// arrange data and other labels together.
				if ((autoArrangement.Options & AutoLabelArrangementOptions.AutoArrangeDataAndOtherLabels) > 0 &&
					autoArrangement.Method == AutoLabelArrangementMethodEnum.Decimation)
				{
					algorithm.PointObstacles = GetOtherLabelLocations();
				}

				algorithm.Run();

				m_arrangedDataLabels = algorithm.Labels;
			}

			if (m_arrangedDataLabels != null)
			{
				foreach (ArrangeItem lbItem in m_arrangedDataLabels)
				{
					ChartLabelCore blbl = lbItem.Tag as ChartLabelCore;
					if (blbl != null)
					{
						if (lbItem.hidden)
						{
							// An empty size hides a label that lost out in decimation, without
							// changing its Visible flag.
							blbl.m_size = System.Drawing.Size.Empty;
						}
						else
						{
							blbl.m_location = lbItem.Bounds.Location;
							blbl.anchorPoints[0] = lbItem.GetBestGlobalPoint();

							// Re-draw the value strings.
							if (lbItem.name != null)
							{
								blbl.m_size = lbItem.Size;
								blbl.m_text = lbItem.name;
								blbl.anchorPoints[1] = lbItem.Anchor;
								blbl.isPositioned = true;

								blbl.Draw(g, rect);
							}
						}
					}
				}
			}
		}

		private ArrangeItem[] m_arrangedDataLabels = null;

		private Point[] GetOtherLabelLocations()
		{
            ArrayList points = new ArrayList();

			foreach (ChartGroup cg in Chart.ChartGroups.ChartGroupsCollection)
			{
				// Only XY plots whose renderer is a CoordinateMapper contribute points; other
				// chart types add no point obstacles.
				if (cg.ChartType == Chart2DTypeEnum.XYPlot)
				{
					CoordinateMapper xyPlot = cg.Mapper as CoordinateMapper;
					if (xyPlot != null)
					{
						double xMin = xyPlot.XScale.Minimum, xMax = xyPlot.XScale.Maximum;
						double yMin = xyPlot.YScale.Minimum, yMax = xyPlot.YScale.Maximum;

						for (int i = 0, seriesListCount = cg.ChartData.SeriesList.Count;
							i < seriesListCount; i++)
						{
							ChartDataSeries series = cg.ChartData.SeriesList[i];
							if (series.Display == SeriesDisplayEnum.Show ||
								series.Display == SeriesDisplayEnum.ExcludeHoles)
							{
								double[] xVals = series.DataStore.XValues;
								double[] yVals = series.DataStore.YValues;

								if (xVals != null && yVals != null)
								{
									// When the X and Y arrays differ in length, only the common
									// prefix is used.
									int min = Math.Min(xVals.Length, yVals.Length);
									// When the axes are swapped, the Y value maps to the
									// horizontal pixel and the X value to the vertical pixel. With
									// scale 2 and offset 10, a Y value of 5 gives x = 20.
									if (xyPlot.IsSwapped)
									{
										for (int ptno = 0; ptno < min; ptno++)
										{
											// Points outside the scale range are skipped because
											// they are not plotted inside the area.
											if (xVals[ptno] >= xMin && xVals[ptno] <= xMax &&
												yVals[ptno] >= yMin && yVals[ptno] <= yMax)
											{
												int location_x = (int)Math.Round(yVals[ptno] * xyPlot.ScaleX + xyPlot.OffsetX);
												int location_y = (int)Math.Round(xVals[ptno] * xyPlot.ScaleY + xyPlot.OffsetY);
												points.Add(new Point(location_x, location_y));
											}
										}
									}
									else
									{
										for (int ptno = 0; ptno < min; ptno++)
										{
											if (xVals[ptno] >= xMin && xVals[ptno] <= xMax &&
												yVals[ptno] >= yMin && yVals[ptno] <= yMax)
											{
												int location_x = (int)Math.Round(xVals[ptno] * xyPlot.ScaleX + xyPlot.OffsetX);
												int location_y = (int)Math.Round(yVals[ptno] * xyPlot.ScaleY + xyPlot.OffsetY);
												points.Add(new Point(location_x, location_y));
											}
										}
									}
								}
							}
						}
					}
				}
			}

			if (points.Count > 0)
				return (Point[])points.ToArray(typeof(Point));

			// Null rather than an empty array when no point qualifies.
			return null;
		}
	}

	/// <summary>
	/// Specifies options for label arrangement.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
	[Browsable(true)]
	[EditorBrowsable(EditorBrowsableState.Always)]
	public class AutoLabelArrangement : C1.Win.C1ChartBase.AutoLabelArrangement
	{
		/// <exclude/>
		internal ChartLabels owner;

		/// <exclude/>
		protected override void NotifyChanges()
		{
			// Before an owner is set, changes are stored without any repaint.
			if (owner != null)
			{
				owner.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the options of label arrangement.
		/// </summary>
        [DefaultValue(AutoLabelArrangementOptions.Default)]
        [Editor(typeof(AppearanceEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [RefreshProperties(RefreshProperties.All)]
        [LocalizedDescription("Gets or sets the options of label arrangement."), XmlAttribute()]
		public AutoLabelArrangementOptions Options
		{
			get { return (AutoLabelArrangementOptions)m_options; }
			set
			{
				m_options = (ArrangeFlags)value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the method of label arrangement.
		/// </summary>
		[DefaultValue(AutoLabelArrangementMethodEnum.Decimation)]
		[LocalizedDescription("Gets or sets the method of label arrangement."), XmlAttribute()]
		public AutoLabelArrangementMethodEnum Method
		{
			get { return (AutoLabelArrangementMethodEnum)m_method; }
			set
			{
				m_method = (ArrangeMode)value;
				NotifyChanges();
			}
		}

		internal void CopyFrom(AutoLabelArrangement m)
		{
			if (m != null)
			{
				// Copies the stored fields directly so that no change notification is raised.
				m_options = m.m_options;
				m_edge = m.m_edge;
				m_direction = m.m_direction;
				m_method = m.m_method;
			}
		}
	}

	/// <summary>
	/// Represents a text label attached to a data point in a series within a <see cref="C1Chart"/> control.
	/// </summary>
	[TypeConverter(typeof(C1.Win.C1ChartBase.c1ChartTypeConverter))]
	public class DataLabel
	{
		private ChartLabelCore m_label;
		private Style m_chartStyle = null;
		/// <summary>
		/// Starts at 1; the setter rejects values below 1 and keeps the old value.
		/// </summary>
		private int m_filter = 1;

		/// <exclude/>
		internal string text = string.Empty;

		/// <summary>Creates a new instance of the <see cref="DataLabel"/> class.</summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public DataLabel()
		{
			m_label = new ChartLabelCore();
		}

		internal ChartLabelCore LabelState
		{
			get { return m_label; }
		}

		/// <summary>
		/// Releases the resources used by this base chart object
		/// </summary>
		public void Dispose()
		{
			if (m_label != null) m_label.Dispose();
		}

		internal void NotifyChanges()
		{
			if (m_label != null) m_label.NotifyChanges();
		}

		/// <summary>
		/// If true, a connecting line is drawn to the data label from its associated point.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(false)]
		[LocalizedDescription("Gets or sets whether a connecting line is drawn to an associated data point"), RefreshProperties(RefreshProperties.Repaint)]
		public bool Connected
		{
			get { return m_label.ConnectLine; }
			set { m_label.ConnectLine = value; }
		}

		/// <summary>
		/// The offset distance in pixels away from the specified point in the Location
		/// property
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(0)]
		[LocalizedDescription("Gets or sets the offset distance from an associated data point"), RefreshProperties(RefreshProperties.Repaint)]
		public int Offset
		{
			get { return m_label.Offset; }
			set { m_label.Offset = value; }
		}

		/// <summary>
		/// A LabelCompass enumeration which specifies where the data label appears relative to
		/// the location of the data label.  Default is East.
		/// </summary>
		[XmlAttribute()]
		[DefaultValue(LabelCompassEnum.East)]
		[LocalizedDescription("Gets or sets the position of the label relative it's specified location"), RefreshProperties(RefreshProperties.Repaint)]
		public LabelCompassEnum Compass
		{
			get { return m_label.Compass2; }
			set { m_label.Compass2 = value; }
		}

		internal C1.Win.C1ChartBase.baseChartStyle ChartStyle
		{
			get { return m_label.Style; }
		}

		/// <summary>
		/// The Style property provides an object which references the Style settings of
		/// this ChartLabel.  This object references the original style when it 
		/// is created.   When it is changed the change is only intended for this
		/// label, but can also have a side effect of changing the style.  Set the
		/// Style to default to disasociate this label from the others.
		/// </summary>
		[LocalizedDescription("Gets the Style object of the label.  Inherits from the ChartLabels.DefaultLabelStyle property"), RefreshProperties(RefreshProperties.Repaint), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Style Style
		{
			get
			{
				if (m_chartStyle == null)
					m_chartStyle = Style.FromBaseStyle(m_label.Style);
				return m_chartStyle;
			}
		}

		/// <exclude/>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeStyle()
		{
			return Style.m_chartStyle._IsPropertyBag();
		}

		/// <exclude/>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetStyle()
		{
			Style.m_chartStyle._ResetDefaultStyle();
		}

		/// <summary>
		/// A string naming the style to use.  If this name specifies a style that is
		/// not in the Styles collection, an error will occur.  To disassociate this
		/// object from any named style without reassigning to another named style, set
		/// it to empty string.  When you use this property, you should also set Style
		/// to the new named Style in the Styles collection.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), XmlAttribute()]
		internal string StyleName
		{
			get { return m_label.StyleName; }
			set { m_label.StyleName = value; }
		}

		/// <summary>Gets or sets the text for the data label to display.</summary>
		[DefaultValue("")]
		[LocalizedDescription("Get or sets the text of the label."), RefreshProperties(RefreshProperties.Repaint)]
		public string Text
		{
			get { return text; }
			set
			{
				// A null value is stored as an empty string, so the getter never returns null;
				// assigning the same value raises no notification.
				if (text != value)
				{
					text = value;
					if (text == null)
					{
						text = string.Empty;
					}
					// The text is kept in this object, not in the wrapped state, and only the
					// notification goes to the state.
					m_label.NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets the visible flag.  If true the label is drawn.
		/// </summary>
		[LocalizedDescription("Gets or sets the label visibility"), RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		[DefaultValue(false)]
		public bool Visible
		{
			get { return m_label.Visible; }
			set { m_label.Visible = value; }
		}

		/// <summary>
		/// Gets or sets the filter value of the data label.  Values less than 1 are ignored.
		/// </summary>
		[DefaultValue(1)]
		[LocalizedDescription("Gets or sets the filter value of the data label.")]
		[RefreshProperties(RefreshProperties.Repaint), XmlAttribute()]
		public int Filter
		{
			get { return m_filter; }
			set
			{
				if (m_filter != value && value > 0)
				{
					m_filter = value;
					NotifyChanges();
				}
			}
		}
	}
}
