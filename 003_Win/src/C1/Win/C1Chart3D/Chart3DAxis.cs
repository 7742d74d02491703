using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Xml.Serialization;
using C1.Win.C1Chart3DBase;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// An axis of the plot cube: its range, its tick marks and annotations, and its title.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DAxis : baseChartAnnotation
	{
		#region fields
		private AxisTypeEnum _axisType;
		private double _min, _max;
		private double _autoMin, _autoMax = 1;
		private bool _autoMinFlag = true, _autoMaxFlag = true;
		private double _majorStep;
		private bool _autoMajor = true;
		private bool _visible = true;
		private bool _gridMajor;
		private string _title = "";
		private AnnotationMethodEnum _annoMethod = AnnotationMethodEnum.Values;
		private Chart3DAxisLabelsCollection _valueLabels;
		internal Chart3DArea ChartArea;
		#endregion

		/// <summary>
		/// Creates an axis with automatic range.
		/// </summary>
		public Chart3DAxis()
		{
			_valueLabels = new Chart3DAxisLabelsCollection(this);
		}

		internal Chart3DAxis(AxisTypeEnum type, Chart3DArea area) : this()
		{
			_axisType = type;
			ChartArea = area;
		}

		#region properties
		/// <summary>
		/// Gets which axis this is.
		/// </summary>
		[Browsable(false)]
		[XmlIgnore]
		public AxisTypeEnum AxisType
		{
			get { return _axisType; }
			internal set { _axisType = value; }
		}

		/// <summary>
		/// Gets or sets the minimum of the axis; setting it turns AutoMin off.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0.0)]
		[LocalizedDescription("Gets or sets the minimum of the axis.")]
		[RefreshProperties(RefreshProperties.All)]
		public double Min
		{
			get { return _autoMinFlag ? _autoMin : _min; }
			set
			{
				_min = value;
				_autoMinFlag = false;
				OnAxisUpdated();
			}
		}

		/// <summary>
		/// Gets or sets the maximum of the axis; setting it turns AutoMax off.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0.0)]
		[LocalizedDescription("Gets or sets the maximum of the axis.")]
		[RefreshProperties(RefreshProperties.All)]
		public double Max
		{
			get { return _autoMaxFlag ? _autoMax : _max; }
			set
			{
				_max = value;
				_autoMaxFlag = false;
				OnAxisUpdated();
			}
		}

		/// <summary>
		/// Gets or sets whether the minimum follows the data.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether the minimum follows the data.")]
		[RefreshProperties(RefreshProperties.All)]
		public bool AutoMin
		{
			get { return _autoMinFlag; }
			set { _autoMinFlag = value; OnAxisUpdated(); }
		}

		/// <summary>
		/// Gets or sets whether the maximum follows the data.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether the maximum follows the data.")]
		[RefreshProperties(RefreshProperties.All)]
		public bool AutoMax
		{
			get { return _autoMaxFlag; }
			set { _autoMaxFlag = value; OnAxisUpdated(); }
		}

		/// <summary>
		/// Gets or sets the distance between annotated ticks; setting it turns AutoMajor off.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0.0)]
		[LocalizedDescription("Gets or sets the distance between annotated ticks.")]
		[RefreshProperties(RefreshProperties.All)]
		public double UnitMajor
		{
			get { return _autoMajor ? AutoStep(Min, Max) : _majorStep; }
			set
			{
				if (value > 0)
				{
					_majorStep = value;
					_autoMajor = false;
					OnAxisUpdated();
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the tick distance is computed from the range.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether the tick distance is computed.")]
		public bool AutoMajor
		{
			get { return _autoMajor; }
			set { _autoMajor = value; OnAxisUpdated(); }
		}

		/// <summary>
		/// Gets or sets whether the axis and its annotations are drawn.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether the axis is drawn.")]
		public bool Visible
		{
			get { return _visible; }
			set { _visible = value; OnAxisUpdated(); }
		}

		/// <summary>
		/// Gets or sets whether grid lines are drawn at the ticks on the walls of the plot cube.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(false)]
		[LocalizedDescription("Gets or sets whether grid lines are drawn at the ticks.")]
		public bool MajorGrid
		{
			get { return _gridMajor; }
			set { _gridMajor = value; OnAxisUpdated(); }
		}

		/// <summary>
		/// Gets or sets the axis title.
		/// </summary>
		[XmlAttribute]
		[DefaultValue("")]
		[LocalizedDescription("Gets or sets the axis title.")]
		public string Title
		{
			get { return _title; }
			set { _title = value == null ? "" : value; OnAxisUpdated(); }
		}

		/// <summary>
		/// Gets or sets how the axis is annotated.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(AnnotationMethodEnum.Values)]
		[TypeConverter(typeof(AnnoMethodTypeConverter))]
		[LocalizedDescription("Gets or sets how the axis is annotated.")]
		public AnnotationMethodEnum AnnoMethod
		{
			get { return _annoMethod; }
			set { _annoMethod = value; OnAxisUpdated(); }
		}

		/// <summary>
		/// Gets the labels shown at chosen values when AnnoMethod is ValueLabels.
		/// </summary>
		[LocalizedDescription("Gets the value labels of the axis.")]
		[SerializedType(typeof(Chart3DAxisLabel))]
		[Editor(typeof(Chart3DAxisLabelsCollectionEditor), typeof(UITypeEditor))]
		public Chart3DAxisLabelsCollection ValueLabels
		{
			get { return _valueLabels; }
		}
		#endregion

		#region methods
		/// <exclude/>
		public bool ShouldSerializeMin()
		{
			return !_autoMinFlag;
		}

		/// <exclude/>
		public bool ShouldSerializeMax()
		{
			return !_autoMaxFlag;
		}

		/// <exclude/>
		public bool ShouldSerializeUnitMajor()
		{
			return !_autoMajor;
		}

		private static double AutoStep(double min, double max)
		{
			double range = Math.Abs(max - min);
			if (range == 0 || double.IsNaN(range) || double.IsInfinity(range))
				return 1;
			return ChartMath.NiceNumber(range / 5);
		}

		/// <summary>
		/// Takes the automatic range from the data of the chart: the extent of the data,
		/// widened to whole ticks.
		/// </summary>
		internal void UpdateAutomaticAxis(C1Chart3D chart, Chart3DArea area)
		{
			ChartArea = area;
			if (chart == null || chart.ChartGroups.Group0 == null)
				return;
			Chart3DData data = chart.ChartGroups.Group0.ChartData;
			if (data.Set == null)
				return;
			double min = data.GetMin(_axisType), max = data.GetMax(_axisType);
			if (double.IsNaN(min) || double.IsNaN(max))
			{
				min = 0;
				max = 1;
			}
			if (min == max)
			{
				min -= 0.5;
				max += 0.5;
			}
			double step = AutoStep(min, max);
			_autoMin = Math.Floor(min / step + 1e-9) * step;
			_autoMax = Math.Ceiling(max / step - 1e-9) * step;
		}

		/// <summary>
		/// Returns the tick values of the axis.
		/// </summary>
		internal double[] GetTicks()
		{
			double min = Min, max = Max, step = UnitMajor;
			if (max <= min || step <= 0)
				return new double[0];
			ArrayList ticks = new ArrayList();
			double first = Math.Ceiling(min / step - 1e-9) * step;
			for (double v = first; v <= max + step * 1e-9 && ticks.Count < 100; v += step)
				ticks.Add(Math.Abs(v) < step * 1e-9 ? 0.0 : v);
			return (double[])ticks.ToArray(typeof(double));
		}

		internal bool IsDefault()
		{
			return _autoMinFlag && _autoMaxFlag && _autoMajor && _visible && !_gridMajor && _title.Length == 0 &&
				_annoMethod == AnnotationMethodEnum.Values && _valueLabels.Count == 0 &&
				AnnoFormat == C1.Win.C1ChartBase.AnnotationFormatEnum.NumericGeneral && AnnoFormatString.Length == 0;
		}

		internal void OnAxisUpdated()
		{
			if (ChartArea != null)
				ChartArea.Invalidate();
		}

		// The text of an annotation at a value.
		private string GetAnnoText(double value)
		{
			if (_annoMethod == AnnotationMethodEnum.ValueLabels)
				return _valueLabels.GetText(value);
			if (_annoMethod == AnnotationMethodEnum.DataLabels && ChartArea != null && ChartArea.Chart != null)
			{
				Chart3DGroups groups = ChartArea.Chart.ChartGroups;
				Chart3DDataSetGrid grid = groups.Group0 != null ? groups.Group0.ChartData.Set as Chart3DDataSetGrid : null;
				if (grid == null)
					return null;
				Chart3DDataLabelsCollection labels = _axisType == AxisTypeEnum.AxisX ? groups.ColumnLabels : groups.RowLabels;
				double[] values = _axisType == AxisTypeEnum.AxisX ? grid.GetColumnValues() : grid.GetRowValues();
				for (int i = 0; i < values.Length; i++)
					if (Math.Abs(values[i] - value) < 1e-9 * Math.Max(1, Math.Abs(value)))
						return labels.GetText(i);
				return null;
			}
			return getAnnoFormatString(value);
		}

		// The values at which annotations are drawn.
		private double[] GetAnnoValues()
		{
			if (_annoMethod == AnnotationMethodEnum.ValueLabels)
				return _valueLabels.GetValues();
			if (_annoMethod == AnnotationMethodEnum.DataLabels && ChartArea != null && ChartArea.Chart != null && ChartArea.Chart.ChartGroups.Group0 != null)
			{
				Chart3DDataSetGrid grid = ChartArea.Chart.ChartGroups.Group0.ChartData.Set as Chart3DDataSetGrid;
				if (grid != null && _axisType != AxisTypeEnum.AxisZ)
					return _axisType == AxisTypeEnum.AxisX ? grid.GetColumnValues() : grid.GetRowValues();
			}
			return GetTicks();
		}

		/// <summary>
		/// Draws the axis line, the tick marks, the annotations and the title along the edge of
		/// the plot cube that the area chose for this axis.
		/// </summary>
		internal void DrawAxisAnnotations(Graphics g, bool printerGraph)
		{
			if (!_visible || ChartArea == null)
				return;
			Chart3DView view = ChartArea.View;
			double[] edge = ChartArea.GetAxisEdge(_axisType);
			if (edge == null)
				return;
			int a = _axisType == AxisTypeEnum.AxisX ? 0 : (_axisType == AxisTypeEnum.AxisY ? 1 : 2);
			double[] p0 = new double[] { edge[0], edge[1], edge[2] };
			double[] p1 = (double[])p0.Clone();
			p0[a] = Min;
			p1[a] = Max;
			PointF d0 = view.DataToDevice(p0[0], p0[1], p0[2]);
			PointF d1 = view.DataToDevice(p1[0], p1[1], p1[2]);
			// An axis seen end-on (the Z axis from above) has no room for annotations.
			if (Math.Abs(d1.X - d0.X) + Math.Abs(d1.Y - d0.Y) < 10)
				return;
			// Annotations go outward, away from the middle of the cube.
			PointF center = view.ToDevice(view.Perspective.Project(0, 0, 0));
			PointF mid = new PointF((d0.X + d1.X) / 2, (d0.Y + d1.Y) / 2);
			float ox = mid.X - center.X, oy = mid.Y - center.Y;
			float len = (float)Math.Sqrt(ox * ox + oy * oy);
			if (len < 1)
			{
				ox = 0;
				oy = 1;
			}
			else
			{
				ox /= len;
				oy /= len;
			}
			Color color = ChartArea.Chart != null ? ChartArea.Chart.ForeColor : Color.Black;
			Font font = view.AxisFont;
			using (Pen pen = new Pen(color))
			using (SolidBrush brush = new SolidBrush(color))
			using (StringFormat sf = new StringFormat())
			{
				sf.Alignment = ox > 0.3f ? StringAlignment.Near : (ox < -0.3f ? StringAlignment.Far : StringAlignment.Center);
				sf.LineAlignment = oy > 0.3f ? StringAlignment.Near : (oy < -0.3f ? StringAlignment.Far : StringAlignment.Center);
				g.DrawLine(pen, d0, d1);
				float maxExtent = 0;
				foreach (double v in GetAnnoValues())
				{
					if (v < Math.Min(Min, Max) || v > Math.Max(Min, Max))
						continue;
					double[] pt = (double[])p0.Clone();
					pt[a] = v;
					PointF d = view.DataToDevice(pt[0], pt[1], pt[2]);
					g.DrawLine(pen, d.X, d.Y, d.X + ox * 4, d.Y + oy * 4);
					string text = GetAnnoText(v);
					if (string.IsNullOrEmpty(text))
						continue;
					g.DrawString(text, font, brush, d.X + ox * 6, d.Y + oy * 6, sf);
					SizeF sz = g.MeasureString(text, font);
					maxExtent = Math.Max(maxExtent, Math.Abs(ox) * sz.Width + Math.Abs(oy) * sz.Height);
				}
				if (_title.Length > 0)
				{
					float off = 10 + maxExtent;
					g.DrawString(_title, view.AxisTitleFont, brush, mid.X + ox * off, mid.Y + oy * off, sf);
				}
			}
		}

		/// <summary>
		/// Returns the axis name.
		/// </summary>
		public override string ToString()
		{
			return _axisType == AxisTypeEnum.None ? "Chart3DAxis" : _axisType.ToString();
		}
		#endregion
	}

	/// <summary>
	/// A text shown at a value of an axis.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DAxisLabel : ICloneable
	{
		private double _value;
		private string _text = "";
		internal Chart3DAxisLabelsCollection owner;

		/// <summary>
		/// Creates an empty label.
		/// </summary>
		public Chart3DAxisLabel()
		{
		}

		/// <summary>
		/// Creates a label for a value.
		/// </summary>
		public Chart3DAxisLabel(double value, string text)
		{
			_value = value;
			_text = text;
		}

		/// <summary>
		/// Gets or sets the axis value.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0.0)]
		[LocalizedDescription("Gets or sets the axis value of the label.")]
		public double Value
		{
			get { return _value; }
			set { _value = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the text.
		/// </summary>
		[XmlAttribute]
		[DefaultValue("")]
		[LocalizedDescription("Gets or sets the text of the label.")]
		public string Text
		{
			get { return _text; }
			set { _text = value; NotifyChanges(); }
		}

		private void NotifyChanges()
		{
			if (owner != null)
				owner.NotifyChanges();
		}

		/// <summary>
		/// Creates a copy of the label.
		/// </summary>
		public object Clone()
		{
			return new Chart3DAxisLabel(_value, _text);
		}

		/// <summary>
		/// Returns the label as text.
		/// </summary>
		public override string ToString()
		{
			return _value.ToString() + ": " + _text;
		}
	}

	/// <summary>
	/// The value labels of an axis.
	/// </summary>
	public class Chart3DAxisLabelsCollection : CollectionBase
	{
		internal Chart3DAxis owner;

		/// <summary>
		/// Creates an empty collection.
		/// </summary>
		public Chart3DAxisLabelsCollection()
		{
		}

		internal Chart3DAxisLabelsCollection(Chart3DAxis axis)
		{
			owner = axis;
		}

		/// <summary>
		/// Gets the label at the specified position.
		/// </summary>
		public Chart3DAxisLabel this[int i]
		{
			get { return (Chart3DAxisLabel)List[i]; }
		}

		/// <summary>
		/// Adds a label.
		/// </summary>
		public int Add(Chart3DAxisLabel label)
		{
			return List.Add(label);
		}

		/// <summary>
		/// Adds a label for a value.
		/// </summary>
		public int Add(double value, string text)
		{
			return Add(new Chart3DAxisLabel(value, text));
		}

		/// <summary>
		/// Removes a label.
		/// </summary>
		public void Remove(Chart3DAxisLabel label)
		{
			List.Remove(label);
		}

		internal double[] GetValues()
		{
			double[] ret = new double[Count];
			for (int i = 0; i < Count; i++)
				ret[i] = this[i].Value;
			return ret;
		}

		internal string GetText(double value)
		{
			foreach (Chart3DAxisLabel l in List)
				if (l.Value == value)
					return l.Text;
			return null;
		}

		internal void NotifyChanges()
		{
			if (owner != null)
				owner.OnAxisUpdated();
		}

		/// <exclude/>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete(index, value);
			((Chart3DAxisLabel)value).owner = this;
			NotifyChanges();
		}

		/// <exclude/>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);
			((Chart3DAxisLabel)value).owner = null;
			NotifyChanges();
		}
	}
}
