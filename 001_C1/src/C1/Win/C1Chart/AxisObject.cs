using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents an axis of the chart area: its range and units, the annotation of its values,
	/// its title, grid lines and scroll bar.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class Axis
	{
		/// <summary>
		/// Every member reads or writes through this axis, so the wrapper holds no state of its
		/// own.
		/// </summary>
		internal ChartAxis m_axis;

		/// <summary>
		/// Creates an axis that is not part of a chart; a loaded chart copies it into its own.
		/// </summary>
		internal Axis()
		{
			m_axis = new ChartAxis();
		}

		internal Axis(ChartAxis axis)
		{
			m_axis = axis;
		}

		internal static Axis FromBaseObj(ChartAxis axis)
		{
			if (axis == null) return null;
			return new Axis(axis);
		}

		/// <summary>
		/// The axis as a rectangle of the chart.
		/// </summary>
		internal baseChartRect PackedStructBase
		{
			get { return m_axis; }
		}

		/// <summary>
		/// Gets or sets the lowest value shown. Setting it turns <see cref="AutoMin"/> off.
		/// </summary>
		[LocalizedDescription("Gets or sets the minimum value of the axis.")]
		[RefreshProperties(RefreshProperties.All)]
		public double Min
		{
			get { return m_axis.Min; }
			set { m_axis.Min = value; }
		}

		/// <summary>
		/// Gets or sets the highest value shown. Setting it turns <see cref="AutoMax"/> off.
		/// </summary>
		[LocalizedDescription("Gets or sets the maximum value of the axis.")]
		[RefreshProperties(RefreshProperties.All)]
		public double Max
		{
			get { return m_axis.Max; }
			set { m_axis.Max = value; }
		}

		/// <summary>
		/// Gets or sets whether the lowest value is worked out from the data.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the minimum is calculated automatically.")]
		[DefaultValue(true), XmlAttribute]
		public bool AutoMin
		{
			get { return m_axis.AutoMin; }
			set { m_axis.AutoMin = value; }
		}

		/// <summary>
		/// Gets or sets whether the highest value is worked out from the data.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the maximum is calculated automatically.")]
		[DefaultValue(true), XmlAttribute]
		public bool AutoMax
		{
			get { return m_axis.AutoMax; }
			set { m_axis.AutoMax = value; }
		}

		/// <summary>
		/// Gets or sets the units between the major ticks. Setting it turns
		/// <see cref="AutoMajor"/> off.
		/// </summary>
		[LocalizedDescription("Gets or sets the major tick unit.")]
		public double UnitMajor
		{
			get { return m_axis.UnitMajor; }
			set { m_axis.UnitMajor = value; }
		}

		/// <summary>
		/// Gets or sets the units between the minor ticks. Setting it turns
		/// <see cref="AutoMinor"/> off.
		/// </summary>
		[LocalizedDescription("Gets or sets the minor tick unit.")]
		public double UnitMinor
		{
			get { return m_axis.UnitMinor; }
			set { m_axis.UnitMinor = value; }
		}

		/// <summary>
		/// Gets or sets whether the major unit is worked out from the range.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the major unit is calculated automatically.")]
		[DefaultValue(true), XmlAttribute]
		public bool AutoMajor
		{
			get { return m_axis.AutoMajor; }
			set { m_axis.AutoMajor = value; }
		}

		/// <summary>
		/// Gets or sets whether the minor unit is worked out from the major unit.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the minor unit is calculated automatically.")]
		[DefaultValue(true), XmlAttribute]
		public bool AutoMinor
		{
			get { return m_axis.AutoMinor; }
			set { m_axis.AutoMinor = value; }
		}

		// An automatic range or unit is not written: read back, it would turn its Auto* flag off.
		/// <exclude/>
		public bool ShouldSerializeMin() { return !AutoMin; }
		/// <exclude/>
		public bool ShouldSerializeMax() { return !AutoMax; }
		/// <exclude/>
		public bool ShouldSerializeUnitMajor() { return !AutoMajor; }
		/// <exclude/>
		public bool ShouldSerializeUnitMinor() { return !AutoMinor; }

		/// <summary>
		/// Gets or sets whether the values run the other way.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the axis is reversed.")]
		[DefaultValue(false), XmlAttribute]
		public bool Reversed
		{
			get { return m_axis.Reversed; }
			set { m_axis.Reversed = value; }
		}

		/// <summary>
		/// Gets or sets whether the axis is logarithmic.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the axis is logarithmic.")]
		[DefaultValue(false), XmlAttribute]
		public bool IsLogarithmic
		{
			get { return m_axis.LogScale; }
			set { m_axis.LogScale = value; }
		}

		/// <summary>
		/// Gets or sets the base of a logarithmic axis.
		/// </summary>
		[LocalizedDescription("Gets or sets the base of a logarithmic axis.")]
		[DefaultValue(10.0), XmlAttribute]
		public double LogBase
		{
			get { return m_axis.LogBase; }
			set { m_axis.LogBase = value; }
		}

		/// <summary>
		/// Gets or sets the format of the annotation.
		/// </summary>
		[LocalizedDescription("Gets or sets the format of the axis annotation.")]
		[DefaultValue(FormatEnum.NumericGeneral), XmlAttribute]
		public FormatEnum AnnoFormat
		{
			get { return (FormatEnum)m_axis.Annotation.AnnoFormat; }
			set
			{
				m_axis.Annotation.AnnoFormat = (AnnotationFormatEnum)value;
				m_axis.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the .NET format string used by the manual annotation formats.
		/// </summary>
		[LocalizedDescription("Gets or sets the manual format string of the axis annotation.")]
		[DefaultValue(""), XmlAttribute]
		public string AnnoFormatString
		{
			get { return m_axis.Annotation.AnnoFormatString; }
			set
			{
				m_axis.Annotation.AnnoFormatString = value == null ? "" : value;
				m_axis.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets whether the axis shows its values or its value labels.
		/// </summary>
		[LocalizedDescription("Gets or sets the annotation method.")]
		[DefaultValue(AnnotationMethodEnum.Values), XmlAttribute]
		public AnnotationMethodEnum AnnoMethod
		{
			get { return m_axis.AnnotationMethod; }
			set { m_axis.AnnotationMethod = value; }
		}

		/// <summary>
		/// Gets the labels shown at given values when <see cref="AnnoMethod"/> is ValueLabels.
		/// </summary>
		[LocalizedDescription("Gets the value labels of the axis.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(ValueLabelsCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public ValueLabelsCollection ValueLabels
		{
			get { return m_axis.ValueLabels; }
		}

		/// <summary>
		/// Gets or sets the title of the axis.
		/// </summary>
		[LocalizedDescription("Gets or sets the axis title.")]
		[DefaultValue(""), XmlAttribute]
		public string Text
		{
			get { return m_axis.Text; }
			set { m_axis.Text = value; }
		}

		/// <summary>
		/// Gets or sets the font of the annotation and the title.
		/// </summary>
		[LocalizedDescription("Gets or sets the axis font.")]
		public Font Font
		{
			get { return m_axis.m_ChartStyle.Font; }
			set { m_axis.m_ChartStyle.Font = value; }
		}

		/// <summary>
		/// Gets or sets the colour of the axis line, the annotation and the title.
		/// </summary>
		[LocalizedDescription("Gets or sets the axis color.")]
		public Color ForeColor
		{
			get { return m_axis.m_ChartStyle.ForeColor; }
			set { m_axis.m_ChartStyle.ForeColor = value; }
		}

		/// <summary>
		/// Resets the ForeColor property to its default value.
		/// </summary>
		public void ResetForeColor()
		{
			m_axis.m_ChartStyle.ResetForeColor();
		}

		/// <summary>
		/// Gets or sets whether the axis is drawn.
		/// </summary>
		[LocalizedDescription("Gets or sets whether the axis is visible.")]
		[XmlAttribute]
		public bool Visible
		{
			get { return m_axis.m_visible; }
			set
			{
				if (m_axis.m_visible != value)
				{
					m_axis.m_visible = value;
					m_axis.NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Gets or sets (copies) the grid lines drawn at the major ticks.
		/// </summary>
		[LocalizedDescription("Gets the major grid lines.")]
		public ChartGridStyle GridMajor
		{
			get { return m_axis.GridMajor; }
			set { if (value != null) m_axis.GridMajor.CopyFrom(value); }
		}

		/// <summary>
		/// Gets or sets (copies) the grid lines drawn at the minor ticks.
		/// </summary>
		[LocalizedDescription("Gets the minor grid lines.")]
		public ChartGridStyle GridMinor
		{
			get { return m_axis.GridMinor; }
			set { if (value != null) m_axis.GridMinor.CopyFrom(value); }
		}

		/// <summary>
		/// Gets the scroll bar of the axis.
		/// </summary>
		[LocalizedDescription("Gets the axis scroll bar.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public AxisScrollBar ScrollBar
		{
			get { return m_axis.ScrollBar; }
		}

		/// <summary>
		/// Gets or sets the tooltip of the axis.
		/// </summary>
		[DefaultValue("")]
		public string TooltipText
		{
			get { return m_axis.TooltipText; }
			set { m_axis.TooltipText = value; }
		}
	}

	/// <summary>
	/// Represents the grid lines of an axis.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class ChartGridStyle
	{
		private iNotifyChanges m_owner;
		private bool m_visible;
		private Color m_color;
		private LinePatternEnum m_pattern;

		internal ChartGridStyle(iNotifyChanges owner, Color color, LinePatternEnum pattern)
		{
			m_owner = owner;
			m_color = color;
			m_pattern = pattern;
		}

		private void NotifyChanges()
		{
			if (m_owner != null)
				m_owner.NotifyChanges();
		}

		/// <summary>
		/// Gets or sets whether the grid lines are drawn.
		/// </summary>
		[DefaultValue(false), XmlAttribute]
		public bool Visible
		{
			get { return m_visible; }
			set { m_visible = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the colour of the grid lines.
		/// </summary>
		public Color Color
		{
			get { return m_color; }
			set { m_color = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the pattern of the grid lines.
		/// </summary>
		[XmlAttribute]
		public LinePatternEnum Pattern
		{
			get { return m_pattern; }
			set { m_pattern = value; NotifyChanges(); }
		}

		internal System.Drawing.Pen CreatePen()
		{
			if (m_pattern == LinePatternEnum.None || m_color.IsEmpty)
				return null;
			System.Drawing.Pen pen = new System.Drawing.Pen(m_color);
			pen.DashStyle = (System.Drawing.Drawing2D.DashStyle)m_pattern;
			return pen;
		}

		internal void CopyFrom(ChartGridStyle source)
		{
			m_visible = source.m_visible;
			m_color = source.m_color;
			m_pattern = source.m_pattern;
		}
	}

	/// <summary>
	/// The settings of a circular axis: the full circle in axis units and the starting angle.
	/// </summary>
	internal class Circular
	{
		private ChartAxis m_axis;
		internal bool IsDegrees = true;

		internal Circular(ChartAxis axis)
		{
			m_axis = axis;
		}

		/// <summary>
		/// The full circle in axis units: 360 degrees or 2 pi radians.
		/// </summary>
		internal double FullCircle
		{
			get { return IsDegrees ? 360.0 : 2 * System.Math.PI; }
		}

		/// <summary>
		/// An axis value (angle from the start) in radians.
		/// </summary>
		internal double ToRadians(double value)
		{
			return value * 2 * System.Math.PI / FullCircle;
		}

		/// <summary>
		/// Radians in axis units.
		/// </summary>
		internal double FromRadians(double radians)
		{
			return radians * FullCircle / (2 * System.Math.PI);
		}

		internal double GetStartRadians()
		{
			return m_axis.StartAngle * System.Math.PI / 180.0;
		}
	}
}
