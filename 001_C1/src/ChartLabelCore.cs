using System;
using System.ComponentModel;
using System.Drawing;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

/// <summary>
/// A label placed by coordinate, data coordinate or data point, with compass-based placement,
/// optional rotation and an optional connector line from anchorPoints[0] to anchorPoints[1].
/// </summary>
[TypeConverter(typeof(c1ChartTypeConverter))]
internal class ChartLabelCore : baseChartRect, IDisposable, iNotifyChanges
{
	/// <summary>
	/// attachment method of the label
	/// </summary>
	internal AttachMethodEnum ChartGeometry;

	AttachMethodData m_attachMethodData;

	// true: draws line from bounding xy to true xy
	bool m_connected = false;
	/// <summary>
	/// if m_connected, this value determines how far from the bounding xy true xy is
	/// </summary>
	internal int offset = 0;

	// bounding location to include points connecting line
	internal System.Drawing.Point[] anchorPoints;
	/// <summary>
	/// whether the attachment data gave a valid label position
	/// </summary>
	internal bool isPositioned = true;
	/// <summary>
	/// direction to draw the label
	/// </summary>
	internal LabelCompassEnum compass = LabelCompassEnum.East;
	/// <summary>
	/// Label name
	/// </summary>
	internal string customName;
	/// <summary>
	/// Style name
	/// </summary>
	string m_styleName = string.Empty;
	/// <summary>
	/// cache for auto-attach calcs
	/// </summary>
	System.Drawing.Point m_autoAttachOffsetPt;
	/// <summary>
	/// text rotation angle, nan for none
	/// </summary>
	double m_rotationAngle = Double.NaN;
	/// <summary>
	/// text rotation angle used for labels that are not radial, 0 for none
	/// </summary>
	int m_textInterval;

	private void SetDefaultHitValue()
	{
		HitValue = 10;
	}

	public ChartLabelCore()
		: base(null)
	{
		m_attachMethodData = new AttachMethodData();
		// Both anchors start at the invalid marker until AutoPosition computes them.
		anchorPoints = new System.Drawing.Point[] { DataPoint.EmptyPoint, DataPoint.EmptyPoint };
		isPositioned = true;
		compass = LabelCompassEnum.East;
		m_styleName = String.Empty;
		m_autoAttachOffsetPt = Point.Empty;
		m_rotationAngle = Double.NaN;

		// size
		SetDefaultHitValue();
	}

	/// <summary>
	/// Constructs a label with the given style for the given chart.
	/// </summary>
	/// <param name="style">Style of the label.</param>
	/// <param name="chart">Chart object that owns the label.</param>
	internal ChartLabelCore(baseChartStyle style, C1Chart chart)
		: base(style, chart)
	{
		m_attachMethodData = new AttachMethodData();
		anchorPoints = new System.Drawing.Point[] { DataPoint.EmptyPoint, DataPoint.EmptyPoint };
		isPositioned = true;
		compass = LabelCompassEnum.East;
		m_styleName = String.Empty;
		m_autoAttachOffsetPt = Point.Empty;
		m_rotationAngle = Double.NaN;

		// size
		SetDefaultHitValue();

		// Only this constructor links the attach data to the label; the parameterless one leaves
		// it without an owner, so its changes notify nothing until OwnerChart is set.
		m_attachMethodData.SetOwner(this);
	}

	// creates a label with this label's style attached to the chart object provided.
	internal ChartLabelCore CloneFor(C1Chart chart, baseChartStyle styles)
	{
		// Only the style and chart are carried over; the caller must still call CopyFrom to copy
		// position and attachment values.
		ChartLabelCore ret = new ChartLabelCore(styles.GetStyleByName(m_styleName), chart);
		return ret;
	}

	// copies the values of the given label into this one
	internal void CopyFrom(ChartLabelCore source)
	{
		// baseChartRect values
		base.CopyFrom(source);

		// local values
		ChartGeometry = source.ChartGeometry;
		m_attachMethodData.CopyFrom(source.m_attachMethodData);
		m_connected = source.m_connected;
		offset = source.offset;
		// The array is copied, so each label keeps its own anchor points.
		anchorPoints = (System.Drawing.Point[])source.anchorPoints.Clone();
		isPositioned = source.isPositioned;
		compass = source.compass;
		customName = source.customName;
		m_styleName = source.m_styleName;
		m_textInterval = source.m_textInterval;
	}

	internal string StyleName
	{
		get
		{
			string styleName = string.Empty;
			// An explicit style name wins; otherwise the name comes from the attached style, and
			// with no owner or style the result is an empty string.
			if (m_styleName != null && m_styleName != string.Empty)
			{
				// content or Label
				styleName = m_styleName;
			}
			else if (m_owner != null && this.m_ChartStyle != null)
			{
				// ChartArea
				styleName = m_ChartStyle.GetName();
			}
			return styleName;
		}
		set
		{
			m_styleName = value;
		}
	}

	internal C1Chart OwnerChart
	{
		get
		{
			return (C1Chart)m_owner;
		}
		set
		{
			m_owner = value;
			m_attachMethodData.SetOwner(this);
		}
	}

	internal GroupRenderer CurrentGroup
	{
		get
		{
			int groupIndex = m_attachMethodData.GroupIndex;
			// Out-of-range or -1 group indexes give null, which the positioning code treats as no
			// valid attachment.
			if (groupIndex >= 0 && groupIndex < OwnerChart.ChartGroups.Count)
			{
				return OwnerChart.ChartGroups[groupIndex].Mapper;
			}
			return null;
		}
	}

	internal System.Drawing.Point InvalidPoint
	{
		get
		{
			return DataPoint.EmptyPoint;
		}
	}

	internal System.Drawing.PointF InvalidPointF
	{
		get
		{
			return DataPoint.EmptyPointF;
		}
	}

	internal bool ContainsPoint(System.Drawing.Point pt)
	{
		return DataPoint.IsValidPoint(pt);
	}

	internal bool ContainsPointF(System.Drawing.PointF pt)
	{
		return DataPoint.IsValidPointF(pt);
	}

	// enforce iDisposable pattern
	public void Dispose()
	{
		if (m_ChartStyle != null)
		{
			m_ChartStyle.Release();
			m_ChartStyle = null;
		}
	}

	// public properties

	/// <summary>
	/// Name of the label for accessing a specific label in the Labels collection
	/// </summary>
	[LocalizedDescription("Gets or sets the label name"),
	 RefreshProperties(RefreshProperties.Repaint)]
	public string LabelName
	{
		get
		{
			// Falls back from the custom name, to the text, to ToString, so the result is never a
			// null custom name.
			if (customName == null)
			{
				if (m_text == null || m_text.Equals(string.Empty))
				{
					return ToString();
				}
				return m_text;
			}
			return customName;
		}
		set
		{
			customName = value;
		}
	}

	/// <summary>
	/// Gets or sets the attachment data for the label
	/// </summary>
	[LocalizedDescription("Gets or sets the attachment data for the label"),
	 RefreshProperties(RefreshProperties.Repaint)]
	public AttachMethodData AttachData
	{
		get
		{
			return m_attachMethodData;
		}
		// An equal value is ignored without taking ownership; a null value throws in IsSameAs.
		set
		{
			if (!m_attachMethodData.IsSameAs(value))
			{
				m_attachMethodData = value;
				m_attachMethodData.SetOwner(this);
				NotifyChanges();
			}
		}
	}
	/// <summary>
	/// Gets or sets the label attachment method
	/// </summary>
	[LocalizedDescription("Gets or sets the label attachment method"),
	 RefreshProperties(RefreshProperties.Repaint)]
	public AttachMethodEnum AttachMethod
	{
		get
		{
			return ChartGeometry;
		}
		set
		{
			if (value != ChartGeometry)
			{
				ChartGeometry = value;
				NotifyChanges();
			}
		}
	}
	/// <summary>
	/// Gets or sets whether a connecting line is drawn to an associated data point
	/// </summary>
	[LocalizedDescription("Gets or sets whether a connecting line is drawn to an associated data point"),
	 RefreshProperties(RefreshProperties.Repaint)]
	public bool ConnectLine
	{
		get
		{
			return m_connected;
		}
		set
		{
			m_connected = value;
			NotifyChanges();
		}
	}
	/// <summary>
	/// Gets or sets the offset distance from an associated data point
	/// </summary>
	[LocalizedDescription("Gets or sets the offset distance from an associated data point"),
	 RefreshProperties(RefreshProperties.Repaint)]
	public int Offset
	{
		get
		{
			return offset;
		}
		set
		{
			offset = value;
			NotifyChanges();
		}
	}
	/// <summary>
	/// Gets or sets the position of the label relative it's specified location
	/// </summary>
	[LocalizedDescription("Gets or sets the position of the label relative it's specified location"),
	 RefreshProperties(RefreshProperties.Repaint)]
	public LabelCompassEnum Compass2
	{
		get
		{
			return compass;
		}
		set
		{
			compass = value;
			NotifyChanges();
		}
	}
	/// <summary>
	/// Gets or sets the text rotation angle used when the label is not radial
	/// </summary>
	public int Distance
	{
		get
		{
			return m_textInterval;
		}
		set
		{
			m_textInterval = value;
			NotifyChanges();
		}
	}

	public baseChartStyle Style
	{
		get
		{
			return m_ChartStyle;
		}
	}
	
	public override void AutoPosition(System.Drawing.Graphics graphics, System.Drawing.Rectangle bounds)
	{
		// Anchors and rotation are reset on every pass, so a label that fails to position keeps no
		// stale connector or angle.
		anchorPoints[0] = InvalidPoint;
		anchorPoints[1] = InvalidPoint;
		m_rotationAngle = Double.NaN;
		
		// determine valid attachmenthod data
		if (CurrentGroup == null && ChartGeometry != AttachMethodEnum.Coordinate)
		{
			isPositioned = false;
			return;
		}
		
		isPositioned = true;

		System.Drawing.PointF autoPosAxis;
		DataPoint autoPosRadii;
		LabelCompassEnum direction;
		bool isRadial, useTextInterval;
		int sx, sy;

		// set connectedLine[0] (bounding point)
		switch (ChartGeometry)
		{
			case AttachMethodEnum.Coordinate:
				{
					// never validated point index

					m_location = new DataPoint(AttachData.X + bounds.X, AttachData.Y + bounds.Y).ToPoint();
					anchorPoints[0] = m_location;
					anchorPoints[1] = m_location;
				}
				break;
			case AttachMethodEnum.DataCoordinate:
				{
					// scr bounds == XYtoPoint(xy)
					if (!CurrentGroup.IsInRange(AttachData.X, AttachData.Y))
					{
						m_location = Point.Empty;
						isPositioned = false;
						return;
					}

					System.Drawing.Point tmp = CurrentGroup.ToScreenPoint(AttachData.X, AttachData.Y);

					if (!ContainsPoint(tmp))
					{
						m_location = Point.Empty;
						isPositioned = false;
						return;
					}
					m_location = tmp;
					anchorPoints[0] = m_location;
					anchorPoints[1] = m_location;
				}
				break;
			case AttachMethodEnum.DataIndex:
				{
					// scr bounds == YvalueToPoint(series, ptindex)
					System.Drawing.Point tmp = InvalidPoint;
					// A bad series or point index from the user leaves tmp as the invalid point,
					// so the label is hidden instead of an exception escaping.
					try
					{
						tmp = CurrentGroup.GetScreenPoint(AttachData.SeriesIndex, AttachData.PointIndex);
					}
					catch (Exception)
					{
					}

					if (!ContainsPoint(tmp))
					{
						m_location = Point.Empty;
						isPositioned = false;
						return;
					}
					m_location = tmp;
					anchorPoints[0] = m_location;
					anchorPoints[1] = m_location;
				}
				break;
			case AttachMethodEnum.DataIndexY:
				{
					System.Drawing.Point p = InvalidPoint;
					try
					{
						p = CurrentGroup.GetScreenPoint(AttachData.SeriesIndex, AttachData.PointIndex);
					}
					catch (Exception)
					{
					}
					if (!ContainsPoint(p))
					{
						m_location = Point.Empty;
						isPositioned = false;
						return;
					}

					// For DataIndexY, X comes from the data point and Y from AttachData.Y.
					System.Drawing.PointF pf = InvalidPointF;

					if (OwnerChart.ChartObject.AxisX.IsValueAnnotated)
					{
						// find x value at specified point index
						DataPoint valuePointXY = CurrentGroup.GetValueAt(AttachData.SeriesIndex, AttachData.PointIndex);
						if (!DataPoint.IsValidDoublePoint(valuePointXY))
						{
							// not plottable
							m_location = Point.Empty;
							isPositioned = false;
							return;
						}

						// The point's X value is combined with the user-given Y value.
						pf = ToPointF(CurrentGroup.ToScreenPoint(valuePointXY.X, AttachData.Y));
					}
					else
					{
						// Fallback uses X 0 with the given Y.
						System.Drawing.Point pt = CurrentGroup.ToScreenPoint(0.0, AttachData.Y);

						if (!ContainsPoint(pt))
						{
							m_location = Point.Empty;
							isPositioned = false;
							return;
						}
						pf = ToPointF(pt);
					}

					if (!ContainsPointF(pf))
					{
						m_location = Point.Empty;
						isPositioned = false;
						return;
					}

					// When set, one coordinate snaps back to the data point's own screen position,
					// along the axis that the orientation flag selects.
					if (OwnerChart.ChartObject.AxisX.IsLabelAnnotated)
					{
						// move to given point
						if (OwnerChart.ChartObject.IsInverted)
						{
							// horizontal
							pf.Y = p.Y;
						}
						else
						{
							// vertical
							pf.X = p.X;
						}
					}
					// location cannot always be pf due to rounding
					m_location = System.Drawing.Point.Round(pf);
					anchorPoints[0] = m_location;
					anchorPoints[1] = m_location;
				}
				break;
			default:
				m_location = m_locationDefault;
				break;
		}

		// Zero or negative default dimensions are measured from the content, one dimension at a
		// time, so a fixed width can still get an automatic height.
		m_size = m_sizeDefault;
		if (m_size.Height <= 0 || m_size.Width <= 0)
		{
			System.Drawing.Size contentSize;
			contentSize = GetContentSize(graphics, m_size);
			if (m_size.Width <= 0)
			{
				m_size.Width = contentSize.Width;
			}
			if (m_size.Height <= 0)
			{
				m_size.Height = contentSize.Height;
			}
		}

		autoPosAxis = System.Drawing.PointF.Empty;
		autoPosRadii = DataPoint.Empty;

		direction = compass;

		// reset compass of orthogonals and radials
		isRadial = direction == LabelCompassEnum.Radial
			|| direction == LabelCompassEnum.RadialText;
		// Radial and orthogonal placement need a data position to aim from, so plain Coordinate
		// attachment falls back to Auto.
		if (isRadial || direction == LabelCompassEnum.Orthogonal)
		{
			if (ChartGeometry == AttachMethodEnum.Coordinate)
			{
				// not enough attachment data
				direction = LabelCompassEnum.Auto;
			}
		}

		// A text angle applies only to non-radial labels; radial labels take their angle from the
		// data direction.
		useTextInterval = m_textInterval != 0 && !isRadial;

		switch (direction)
		{
			case LabelCompassEnum.Orthogonal:
				if (CurrentGroup != null)
				{
					autoPosRadii = CurrentGroup.GetRawValue(AttachData.SeriesIndex, AttachData.PointIndex);
				}
				else
				{
					ChartPanel plotPanel = OwnerChart.ChartArea.PlotArea.core;
					autoPosRadii = GroupRenderer.GetUnitDirection(AttachData.X, AttachData.Y,
						(plotPanel.LeftEdge + plotPanel.RightEdge) / 2,
						(plotPanel.TopEdge + plotPanel.BottomEdge) / 2);
				}
				// check for validity
				if (!Double.IsNaN(autoPosRadii.X) && !Double.IsNaN(autoPosRadii.Y))
				{
					autoPosAxis = autoPosRadii.ToPointF();
				}
				break;
			case LabelCompassEnum.Radial:
			case LabelCompassEnum.RadialText:
				if (CurrentGroup != null)
				{
					autoPosRadii = CurrentGroup.GetLocalValue(AttachData.SeriesIndex, AttachData.PointIndex);
				}
				else
				{
					ChartPanel plotPanel = OwnerChart.ChartArea.PlotArea.core;
					autoPosRadii = GroupRenderer.GetUnitDirection(AttachData.X, AttachData.Y,
						(plotPanel.LeftEdge + plotPanel.RightEdge) / 2,
						(plotPanel.TopEdge + plotPanel.BottomEdge) / 2);
				}
				// check for validity
				if (!Double.IsNaN(autoPosRadii.X) && !Double.IsNaN(autoPosRadii.Y))
				{
					autoPosAxis = autoPosRadii.ToPointF();
					if (compass == LabelCompassEnum.RadialText)
					{
						// Angle in degrees from the radial direction, for example direction (0, 1)
						// gives 90; with a negative offset it turns to 270 so the text faces the
						// other way.
						double angle = Math.Atan2(autoPosRadii.Y, autoPosRadii.X) * 180 / Math.PI;
						// reverse angle for negative offset
						if (Offset < 0)
						{
							angle = (angle + 180) % 360;
						}
						m_rotationAngle = angle;
					}
				}
				break;
				// following describe the location of the label relative to the specified location
			case LabelCompassEnum.North:
				autoPosAxis.X = 0;
				autoPosAxis.Y = -1;
				break;
			case LabelCompassEnum.NorthEast:
				// Unit diagonal, 1 divided by the square root of 2, so the offset distance is the
				// same in every direction.
				autoPosAxis.X = 0.70710677f;
				autoPosAxis.Y = -0.70710677f;
				break;
			case LabelCompassEnum.East:
				autoPosAxis.X = 1;
				autoPosAxis.Y = 0;
				break;
			case LabelCompassEnum.SouthEast:
				autoPosAxis.X = 0.70710677f;
				autoPosAxis.Y = 0.70710677f;
				break;
			case LabelCompassEnum.South:
				autoPosAxis.X = 0;
				autoPosAxis.Y = 1;
				break;
			case LabelCompassEnum.SouthWest:
				autoPosAxis.X = -0.70710677f;
				autoPosAxis.Y = 0.70710677f;
				break;
			case LabelCompassEnum.West:
				autoPosAxis.X = -1;
				autoPosAxis.Y = 0;
				break;
			case LabelCompassEnum.NorthWest:
				autoPosAxis.X = -0.70710677f;
				autoPosAxis.Y = -0.70710677f;
				break;
		}

		if (useTextInterval)
		{
			m_rotationAngle = m_textInterval;
		}

		// Dock in any orthogonal direction by how away from center
		sx = (int)Math.Round(autoPosAxis.X);
		sy = (int)Math.Round(autoPosAxis.Y);
		if (Offset < 0)
		{
			// look away from the origin by reversing the direction
			sx = -sx;
			sy = -sy;
		}
		switch (sx)
		{
			// Negative direction places the label's right edge on the anchor, zero centres it,
			// positive leaves its left edge there.
			case -1:
				m_location.X -= m_size.Width;
				break;
			case 0:
				m_location.X -= m_size.Width / 2;
				break;
			case 1:
				break;
		}
		switch (sy)
		{
			case -1:
				m_location.Y -= m_size.Height;
				break;
			case 0:
				m_location.Y -= m_size.Height / 2;
				break;
			case 1:
				break;
		}

		// attach the label the offset away from the bounding line x,y
		sx = ToPixelFloat(autoPosAxis.X * Offset);
		m_location.X += sx;
		anchorPoints[1].X += sx;
		sy = ToPixelFloat(autoPosAxis.Y * Offset);
		m_location.Y += sy;
		anchorPoints[1].Y += sy;

		// to keep when user changes attachment method
		m_autoAttachOffsetPt.X = m_location.X - anchorPoints[1].X;
		m_autoAttachOffsetPt.Y = m_location.Y - anchorPoints[1].Y;
	}

	public override void Draw(System.Drawing.Graphics graphics, System.Drawing.Rectangle bounds)
	{
		if (isPositioned)
		{
			// draw text
			if (Double.IsNaN(m_rotationAngle))
			{
				// no rotation
                base.Draw(graphics, bounds);
			}
			else
			{
				// handle rotation on radial style labels and text interval
				if (m_visible && m_ChartStyle != null)
				{
					if (compass == LabelCompassEnum.Radial || compass == LabelCompassEnum.RadialText)
					{
                        // Radial labels are drawn from the offset anchor and centred vertically on
                        // it, not at m_location.
                        Rectangle labelRect = new Rectangle(anchorPoints[1], m_size);
                        labelRect.Y -= labelRect.Height / 2;
                        if (labelRect.IntersectsWith(bounds))
                            m_ChartStyle.Draw(graphics, labelRect, m_text, m_ChartStyle.Image,
								m_rotationAngle);
					}
					else
					{
						Rectangle r = Bounds;
						if (r.IntersectsWith(bounds))
							m_ChartStyle.Draw(graphics, r, m_text, m_ChartStyle.Image,
								m_rotationAngle, anchorPoints[1]);
						// rotate about connection for TextInterval
					}
				}
			}
			// draw connecting line
			if (m_connected && anchorPoints[0] != anchorPoints[1]
				&& !anchorPoints.Equals(Point.Empty)
				&& bounds.Contains(anchorPoints[0]) && bounds.Contains(anchorPoints[1]))
			{
				// The pen is created and disposed for each draw.
				System.Drawing.Pen drawPen = new Pen(Style.ForeColor);
				graphics.DrawLine(drawPen, anchorPoints[0], anchorPoints[1]);
				drawPen.Dispose();
			}
		}
	}

	internal void DrawWithLeader(System.Drawing.Graphics graphics, System.Drawing.Rectangle bounds)
	{
		// Negative size means the layout has not been done yet, so positioning runs before the
		// first draw.
		if( m_size.Width < 0 || m_size.Height < 0 )
		{
			AutoPosition( graphics, bounds);
		}
		if (isPositioned)
		{
			base.Draw(graphics, bounds);
			if (m_connected && offset != 0 && !anchorPoints.Equals(Point.Empty))
			{
				// following calc needed to "follow" label on move
				if (Compass2 != LabelCompassEnum.Auto)
				{
					anchorPoints[1].X = m_location.X - m_autoAttachOffsetPt.X;
					anchorPoints[1].Y = m_location.Y - m_autoAttachOffsetPt.Y;
				}
			
				if (bounds.Contains(anchorPoints[0]) && bounds.Contains(anchorPoints[1]))
				{
					System.Drawing.Pen drawPen = new Pen(Style.ForeColor);
					graphics.DrawLine(drawPen, anchorPoints[0], anchorPoints[1]);
					drawPen.Dispose();
				}
			}
		}
	}

	internal void SetLocation(System.Drawing.Point location)
	{
		m_location = location;
	}

	public override void NotifyChanges()
	{
		C1Chart chart = OwnerChart;
		if (chart != null)
		{
			// Notifications are dropped while this counter is non-zero, so changes made in that
			// state cause no redraw and no label list update.
			if (chart.m_suspend == 0)
			{
				base.NotifyChanges();

				if (chart.ChartLabels != null)
				{
					chart.ChartLabels.InvalidateArrangement();
				}
			}
		}
	}
}
