using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// Defines how a line is drawn.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DLineStyle
	{
		private Color _color = Color.Black;
		private LinePatternEnum _pattern = LinePatternEnum.Solid;
		private float _thickness;
		internal Chart3DStyle owner;

		/// <summary>
		/// Creates a solid black line style of thickness 0 (one pixel).
		/// </summary>
		public Chart3DLineStyle()
		{
		}

		internal Chart3DLineStyle(Color color, LinePatternEnum pattern, float thickness)
		{
			_color = color;
			_pattern = pattern;
			_thickness = thickness;
		}

		/// <summary>
		/// Gets or sets the line color.
		/// </summary>
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the line color.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color Color
		{
			get { return _color; }
			set { _color = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the line pattern.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(LinePatternEnum.Solid)]
		[LocalizedDescription("Gets or sets the line pattern.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public LinePatternEnum Pattern
		{
			get { return _pattern; }
			set { _pattern = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the line thickness; 0 draws one pixel wide.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0f)]
		[LocalizedDescription("Gets or sets the line thickness.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public float Thickness
		{
			get { return _thickness; }
			set { _thickness = value; NotifyChanges(); }
		}

		// Called by the contour styles after they recolor their fills, so a cached pen follows.
		internal void TempChange()
		{
			NotifyChanges();
		}

		private void NotifyChanges()
		{
			if (owner != null)
				owner.NotifyChanges();
		}

		internal Pen CreatePen()
		{
			Pen pen = new Pen(_color, _thickness);
			switch (_pattern)
			{
				case LinePatternEnum.Dash: pen.DashStyle = DashStyle.Dash; break;
				case LinePatternEnum.Dot: pen.DashStyle = DashStyle.Dot; break;
				case LinePatternEnum.DashDot: pen.DashStyle = DashStyle.DashDot; break;
				case LinePatternEnum.DashDotDot: pen.DashStyle = DashStyle.DashDotDot; break;
			}
			return pen;
		}

		/// <summary>
		/// Returns the style as text.
		/// </summary>
		public override string ToString()
		{
			return _pattern.ToString() + ", " + _color.Name;
		}
	}

	/// <summary>
	/// Defines how the symbols of a scatter chart are drawn.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DSymbolStyle
	{
		private Color _color = Color.Black;
		private SymbolShapeEnum _shape = SymbolShapeEnum.Box;
		private int _size = 5;
		internal Chart3DStyle owner;

		/// <summary>
		/// Creates a black box symbol of size 5.
		/// </summary>
		public Chart3DSymbolStyle()
		{
		}

		internal Chart3DSymbolStyle(Color color, SymbolShapeEnum shape, int size)
		{
			_color = color;
			_shape = shape;
			_size = size;
		}

		/// <summary>
		/// Gets or sets the symbol color.
		/// </summary>
		[XmlAttribute]
		[LocalizedDescription("Gets or sets the symbol color.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Color Color
		{
			get { return _color; }
			set { _color = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the symbol shape.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(SymbolShapeEnum.Box)]
		[LocalizedDescription("Gets or sets the symbol shape.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public SymbolShapeEnum Shape
		{
			get { return _shape; }
			set { _shape = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the symbol size in pixels.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(5)]
		[LocalizedDescription("Gets or sets the symbol size.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public int Size
		{
			get { return _size; }
			set { _size = value; NotifyChanges(); }
		}

		private void NotifyChanges()
		{
			if (owner != null)
				owner.NotifyChanges();
		}

		internal void Draw(Graphics g, int x, int y, int size)
		{
			if (_shape == SymbolShapeEnum.None || size <= 0)
				return;
			Rectangle r = new Rectangle(x - size / 2, y - size / 2, size, size);
			using (SolidBrush brush = new SolidBrush(_color))
			using (Pen pen = new Pen(_color))
			{
				switch (_shape)
				{
					case SymbolShapeEnum.Box:
						g.FillRectangle(brush, r);
						break;
					case SymbolShapeEnum.Dot:
						g.FillEllipse(brush, r);
						break;
					case SymbolShapeEnum.Circle:
						g.DrawEllipse(pen, r);
						break;
					case SymbolShapeEnum.Tri:
						g.FillPolygon(brush, new Point[] { new Point(x, r.Top), new Point(r.Right, r.Bottom), new Point(r.Left, r.Bottom) });
						break;
					case SymbolShapeEnum.Diamond:
						g.FillPolygon(brush, new Point[] { new Point(x, r.Top), new Point(r.Right, y), new Point(x, r.Bottom), new Point(r.Left, y) });
						break;
					case SymbolShapeEnum.Cross:
						g.DrawLine(pen, r.Left, y, r.Right, y);
						g.DrawLine(pen, x, r.Top, x, r.Bottom);
						break;
				}
			}
		}

		/// <summary>
		/// Returns the style as text.
		/// </summary>
		public override string ToString()
		{
			return _shape.ToString() + ", " + _color.Name;
		}
	}

	/// <summary>
	/// Line and symbol style of a point series.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DStyle : ICloneable
	{
		private Chart3DLineStyle _line;
		private Chart3DSymbolStyle _symbol;
		internal Chart3DStylesCollection owner;

		/// <summary>
		/// Creates a style with a black line and black box symbols.
		/// </summary>
		public Chart3DStyle() : this(new Chart3DLineStyle(), new Chart3DSymbolStyle())
		{
		}

		internal Chart3DStyle(Chart3DLineStyle line, Chart3DSymbolStyle symbol)
		{
			_line = line;
			_symbol = symbol;
			_line.owner = this;
			_symbol.owner = this;
		}

		/// <summary>
		/// Gets or sets the style of the lines connecting the points.
		/// </summary>
		[LocalizedDescription("Gets or sets the line style.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Chart3DLineStyle LineStyle
		{
			get { return _line; }
			set
			{
				if (value == null)
					return;
				_line = value;
				_line.owner = this;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the style of the point symbols.
		/// </summary>
		[LocalizedDescription("Gets or sets the symbol style.")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public Chart3DSymbolStyle SymbolStyle
		{
			get { return _symbol; }
			set
			{
				if (value == null)
					return;
				_symbol = value;
				_symbol.owner = this;
				NotifyChanges();
			}
		}

		internal void NotifyChanges()
		{
			if (owner != null)
				owner.NotifyChanges();
		}

		/// <summary>
		/// Creates a copy of the style.
		/// </summary>
		public object Clone()
		{
			return new Chart3DStyle(
				new Chart3DLineStyle(_line.Color, _line.Pattern, _line.Thickness),
				new Chart3DSymbolStyle(_symbol.Color, _symbol.Shape, _symbol.Size));
		}

		/// <summary>
		/// Returns the style as text.
		/// </summary>
		public override string ToString()
		{
			return "Chart3DStyle";
		}
	}

	/// <summary>
	/// The styles shared by the point series of a chart.
	/// </summary>
	public class Chart3DStylesCollection : CollectionBase
	{
		// Colors of the styles that are created on demand, in turn.
		private static readonly Color[] DefaultColors = new Color[]
		{
			Color.Red, Color.Blue, Color.Green, Color.Orange, Color.Purple, Color.Brown, Color.DarkCyan, Color.Magenta
		};
		private static readonly SymbolShapeEnum[] DefaultShapes = new SymbolShapeEnum[]
		{
			SymbolShapeEnum.Box, SymbolShapeEnum.Dot, SymbolShapeEnum.Tri, SymbolShapeEnum.Diamond, SymbolShapeEnum.Cross, SymbolShapeEnum.Circle
		};

		internal INotifyChanges m_chartGroups;
		internal Chart3DGroups m_master;

		/// <summary>
		/// Creates an empty collection.
		/// </summary>
		public Chart3DStylesCollection()
		{
		}

		/// <summary>
		/// Gets the style at the specified index.
		/// </summary>
		public Chart3DStyle this[int index]
		{
			get { return (Chart3DStyle)List[index]; }
		}

		internal Chart3DGroups ChartGroups
		{
			get { return m_chartGroups as Chart3DGroups; }
			set { m_chartGroups = value; }
		}

		/// <summary>
		/// Returns the style at the index, creating default styles up to it when needed.
		/// </summary>
		internal Chart3DStyle GetStyle(int index)
		{
			if (index < 0)
				index = 0;
			while (Count <= index)
				AddDefault();
			return this[index];
		}

		// Adds the next default style: its color and symbol shape follow the position.
		private void AddDefault()
		{
			int n = Count;
			Color c = DefaultColors[n % DefaultColors.Length];
			InnerList.Add(new Chart3DStyle(
				new Chart3DLineStyle(c, LinePatternEnum.Solid, 1),
				new Chart3DSymbolStyle(c, DefaultShapes[n % DefaultShapes.Length], 7)));
			((Chart3DStyle)InnerList[n]).owner = this;
		}

		/// <summary>
		/// Fills the collection with one default style for each default color.
		/// </summary>
		internal void SetDefaults()
		{
			InnerList.Clear();
			while (Count < DefaultColors.Length)
				AddDefault();
		}

		/// <summary>
		/// Adds a style.
		/// </summary>
		public int Add(Chart3DStyle style)
		{
			return List.Add(style);
		}

		/// <summary>
		/// Returns the index of the style.
		/// </summary>
		public int IndexOf(Chart3DStyle style)
		{
			return List.IndexOf(style);
		}

		/// <summary>
		/// Returns true if the collection holds the style.
		/// </summary>
		public bool Contains(Chart3DStyle style)
		{
			return List.Contains(style);
		}

		/// <summary>
		/// Inserts a style.
		/// </summary>
		public void Insert(int index, Chart3DStyle style)
		{
			List.Insert(index, style);
		}

		/// <summary>
		/// Removes a style.
		/// </summary>
		public void Remove(Chart3DStyle style)
		{
			List.Remove(style);
		}

		internal void NotifyChanges()
		{
			if (m_chartGroups != null)
				m_chartGroups.NotifyChanges();
		}

		/// <exclude/>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete(index, value);
			((Chart3DStyle)value).owner = this;
			NotifyChanges();
		}

		/// <exclude/>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);
			((Chart3DStyle)value).owner = null;
			NotifyChanges();
		}
	}
}
