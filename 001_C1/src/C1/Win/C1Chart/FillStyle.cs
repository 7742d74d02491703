/*
 * Holds the fill settings of a chart element and turns them into GDI+ brushes for drawing.
 * Property setters store a value, dispose any cached brush that depends on it, and pass the change
 * to the owning iNotifyChanges object. When that owner is a ChartDataSeries or PointStyle, the
 * primary color is kept in the owner's LineStyle rather than here. GetFillBrush picks a brush by
 * FillType: it caches hatch and texture brushes, rebuilds the gradient brush for every rectangle,
 * and falls back to the solid brush when the chosen style cannot be built. The Alpha byte is
 * applied to a color only when that color is fully opaque, and brushes created here belong to this
 * object until Dispose.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Drawing.Design;
using System.ComponentModel.Design;
using System.Resources;
using System.Xml.Serialization;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Defines the fill attributes (i.e. Color, Gradient, Hatch, Texture) for chart elements. 
	/// </summary>
	[TypeConverter(typeof(FillStyleTypeConverter))]
	[Editor(typeof(FillStyleEditor),typeof(UITypeEditor))]
	public class FillStyle : IDisposable
	{
		/// <summary>
		/// Primary color. The getter ignores this field whenever the owner is a ChartDataSeries or
		/// PointStyle.
		/// </summary>
		private Color			_color1 = Color.Empty;
		/// <summary>
		/// Second color, used as the gradient end color and as the hatch foreground. White is the
		/// default that ShouldSerializeColor2 compares against.
		/// </summary>
		private Color			_color2 = Color.White;
		private Color			_outlineColor = Color.Empty;
		private int					_outlineThickness = 1;
		
        private FillTypeEnum _fillType = FillTypeEnum.SolidColor;
		private GradientStyleEnum	_gradientStyle = GradientStyleEnum.Horizontal;
		private HatchStyleEnum		_hatchStyle;
		private Image		_img;
		/// <summary>
		/// Opacity applied on top of the colors; 255 leaves opaque colors unchanged.
		/// </summary>
		private byte				_alpha = 255;
		/// <summary>
		/// Owner told about every visible change. It is null for a standalone style, and then
		/// changes are not reported.
		/// </summary>
		internal iNotifyChanges		changeNotifier;

		/// <summary>
		/// Cached brushes. The solid brush is reused and recolored in place, while the other three
		/// are dropped whenever a value they were built from changes.
		/// </summary>
		private SolidBrush	_solidBrush;
		private TextureBrush _textureBrush;
		private HatchBrush	_hatchBrush;
		private Brush		_gradientBrush;

		/// <summary>
		/// Initializes a new instance of the <see cref="FillStyle"/> class.
		/// </summary>
		[Browsable(false),EditorBrowsable(EditorBrowsableState.Never)]
		public FillStyle()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="FillStyle"/> class with the specified owner.
		/// </summary>
		/// <param name="parent">An <see cref="iNotifyChanges"/> interface (i.e. <see cref="ChartDataSeries"/> object).</param>
		[Browsable(false),EditorBrowsable(EditorBrowsableState.Never)]
		public FillStyle(iNotifyChanges parent)
		{
			changeNotifier = parent;
		}

		/// <summary>
		/// Disposes of the resources (other than memory) used by the <see cref="FillStyle"/> class.
		/// </summary>
		[Browsable(false),EditorBrowsable(EditorBrowsableState.Never)]
		public void Dispose()
		{
			if(_solidBrush != null)
			{
				_solidBrush.Dispose();
				_solidBrush = null;
			}
			if (_textureBrush != null)
			{
				_textureBrush.Dispose();
				_textureBrush = null;
			}
			if (_hatchBrush != null)
			{
				_hatchBrush.Dispose();
				_hatchBrush = null;
			}
			if(_gradientBrush != null)
			{
				_gradientBrush.Dispose();
				_gradientBrush = null;
			}
			// The image is only released, not disposed, because CopyFrom can leave the same Image
			// shared by several styles.
			if(_img != null)
			{
				_img = null;
			}
		}

		/// <summary>
		/// Drops the texture, hatch and gradient brushes. The solid brush is kept because
		/// GetSolidBrush updates its color on each call.
		/// </summary>
		private void ResetBrushes()
		{
			if (_textureBrush != null)
			{
				_textureBrush.Dispose();
				_textureBrush = null;
			}
			if (_hatchBrush != null)
			{
				_hatchBrush.Dispose();
				_hatchBrush = null;
			}
			if(_gradientBrush != null)
			{
				_gradientBrush.Dispose();
				_gradientBrush = null;
			}
		}
		

		/// <summary>
		/// Passes a change on to the owner, if any, so it can redraw.
		/// </summary>
		internal void NotifyChanges()
		{
			if(changeNotifier != null)
			{
				changeNotifier.NotifyChanges();
			}
		}


		/// <summary>
		/// Copies the image reference, not the image, so both styles then hold the same
		/// Image. Brushes are not copied; cached ones are reset here.
		/// </summary>
		internal void CopyFrom(FillStyle source)
		{
			_alpha = source._alpha;			
			_color1 = source._color1;
			_color2 = source._color2;
			_fillType = source._fillType;
			_gradientStyle = source._gradientStyle;
			_hatchStyle = source._hatchStyle;
			_img = source._img;
			_outlineColor = source._outlineColor;
			_outlineThickness = source._outlineThickness;
			ResetBrushes();
		}

		/// <summary>
		/// Gets or sets the fill color.
		/// </summary>
		[LocalizedDescription("Gets or sets the fill color")]
		[RefreshProperties(RefreshProperties.All)]
		[XmlAttribute]
		public Color Color1
		{
			get 
			{
				// For series and point styles the fill shares the line color, so the owner's
				// LineStyle is read instead of _color1.
				if(changeNotifier is ChartDataSeries)
				{
					return ((ChartDataSeries)changeNotifier).LineStyle.Color;
				}
				else if(changeNotifier is PointStyle)
				{
					return ((PointStyle)changeNotifier).LineStyle.Color;
				}
				return _color1; 
			}
            set
            {
                if (_color1 != value)
                {
                    _color1 = value;
                    // Writing through to the owner's LineStyle keeps line and fill the same color
                    // for series and point styles.
                    if (changeNotifier is ChartDataSeries)
                    {
                        ((ChartDataSeries)changeNotifier).LineStyle.Color = value;
                    }
                    else if (changeNotifier is PointStyle)
                    {
                        ((PointStyle)changeNotifier).LineStyle.Color = value;
                    }
                    // A cached hatch brush holds the old color, so brushes are cleared before the
                    // owner is notified.
                    ResetBrushes();
                    NotifyChanges();
                }
            }
			
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeColor1()
		{
			// Serialized only for a style that has an owner other than a series or point style;
			// those two keep the color in their LineStyle, and a style without an owner never
			// writes it.
			return changeNotifier != null && !(changeNotifier is ChartDataSeries) && !(changeNotifier is PointStyle);
		}
		/// <summary>
		/// Gets or sets the second fill color.
		/// </summary>
		[LocalizedDescription("Gets or sets the second fill color")]
		[RefreshProperties(RefreshProperties.All)]
		[XmlAttribute]
		public Color Color2
		{
			get { return _color2; }
            set
            {
                if (_color2 != value)
                {
                    _color2 = value;
                    ResetBrushes();
                    NotifyChanges();
                }
            }
		}

		[Browsable(false),EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeColor2()
		{
			return _color2 != Color.White;
		}
		/// <summary>
		/// Gets or sets the color filled region outlines.
		/// </summary>
		[LocalizedDescription("Gets or sets the color filled region outlines.")]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(typeof(Color),"")]
		[XmlAttribute]
		public Color OutlineColor
		{
			get { return _outlineColor; }
			set { if(_outlineColor != value) { _outlineColor = value; NotifyChanges(); }}
		}

		/// <summary>
		/// Reset OutlineColor to default.
		/// </summary>
		public void ResetOutlineColor()
		{
			// Follows the component model's ResetXxx pattern. Unlike the OutlineColor setter, it
			// does not call NotifyChanges.
			_outlineColor = Color.Empty;
		}
		/// <summary>
		/// Gets or sets the thickness of filled region outlines.
		/// </summary>
		[LocalizedDescription("Gets or sets the thickness of filled region outlines.")]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(1)]
		[XmlAttribute]
		public int OutlineThickness
		{
			get { return _outlineThickness; }
			set { if(_outlineThickness != value) { _outlineThickness = value; NotifyChanges(); }}
		}

		/// <summary>
		/// Gets or sets the fill type.
		/// </summary>
		[LocalizedDescription("Gets or sets the fill type")]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(FillTypeEnum.SolidColor)]
		[XmlAttribute]
		public FillTypeEnum FillType
		{
			get { return _fillType; }
			// No brush is reset because GetFillBrush chooses the brush by FillType on every call.
			set { if(_fillType != value) { _fillType = value; NotifyChanges(); }}
		}
		

		/// <summary>
		/// Gets or sets the fill gradient style.
		/// </summary>
		[LocalizedDescription("Gets or sets the fill gradient style")]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(GradientStyleEnum.Horizontal)]
		[XmlAttribute]
		public GradientStyleEnum GradientStyle
		{
			get { return _gradientStyle; }
            set
            {
                if (_gradientStyle != value)
                {
                    _gradientStyle = value;
                    // The gradient brush depends on the style, so it is disposed. The owner is
                    // notified only while the fill shows a gradient, since no other fill type
                    // looks different.
                    if (_gradientBrush != null) { _gradientBrush.Dispose(); _gradientBrush = null; }
                    if (_fillType == FillTypeEnum.Gradient)
                        NotifyChanges();
                }
            }
		}
		
		/// <summary>
		/// Gets or sets the fill hatch style.
		/// </summary>
		[LocalizedDescription("Gets or sets the fill hatch style")]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue(HatchStyleEnum.Horizontal)]
		[XmlAttribute]
		public HatchStyleEnum HatchStyle
		{
			get { return _hatchStyle; }
            set
            {
                if (_hatchStyle != value)
                {
                    _hatchStyle = value;
                    if (_hatchBrush != null)
                    {
                        _hatchBrush.Dispose();
                        _hatchBrush = null;
                    }
                    // As with GradientStyle, only a Hatch fill looks different after this change.
                    if (_fillType == FillTypeEnum.Hatch)
                        NotifyChanges();
                }
            }
			
		}
				
		/// <summary>
		/// Gets or sets the fill image.
		/// </summary>
		[LocalizedDescription("Gets or sets the fill image")]
		[RefreshProperties(RefreshProperties.All)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Image Image
		{
			get { return _img; }
            set
            {
                if (_img != value)
                {
                    // The texture brush wraps the old image, so it is disposed before the new
                    // image is stored. A null image makes GetFillBrush fall back to a solid fill.
                    if (_textureBrush != null)
                    {
                        _textureBrush.Dispose();
                        _textureBrush = null;
                    }
                    _img = value;
                    if (_fillType == FillTypeEnum.Texture)
                        NotifyChanges();
                }
            }
		}

		/// <summary>
		/// Gets or sets the fill alpha value (transparency).
		/// </summary>
		[LocalizedDescription("Gets or sets the fill alpha value (transparency)")]
		[RefreshProperties(RefreshProperties.All)]
		[DefaultValue((byte)255)]
		[XmlAttribute]
		public byte Alpha
		{
			get { return _alpha; }
			set
			{
				if(_alpha != value)
				{
					_alpha = value;
					// Alpha feeds both effective colors, so every color-based brush is rebuilt.
					ResetBrushes();
					NotifyChanges();
				}
			}
		}


		internal bool IsDefault
		{
			get
			{
				// True when every setting equals its default, checked field by field. Color1 is
				// left out here and is added by IsDefaultWithoutPrimaryColor.
				return _fillType == FillTypeEnum.SolidColor && _hatchStyle == HatchStyleEnum.Horizontal
					&& _gradientStyle == GradientStyleEnum.Horizontal && _img == null
					&& _alpha == 255 && _outlineColor.IsEmpty && _outlineThickness == 1
					&& !ShouldSerializeColor2();
			}
		}

		internal bool IsDefaultWithoutPrimaryColor
		{
			get
			{
				// Also requires that Color1 would not be serialized, which always holds for series
				// and point styles and for styles without an owner.
				return IsDefault && !ShouldSerializeColor1();
			}
		}

		internal Color EffectivePrimaryColor // Gets color 1 (includes alpha factor)
		{
			get
			{
				// A color with its own transparency keeps it and Alpha is ignored; only an opaque
				// color takes Alpha. Example: opaque red with Alpha 128 gives ARGB (128, 255, 0,
				// 0), while red already at alpha 100 stays at 100.
				if ( (Color1.A != 255) || (_alpha == 255) ) return Color1;
				else return Color.FromArgb(_alpha, Color1);
			}
		}

		internal Color EffectiveSecondaryColor // Gets color 2 (includes alpha factor)
		{
			get
			{
				// Same rule as the primary color, applied to Color2.
				if ( (Color2.A != 255) || (_alpha == 255) ) return Color2;
				else return Color.FromArgb(_alpha, Color2);
			}
		}

		internal Brush GetSolidBrush()
		{
			// Recolors the existing brush rather than replacing it, so the one brush object stays
			// owned by this style across calls.
			Color c = this.EffectivePrimaryColor;
			if(_solidBrush != null)
			{
				if(_solidBrush.Color != c)
				{
					_solidBrush.Color = c;
				}
			}
			else
			{
				_solidBrush = new SolidBrush(c);
			}
			return _solidBrush;
		}
		
		internal Brush GetFillBrush(RectangleF rc)
		{
			// Both effective colors are read first, so every brush built below includes the Alpha
			// factor.
			Color c1 = this.EffectivePrimaryColor;
			Color c2 = this.EffectiveSecondaryColor;

			switch(_fillType)
			{
				case FillTypeEnum.Gradient:
					if(_gradientStyle != GradientStyleEnum.None)
					{
						// A zero-sized rectangle yields null instead of a brush.
						// CreateGradientBrush can also return null, and that null is passed on
						// rather than replaced by the solid brush.
						if(rc.Width == 0 || rc.Height == 0) return null;
						// The gradient brush is tied to the rectangle, so it is rebuilt on every
						// call and the previous one disposed.
						if(_gradientBrush != null)
							_gradientBrush.Dispose();
						_gradientBrush = FillStyle.CreateGradientBrush(c1, c2, rc, _gradientStyle);
						return _gradientBrush;
					}
					break;
				case FillTypeEnum.Hatch:
					if(_hatchStyle != HatchStyleEnum.None)
					{
						// Cached until HatchStyle, a color or Alpha changes. HatchBrush takes the
						// foreground first, so Color2 draws the pattern over a Color1 background;
						// the cast relies on HatchStyleEnum values matching the GDI+ HatchStyle.
						if(_hatchBrush == null)
							_hatchBrush = new HatchBrush((System.Drawing.Drawing2D.HatchStyle)_hatchStyle, c2, c1);
						return _hatchBrush;
					}
					break;
				case FillTypeEnum.Texture:
					if(_img != null)
					{
						if(_textureBrush == null)
						{
							// If the image cannot be made into a texture brush, the failure is
							// swallowed and control falls through to the solid brush. The attempt
							// is repeated on the next call.
							try
                            {
                                _textureBrush = new TextureBrush(_img, WrapMode.Tile);
							    return _textureBrush;
                            }
                            catch
                            {
                                _textureBrush = null;
                            }
                        }
                        else
                            return _textureBrush;
					}
					break;
			}

			// Reached for SolidColor, for a None gradient or hatch style, for a missing image and
			// for a failed texture brush.
			return GetSolidBrush();
		}

        /// <summary>
        /// Builds a new brush that the caller then owns. It returns null when either color is
        /// empty, when the rectangle is one pixel or less in either direction, or for a style not
        /// handled below.
        /// </summary>
        internal static Brush CreateGradientBrush(Color color1, Color color2, RectangleF rc, GradientStyleEnum gradientStyle)
        {
            PointF pt1 = PointF.Empty, pt2 = PointF.Empty;
            float cx, cy;
            PathGradientBrush gpb = null;

            if (color1.IsEmpty || color2.IsEmpty || rc.Width <= 1 || rc.Height <= 1)
                return null;

            switch (gradientStyle)
            {
                // Linear styles only set the two end points and leave the switch; the final
                // LinearGradientBrush blends color1 at pt1 into color2 at pt2. Horizontal runs
                // left to right along the top edge, Diagonal from bottom-left to top-right, and
                // DiagonalBack from top-left to bottom-right.
                case GradientStyleEnum.Horizontal:
                    pt1.X = rc.Left; pt1.Y = rc.Top; pt2.X = rc.Right; pt2.Y = rc.Top;
                    break;
                case GradientStyleEnum.Vertical:
                    pt1.X = rc.Left; pt1.Y = rc.Top; pt2.X = rc.Left; pt2.Y = rc.Bottom;
                    break;
                case GradientStyleEnum.Diagonal:
                    pt1.X = rc.Left; pt1.Y = rc.Bottom; pt2.X = rc.Right; pt2.Y = rc.Top;
                    break;
                case GradientStyleEnum.DiagonalBack:
                    pt1.X = rc.Left; pt1.Y = rc.Top; pt2.X = rc.Right; pt2.Y = rc.Bottom;
                    break;
                case GradientStyleEnum.Radial:
                    cx = (rc.Left + rc.Right) * 0.5f;
                    cy = (rc.Top + rc.Bottom) * 0.5f;
                    GraphicsPath path = new GraphicsPath();
                    // The ellipse is centered on the rectangle and enlarged so the corners fall
                    // inside it. With r = (W/H)^2, the value named height is the horizontal
                    // semi-axis sqrt((W/2)^2 + r(H/2)^2) + 1 = W/√2 + 1, and width is the vertical
                    // one, H/√2 + 1. Example: 100 by 50 gives r = 4, height 71 and width 36, an
                    // ellipse of 142 by 72.
                    double rclwidth = (double)rc.Width / rc.Height;
                    rclwidth *= rclwidth;
                    double flAx = rc.Width * 0.5;
                    double flAxAx = flAx * flAx;
                    double flBx = rc.Height * 0.5;
                    flBx *= flBx;
                    int height = (int)Math.Sqrt(flAxAx + rclwidth * flBx) + 1;
                    int width = (int)Math.Sqrt(flAxAx / rclwidth + flBx) + 1;
                    path.AddEllipse(cx - height, cy - width, height * 2, width * 2);
                    gpb = new System.Drawing.Drawing2D.PathGradientBrush(path);
                    gpb.CenterPoint = new PointF(cx, cy);
                    // color1 sits at the center and fades to color2 on the ellipse edge.
                    gpb.CenterColor = color1;
                    gpb.SurroundColors = new Color[1] { color2 };
                    return gpb;
                case GradientStyleEnum.FromCenter:

                    // The rectangle outline takes color2 at all four corners, with color1 at the
                    // center.
                    gpb = new System.Drawing.Drawing2D.PathGradientBrush(new PointF[]
																				 {
																					 new PointF(rc.Left, rc.Top),
																					 new PointF(rc.Left, rc.Bottom),
																					 new PointF(rc.Right, rc.Bottom),
																					 new PointF(rc.Right, rc.Top)	
																				 }
																			);
                    gpb.CenterPoint = new PointF((rc.Left + rc.Right) / 2, (rc.Top + rc.Bottom) / 2);
                    gpb.CenterColor = color1;
                    gpb.SurroundColors = new Color[4] { color2, color2, color2, color2 };
                    return gpb;
                case GradientStyleEnum.VerticalCenter:
                    cy = (rc.Top + rc.Bottom) * 0.5f;
                    // SurroundColors follow the path point order: top-left, left middle,
                    // bottom-left, bottom-right, right middle, top-right. The two middle points
                    // take color1, so color1 forms a horizontal band across the middle that fades
                    // toward the top and bottom.
                    gpb = new System.Drawing.Drawing2D.PathGradientBrush(new PointF[]
																			{
																				new PointF(rc.Left, rc.Top),
																				new PointF(rc.Left, cy),
																				new PointF(rc.Left, rc.Bottom),
																				new PointF(rc.Right, rc.Bottom),
																				new PointF(rc.Right, cy),
																				new PointF(rc.Right, rc.Top)	
																			}
                                                                );
                    gpb.CenterColor = color1;
                    gpb.SurroundColors = new Color[6] { color2, color1, color2, color2, color1, color2 };
                    return gpb;
                case GradientStyleEnum.HorizontalCenter:
                    cx = (rc.Left + rc.Right) * 0.5f;
                    // Here the extra points are the middles of the bottom and top edges, so color1
                    // forms a vertical band that fades toward the left and right.
                    gpb = new System.Drawing.Drawing2D.PathGradientBrush(new PointF[]
																			{
																				new PointF(rc.Left, rc.Top),

																				new PointF(rc.Left, rc.Bottom),
																				new PointF(cx, rc.Bottom),
																				new PointF(rc.Right, rc.Bottom),
																				new PointF(rc.Right, rc.Top),
																				new PointF(cx, rc.Top)	
																			}
                                                                );
                    gpb.CenterColor = color1;
                    gpb.SurroundColors = new Color[6] { color2, color2, color1, color2, color2, color1 };
                    return gpb;
                case GradientStyleEnum.DiagonalCenter:
                    gpb = new System.Drawing.Drawing2D.PathGradientBrush(new PointF[]
																			{
																				new PointF(rc.Left, rc.Top),
																				new PointF(rc.Left, rc.Bottom),
																				new PointF(rc.Right, rc.Bottom),
																				new PointF(rc.Right, rc.Top)	
																			}
                                                                );
                    gpb.CenterColor = color1;
                    // Corners are ordered top-left, bottom-left, bottom-right, top-right, so
                    // color1 lies along the top-left to bottom-right diagonal.
                    gpb.SurroundColors = new Color[4] { color1, color2, color1, color2 };
                    return gpb;
                case GradientStyleEnum.DiagonalBackCenter:
                    gpb = new System.Drawing.Drawing2D.PathGradientBrush(new PointF[]
																			{
																				new PointF(rc.Left, rc.Top),
																				new PointF(rc.Left, rc.Bottom),
																				new PointF(rc.Right, rc.Bottom),
																				new PointF(rc.Right, rc.Top)	
																			}
                                                                );
                    gpb.CenterColor = color1;
                    // With the colors swapped, color1 lies along the bottom-left to top-right
                    // diagonal.
                    gpb.SurroundColors = new Color[4] { color2, color1, color2, color1 };
                    return gpb;
                default:
                    // Includes None, which GetFillBrush filters out before calling.
                    return null;
            }
            // Reached only by the four linear styles.
            return new System.Drawing.Drawing2D.LinearGradientBrush(pt1, pt2, color1, color2);
        }	
	}
}
