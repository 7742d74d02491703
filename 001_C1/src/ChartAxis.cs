using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

/// <summary>
/// An axis of the chart area: its range (set or worked out from the data), its major and minor
/// units, log scale and direction, the mapping from values to pixels that the layout gives it,
/// and the drawing of its line, ticks, grid, annotation and title.
/// </summary>
internal class ChartAxis : baseChartRect, iNotifyChanges
{
	#region fields

	private ChartAreaCore m_area;
	private AxisIdEnum m_id;
	internal baseChartAnnotation Annotation = new baseChartAnnotation();

	// the settings; with the Auto flags the range and units are worked out at layout
	private double m_min, m_max;
	private bool m_autoMin = true, m_autoMax = true;
	private double m_unitMajor = 1, m_unitMinor = 0.5;
	private bool m_autoMajor = true, m_autoMinor = true;
	private bool m_reversed;
	private bool m_logScale;
	private double m_logBase = 10;
	private int m_startAngle;
	private AnnotationMethodEnum m_annoMethod = AnnotationMethodEnum.Values;
	private ValueLabelsCollection m_valueLabels;
	internal ChartGridStyle GridMajor;
	internal ChartGridStyle GridMinor;
	internal int TickLength = 5;
	internal int DragEnabledCount;
	internal AxisScrollBar ScrollBar;
	// the values the interaction has tracked on the axis
	internal ArrayList Tracker = new ArrayList();
	private Circular m_circular;

	// worked out at layout: the range shown, the units between ticks and the mapping of values
	// (log values on a log axis) to pixels: pixel = value * PixelsPerUnit + PixelOffset
	internal double Minimum = 0, Maximum = 1;
	internal double MajorUnit = 1, MinorUnit = 0.5;
	internal double PixelsPerUnit = 1, PixelOffset;
	// the space the annotation and the title take beside the plot area
	private int m_annoExtent, m_titleExtent;

	#endregion

	#region ctor

	internal ChartAxis(ChartAreaCore area, baseChartStyle style, AxisIdEnum id)
		: base(style, area)
	{
		m_area = area;
		m_id = id;
		m_visible = true;
		HitValue = id == AxisIdEnum.AxisX ? 6 : (id == AxisIdEnum.AxisY ? 7 : 8);
		m_compass = id == AxisIdEnum.AxisX ? CompassEnum.South : (id == AxisIdEnum.AxisY ? CompassEnum.West : CompassEnum.East);
		GridMajor = new ChartGridStyle(this, Color.LightGray, LinePatternEnum.Dash);
		GridMinor = new ChartGridStyle(this, Color.LightGray, LinePatternEnum.Dot);
		ScrollBar = new AxisScrollBar();
		ScrollBar.IsVertical = id != AxisIdEnum.AxisX;
		m_circular = new Circular(this);
	}

	/// <summary>
	/// An axis that is not part of a chart; a loaded chart copies it into its own.
	/// </summary>
	internal ChartAxis()
		: base(new baseChartStyle(new StyleSheet().CreateStyle("Axis", null)), null)
	{
		m_id = AxisIdEnum.AxisX;
		m_visible = true;
		GridMajor = new ChartGridStyle(this, Color.LightGray, LinePatternEnum.Dash);
		GridMinor = new ChartGridStyle(this, Color.LightGray, LinePatternEnum.Dot);
		ScrollBar = new AxisScrollBar();
		m_circular = new Circular(this);
	}

	#endregion

	#region identity

	internal C1Chart ChartControl
	{
		get { return m_area != null ? m_area.Chart : null; }
	}

	internal AxisIdEnum AxisIdValue
	{
		get { return m_id; }
	}

	internal bool IsXAxis
	{
		get { return m_id == AxisIdEnum.AxisX; }
	}

	internal bool IsYAxis
	{
		get { return m_id == AxisIdEnum.AxisY; }
	}

	internal bool IsY2Axis
	{
		get { return m_id == AxisIdEnum.AxisY2; }
	}

	/// <summary>
	/// The side of the plot area the axis is drawn on.
	/// </summary>
	internal CompassEnum AxisPosition
	{
		get { return m_compass; }
	}

	/// <summary>
	/// Whether the axis runs across the screen: the X axis unless the area is inverted.
	/// </summary>
	internal bool IsHorizontal
	{
		get { return IsXAxis != (m_area != null && m_area.IsInverted); }
	}

	#endregion

	#region settings

	internal double Min
	{
		get { return m_autoMin ? Minimum : m_min; }
		set
		{
			m_min = value;
			m_autoMin = false;
			NotifyChanges();
		}
	}

	internal double Max
	{
		get { return m_autoMax ? Maximum : m_max; }
		set
		{
			m_max = value;
			m_autoMax = false;
			NotifyChanges();
		}
	}

	internal bool AutoMin
	{
		get { return m_autoMin; }
		set { m_autoMin = value; NotifyChanges(); }
	}

	internal bool AutoMax
	{
		get { return m_autoMax; }
		set { m_autoMax = value; NotifyChanges(); }
	}

	internal double UnitMajor
	{
		get { return m_autoMajor ? MajorUnit : m_unitMajor; }
		set
		{
			if (value > 0)
			{
				m_unitMajor = value;
				m_autoMajor = false;
				NotifyChanges();
			}
		}
	}

	internal double UnitMinor
	{
		get { return m_autoMinor ? MinorUnit : m_unitMinor; }
		set
		{
			if (value > 0)
			{
				m_unitMinor = value;
				m_autoMinor = false;
				NotifyChanges();
			}
		}
	}

	internal bool AutoMajor
	{
		get { return m_autoMajor; }
		set { m_autoMajor = value; NotifyChanges(); }
	}

	internal bool AutoMinor
	{
		get { return m_autoMinor; }
		set { m_autoMinor = value; NotifyChanges(); }
	}

	internal bool Reversed
	{
		get { return m_reversed; }
		set { m_reversed = value; NotifyChanges(); }
	}

	internal bool LogScale
	{
		get { return m_logScale; }
		set { m_logScale = value; NotifyChanges(); }
	}

	internal double LogBase
	{
		get { return m_logBase; }
		set
		{
			if (value > 1)
			{
				m_logBase = value;
				NotifyChanges();
			}
		}
	}

	internal AnnotationMethodEnum AnnotationMethod
	{
		get { return m_annoMethod; }
		set { m_annoMethod = value; NotifyChanges(); }
	}

	internal ValueLabelsCollection ValueLabels
	{
		get
		{
			if (m_valueLabels == null)
				m_valueLabels = new ValueLabelsCollection(this);
			return m_valueLabels;
		}
	}

	/// <summary>
	/// Whether the points of a label attached by data index take their X from the data: the
	/// axis shows values, not value labels.
	/// </summary>
	internal bool IsValueAnnotated
	{
		get { return m_annoMethod == AnnotationMethodEnum.Values; }
	}

	/// <summary>
	/// Whether the axis shows value labels, whose positions are those of the data points.
	/// </summary>
	internal bool IsLabelAnnotated
	{
		get { return m_annoMethod == AnnotationMethodEnum.ValueLabels; }
	}

	#endregion

	#region circular axes (polar and radar charts)

	/// <summary>
	/// Whether the X axis goes round the plot area: the first group is a polar or radar chart.
	/// </summary>
	internal bool IsCircular
	{
		get
		{
			C1Chart chart = ChartControl;
			if (chart == null || !IsXAxis)
				return false;
			Chart2DTypeEnum t = chart.ChartGroups[0].ChartType;
			return t == Chart2DTypeEnum.Polar || t == Chart2DTypeEnum.Radar;
		}
	}

	internal bool IsCartesian
	{
		get
		{
			C1Chart chart = ChartControl;
			if (chart == null)
				return true;
			Chart2DTypeEnum t = chart.ChartGroups[0].ChartType;
			return t != Chart2DTypeEnum.Polar && t != Chart2DTypeEnum.Radar && t != Chart2DTypeEnum.Pie;
		}
	}

	internal Circular CircularSettings
	{
		get { return m_circular; }
	}

	/// <summary>
	/// The angle in degrees at which a circular axis starts, counted counter-clockwise from the
	/// east.
	/// </summary>
	internal int StartAngle
	{
		get { return m_startAngle; }
		set { m_startAngle = value; NotifyChanges(); }
	}

	/// <summary>
	/// Whether the values of a circular axis are degrees (otherwise radians).
	/// </summary>
	internal bool IsDegrees
	{
		get { return m_circular.IsDegrees; }
	}

	/// <summary>
	/// The square the circle of a circular axis fills, centred in the plot area.
	/// </summary>
	internal Rectangle AxisRectangle
	{
		get
		{
			Rectangle r = m_area != null ? m_area.PlotArea.Bounds : Bounds;
			int d = Math.Min(r.Width, r.Height);
			return new Rectangle(r.X + (r.Width - d) / 2, r.Y + (r.Height - d) / 2, d, d);
		}
	}

	internal Point CenterPoint
	{
		get
		{
			Rectangle r = AxisRectangle;
			return new Point(r.X + r.Width / 2, r.Y + r.Height / 2);
		}
	}

	internal PointF CenterPointF
	{
		get
		{
			Rectangle r = AxisRectangle;
			return new PointF(r.X + r.Width / 2f, r.Y + r.Height / 2f);
		}
	}

	#endregion

	#region values

	internal double ToLogScale(double value)
	{
		return Math.Log(value, m_logBase);
	}

	internal double FromLogScale(double value)
	{
		return Math.Pow(m_logBase, value);
	}

	/// <summary>
	/// The pixel of a value along the axis.
	/// </summary>
	internal float ValueToPixel(double value)
	{
		if (m_logScale)
			value = value > 0 ? ToLogScale(value) : ToLogScale(Minimum);
		return (float)(value * PixelsPerUnit + PixelOffset);
	}

	/// <summary>
	/// Sets the range shown, as the scroll bar and the interaction do.
	/// </summary>
	internal void SetRange(double min, double max)
	{
		SetRangeSilent(min, max);
		NotifyChanges();
	}

	internal void SetRangeSilent(double min, double max)
	{
		if (double.IsNaN(min) || double.IsNaN(max) || min == max)
			return;
		if (min > max)
		{
			double t = min;
			min = max;
			max = t;
		}
		m_min = min;
		m_max = max;
		m_autoMin = m_autoMax = false;
	}

	internal void SetMinMax(double min, double max)
	{
		SetRange(min, max);
	}

	/// <summary>
	/// The values of the major ticks.
	/// </summary>
	internal double[] GetMajorTickValues()
	{
		return GetTickValues(MajorUnit);
	}

	internal double[] GetMinorTickValues()
	{
		return GetTickValues(MinorUnit);
	}

	private double[] GetTickValues(double unit)
	{
		if (m_logScale)
		{
			double[] ticks = ChartMath.GetLogTicks(Maximum, Minimum, m_logBase);
			if (ticks == null)
				return new double[0];
			ArrayList list = new ArrayList();
			foreach (double t in ticks)
			{
				if (t >= Minimum * (1 - 1e-9) && t <= Maximum * (1 + 1e-9))
					list.Add(t);
			}
			list.Sort();
			return (double[])list.ToArray(typeof(double));
		}
		if (unit <= 0 || Maximum <= Minimum || (Maximum - Minimum) / unit > 1000)
			return new double[0];
		// the multiples of the unit from the minimum to the maximum
		ArrayList multiples = new ArrayList();
		double first = Math.Ceiling(Minimum / unit - 1e-9);
		for (double k = first; k * unit <= Maximum + unit * 1e-9; k++)
		{
			double v = k * unit;
			// no -0 and no rounding noise such as 0.30000000000000004
			multiples.Add(Math.Abs(v) < unit * 1e-9 ? 0.0 : Math.Round(v, 12));
		}
		return (double[])multiples.ToArray(typeof(double));
	}

	#endregion

	#region range

	/// <summary>
	/// Works the range and the units out from the data range (min, max) for an axis of the
	/// given length in pixels. A set Min or Max is kept; an automatic one is widened to a
	/// major unit.
	/// </summary>
	internal void ComputeRange(double dataMin, double dataMax, int length)
	{
		if (double.IsNaN(dataMin) || double.IsNaN(dataMax) || double.IsInfinity(dataMin) || double.IsInfinity(dataMax))
		{
			dataMin = 0;
			dataMax = 1;
		}
		double min = m_autoMin ? dataMin : m_min;
		double max = m_autoMax ? dataMax : m_max;
		if (m_logScale)
		{
			if (min <= 0) min = m_autoMin && max > 0 ? max / 100 : 1;
			if (max <= min) max = min * m_logBase;
			if (m_autoMin) min = FromLogScale(Math.Floor(ToLogScale(min) + 1e-9));
			if (m_autoMax) max = FromLogScale(Math.Ceiling(ToLogScale(max) - 1e-9));
			if (max <= min) max = min * m_logBase;
			Minimum = min;
			Maximum = max;
			MajorUnit = m_logBase;
			MinorUnit = m_logBase;
			return;
		}
		if (max < min)
		{
			double t = min;
			min = max;
			max = t;
		}
		if (max == min)
		{
			// A single value gets a range of one around it.
			double pad = min == 0 ? 1 : Math.Abs(min) * 0.1;
			if (m_autoMin) min -= pad;
			if (m_autoMax) max += pad;
			if (max == min) max = min + 1;
		}

		double major = m_unitMajor;
		if (m_autoMajor)
		{
			// About one major tick every 80 pixels across and every 50 pixels up, at least two
			// on the axis.
			int count = Math.Max(2, Math.Min(10, length / (IsHorizontal ? 80 : 50)));
			major = NiceUnit((max - min) / count);
		}
		if (m_autoMin)
			min = Math.Floor(min / major + 1e-9) * major;
		if (m_autoMax)
			max = Math.Ceiling(max / major - 1e-9) * major;
		if (max <= min)
			max = min + major;
		double minor = m_unitMinor;
		if (m_autoMinor)
			minor = major / (IsFiveStep(major) ? 5 : 2);
		Minimum = min;
		Maximum = max;
		MajorUnit = major;
		MinorUnit = minor;
	}

	/// <summary>
	/// The unit of the series 1, 2, 5, 10, 20, 50, ... nearest to the given unit (by ratio): 0.52
	/// gives 0.5, 0.8 gives 1, 3 gives 2.
	/// </summary>
	internal static double NiceUnit(double unit)
	{
		if (unit <= 0 || double.IsNaN(unit) || double.IsInfinity(unit))
			return 1;
		double magnitude = Math.Pow(10, Math.Floor(Math.Log10(unit)));
		double f = unit / magnitude;
		double nice;
		if (f < Math.Sqrt(2)) nice = 1;
		else if (f < Math.Sqrt(10)) nice = 2;
		else if (f < Math.Sqrt(50)) nice = 5;
		else nice = 10;
		return nice * magnitude;
	}

	private static bool IsFiveStep(double unit)
	{
		double magnitude = Math.Pow(10, Math.Floor(Math.Log10(unit)));
		double f = Math.Round(unit / magnitude);
		return f == 1 || f == 10;
	}

	/// <summary>
	/// Sets the mapping of values to pixels for an axis that spans from 'from' to 'to' pixels
	/// (from is where Minimum lies unless the axis is reversed).
	/// </summary>
	internal void SetPixelRange(float from, float to)
	{
		double lo = m_logScale ? ToLogScale(Minimum) : Minimum;
		double hi = m_logScale ? ToLogScale(Maximum) : Maximum;
		if (hi == lo)
			hi = lo + 1;
		if (m_reversed)
		{
			float t = from;
			from = to;
			to = t;
		}
		PixelsPerUnit = (to - from) / (hi - lo);
		PixelOffset = from - lo * PixelsPerUnit;
	}

	#endregion

	#region layout

	/// <summary>
	/// The text of a tick value: a value label, or the value formatted as the annotation
	/// format asks.
	/// </summary>
	internal string GetAnnotation(double value)
	{
		if (m_annoMethod == AnnotationMethodEnum.ValueLabels)
		{
			foreach (ValueLabel vl in ValueLabels)
			{
				if (Math.Abs(vl.NumericValue - value) <= Math.Abs(MajorUnit) * 1e-6)
					return vl.Text;
			}
			return null;
		}
		// Values that only differ from zero by rounding are shown as zero.
		if (!m_logScale && Math.Abs(value) < Math.Abs(MajorUnit) * 1e-9)
			value = 0;
		return Annotation.getAnnoFormatString(value);
	}

	/// <summary>
	/// The values annotated: the major ticks, or the values of the value labels.
	/// </summary>
	internal double[] GetAnnotatedValues()
	{
		if (m_annoMethod == AnnotationMethodEnum.ValueLabels)
		{
			ArrayList list = new ArrayList();
			foreach (ValueLabel vl in ValueLabels)
			{
				double v = vl.NumericValue;
				if (v >= Minimum && v <= Maximum)
					list.Add(v);
			}
			return (double[])list.ToArray(typeof(double));
		}
		return GetMajorTickValues();
	}

	/// <summary>
	/// Measures the space the axis takes beside the plot area: ticks, annotation and title.
	/// </summary>
	internal int MeasureExtent(Graphics g)
	{
		m_annoExtent = 0;
		m_titleExtent = 0;
		if (!Visible)
			return 0;
		Font font = m_ChartStyle.Font;
		foreach (double v in GetAnnotatedValues())
		{
			string s = GetAnnotation(v);
			if (s == null || s.Length == 0)
				continue;
			SizeF sz = g.MeasureString(s, font);
			int extent = (int)Math.Ceiling(IsHorizontal ? sz.Height : sz.Width);
			if (extent > m_annoExtent)
				m_annoExtent = extent;
		}
		if (Text != null && Text.Length > 0)
			m_titleExtent = (int)Math.Ceiling(g.MeasureString(Text, font).Height) + 2;
		return ScrollBarExtent + TickLength + 2 + m_annoExtent + m_titleExtent;
	}

	/// <summary>The room of the scroll bar, which lies along the plot area inside the axis.</summary>
	private int ScrollBarExtent
	{
		get { return ScrollBar.Axis != null && ScrollBar.IsScrollActive ? ScrollBar.Size : 0; }
	}

	/// <summary>
	/// Places the axis beside the plot rectangle on its side.
	/// </summary>
	internal void PlaceBeside(Rectangle plot, int extent)
	{
		switch (m_compass)
		{
			case CompassEnum.South:
				m_location = new Point(plot.Left, plot.Bottom);
				m_size = new Size(plot.Width, extent);
				break;
			case CompassEnum.North:
				m_location = new Point(plot.Left, plot.Top - extent);
				m_size = new Size(plot.Width, extent);
				break;
			case CompassEnum.West:
				m_location = new Point(plot.Left - extent, plot.Top);
				m_size = new Size(extent, plot.Height);
				break;
			case CompassEnum.East:
				m_location = new Point(plot.Right, plot.Top);
				m_size = new Size(extent, plot.Height);
				break;
		}
	}

	#endregion

	#region drawing

	/// <summary>
	/// Draws the major and minor grid lines across the plot rectangle.
	/// </summary>
	internal void DrawGrid(Graphics g, Rectangle plot)
	{
		if (!IsCartesian)
			return;
		if (GridMinor.Visible)
			DrawGridLines(g, plot, GetMinorTickValues(), GridMinor);
		if (GridMajor.Visible)
			DrawGridLines(g, plot, GetMajorTickValues(), GridMajor);
	}

	private void DrawGridLines(Graphics g, Rectangle plot, double[] values, ChartGridStyle grid)
	{
		using (Pen pen = grid.CreatePen())
		{
			if (pen == null)
				return;
			foreach (double v in values)
			{
				float p = ValueToPixel(v);
				if (IsHorizontal)
				{
					if (p >= plot.Left - 0.5f && p <= plot.Right + 0.5f)
						g.DrawLine(pen, p, plot.Top, p, plot.Bottom);
				}
				else if (p >= plot.Top - 0.5f && p <= plot.Bottom + 0.5f)
					g.DrawLine(pen, plot.Left, p, plot.Right, p);
			}
		}
	}

	/// <summary>
	/// Draws the axis line, the ticks, the annotation and the title beside the plot rectangle.
	/// </summary>
	internal void DrawAxis(Graphics g, Rectangle plot)
	{
		if (!Visible || !IsCartesian)
			return;
		Color fore = m_ChartStyle.ForeColor;
		Font font = m_ChartStyle.Font;
		using (Pen pen = new Pen(fore))
		using (SolidBrush brush = new SolidBrush(fore))
		using (StringFormat sf = new StringFormat(StringFormatFlags.NoWrap | StringFormatFlags.NoClip))
		{
			int sign = (m_compass == CompassEnum.South || m_compass == CompassEnum.East) ? 1 : -1;
			// the axis line
			switch (m_compass)
			{
				case CompassEnum.South: g.DrawLine(pen, plot.Left, plot.Bottom, plot.Right, plot.Bottom); break;
				case CompassEnum.North: g.DrawLine(pen, plot.Left, plot.Top, plot.Right, plot.Top); break;
				case CompassEnum.West: g.DrawLine(pen, plot.Left, plot.Top, plot.Left, plot.Bottom); break;
				case CompassEnum.East: g.DrawLine(pen, plot.Right, plot.Top, plot.Right, plot.Bottom); break;
			}
			float edge = m_compass == CompassEnum.South ? plot.Bottom : m_compass == CompassEnum.North ? plot.Top :
				m_compass == CompassEnum.West ? plot.Left : plot.Right;

			// the scroll bar along the plot area; the ticks and the annotation lie beyond it
			int bar = ScrollBarExtent;
			if (bar > 0)
			{
				switch (m_compass)
				{
					case CompassEnum.South: ScrollBar.LayoutParts(new Rectangle(plot.Left, plot.Bottom, plot.Width, bar)); break;
					case CompassEnum.North: ScrollBar.LayoutParts(new Rectangle(plot.Left, plot.Top - bar, plot.Width, bar)); break;
					case CompassEnum.West: ScrollBar.LayoutParts(new Rectangle(plot.Left - bar, plot.Top, bar, plot.Height)); break;
					case CompassEnum.East: ScrollBar.LayoutParts(new Rectangle(plot.Right, plot.Top, bar, plot.Height)); break;
				}
				ScrollBar.Paint(g);
				edge += sign * bar;
			}

			// the minor and major ticks, outside the plot area
			foreach (double v in GetMinorTickValues())
				DrawTick(g, pen, plot, v, edge, sign * TickLength / 2);
			foreach (double v in GetMajorTickValues())
				DrawTick(g, pen, plot, v, edge, sign * TickLength);

			// the annotation
			float textStart = edge + sign * (TickLength + 2);
			foreach (double v in GetAnnotatedValues())
			{
				string s = GetAnnotation(v);
				if (s == null || s.Length == 0)
					continue;
				float p = ValueToPixel(v);
				if (IsHorizontal ? (p < plot.Left - 1 || p > plot.Right + 1) : (p < plot.Top - 1 || p > plot.Bottom + 1))
					continue;
				SizeF sz = g.MeasureString(s, font);
				float x, y;
				if (IsHorizontal)
				{
					x = p - sz.Width / 2;
					y = sign > 0 ? textStart : textStart - sz.Height;
				}
				else
				{
					y = p - sz.Height / 2;
					x = sign > 0 ? textStart : textStart - sz.Width;
				}
				g.DrawString(s, font, brush, x, y, sf);
			}

			// the title, turned for a vertical axis
			if (Text != null && Text.Length > 0)
			{
				float titlePos = edge + sign * (TickLength + 2 + m_annoExtent + 1);
				SizeF tsz = g.MeasureString(Text, font);
				if (IsHorizontal)
				{
					float x = plot.Left + (plot.Width - tsz.Width) / 2;
					float y = sign > 0 ? titlePos : titlePos - tsz.Height;
					g.DrawString(Text, font, brush, x, y, sf);
				}
				else
				{
					GraphicsState state = g.Save();
					float cx = sign > 0 ? titlePos + tsz.Height / 2 : titlePos - tsz.Height / 2;
					float cy = plot.Top + plot.Height / 2f;
					g.TranslateTransform(cx, cy);
					g.RotateTransform(sign > 0 ? 90 : -90);
					g.DrawString(Text, font, brush, -tsz.Width / 2, -tsz.Height / 2, sf);
					g.Restore(state);
				}
			}
		}
	}

	private void DrawTick(Graphics g, Pen pen, Rectangle plot, double v, float edge, int length)
	{
		float p = ValueToPixel(v);
		if (IsHorizontal)
		{
			if (p >= plot.Left - 0.5f && p <= plot.Right + 0.5f)
				g.DrawLine(pen, p, edge, p, edge + length);
		}
		else if (p >= plot.Top - 0.5f && p <= plot.Bottom + 0.5f)
			g.DrawLine(pen, edge, p, edge + length, p);
	}

	/// <summary>
	/// The axis is drawn by the chart area with the plot area; as a rectangle it draws nothing.
	/// </summary>
	public override void Draw(Graphics g, Rectangle r)
	{
	}

	#endregion

	/// <summary>
	/// Copies the settings of a loaded axis into this one.
	/// </summary>
	internal void CopyFrom(ChartAxis source)
	{
		if (source == null)
			return;
		base.CopyFrom(source);
		m_min = source.m_min;
		m_max = source.m_max;
		m_autoMin = source.m_autoMin;
		m_autoMax = source.m_autoMax;
		m_unitMajor = source.m_unitMajor;
		m_unitMinor = source.m_unitMinor;
		m_autoMajor = source.m_autoMajor;
		m_autoMinor = source.m_autoMinor;
		m_reversed = source.m_reversed;
		m_logScale = source.m_logScale;
		m_logBase = source.m_logBase;
		m_startAngle = source.m_startAngle;
		m_annoMethod = source.m_annoMethod;
		Annotation.AnnoFormat = source.Annotation.AnnoFormat;
		Annotation.AnnoFormatString = source.Annotation.AnnoFormatString;
		GridMajor.CopyFrom(source.GridMajor);
		GridMinor.CopyFrom(source.GridMinor);
		if (source.m_valueLabels != null)
		{
			ValueLabels.Clear();
			foreach (ValueLabel vl in source.m_valueLabels)
				ValueLabels.Add((ValueLabel)((ICloneable)vl).Clone());
		}
		NotifyChanges();
	}
}
