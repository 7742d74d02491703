using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Represents how the lines of a data series, a trend line or a function are drawn.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class ChartLineStyle : ICloneable
	{
		#region fields

		// the owner repainted on a change
		internal iNotifyChanges owner;
		internal ChartDataSeries _series;
		// the colour shown; actualColor is the colour the palette chose, isActualColor tells
		// that one was chosen or set
		internal Color color = Color.Black;
		internal Color actualColor = Color.Black;
		internal bool isActualColor;
		internal LinePatternEnum mPattern = LinePatternEnum.Solid;
		internal int mThickness = 1;
		internal bool mVisible = true;
		internal LineJoin mJoin = LineJoin.Round;
		internal float mMiterLimit = 10f;
		// the pattern a Gantt chart line goes back to
		internal LinePatternEnum PreferredPattern = LinePatternEnum.Solid;
		// the style keeps the values it was created with
		internal bool _isDefault = true;
		// changes do not repaint the owner
		internal bool LockUpdate;
		// the series' colour has not been worked out for this style yet
		internal bool mCalculated;

		#endregion

		/// <summary>
		/// Creates a line style without an owner.
		/// </summary>
		public ChartLineStyle()
		{
		}

		internal ChartLineStyle(iNotifyChanges owner)
		{
			this.owner = owner;
		}

		/// <summary>
		/// Makes the style repaint the given owner when it changes.
		/// </summary>
		internal void SetParent(iNotifyChanges parent)
		{
			owner = parent;
		}

		private void NotifyChanges()
		{
			_isDefault = false;
			if (owner != null && !LockUpdate)
				owner.NotifyChanges();
		}

		/// <summary>
		/// Gets or sets the colour of the line.
		/// </summary>
		[LocalizedDescription("Gets or sets the line color")]
		public Color Color
		{
			get { return color; }
			set
			{
				color = value;
				actualColor = value;
				isActualColor = true;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the pattern of the line; None draws no line.
		/// </summary>
		[LocalizedDescription("Gets or sets the line pattern")]
		[DefaultValue(LinePatternEnum.Solid), XmlAttribute]
		public LinePatternEnum Pattern
		{
			get { return mPattern; }
			set
			{
				mPattern = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the width of the line in pixels.
		/// </summary>
		[LocalizedDescription("Gets or sets the line thickness")]
		[DefaultValue(1), XmlAttribute]
		public int Thickness
		{
			get { return mThickness; }
			set
			{
				if (value < 0)
					value = 0;
				mThickness = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets how the segments of the line are joined.
		/// </summary>
		[LocalizedDescription("Gets or sets the line join")]
		[DefaultValue(LineJoin.Round), XmlAttribute]
		public LineJoin LineJoin
		{
			get { return mJoin; }
			set
			{
				mJoin = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the limit of the mitred joins, in line widths.
		/// </summary>
		[LocalizedDescription("Gets or sets the miter limit")]
		[DefaultValue(10f), XmlAttribute]
		public float MiterLimit
		{
			get { return mMiterLimit; }
			set
			{
				mMiterLimit = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Creates the pen the line is drawn with, or null when the line is not drawn.
		/// </summary>
		internal Pen CreatePen()
		{
			if (!mVisible || mPattern == LinePatternEnum.None || mThickness <= 0)
				return null;
			Pen pen = new Pen(color, mThickness);
			pen.DashStyle = (DashStyle)mPattern;
			pen.LineJoin = mJoin;
			pen.MiterLimit = mMiterLimit;
			return pen;
		}

		/// <summary>
		/// Creates a copy without owner.
		/// </summary>
		object ICloneable.Clone()
		{
			ChartLineStyle copy = (ChartLineStyle)MemberwiseClone();
			copy.owner = null;
			copy._series = null;
			return copy;
		}
	}

	/// <summary>
	/// Represents how the symbols of a data series are drawn.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class ChartSymbolStyle : ICloneable
	{
		#region fields

		internal iNotifyChanges owner;
		internal ChartDataSeries _series;
		internal Color color = Color.Black;
		internal Color actualColor = Color.Black;
		internal bool isActualColor;
		internal Color outlineColor = Color.Empty;
		internal Color actualOutlineColor = Color.Empty;
		// the shape shown; the series collection gives each new series its own
		internal SymbolShapeEnum actualShape = SymbolShapeEnum.Box;
		internal bool isActualShape;
		private int m_size = 5;
		private int m_outlineWidth = 1;

		#endregion

		/// <summary>
		/// Creates a symbol style without an owner.
		/// </summary>
		public ChartSymbolStyle()
		{
		}

		internal ChartSymbolStyle(iNotifyChanges owner)
		{
			this.owner = owner;
		}

		/// <summary>
		/// Makes the style repaint the given owner when it changes.
		/// </summary>
		internal void SetParent(iNotifyChanges parent)
		{
			owner = parent;
		}

		private void NotifyChanges()
		{
			if (owner != null)
				owner.NotifyChanges();
		}

		/// <summary>
		/// Gets or sets the colour of the symbols.
		/// </summary>
		[LocalizedDescription("Gets or sets the symbol color")]
		public Color Color
		{
			get { return color; }
			set
			{
				color = value;
				actualColor = value;
				isActualColor = true;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the shape of the symbols; None draws no symbol.
		/// </summary>
		[LocalizedDescription("Gets or sets the symbol shape")]
		[XmlAttribute]
		public SymbolShapeEnum Shape
		{
			get { return actualShape; }
			set
			{
				actualShape = value;
				isActualShape = true;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the size of the symbols in pixels.
		/// </summary>
		[LocalizedDescription("Gets or sets the symbol size")]
		[DefaultValue(5), XmlAttribute]
		public int Size
		{
			get { return m_size; }
			set
			{
				if (value < 0)
					value = 0;
				m_size = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the colour of the symbol outlines; empty draws no outline.
		/// </summary>
		[LocalizedDescription("Gets or sets the symbol outline color")]
		public Color OutlineColor
		{
			get { return outlineColor; }
			set
			{
				outlineColor = value;
				actualOutlineColor = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the width of the symbol outlines in pixels.
		/// </summary>
		[LocalizedDescription("Gets or sets the symbol outline width")]
		[DefaultValue(1), XmlAttribute]
		public int OutlineWidth
		{
			get { return m_outlineWidth; }
			set
			{
				if (value < 0)
					value = 0;
				m_outlineWidth = value;
				NotifyChanges();
			}
		}

		/// <summary>
		/// Creates a copy without owner.
		/// </summary>
		object ICloneable.Clone()
		{
			ChartSymbolStyle copy = (ChartSymbolStyle)MemberwiseClone();
			copy.owner = null;
			copy._series = null;
			return copy;
		}
	}
}
