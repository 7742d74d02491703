using C1.Util;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using C1.Util.Styles;
using C1.Win.C1ChartBase;
using System.Xml.Serialization;

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// Defines a base class representing a baseChartRect object.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class baseChartRect : iChartRect
	{
		#region declarations
		/// <summary>
		/// Protected member field m_visible of boolean type represents the visibility of an element
		/// </summary>
		protected internal bool m_visible;
		/// <summary>
		/// Protected member field m_ChartStyle of baseChartStyle type represents the style information
		/// </summary>
		protected internal baseChartStyle m_ChartStyle;
		/// <summary>
		/// Protected member field m_owner of iChartRect type represents the owner of the element.
		/// </summary>
		protected internal iChartRect m_owner = null;
		/// <summary>
		/// Member field which represents the compass enum value containing the values of different ChartArea's position.
		/// </summary>
		protected internal CompassEnum m_compass;
		/// <summary>
		/// Protected member field which represents whether the changes in the ChartArea are to be ignored
		/// </summary>
		protected internal bool m_ignoreChanges;

		internal int HitValue;

		#endregion
		#region Public Properties (not designer visible)

		[DefaultValue("")]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string TooltipText
		{
			get
			{
				return TooltipValue;
			}
			set
			{
				TooltipValue = value;
			}
		}

		#endregion

		internal void CopyFrom(baseChartRect source)
		{
			if (source == null)
			{
				return;
			}

			this.m_text = source.Text;
			this.m_locationDefault = source.m_locationDefault;
			this.m_sizeDefault = source.m_sizeDefault;
			this.m_visible = source.m_visible;
			this.m_compass = source.m_compass;
			Padding.CopyFrom(source.Padding);
			TooltipValue = source.TooltipValue;
		}
		#region members
		/// <summary>
		/// Protected member field m_text, representing the text of an element.
		/// </summary>
		protected internal string m_text = "";
		/// <summary>
		/// Protected member field m_location represents the coordinates of an element relative to the parent.
		/// </summary>
		protected internal Point m_location = new Point(-1, -1);
		/// <summary>
		/// Protected member field m_locationDefault represents the default coordinates of an element.
		/// </summary>
		protected internal Point m_locationDefault = new Point(-1, -1);
		/// <summary>
		/// Protected member field m_size represents the size of an element.
		/// </summary>
		protected internal Size m_size = new Size(-1, -1);
		/// <summary>
		/// Protected member field m_sizeDefault represents the default size of an element.
		/// </summary>
		protected internal Size m_sizeDefault = new Size(-1, -1);
		/// <summary>
		/// Protected member field m_rectMargin represents the margin of the element from the chart control.
		/// </summary>
		protected internal int m_rectMargin = 25;
		/// <summary>
		/// Protected member field m_rectMarginPercent represents the margin of the element in percentage.
		/// </summary>
		protected internal int m_rectMarginPercent = 5;
		/// <summary>
		/// Protected member field m_sizeWithBorders represents the size of the chart element. The size represented contain the borders of element.
		/// </summary>
		protected internal bool m_sizeWithBorders = true;

		internal ChartPadding Padding = new ChartPadding();
		internal Size CustomSize = Size.Empty;

		internal string TooltipValue = "";

		#endregion
		#region ctor

		/// <summary>
		/// Creates a new instance of <see cref="baseChartRect"/>. Used internally for serialization.
		/// </summary>
		internal baseChartRect()
		{
			// Padding is bound to this element so that later padding changes can refer back to it.
			Padding.SetOwner(this);
		}

		internal baseChartRect(iChartRect owner)
		{
			Padding.SetOwner(this);
			this.m_owner = owner;
		}

		internal void SetOwner(iChartRect owner)
		{
			this.m_owner = owner;
		}
		internal int ToPixelPair(int value, int divisor)
		{
			return ChartMath.IntegerDivide(value, divisor);
		}
		internal int ToPixelInt(int value)
		{
			return ChartMath.HalveInt(value);
		}
		internal int ToPixelFloat(float value)
		{
			return ChartMath.FloatToInt(value);
		}
		internal int ToPixelDouble(double value)
		{
			return ChartMath.DoubleToInt(value);
		}
		internal RectangleF ToRectangleF(Rectangle r)
		{
			return new RectangleF(r.X, r.Y, r.Width, r.Height);
		}
		internal PointF ToPointF(Point p)
		{
			return new PointF(p.X, p.Y);
		}
		internal void SetCustomSize(Size size)
		{
			CustomSize = size;
		}
		internal void ResetCustomSize()
		{
			CustomSize = Size.Empty;
		}

		/// <summary>
		/// Creates an instance of <see cref="baseChartRect"/>.
		/// </summary>
		/// <param name="c1Style"></param>
		/// <param name="owner"></param>
		public baseChartRect(baseChartStyle c1Style, iChartRect owner)
		{
			m_text = "";
			m_location = new Point(-1, -1);
			m_locationDefault = new Point(-1, -1);
			m_size = new Size(-1, -1);
			m_sizeDefault = new Size(-1, -1);
			m_rectMargin = 25;
			m_rectMarginPercent = 5;
			m_sizeWithBorders = true;

			Padding = new ChartPadding();
			CustomSize = Size.Empty;
			TooltipValue = "";

			m_owner = owner;
			m_ChartStyle = c1Style;
			if (m_ChartStyle != null)
			{
				// The element redraws when its style changes; ChangeStyle must detach this handler
				// before attaching to another style.
				m_ChartStyle.StyleChanged += new ChartStyleChangedHandler(this.OnStyleChanged);
			}
			Padding.SetOwner(this);
		}

		internal virtual void ChangeStyle(baseChartStyle style)
		{
			if (m_ChartStyle != null)
			{
				m_ChartStyle.StyleChanged -= new ChartStyleChangedHandler(this.OnStyleChanged);
				m_ChartStyle = null;
			}
			m_ChartStyle = style;
			// style must not be null here; unlike the constructor, this line does not check for
			// null.
			m_ChartStyle.StyleChanged += new ChartStyleChangedHandler(this.OnStyleChanged);
		}

		internal virtual void ApplyStyleChange(baseChartStyle style)
		{
			m_ChartStyle.SetParent(style.GetChartStyle());
		}

		#endregion
		#region methods

		/// <summary>
		/// Raised when the display parameters change and the chart has to be refreshed.
		/// </summary>
		public event baseChartRectEventHandler RectChanged;
		/// <summary>
		/// Raises the RectChanged event.
		/// </summary>
		/// <param name="e"></param>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void OnRectChanged(baseChartRectEventArgs e)
		{
			// While m_ignoreChanges is set, no event is raised and neither the owner nor the chart
			// is invalidated.
			if (!m_ignoreChanges)
			{
				if (RectChanged != null)
				{
					RectChanged(this, e);
				}

				if (m_owner != null)
				{
					baseChart ownerChart = m_owner as baseChart;
					// This flag is set only when the direct owner is the chart itself, not a
					// nested element.
					if (ownerChart != null)
						ownerChart.IsLayoutChanged = true;
					m_owner.Invalidate();
				}
			}
		}

		/// <summary>
		/// Notifies of changes in the display parameters.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void NotifyChanges()
		{
			if (!m_ignoreChanges)
			{
				// Layout is recomputed before the event is raised, so RectChanged handlers see the
				// new location and size.
				MyPositionIfNeeded();
				baseChartRectEventArgs e = new baseChartRectEventArgs(this);
				OnRectChanged(e);
			}
		}

		internal virtual int HitTest(int x, int y)
		{
			// Hidden elements and misses both return 0, so HitValue should not be 0 for an element
			// that can be hit.
			int result = 0;
			if (m_visible)
			{
				if (Bounds.Contains(x, y))
				{
					return HitValue;
				}
			}
			return result;
		}

		internal int LeftEdge
		{
			get
			{
				return m_location.X;
			}
			set
			{
				// Moving the left edge keeps the right edge in place. For example, with X=10 and
				// Width=50, setting 20 gives X=20 and Width=40.
				int delta = value - m_location.X;
				m_location.X += delta;
				m_size.Width -= delta;
			}
		}

		internal int RightEdge
		{
			get
			{
				return m_location.X + m_size.Width;
			}
			set
			{
				// Only Width changes, so the left edge stays where it is.
				int delta = value - (m_location.X + m_size.Width);
				m_size.Width += delta;
			}
		}

		internal int TopEdge
		{
			get
			{
				return m_location.Y;
			}
			set
			{
				// Moving the top edge keeps the bottom edge in place by shrinking or growing
				// Height by the same amount.
				int delta = value - m_location.Y;
				m_location.Y += delta;
				m_size.Height -= delta;
			}
		}

		internal int BottomEdge
		{
			get
			{
				return m_location.Y + m_size.Height;
			}
			set
			{
				int delta = value - (m_location.Y + m_size.Height);
				m_size.Height += delta;
			}
		}

		internal int LeftPosition
		{
			get
			{
				return m_location.X;
			}
			set
			{
				m_location.X = value;
			}
		}

		internal int TopPosition
		{
			get
			{
				return m_location.Y;
			}
			set
			{
				m_location.Y = value;
			}
		}

		internal int Width
		{
			get
			{
				return m_size.Width;
			}
			set
			{
				m_size.Width = value;
			}
		}

		internal int Height
		{
			get
			{
				return m_size.Height;
			}
			set
			{
				m_size.Height = value;
			}
		}

		internal int CenterX
		{
			get
			{
				// The shift rounds the half width down. Width 7 at X 10 gives CenterX 13.
				return m_location.X + (m_size.Width >> 1);
			}
		}

		internal int CenterY
		{
			get
			{
				return m_location.Y + (m_size.Height >> 1);
			}
		}

		internal Rectangle Bounds
		{
			get
			{
				return new Rectangle(m_location, m_size);
			}
		}

		internal Rectangle InnermostBounds
		{
			get
			{
				// This throws when there is no style, so only call it on styled elements.
				return m_ChartStyle.GetInnermostRect(Bounds);
			}
		}

		/// <summary>
		/// The margin is m_rectMarginPercent percent of the smaller side, capped at m_rectMargin.
		/// For 400x300 it is 5*300/100 = 15; for 1000x800 it is 40, so it is capped to 25.
		/// </summary>
		internal virtual int ComputeMargin(int width, int height)
		{
			int margin = m_rectMarginPercent;
			if (width > height)
			{
				margin = margin * height;
			}
			else
			{
				margin = margin * width;
			}
			// The integer division is done after the multiply, so small sides keep their
			// precision. For example, a side of 30 gives 150/100 = 1.
			margin /= 100;

			if (margin > m_rectMargin)
			{
				margin = m_rectMargin;
			}
			return margin;
		}

		/// <summary>
		/// Gets or sets the side of the chart the element attaches to.
		/// </summary> 
		[XmlAttribute]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public CompassEnum Compass
		{
			get
			{
				return this.m_compass;
			}
			set
			{
				this.m_compass = value;
				this.NotifyChanges();
			}
		}
		
		/// <summary>
		/// Gets the scale factor applied by <see cref="baseChart"/>.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public SizeF DrawFactor
		{
			get
			{
				if (m_owner != null)
					return m_owner.DrawFactor;
				else
					return new SizeF(1, 1);
			}
		}

		// called when moved sized ...
		private void MyPositionIfNeeded()
		{
			// This walks up the owner chain to the chart. An owner that is neither a baseChart nor
			// a baseChartRect never advances, so the loop would not end.
			iChartRect iowner = this.m_owner;
			while (iowner != null && !(iowner is baseChart))
			{
				baseChartRect bs = iowner as baseChartRect;
				if (bs != null)
				{
					iowner = bs.m_owner;
				}
			}
			if (iowner != null && m_ChartStyle != null)
			{
				baseChart bc = (baseChart)iowner;
				// Automatic layout runs only for a non-web chart that has the ag flag or a
				// designer site, and only when ap is 0.
				if (!bc.m_isWeb)  // not web
				{
					if (bc.m_layoutDone || bc.Site != null)
					{
						if (bc.m_suspend == 0)
						{
							Graphics g = null;
							try
							{
								g = bc.CreateGraphics();
								if (g != null)
								{
									// The layout area is the chart's location and size as given by
									// Location and Size, not its client area.
									this.AutoPosition(g, new Rectangle(bc.Location, bc.Size));
								}
								return;
							}
							catch
							{
								return;
							}
							finally
							{
								if(g != null)
									g.Dispose();
							}
						}
					}
				}
			}

			return;
		}
		/// <summary>
		/// Gets or sets the location of the element in chart control client coordinates.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("Gets or sets the location of the element in chart control client coordinates.")]
		public Point Location
		{
			get
			{
				return m_location;
			}
			set
			{
				// Only the coordinates that differ from the current location are stored, into
				// LocationDefault. m_location itself is filled in later by AutoPosition.
				if (value.X != m_location.X)
				{
					m_locationDefault.X = value.X;
				}

				if (value.Y != m_location.Y)
				{
					m_locationDefault.Y = value.Y;
				}

				this.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the size of the element in chart control client coordinates.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("Gets or sets the size of the element in chart control client coordinates.")]
		public Size Size
		{
			get
			{
				return m_size;
			}
			set
			{
				// As with Location, the value goes into SizeDefault; a dimension equal to the
				// current size is not written.
				if (value.Width != m_size.Width)
				{
					m_sizeDefault.Width = value.Width;
				}

				if (value.Height != m_size.Height)
				{
					m_sizeDefault.Height = value.Height;
				}
				this.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the default location of the element in chart control client coordinates.
		/// </summary>		
		[LocalizedDescription("Gets or sets the default location of the element in chart control client coordinates.")]
		[XmlAttribute]
		[DefaultValue(typeof(Point), "-1,-1")]
		public Point LocationDefault
		{
			get
			{
				return m_locationDefault;
			}
			set
			{
				m_locationDefault = value;
				this.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the default size of the element.
		/// </summary>		
		[LocalizedDescription("Gets or sets the default size of the element.")]
		[XmlAttribute]
		[DefaultValue(typeof(Size), "-1,-1")]
		public Size SizeDefault
		{
			get
			{
				return m_sizeDefault;
			}
			set
			{
				m_sizeDefault = value;
				this.NotifyChanges();
			}
		}

		/// <summary>
		/// Gets or sets the element text.
		/// </summary>
		[LocalizedDescription("Gets or sets the element text.")]
		[XmlAttribute]
		[DefaultValue("")]
		public string Text
		{
			get
			{
				return m_text;
			}
			set
			{
				// The notification is skipped when the text has not changed, which avoids a
				// relayout.
				if (m_text != value)
				{
					m_text = value;
					this.NotifyChanges();
				}
			}
		}

		internal baseChartStyle ChartStyle
		{
			get
			{
				return m_ChartStyle;
			}
		}

		/// <summary>
		/// Gets or sets the element visibility.
		/// </summary>
		
		[LocalizedDescription("Gets or sets the element visibility.")]
		[XmlAttribute]		
		[DefaultValue(false)]
		public bool Visible
		{
			get
			{
				// An element without a style always reports itself as invisible, whatever
				// m_visible holds.
				return this.m_visible && (this.m_ChartStyle != null);
			}
			set
			{
				if (this.m_visible != value)
				{
					this.m_visible = value;
					this.NotifyChanges();
				}
			}
		}

		internal ChartPadding PaddingValue
		{
			get
			{
				return Padding;
			}
			set
			{
				Padding = value;
				this.NotifyChanges();
			}
		}

		/// <summary>
		/// Get TextCompass according to the text region, used as the default.
		/// </summary>
		/// <returns>Compass value for chart text.</returns>
		protected virtual CompassEnum GetTextCompass()
		{
			CompassEnum retCompass = CompassEnum.North;			
			AlignHorzEnum alignHorz = m_ChartStyle.AlignHorz;
			AlignVertEnum alignVert = m_ChartStyle.AlignVert;
			RotationEnum rotation = m_ChartStyle.Rotation;

			// got alignment based on text and font
			if (alignHorz == AlignHorzEnum.AutoCenter)
			{
				// AutoCenter is first resolved against the current text, so the result can change
				// when Text changes.
				alignHorz = m_ChartStyle.GetHorizontalAlignment(Text);
			}

			bool vertText = (rotation == RotationEnum.Rotate90 || rotation == RotationEnum.Rotate270);
			switch (alignHorz)
			{
				// left
				case AlignHorzEnum.Near:
					switch (alignVert)
					{
						case AlignVertEnum.Top:
							if (vertText)
								retCompass = CompassEnum.West;						
							else
								retCompass = CompassEnum.North;
							break;
						case AlignVertEnum.Center:
							retCompass = CompassEnum.West;
							break;
						case AlignVertEnum.Bottom:
							if (vertText)
								retCompass = CompassEnum.West;
							else
								retCompass = CompassEnum.South;
							break;
					}
					break;

				// center
				case AlignHorzEnum.Center:
					switch (alignVert)
					{
						case AlignVertEnum.Top:
							retCompass = CompassEnum.North;
							break;
						case AlignVertEnum.Center:
							// Center-center alignment has no side, so this throws instead of
							// guessing. Callers must avoid this combination.
							throw new Exception(LocalizationManager.GetString("Cannot return CompassEnum value for Center-Center"));
						case AlignVertEnum.Bottom:
							retCompass = CompassEnum.South;
							break;
					}
					break;
				
				// right
				case AlignHorzEnum.Far:
					switch (alignVert)
					{
						case AlignVertEnum.Top:
							if (vertText)
								retCompass = CompassEnum.East;
							else
								retCompass = CompassEnum.North;
							break;
						case AlignVertEnum.Center:
							retCompass = CompassEnum.East;
							break;
						case AlignVertEnum.Bottom:
							if (vertText)
								retCompass = CompassEnum.East;
							else
								retCompass = CompassEnum.South;
							break;
					}
					break;
			}

			return retCompass;
		}

		internal virtual void OnStyleChanged(object sender, StyleChangeEventArgs e)
		{
			this.NotifyChanges();
		}

		/// <summary>
		/// Gets the size for the element.
		/// </summary>
		/// <param name="g">Graphics object used for text measuring.</param>
		/// <param name="sz">Constraints of the element.</param>
		/// <returns>Size of the element.</returns>
		protected virtual Size GetContentSize(Graphics g, Size sz)
		{
			return this.GetContentSize(g, sz, this.Text);
		}

		/// <summary>
		/// Gets the size for the element.
		/// </summary>
		/// <param name="g">Graphics object used for text measuring.</param>
		/// <param name="rsz">Constraints of the element.</param>
		/// <param name="txt">String to draw.</param>
		/// <returns>Size of the element.</returns>
		protected virtual Size GetContentSize(Graphics g, Size rsz, string txt)
		{
			Size sz = this.SizeDefault;
			if (sz.Width <= 0 || sz.Height <= 0)
			{
				// m_owner must not be null here, or this throws when a default dimension is unset.
				Size mySize = this.m_owner.Size;
				if (this.CustomSize != Size.Empty)
				{
					mySize = this.CustomSize;
				}
				int marginV = this.ComputeMargin(mySize.Width, mySize.Height);
				if (sz.Height <= 0)
				{
					sz.Height = rsz.Height - marginV;
				}
				if (sz.Width <= 0)
				{
					sz.Width = rsz.Width - marginV;
				}
				if (this.m_sizeWithBorders)
				{
					// m_sizeWithBorders chooses whether the measured size includes the style's
					// borders or only its content.
					sz = this.m_ChartStyle.GetSize(g, sz, txt, this.m_ChartStyle.Image);
				}
				else
				{
					sz = this.m_ChartStyle.GetContentSize(g, sz, txt, this.m_ChartStyle.Image);
				}
			}
			// When both defaults are positive, the measurement is skipped and SizeDefault is
			// returned unchanged.
			return sz;
		}

		/// <summary>
		/// Gets the width of the element.
		/// </summary>
		/// <param name="g">Graphics object used for text measuring.</param>
		/// <param name="height">Constraints of the element.</param>
		/// <returns>Width of the element.</returns>
		protected virtual int GetContentWidth(Graphics g, int height)
		{
			return this.GetContentWidth(g, height, this.Text);
		}

		/// <summary>
		/// Gets the width of the element.
		/// </summary>
		/// <param name="g">Graphics object used for text measuring.</param>
		/// <param name="height">Constraints of the element.</param>
		/// <param name="txt">String to draw.</param>
		/// <returns>Width of the element.</returns>
		protected virtual int GetContentWidth(Graphics g, int height, string txt)
		{
			// A width of 0 makes the content measure freely along its width within the given
			// height.
			Size sz = new Size(0, height);
			sz = this.GetContentSize(g, sz, txt);
			return sz.Width;
		}

		/// <summary>
		/// Gets the height of the element.
		/// </summary>
		/// <param name="g">Graphics object used for text measuring.</param>
		/// <param name="width">Constraints of the element.</param>
		/// <returns>Height of the element.</returns>
		protected virtual int GetContentHeight(Graphics g, int width)
		{
			return this.GetContentHeight(g, width, this.Text);
		}

		/// <summary>
		/// Gets the height of the element.
		/// </summary>
		/// <param name="g">Graphics object used for text measuring.</param>
		/// <param name="width">Constraints of the element.</param>
		/// <param name="txt">String to draw.</param>
		/// <returns>Height of the element.</returns>
		protected virtual int GetContentHeight(Graphics g, int width, string txt)
		{
			Size sz = new Size(width, 0);
			sz = this.GetContentSize(g, sz, txt);
			return sz.Height;
		}

		/// <summary>
		/// Gets the content position and size relative to the Location of ContentArea or chart control.
		/// </summary>
		/// <param name="g">Graphics object used for text measuring.</param>
		/// <param name="r">Constraints of the element.</param>
		/// <returns>Coordinates of the element.</returns>
		protected virtual Rectangle GetContentPosition(Graphics g, Rectangle r)
		{
			int w = this.SizeDefault.Width;
			int h = this.SizeDefault.Height;
			int x = this.LocationDefault.X;
			int y = this.LocationDefault.Y;
			if (w < 0 || h < 0)
			{
				Size sz = this.GetContentSize(g, r.Size);
				if (w < 0)
				{
					w = sz.Width;
				}
				if (h < 0)
				{
					h = sz.Height;
				}
			}
			Size bSz = this.m_owner.Size;
			if (this.CustomSize != Size.Empty)
			{
				bSz = this.CustomSize;
			}
			int marginC = this.ComputeMargin(bSz.Width, bSz.Height);
			if (x < 0 || y < 0)
			{
				if (this.m_compass == CompassEnum.North || this.m_compass == CompassEnum.South)
				{
					if (x < 0)
					{
						if (w > r.Width)
						{
							x = r.Left;
						}
						else
						{
							// Centers the element horizontally. For r.Left=0, r.Width=300 and
							// w=100 this gives x=100.
							x = r.Left + this.ToPixelInt(r.Width - w);
						}
					}

					if (y < 0)
					{
						y = marginC;
						if (this.m_compass == CompassEnum.South)
						{
							// South places the element at the bottom, margin above r.Bottom. If it
							// does not fit, it is pinned to r.Top and clipped to r.Height.
							y = r.Bottom - y - h;
							if (y < r.Top)
							{
								y = r.Top;
								if (h > r.Height)
								{
									h = r.Height;
								}
							}
						}
						else
						{
							y = y + r.Top;
						}
					}
				}
				else
				{
					if (x < 0)
					{
						if (w > r.Width)
						{
							x = r.Left;
						}
						else
						{
							// West and East are placed one margin in from the matching side; an
							// East element that overflows is pinned to r.Left.
							x = marginC;
							if (this.m_compass == CompassEnum.East)
							{
								x = r.Right - x - w;
								if (x < r.Left)
								{
									x = r.Left;
									if (w > r.Width)
									{
										w = r.Width;
									}
								}
							}
							else
							{
								x = x + r.Left;
							}
						}
					}

					if (y < 0)
					{
						// Centers the element vertically. For Top=20, Bottom=220 and h=50 this
						// gives y=95.
						y = this.ToPixelInt(r.Top + r.Bottom - h);
						if (y < r.Top)
						{
							y = r.Top;
						}
					}
				}
			}
			else if (m_owner != null && m_owner is baseChart)
			{
				Point pt = ((baseChart)m_owner).m_drawLocation;
				if(!pt.IsEmpty)
				{
					x += pt.X;
					y += pt.Y;
				}
			}

			return new Rectangle(x, y, w, h);
		}

		/// <summary>
		/// Determines the position of the element.
		/// </summary>
		/// <param name="g">Graphics object used for text measuring.</param>
		/// <param name="r">Constraints of the element.</param>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void AutoPosition(Graphics g, Rectangle r)
		{
			// Only positive components are scaled by DrawFactor, so 0 and the -1 sentinel keep
			// their value.
			if (r.X > 0)
				r.X = (int)(r.X * this.DrawFactor.Width);
			if (r.Width > 0)
				r.Width = (int)(r.Width * this.DrawFactor.Width);
			if (r.Y > 0)
				r.Y = (int)(r.Y * this.DrawFactor.Height);
			if (r.Height > 0)
				r.Height = (int)(r.Height * this.DrawFactor.Height);

			// The layout writes the fields directly rather than through Location and Size, so it
			// neither raises a notification nor overwrites the defaults.
			r = this.GetContentPosition(g, r);
			m_location.X = r.X;
			m_location.Y = r.Y;
			m_size.Width = r.Width;
			m_size.Height = r.Height;
		}

		/// <summary>
		/// Invalidates the element or the chart.
		/// </summary>
		/// <param name="r"></param>
		public virtual void Invalidate(Rectangle r)
		{
			if (m_owner != null)
			{
				baseChart ownerChart = this.m_owner as baseChart;
				if (ownerChart != null)
					ownerChart.IsLayoutChanged = true;
				m_owner.Invalidate(r);
			}
		}

		/// <summary>
		/// Invalidates the element or the area occupied by the element in the chart.
		/// </summary>
		public virtual void Invalidate()
		{
			Rectangle r = new Rectangle(m_location, m_size);
			Invalidate(r);
		}

		internal virtual void ApplyMargins(ref Rectangle rect, int margin)
		{
			int marginX = margin;
			int marginY = margin;
			// A margin larger than half a side is reduced to half that side, so the rectangle
			// cannot shrink below zero there.
			if (rect.Width < 2 * marginX)
			{
				marginX = ToPixelInt(rect.Width);
			}
			if (rect.Height < 2 * marginY)
			{
				marginY = ToPixelInt(rect.Height);
			}
			ChartPadding margins = new ChartPadding(marginY, marginX, marginY, marginX);
			// The element's Padding is merged into the computed margins before they are applied.
			margins.Merge(Padding);
			rect.X += margins.Left;
			// The -1 keeps one extra pixel. For example, Width 100 with margins of 10 on each side
			// gives Width 81.
			rect.Width -= margins.Left + margins.Right - 1;
			rect.Y += margins.Top;
			rect.Height -= margins.Top + margins.Bottom - 1;
		}

		/// <summary>
		/// Applies the chart control margins to the Rectangle.
		/// </summary>
		/// <param name="r">Updated chart control area.</param>
		protected virtual void ApplyMargins(ref Rectangle r)
		{
			ApplyMargins(ref r, this.ComputeMargin(this.Width, this.Height));
		}

		/// <summary>
		/// Adjusts the containing Plot Area Rectangle when the ChartArea attaches North or South
		/// and the Content Area attaches East or West.
		/// </summary>
		/// <param name="cr">Rectangle to update.</param>
		/// <param name="location">Location of the element.</param>
		/// <param name="size">Size of the element.</param>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void AdjustContainingRect(ref Rectangle cr, Point location, Size size)
		{
			int adjust = 0;
			switch (m_compass)
			{
				case CompassEnum.North:
					// North moves the plot area's top edge down to just below this element; West
					// does the same for the left edge.
					adjust = location.Y + size.Height - cr.Y;
					cr.Y += adjust;
					cr.Height -= adjust;
					break;

				case CompassEnum.South:
					// South and East cut the plot area at the element's near edge, but only when
					// the element has a positive size on that axis.
					if (size.Height > 0)
					{
						cr.Height = location.Y - cr.Y;
					}
					break;

				case CompassEnum.East:
					if (size.Width > 0)
					{
						cr.Width = location.X - cr.X;
					}
					break;

				case CompassEnum.West:
					adjust = location.X + size.Width - cr.X;
					cr.X += adjust;
					cr.Width -= adjust;
					break;
			}
		}

		/// <summary>
		/// Adjusts the containing Plot Area Rectangle when the ChartArea attaches North or South
		/// and the Content Area attaches East or West.
		/// </summary>
		/// <param name="cr">Rectangle to update.</param>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void AdjustContainingRect(ref Rectangle cr)
		{
			AdjustContainingRect(ref cr, m_location, m_size);
		}

		/// <summary>
		/// Paints the element.
		/// </summary>
		/// <param name="g"></param>
		/// <param name="r"></param>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void Draw(Graphics g, Rectangle r)
		{
			if (this.m_visible && this.m_ChartStyle != null)
			{
				Rectangle elementRect = new Rectangle(m_location, m_size);
				// Only elements that overlap the clip rectangle r are drawn.
				if (elementRect.IntersectsWith(r))
				{
					m_ChartStyle.Draw(g, elementRect, this.m_text, this.m_ChartStyle.Image);
				}
			}
		}

		internal void DrawCentered(Graphics g, Rectangle r)
		{
			if (this.m_visible && this.m_ChartStyle != null)
			{
				// These draws ignore m_location and center the element's current size inside r.
				// When the element is larger than r, the padding is negative.
				int xPadding = (r.Width - m_size.Width) / 2;
				int yPadding = (r.Height - m_size.Height) / 2;
				Rectangle elementRect = new Rectangle(r.Location.X + xPadding, r.Location.Y + yPadding, m_size.Width, m_size.Height);
				m_ChartStyle.Draw(g, elementRect, this.m_text, this.m_ChartStyle.Image);
			}
		}

		internal void DrawRotated(Graphics g, Rectangle r, double angle)
		{
			if (this.m_visible && this.m_ChartStyle != null)
			{
				int xPadding = (r.Width - m_size.Width) / 2;
				int yPadding = (r.Height - m_size.Height) / 2;
				Rectangle elementRect = new Rectangle(r.Location.X + xPadding, r.Location.Y + yPadding, m_size.Width, m_size.Height);
				// The rotation pivots about the center of r, not the center of the element.
				PointF cp = new Point(r.Left + r.Width / 2, r.Top + r.Height / 2);
				m_ChartStyle.Draw(g, elementRect, this.m_text, this.m_ChartStyle.Image, angle, cp);
			}
		}

		internal void DrawTextContent(Graphics g, Rectangle r)
		{
			if (this.m_visible && this.m_ChartStyle != null)
			{
				Rectangle elementRect = new Rectangle(m_location, m_size);
				if (elementRect.IntersectsWith(r))
				{
					m_ChartStyle.DrawContent(g, elementRect, this.m_text, this.m_ChartStyle.Image);
				}
			}
		}

		#endregion
	}
	
	/// <summary>
	/// Defines a base class representing a Border object.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class baseChartBorder
	{
		/// <summary>
		/// The border's values are stored in the owner style's Border attribute, not in this
		/// object.
		/// </summary>
		private baseChartStyle _owner;
		private bool _isNull;

		/// <summary>
		/// Default limit for the border thickness.
		/// </summary>
		internal const int DefaultThicknessLimit = 100;
		/// <summary>
		/// Default limit for the border radius.
		/// </summary>
		internal const int DefaultRadiusLimit = 100;

		private int _myTheMaxThickness;
		private int _myTheMaxRadius = 0;

		/// <summary>
		/// The limits are taken from the owner style's border when there is one. A value below 1
		/// falls back to 100.
		/// </summary>
		private void UpdatePropertiesByDefaultStyle()
		{
			if (_owner != null && _owner.Border != null)
			{
				// get the parent's max values if possible
				ThicknessLimit = _owner.Border.ThicknessLimit;
				RadiusLimit = _owner.Border.RadiusLimit;
			}
			
			if (ThicknessLimit < 1)
			{
				ThicknessLimit = DefaultThicknessLimit;
			}
			if (RadiusLimit < 1)
			{
				RadiusLimit = DefaultRadiusLimit;
			}
		}

		private System.Drawing.Color _myColor = System.Drawing.Color.Transparent;

		private baseChartBorder()
		{
			UpdatePropertiesByDefaultStyle();
		}

		internal baseChartBorder(baseChartStyle owner)
		{
			this._owner = owner;
			this._myTheBorderStyle = new Border2();
			UpdatePropertiesByDefaultStyle();
		}

		internal baseChartBorder(baseChartStyle owner, bool isNull)
		{
			this._owner = owner;
			this._isNull = isNull;
			if (!isNull)
			{
				this._myTheBorderStyle = new Border2();
			}
			UpdatePropertiesByDefaultStyle();
		}

		/// <summary>
		/// Before a change, a fresh copy of the border is stored into the style, so a Border2
		/// instance shared with another style is not changed in place. It is skipped when the
		/// owner's f() returns true.
		/// </summary>
		private void Clone()
		{
			if (_owner.OwnsBorder())
			{
				return;
			}

			Border2 _source = _myTheBorderStyle;
			Border2 _dest = BorderFactory.Create(_source.BorderStyle, _source.Color, _source.Thickness, _source.TopLeftRadius, _source.TopRightRadius, _source.BottomRightRadius, _source.BottomLeftRadius);
			this._myTheBorderStyle = _dest;
		}

		internal bool IsInherited
		{
			get { return _isNull; }
		}

		internal void CacheColor()
		{
			_myColor = _myTheBorderStyle.Color;
		}

		private Style2 Style
		{
			get { return _owner.GetChartStyle(); }
		}

		private Border2 _myTheBorderStyle
		{
			get { return (Border2)Style.GetAttribute(C1.Util.Styles.StyleAttributesEnum.Border); }
			set { Style.SetAttribute(C1.Util.Styles.StyleAttributesEnum.Border, value); }
		}
		
		/// <summary>
		/// Every setter records the property name with its old and new values in the owning style.
		/// </summary>
		private void Remember(string property_name, object oldvalue, object newvalue)
		{
			Style.NotifyChanged(property_name, oldvalue, newvalue);
		}
		
		private void SetBorder(BorderStyleEnum value)
		{
			_myTheBorderStyle = BorderFactory.Create((C1.Util.Styles.Borders.BorderStyleEnum)value, _myTheBorderStyle);
		}

		/// <summary>
		/// Gets or sets the border style.
		/// </summary>		
		/// <seealso cref="Thickness"/>
		[LocalizedCategory("Appearance")]
		[LocalizedDescription("Gets or sets the border style")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public BorderStyleEnum BorderStyle
		{
			get
			{
				return (BorderStyleEnum)_myTheBorderStyle.BorderStyle;
			}
			set
			{
				// Invalid removes the Border attribute from the style and records nothing.
				if (value == BorderStyleEnum.Invalid)
				{
					this.ClearBorder();
					return;
				}

				object oldvalue = _myTheBorderStyle.BorderStyle;
				SetBorder(value);
				Remember("BorderStyleEnum", oldvalue, value);
			}
		}

		internal void ClearBorder()
		{
			Style.RemoveAttribute("Border");
		}

		internal void SetColorRaw(System.Drawing.Color value)
		{
			// The color is written without Clone or Remember, so no copy is made and the change is
			// not recorded.
			_myTheBorderStyle.Color = value;
		}

		/// <summary>
		/// Gets or sets the border color.
		/// </summary>		
		/// <seealso cref="Thickness"/>
		[LocalizedCategory("Appearance")]
		[LocalizedDescription("Gets or sets the border color")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public System.Drawing.Color Color
		{
			get
			{
				return _myTheBorderStyle.Color;
			}
			set
			{
				if (!_myTheBorderStyle.Color.Equals(value))
				{
					object oldvalue = _myTheBorderStyle.Color;
					Clone();
					_myTheBorderStyle.Color = value;
					Remember("BorderColor", oldvalue, value);
				}
			}
		}

		internal int ThicknessLimit
		{
			get { return _myTheMaxThickness; }
			set { _myTheMaxThickness = value; }
		}

		internal int RadiusLimit
		{
			get { return _myTheMaxRadius; }
			set { _myTheMaxRadius = value; }
		}


		/// <summary>
		/// Gets or sets the border thickness.
		/// </summary>		
		/// <seealso cref="BorderStyle"/>
		[LocalizedCategory("Appearance")]
		[LocalizedDescription("Gets or sets the border thickness")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public int Thickness
		{
			get
			{
				return _myTheBorderStyle.Thickness;
			}
			set
			{
				// A value outside 0 to ThicknessLimit is ignored silently, with no exception and
				// no record.
				if (value < 0 || value > ThicknessLimit)
				{
					return;
				}
				else
				{
					int oldvalue = _myTheBorderStyle.Thickness;
					Clone();
					_myTheBorderStyle.Thickness = value;
					Remember("BorderThickness", oldvalue, value);
				}
			}
		}

		internal int TopLeftRadius
		{
			get
			{
				return _myTheBorderStyle.TopLeftRadius;
			}
			set
			{
				if (value < 0 || value > RadiusLimit)
				{
					return;
				}
				else
				{
					int oldvalue = _myTheBorderStyle.TopLeftRadius;
					Clone();
					_myTheBorderStyle.TopLeftRadius = value;
					Remember("BorderRadius", oldvalue, value);
				}
			}
		}

		internal int BottomLeftRadius
		{
			get
			{
				return _myTheBorderStyle.BottomLeftRadius;
			}
			set
			{
				if (value < 0 || value > RadiusLimit)
				{
					return;
				}
				else
				{
					int oldvalue = _myTheBorderStyle.BottomLeftRadius;
					Clone();
					_myTheBorderStyle.BottomLeftRadius = value;
					Remember("BorderRadius", oldvalue, value);
				}
			}
		}

		internal int TopRightRadius
		{
			get
			{
				return _myTheBorderStyle.TopRightRadius;
			}
			set
			{
				if (value < 0 || value > RadiusLimit)
				{
					return;
				}
				else
				{
					int oldvalue = _myTheBorderStyle.TopRightRadius;
					Clone();
					_myTheBorderStyle.TopRightRadius = value;
					Remember("BorderRadius", oldvalue, value);
				}
			}
		}

		internal int BottomRightRadius
		{
			get
			{
				return _myTheBorderStyle.BottomRightRadius;
			}
			set
			{
				if (value < 0 || value > RadiusLimit)
				{
					return;
				}
				else
				{
					int oldvalue = _myTheBorderStyle.BottomRightRadius;
					Clone();
					_myTheBorderStyle.BottomRightRadius = value;
					Remember("BorderRadius", oldvalue, value);
				}
			}
		}

		internal int Radius
		{
			get
			{
				// A single radius exists only when all four corners are equal; otherwise this
				// returns 0.
				if (_myTheBorderStyle.TopLeftRadius == _myTheBorderStyle.TopRightRadius &&
					_myTheBorderStyle.TopRightRadius == _myTheBorderStyle.BottomRightRadius &&
					_myTheBorderStyle.BottomRightRadius == _myTheBorderStyle.BottomLeftRadius)
				{
					return _myTheBorderStyle.TopLeftRadius;
				}
				return 0;
			}
			set
			{
				if (value < 0 || value > RadiusLimit)
				{
					return;
				}
				else
				{
					// One copy is made, and then each corner is recorded separately under the same
					// name, which gives four entries.
					int oldvalue = _myTheBorderStyle.TopLeftRadius;
					Clone();
					_myTheBorderStyle.TopLeftRadius = value;
					Remember("BorderRadius", oldvalue, value);
					oldvalue = _myTheBorderStyle.TopRightRadius;
					_myTheBorderStyle.TopRightRadius = value;
					Remember("BorderRadius", oldvalue, value);
					oldvalue = _myTheBorderStyle.BottomRightRadius;
					_myTheBorderStyle.BottomRightRadius = value;
					Remember("BorderRadius", oldvalue, value);
					oldvalue = _myTheBorderStyle.BottomLeftRadius;
					_myTheBorderStyle.BottomLeftRadius = value;
					Remember("BorderRadius", oldvalue, value);

				}
			}
		}
	
	}

}
