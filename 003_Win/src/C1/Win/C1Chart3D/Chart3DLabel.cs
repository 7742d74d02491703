using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// A text label attached to a point of the plot cube, given in data coordinates.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DLabel : IDisposable
	{
		#region fields
		private string _name = "";
		private string _text = "";
		private bool _visible = true;
		private double _x, _y, _z;
		private int _offset = 5;
		private CompassEnum _compass = CompassEnum.North;
		private bool _connected = true;
		private Color _foreColor = Color.Black;
		private Color _backColor = Color.Empty;
		private Font _font;
		internal Chart3DLabelsCollection owner;
		#endregion

		/// <summary>
		/// Creates an empty label.
		/// </summary>
		public Chart3DLabel()
		{
		}

		#region properties
		/// <summary>
		/// Gets or sets the name of the label.
		/// </summary>
		[XmlAttribute]
		[DefaultValue("")]
		[LocalizedDescription("Gets or sets the name of the label.")]
		public string Name
		{
			get { return _name; }
			set { _name = value == null ? "" : value; }
		}

		/// <summary>
		/// Gets or sets the text of the label.
		/// </summary>
		[XmlAttribute]
		[DefaultValue("")]
		[LocalizedDescription("Gets or sets the text of the label.")]
		public string Text
		{
			get { return _text; }
			set { _text = value == null ? "" : value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether the label is shown.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether the label is shown.")]
		public bool Visible
		{
			get { return _visible; }
			set { _visible = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the X data coordinate of the point the label is attached to.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0.0)]
		[LocalizedDescription("Gets or sets the X coordinate of the labelled point.")]
		public double X
		{
			get { return _x; }
			set { _x = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the Y data coordinate of the point the label is attached to.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0.0)]
		[LocalizedDescription("Gets or sets the Y coordinate of the labelled point.")]
		public double Y
		{
			get { return _y; }
			set { _y = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the Z data coordinate of the point the label is attached to.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(0.0)]
		[LocalizedDescription("Gets or sets the Z coordinate of the labelled point.")]
		public double Z
		{
			get { return _z; }
			set { _z = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the distance in pixels between the point and the label.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(5)]
		[LocalizedDescription("Gets or sets the distance between the point and the label.")]
		public int Offset
		{
			get { return _offset; }
			set { _offset = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets on which side of the point the label is placed.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(CompassEnum.North)]
		[LocalizedDescription("Gets or sets on which side of the point the label is placed.")]
		public CompassEnum Compass
		{
			get { return _compass; }
			set { _compass = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets whether a line joins the label to its point.
		/// </summary>
		[XmlAttribute]
		[DefaultValue(true)]
		[LocalizedDescription("Gets or sets whether a line joins the label to its point.")]
		public bool Connected
		{
			get { return _connected; }
			set { _connected = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the text color.
		/// </summary>
		[LocalizedDescription("Gets or sets the text color.")]
		public Color ForeColor
		{
			get { return _foreColor; }
			set { _foreColor = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the background color; empty leaves the background clear.
		/// </summary>
		[LocalizedDescription("Gets or sets the background color.")]
		public Color BackColor
		{
			get { return _backColor; }
			set { _backColor = value; NotifyChanges(); }
		}

		/// <summary>
		/// Gets or sets the font; null uses the font of the chart.
		/// </summary>
		[LocalizedDescription("Gets or sets the font of the label.")]
		public Font Font
		{
			get { return _font; }
			set { _font = value; NotifyChanges(); }
		}
		#endregion

		internal void NotifyChanges()
		{
			if (owner != null)
				owner.NotifyChanges();
		}

		/// <summary>
		/// Releases the label.
		/// </summary>
		public void Dispose()
		{
			owner = null;
		}

		internal void Draw(Graphics g, Chart3DArea area, Font defaultFont)
		{
			if (!_visible || _text.Length == 0 || !area.isInCube(_x, _y, _z))
				return;
			PointF p = area.View.DataToDevice(_x, _y, _z);
			Font font = _font != null ? _font : defaultFont;
			SizeF sz = g.MeasureString(_text, font);
			float lx = p.X - sz.Width / 2, ly = p.Y - sz.Height / 2;
			switch (_compass)
			{
				case CompassEnum.North: ly = p.Y - _offset - sz.Height; break;
				case CompassEnum.South: ly = p.Y + _offset; break;
				case CompassEnum.East: lx = p.X + _offset; break;
				case CompassEnum.West: lx = p.X - _offset - sz.Width; break;
			}
			RectangleF rect = new RectangleF(lx, ly, sz.Width, sz.Height);
			using (Pen pen = new Pen(_foreColor))
			{
				if (_connected && _offset > 0)
					g.DrawLine(pen, p, new PointF(Math.Max(rect.Left, Math.Min(p.X, rect.Right)), Math.Max(rect.Top, Math.Min(p.Y, rect.Bottom))));
				if (!_backColor.IsEmpty)
					using (SolidBrush b = new SolidBrush(_backColor))
						g.FillRectangle(b, rect);
			}
			using (SolidBrush b = new SolidBrush(_foreColor))
				g.DrawString(_text, font, b, lx, ly);
		}

		/// <summary>
		/// Returns the name of the label.
		/// </summary>
		public override string ToString()
		{
			return _name.Length > 0 ? _name : "Chart3DLabel";
		}
	}

	/// <summary>
	/// The labels of a chart.
	/// </summary>
	[Editor(typeof(Chart3DLabelsCollectionEditor), typeof(UITypeEditor))]
	public class Chart3DLabelsCollection : CollectionBase
	{
		internal baseChart m_chart;
		// Set while the collection is edited in the designer's collection editor.
		internal bool m_aeIsMasterChart;

		/// <summary>
		/// Creates an empty collection.
		/// </summary>
		public Chart3DLabelsCollection()
		{
		}

		/// <summary>
		/// Gets the label at the specified index.
		/// </summary>
		public Chart3DLabel this[int index]
		{
			get { return (Chart3DLabel)List[index]; }
		}

		/// <summary>
		/// Gets the label with the specified name, or null.
		/// </summary>
		public Chart3DLabel this[string name]
		{
			get
			{
				foreach (Chart3DLabel l in List)
					if (l.Name == name)
						return l;
				return null;
			}
		}

		/// <summary>
		/// Creates a label with a unique name and adds it.
		/// </summary>
		public Chart3DLabel AddNewLabel()
		{
			Chart3DLabel label = new Chart3DLabel();
			int n = Count;
			while (this["Label " + n] != null)
				n++;
			label.Name = "Label " + n;
			List.Add(label);
			return label;
		}

		/// <summary>
		/// Adds a label.
		/// </summary>
		public int Add(Chart3DLabel label)
		{
			return List.Add(label);
		}

		/// <summary>
		/// Removes a label.
		/// </summary>
		public void Remove(Chart3DLabel label)
		{
			List.Remove(label);
		}

		internal void NotifyChanges()
		{
			if (m_chart != null)
				m_chart.Invalidate();
		}

		/// <exclude/>
		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete(index, value);
			((Chart3DLabel)value).owner = this;
			NotifyChanges();
		}

		/// <exclude/>
		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);
			NotifyChanges();
		}
	}

	/// <summary>
	/// The labels of a chart and the way they are drawn.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class Chart3DLabels
	{
		internal Chart3DLabelsCollection _coll;
		private C1Chart3D _chart;

		internal Chart3DLabels(C1Chart3D chart)
		{
			_coll = new Chart3DLabelsCollection();
			Initialize(chart);
		}

		/// <summary>
		/// Gets the labels.
		/// </summary>
		[LocalizedDescription("Gets the collection of labels.")]
		public Chart3DLabelsCollection LabelsCollection
		{
			get { return _coll; }
		}

		internal void Initialize(C1Chart3D chart)
		{
			_chart = chart;
			if (_coll == null)
				_coll = new Chart3DLabelsCollection();
			_coll.m_chart = chart;
			foreach (Chart3DLabel l in _coll)
				l.owner = _coll;
		}

		internal void Draw(Graphics g, Chart3DArea area)
		{
			Font font = _chart != null ? _chart.Font : System.Windows.Forms.Control.DefaultFont;
			foreach (Chart3DLabel l in _coll)
				l.Draw(g, area, font);
		}

		/// <summary>
		/// Returns the labels as text.
		/// </summary>
		public override string ToString()
		{
			return "(Labels)";
		}
	}
}
