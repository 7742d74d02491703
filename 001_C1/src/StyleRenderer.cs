/*
 * Paints and measures table cells from a tree of named styles. A Hashtable maps names to Style2
 * objects, and a separate root style is seeded with default attributes. DrawCell and PaintCell
 * fill the background over the full bounds with a solid, hatch or gradient brush. They then shrink
 * the rectangle by the margins, draw the border, shrink by the border's inner edge and the
 * padding, and pass what remains to DrawContent, which places the image first and the text second.
 * MeasureContent adds up the same margins, padding, text and image sizes. Text measuring and
 * drawing share one static StringFormat, which ApplyStringFormat rewrites from the style just
 * before each use.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Util.Styles;
using C1.Util.Styles.Borders;

//------------------------------------------------------------------

internal class StyleRenderer
{
  // ** ctor

  public StyleRenderer()
  {
    // Styles must exist before the base style is made, and BaseStyle must exist before
    // InitializeStyles fills it. Because InitializeStyles is virtual and called here, an override
    // runs before a derived class's constructor body.
    Styles = new Hashtable();
    BaseStyle = new Style2(this, "Base", null);
    InitializeStyles();
  }

  public virtual void InitializeStyles()
  {
    // Attribute keys are the enum member names produced by ToString. The value types stored here
    // must match the casts elsewhere: BackColor and ForeColor are Brushes, BackColor2 is a Color,
    // Margins and Padding are Margins, Spacing is a boxed int, Opaque and Wrap are bools.
    BaseStyle.Attributes.Add(StyleAttributesEnum.BackColor.ToString(), SystemBrushes.Window);
    BaseStyle.Attributes.Add(StyleAttributesEnum.ForeColor.ToString(), SystemBrushes.WindowText);
    BaseStyle.Attributes.Add(StyleAttributesEnum.Opaque.ToString(), true);
    BaseStyle.Attributes.Add(StyleAttributesEnum.Font.ToString(), System.Windows.Forms.Control.DefaultFont);
    BaseStyle.Attributes.Add(StyleAttributesEnum.Trimming.ToString(), StringTrimming.Character);
    BaseStyle.Attributes.Add(StyleAttributesEnum.Wrap.ToString(), true);
    BaseStyle.Attributes.Add(StyleAttributesEnum.VerticalText.ToString(), false);
    BaseStyle.Attributes.Add(StyleAttributesEnum.Margins.ToString(),
                               new System.Drawing.Printing.Margins(0,0,0,0));
    BaseStyle.Attributes.Add(StyleAttributesEnum.Padding.ToString(),
                               new System.Drawing.Printing.Margins(0,0,0,0));
    BaseStyle.Attributes.Add(StyleAttributesEnum.Border.ToString(),
      new Border2());
    BaseStyle.Attributes.Add(StyleAttributesEnum.AlignHorz.ToString(),
      AlignHorzEnum.General);
    BaseStyle.Attributes.Add(StyleAttributesEnum.AlignVert.ToString(),
      AlignVertEnum.Top);
    BaseStyle.Attributes.Add(StyleAttributesEnum.AlignImage.ToString(),
      AlignImageEnum.Left);
    // Stored as an int because ComputeTextRectangle and MeasureContent unbox it with an (int)
    // cast; a value of another numeric type would fail that cast.
    BaseStyle.Attributes.Add(StyleAttributesEnum.Spacing.ToString(),2);
    BaseStyle.Attributes.Add(StyleAttributesEnum.Rotation.ToString(),RotationEnum.Rotate0);
    BaseStyle.Attributes.Add(StyleAttributesEnum.BackColor2.ToString(), Color.Empty);
    BaseStyle.Attributes.Add(StyleAttributesEnum.GradientStyle.ToString(), GradientStyleEnum.None);
    BaseStyle.Attributes.Add(StyleAttributesEnum.HatchStyle.ToString(), HatchStyleEnum.None);
  }

  internal int Divide(int n, int d)
  {
    // Integer division truncates toward zero, so Divide(7,2) is 3 and Divide(-7,2) is -3; a zero
    // divisor throws DivideByZeroException.
    return n / d;
  }

  internal int Half(int n)
  {
    // Used to centre a rectangle in leftover space; an odd gap leaves the extra pixel on the far
    // side, e.g. a gap of 5 gives an offset of 2.
    return Divide(n,2);
  }

  internal int FloatToInt(float f)
  {
    // The cast truncates toward zero, so 2.9f becomes 2 and -2.9f becomes -2.
    return (int)f;
  }

  internal int DoubleToInt(double page)
  {
    return (int)page;
  }

  // add a new base style entry
  protected virtual void AddStyleEntry(string style, object val)
  {
    // Lets a subclass add attributes beyond the defaults from InitializeStyles, straight into the
    // base style's attribute collection.
    BaseStyle.Attributes.Add(style,val);
  }

  // ** event
  public event StyleChangedEventHandler Changed;

  public virtual void OnStyleChanged(MessageEventArgs change)
  {
    // With no subscribers, the notification is dropped.
    if(Changed != null)
    {
      Changed(this, change);
    }
  }

  // ** invalidate method
  public virtual void NotifyStyleChanged(string name)
  {
    // The name becomes the message text, so subscribers receive strings such as "removed Style3"
    // or "clear all styles".
    MessageEventArgs change = new MessageEventArgs(name);
    OnStyleChanged(change);
  }

  // ** styles object model

  // adding a style with a parent
  public Style2 CreateStyle(string name, Style2 parent)
  {
    // A null name gets an automatic "StyleN" name. Any explicit name resets the counter, so the
    // next automatic name search starts again from Style1. Hashtable.Add throws ArgumentException
    // if the name is already in use.
    Style2 item;
    if(name == null)
      name = this.GenerateStyleName();
    else
      ResetStyleCount();
    item = new Style2(this,name,parent);
    Styles.Add(name,item);
    return item;
  }

  // add a custom style with a named parent
  public Style2 CreateDerivedStyle(string name, string parentName)
  {
    // GetStyle throws if parentName is not registered, so no style is created in that case.
    return CreateStyle(name, this.GetStyle(parentName));
  }

  // add a custom style
  public Style2 AddStyle(string name)
  {
    // The style is created with no parent.
    return CreateStyle(name, null);
  }

  // add a custom style with no name
  public Style2 CreateUnnamedStyle()
  {
    // The generated name is the lowest free "StyleN" above the current counter.
    return CreateStyle(null, null);
  }

  // removing a custom style with Name
  public void RemoveStyle(string name)
  {
    // GetStyle throws ArgumentException for an unknown name before anything is changed.
    RemoveStyle(this.GetStyle(name));
  }

  // removing a custom style
  public void RemoveStyle(Style2 item)
  {
    // Children of the removed style are attached to its parent, so the chain stays unbroken. For
    // example, removing B from A > B > C leaves A > C. Only parent links change during the loop,
    // not the Hashtable, so enumerating Values stays valid.
    Style2 currentparent = item.GetParent();
    string styleName;
    foreach(Style2 otherstyle in GetStyleValues())
    {
      if(otherstyle.GetParent() == item)
      {
        otherstyle.SetParent(currentparent);
      }
    }
    styleName = item.GetName();
    // The removal is keyed by the style's own name, and the counter is reset so freed "StyleN"
    // names can be reused.
    Styles.Remove(styleName);
    ResetStyleCount();
    NotifyStyleChanged("removed " + styleName);
  }

  // clearing all custom styles
  public void ClearStyles()
  {
    // Only the named styles go; BaseStyle is kept outside the Hashtable and survives.
    Styles.Clear();
    ResetStyleCount();
    NotifyStyleChanged("clear all styles");
  }

  // getting a count of custom styles
  public int GetStyleCount()
  {
    // BaseStyle is not included in this count.
    return Styles.Count;
  }

  public Style2 GetBaseStyle()
  {
    return BaseStyle;
  }

  // getting the style with Name, and throwing an exception if none found
  public Style2 GetStyle(string name)
  {
    // A missing key makes the Hashtable indexer return null, which is turned into a localized
    // ArgumentException naming the style. A null name throws ArgumentNullException from the
    // indexer instead.
    if ((Style2)Styles[name] == null)
      throw new ArgumentException((LocalizationManager.GetString("Style")+" '" + name + "' " + LocalizationManager.GetString("not defined")));
    return (Style2)Styles[name];
  }

  // Does this style exist
  public bool HasStyle(string name)
  {
    // True only for names registered through CreateStyle; "Base" is not a key here.
    return Styles.Contains(name);
  }

  // Get all the styles
  public ICollection GetStyleValues()
  {
    // This is the live Values collection of the Hashtable, so adding or removing styles while
    // enumerating it makes the enumerator throw.
    return Styles.Values;
  }

  // get the area inside the margins, border and padding
  public virtual Rectangle GetContentRectangle(Style2 style, Rectangle bounds)
  {
    // Uses the same steps as DrawCell and PaintCell (margins, then the border's inner rectangle
    // when a border style is set, then padding), so callers get the rectangle that content is
    // drawn into.
    System.Drawing.Printing.Margins margins;

    // first look for the outside margins
    margins = (System.Drawing.Printing.Margins)
      style.GetAttribute(StyleAttributesEnum.Margins);
    // indent by the margins
    bounds = DeflateRectangle(bounds, margins);

    // then indent for the border
    Border2 border;
    border = (Border2)
      style.GetAttribute(StyleAttributesEnum.Border);
    if(border.BorderStyle != BorderStyleEnum.None)
      bounds = border.GetInnerRectangle(bounds);

    // then indent for the padding
    margins = (System.Drawing.Printing.Margins)
      style.GetAttribute(StyleAttributesEnum.Padding);
    // indent by the margins
    bounds = DeflateRectangle(bounds, margins);

    // return the remaining rectangle
    return bounds;
  }

  Brush getGradientBrush(Style2 style, Rectangle r, GradientStyleEnum gradient)
  {
    // The cast requires BackColor to hold a SolidBrush, as the default SystemBrushes.Window does;
    // any other brush type throws InvalidCastException.
    Color c0 = ((SolidBrush)style.GetAttribute
      (StyleAttributesEnum.BackColor)).Color;
    Color c1 = (Color)style.GetAttribute
      (StyleAttributesEnum.BackColor2);
    // make rectangle slightly larger for gradient
    r.Offset(-1,-1);
    // Together with the Offset this moves the left and top edges out by 2 while keeping the right
    // and bottom edges. For example, (10,10,20,20) becomes (9,9,20,20) and then (8,8,22,22), whose
    // right edge is still 30.
    r.Inflate(1,1);
    return BuildGradientBrush(c0,c1,r,gradient);
  }

  Brush getHatchBrush(Style2 style, HatchStyleEnum hatch)
  {
    Color c0 = ((SolidBrush)style.GetAttribute
      (StyleAttributesEnum.BackColor)).Color;
    Color c1 = (Color)style.GetAttribute
      (StyleAttributesEnum.BackColor2);
    // Returns null when there is no hatch or no second colour; the callers then fill with the
    // plain BackColor brush.
    if (hatch == HatchStyleEnum.None || c1.IsEmpty)
      return null;
    // The enum value is cast to GDI+ HatchStyle by its number. BackColor2 is the hatch lines'
    // colour and BackColor is the colour behind them.
    return new HatchBrush((HatchStyle)hatch,c1,c0);
  }

  /// <summary>
  /// Returns null for an empty colour, a rectangle 1 pixel or less in either dimension, or an
  /// unknown style, so callers fall back to a solid fill. The four linear cases only set the end
  /// points and reach the LinearGradientBrush at the end; the path cases return early. The caller
  /// owns the returned brush and must dispose it.
  /// </summary>
  public static Brush BuildGradientBrush(Color c0, Color c1, Rectangle r, GradientStyleEnum gradient)
  {
    Point p0 = Point.Empty, p1 = Point.Empty;
    int cx, cy;
    PathGradientBrush res = null;
    // The size guard keeps rectangles 1 pixel or less across from reaching the brush constructors
    // below.
    if(c0.IsEmpty || c1.IsEmpty || r.Width <= 1 || r.Height <= 1)
      return null;
    switch(gradient)
    {
      case GradientStyleEnum.Horizontal:
        p0.X = r.Left;    p0.Y = r.Top;
        p1.X = r.Right;   p1.Y = r.Top;
        break;

      case GradientStyleEnum.Vertical:
        p0.X = r.Left;    p0.Y = r.Top;
        p1.X = r.Left;    p1.Y = r.Bottom;
        break;

      case GradientStyleEnum.Diagonal:
        // Runs from bottom-left to top-right; DiagonalBack below runs from top-left to
        // bottom-right.
        p0.X = r.Left;    p0.Y = r.Bottom;
        p1.X = r.Right;   p1.Y = r.Top;
        break;

      case GradientStyleEnum.DiagonalBack:
        p0.X = r.Left;    p0.Y = r.Top;
        p1.X = r.Right;   p1.Y = r.Bottom;
        break;

      case GradientStyleEnum.Radial:

        // These integer midpoints round down, so an odd span puts the centre half a pixel toward
        // the top-left.
        cx = (r.Left+r.Right)/2;
        cy = (r.Top+r.Bottom)/2;
        GraphicsPath path = new GraphicsPath();
        // radii
        double a = (double)r.Width / r.Height;
        a = a*a;
        double rh = r.Width / 2;
        double rh2 = rh * rh;
        double rv = r.Height / 2;
        rv *= rv;
        int x = (int)Math.Sqrt(rh2 + a * rv) + 1;  // horizontal radius
        int y = (int)Math.Sqrt(rh2 / a + rv) + 1;  // vertical radius
        path.AddEllipse(cx - x, cy - y, x * 2, y * 2);
        res = new PathGradientBrush(path);
        // Disposing the path right after the brush is built means the path is not used again after
        // this point.
        path.Dispose();
        res.CenterPoint = new PointF(cx,cy);
        res.CenterColor = c0;
        // c0 is the colour at the centre and c1 the colour at the edge, so Radial fades outward
        // from BackColor to BackColor2.
        res.SurroundColors = new Color[]{c1};
        return res;

      case GradientStyleEnum.FromCenter:

        res = new PathGradientBrush(new Point[]
        {
          new Point(r.Left,  r.Top),
          new Point(r.Left,  r.Bottom),
          new Point(r.Right, r.Bottom),
          new Point(r.Right, r.Top)
        });

        res.CenterPoint = new PointF((r.Left+r.Right)/2,(r.Top+r.Bottom)/2);
        res.CenterColor = c0;
        // One surround colour per corner, so all four edges fade to c1 from a c0 centre.
        res.SurroundColors = new Color[]{c1, c1, c1, c1};
        return res;

      case GradientStyleEnum.VerticalCenter:

        cy = (r.Top+r.Bottom)/2;
        res = new PathGradientBrush(new Point[]
        {
          new Point(r.Left,  r.Top),
          new Point(r.Left,  cy),
          new Point(r.Left,  r.Bottom),
          new Point(r.Right, r.Bottom),
          new Point(r.Right, cy),
          new Point(r.Right, r.Top)
        });

        res.CenterColor = c0;
        // The left and right midpoints are set to c0, so the centre colour runs across as a
        // horizontal band and fades to c1 at the top and bottom.
        res.SurroundColors = new Color[]{c1,c0,c1, c1,c0,c1};
        return res;

      case GradientStyleEnum.HorizontalCenter:

        cx = (r.Left+r.Right)/2;
        res = new PathGradientBrush(new Point[]
        {
          new Point(r.Left,  r.Top),
          new Point(r.Left,  r.Bottom),
          new Point(cx,      r.Bottom),
          new Point(r.Right, r.Bottom),
          new Point(r.Right, r.Top),
          new Point(cx,      r.Top)
        });

        res.CenterColor = c0;
        // The top and bottom midpoints are set to c0, which gives a vertical c0 band through the
        // middle fading to c1 at the left and right.
        res.SurroundColors = new Color[]{c1,c1,c0,c1, c1,c0};
        return res;

      case GradientStyleEnum.DiagonalCenter:

        res = new PathGradientBrush(new Point[]
        {
          new Point(r.Left,  r.Top),
          new Point(r.Left,  r.Bottom),
          new Point(r.Right, r.Bottom),
          new Point(r.Right, r.Top)
        });

        res.CenterColor = c0;
        // The top-left and bottom-right corners keep c0, so the band runs along that diagonal;
        // DiagonalBackCenter below swaps the two corner pairs.
        res.SurroundColors = new Color[]{c0, c1, c0,c1};
        return res;

      case GradientStyleEnum.DiagonalBackCenter:

        res = new PathGradientBrush(new Point[]
        {
          new Point(r.Left,  r.Top),
          new Point(r.Left,  r.Bottom),
          new Point(r.Right, r.Bottom),
          new Point(r.Right, r.Top)
        });

        res.CenterColor = c0;
        res.SurroundColors = new Color[]{c1, c0, c1,c0};
        return res;

      default:
        return null;
    }
    // Only the four linear cases reach this line, each with the end points set in its case.
    return new LinearGradientBrush(p0, p1, c0, c1);
  }

  /// <summary>
  /// Walks up the parent chain until the named brush attribute has a colour other than Transparent,
  /// or the root is reached. Any exception during the walk, such as a non-SolidBrush value, ends it
  /// silently and returns the last colour read (Transparent if none was read).
  /// </summary>
  Color getParentColor(Style2 style, string name)
  {
    Color res = Color.Transparent;
    try
    {
      while((res = ((SolidBrush)style.GetAttribute(name)).Color).Equals(Color.Transparent))
      {
        if((style = style.GetParent()) == null)
          break;
      }
    }
    catch(Exception)
    {
    }
    return res;
  }

  /// <summary>
  /// A Transparent border borrows a colour from the style chain: the three solid border styles take
  /// ForeColor, the others take BackColor. Returns true only when the border's colour was actually
  /// changed, which tells the caller to set it back to Transparent after painting.
  /// </summary>
  bool applyParentColor(Style2 style, Border2 border)
  {
    if(border.Color.Equals(Color.Transparent))
    {
      Color color = border.Color;
      switch(border.BorderStyle)
      {
        case BorderStyleEnum.Solid:
        case BorderStyleEnum.ThickSolid:
        case BorderStyleEnum.MediumSolid:
          color = getParentColor(style,StyleAttributesEnum.ForeColor.ToString());
          break;
        default:
          color = getParentColor(style,StyleAttributesEnum.BackColor.ToString());
          break;
      }
      // If the lookup also produced Transparent, nothing changes and false is returned, so no
      // restore is needed.
      if(!border.Color.Equals(color))
      {
        border.Color = color;
        return true;
      }
    }
    return false;
  }

  // given a particular style, paint its border.
  public virtual void DrawBorder(Style2 style, Graphics graph, Rectangle bounds)
  {
    // Only the margins are removed first, so the border sits on the same rectangle DrawCell uses.
    // Unlike DrawCell, no parent colour is applied to a Transparent border here.
    System.Drawing.Printing.Margins margins;
    // first indent for the margins
    margins = (System.Drawing.Printing.Margins)
      style.GetAttribute(StyleAttributesEnum.Margins);
    // indent by the margins
    bounds = DeflateRectangle(bounds, margins);
    // paint the border
    Border2 border;
    border = (Border2)
      style.GetAttribute(StyleAttributesEnum.Border);
    border.Draw(graph, bounds);
  }

  // given a particular style, paint the background and content.
  public virtual void DrawCell(Style2 style, Graphics graph, Rectangle bounds, string text, Image graphic)
  {
    // The background is filled over the full bounds before the margins are removed, so the margins
    // take the fill colour and not whatever is underneath.
    Border2 border = (Border2)style.GetAttribute(StyleAttributesEnum.Border);

    if ((bool)style.GetAttribute(StyleAttributesEnum.Opaque))
    {
      Brush solidBrush = null;
      Brush hatchBrush = null;
      GradientStyleEnum gradient = (GradientStyleEnum)
        style.GetAttribute(StyleAttributesEnum.GradientStyle);
      HatchStyleEnum hatch = (HatchStyleEnum)
        style.GetAttribute(StyleAttributesEnum.HatchStyle);
      // A gradient takes priority over a hatch; if the brush helper returns null, for example when
      // BackColor2 is empty, the plain BackColor brush is used.
      if(gradient != GradientStyleEnum.None)
      {
        hatchBrush = getGradientBrush(style,bounds,gradient);
      }
      else hatchBrush = getHatchBrush(style,hatch);
      if(hatchBrush == null)
      {
        // The style's own brush is used here and is not disposed; only brushes built in this
        // method are disposed.
        solidBrush = (Brush) style.GetAttribute(StyleAttributesEnum.BackColor);
        border.FillArea(graph,solidBrush, bounds);
      }
      else
      {
        border.FillArea(graph,hatchBrush, bounds);
        // Built by getGradientBrush or getHatchBrush, so it belongs to this method and is released
        // right after the fill.
        hatchBrush.Dispose();
      }
    }

    System.Drawing.Printing.Margins margins;
    margins = (System.Drawing.Printing.Margins)
      style.GetAttribute(StyleAttributesEnum.Margins);
    // indent by the margins
    bounds = DeflateRectangle(bounds, margins);
    // Must run after the margins are removed and before Draw, so the border is drawn with the
    // borrowed colour.
    bool changed = applyParentColor(style,border);
    // paint the border
    border.Draw(graph, bounds);
    // indent for the border
    if (border.BorderStyle != BorderStyleEnum.None)
      bounds = border.GetInnerRectangle(bounds);
    // Reset after GetInnerRectangle so the interior is measured with the same border state that
    // PaintCell paints.
    if(changed)
    {
      // undo changes
      border.Color = Color.Transparent;
    }

    // indent by the padding
    margins = (System.Drawing.Printing.Margins)
      style.GetAttribute(StyleAttributesEnum.Padding);
    // At this point bounds is the content area, the same result GetContentRectangle returns.
    bounds = DeflateRectangle(bounds, margins);

    // paint the text and graphic
    this.DrawContent(style,graph,bounds,text,graphic);
  }

  public virtual void PaintCell(Style2 style, Graphics graph, Rectangle bounds, string text, Image graphic)
  {
    // NaN means no explicit angle, so the three-argument overload below uses the style's own
    // Rotation attribute.
    PaintCell(style,graph,bounds,text,graphic,double.NaN);
  }

  public virtual void PaintCell(Style2 style, Graphics graph, Rectangle bounds, string text, Image graphic, double angle)
  {
    // A NaN reference point makes the rotation centre default to the middle of the left edge.
    PaintCell(style,graph,bounds,text,graphic,angle, new PointF(float.NaN, float.NaN));
  }

  /// <summary>
  /// Same sequence as DrawCell, but an explicit angle first rotates the whole cell, including
  /// background and border. The graphics state is saved so the caller's transform is restored at
  /// the end.
  /// </summary>
  public virtual void PaintCell(Style2 style, Graphics graph, Rectangle bounds, string text, Image graphic, double angle, PointF angleReference)
  {
    Border2 border = (Border2)style.GetAttribute(StyleAttributesEnum.Border);
    GraphicsState gs = null;
    Matrix ctm = null;
    if(!double.IsNaN(angle))
    {
      gs = graph.Save();
      ctm = graph.Transform.Clone();
      // find the rotation center
      PointF center =
        float.IsNaN(angleReference.X) || float.IsNaN(angleReference.Y)?
        new PointF(bounds.X, bounds.Y + 0.5f * bounds.Height):
        angleReference;
      float fAngle = (float)angle;

      ctm.RotateAt(fAngle, center);
      // Negative angles are normalised for the next test only, e.g. -45 becomes 315; the rotation
      // already applied above uses the original value.
      if(fAngle < 0)
        fAngle += 360;
      // Angles strictly between 90 and 270 get an extra half turn about the cell centre so text is
      // not drawn upside down. For example, 120 degrees ends up drawn as 300.
      if(fAngle > 90 && fAngle < 270)
      {
        PointF c0 = new PointF(bounds.Left + bounds.Width/2, bounds.Top + bounds.Height/2);
        ctm.RotateAt(180f, c0);
      }
      graph.Transform = ctm;
    }

    // Fill, margins, border and padding follow the same order as in DrawCell; see the notes there.
    if ((bool)style.GetAttribute(StyleAttributesEnum.Opaque))
    {
      Brush solidBrush = null;
      Brush hatchBrush = null;
      GradientStyleEnum gradient = (GradientStyleEnum)
        style.GetAttribute(StyleAttributesEnum.GradientStyle);
      HatchStyleEnum hatch = (HatchStyleEnum)
        style.GetAttribute(StyleAttributesEnum.HatchStyle);
      if(gradient != GradientStyleEnum.None)
      {
        hatchBrush = getGradientBrush(style,bounds,gradient);
      }
      else hatchBrush = getHatchBrush(style,hatch);
      if(hatchBrush == null)
      {
        solidBrush = (Brush) style.GetAttribute(StyleAttributesEnum.BackColor);
        border.FillArea(graph,solidBrush, bounds);
      }
      else
      {
        border.FillArea(graph,hatchBrush, bounds);
        hatchBrush.Dispose();
      }
    }

    System.Drawing.Printing.Margins margins;
    margins = (System.Drawing.Printing.Margins)
      style.GetAttribute(StyleAttributesEnum.Margins);
    // indent by the margins
    bounds = DeflateRectangle(bounds, margins);
    // The borrowed border colour is reset below, after GetInnerRectangle, just as in DrawCell.
    bool changed = applyParentColor(style,border);
    // paint the border
    border.Draw(graph, bounds);
    if (border.BorderStyle != BorderStyleEnum.None)
      bounds = border.GetInnerRectangle(bounds);
    if(changed)
    {
      // undo changes
      border.Color = Color.Transparent;
    }

    // indent by the padding
    margins = (System.Drawing.Printing.Margins)
      style.GetAttribute(StyleAttributesEnum.Padding);
    bounds = DeflateRectangle(bounds, margins);

    // paint the text and graphic
    this.DrawContent(style,graph,bounds,text,graphic, double.IsNaN(angle));
    if(ctm != null)
      ctm.Dispose();
    // Restore is done only when a state was saved, i.e. when an angle was given.
    if(gs != null)
      graph.Restore(gs);
  }

  public virtual void PaintCell(Style2 style, Graphics graph, Rectangle bounds, string text)
  {
    // The casts pick the image overload and avoid an ambiguous call with a null argument.
    PaintCell(style,graph,bounds,text,(Image)null);
  }

  public virtual void PaintCell(Style2 style, Graphics graph, Rectangle bounds, Image pic)
  {
    PaintCell(style,graph,bounds,(string)null,pic);
  }

  // given a particular style, return the dimensions of it
  //  if the dimension is passed in as greater than 0, then
  //  its value is used to help calculate the dimensions.
  //     if the width (or height) is greater than 0, then the
  //     height (width) is calculated (necessary for text
  //     calculations)
  public virtual SizeF MeasureContent(Style2 style, Graphics graph,
    SizeF bounds, string text, Image pic)
  {
    // A dimension below 0 or at least 10000 counts as unset and is replaced by the matching
    // DefaultSize component. tempBounds keeps the caller's original size for the Scale case.
    SizeF Return = SizeF.Empty;
    SizeF tempBounds = bounds;

    if(bounds.Height < 0 || bounds.Height >= 10000)
      bounds.Height = this.DefaultSize.Height;
    if(bounds.Width < 0 || bounds.Width >= 10000)
      bounds.Width = this.DefaultSize.Width;
    // first include the margins
    System.Drawing.Printing.Margins margins;
    margins = (System.Drawing.Printing.Margins)
      style.GetAttribute(StyleAttributesEnum.Margins);
    // Margins and padding are added on both sides before any content, so an empty cell measures as
    // just its insets.
    Return.Width += margins.Left + margins.Right;
    Return.Height += margins.Top + margins.Bottom;

    // include the padding
    margins = (System.Drawing.Printing.Margins)
      style.GetAttribute(StyleAttributesEnum.Padding);
    Return.Width += margins.Left + margins.Right;
    Return.Height += margins.Top + margins.Bottom;

    if(text != null && text.Length > 0)
    {
      Font font = (Font) style.GetAttribute(StyleAttributesEnum.Font);
      // Sets the shared DefaultStringFormat for this style and text, and MeasureString below
      // relies on it.
      this.ApplyStringFormat(style,text,graph,font);

      // see if we need to swap our measurements
      RotationEnum rotation = (RotationEnum)
        style.GetAttribute(StyleAttributesEnum.Rotation);
      float temp;
      // For quarter-turn text the layout box is swapped before measuring and the result swapped
      // back, so a 100 wide by 20 high limit is measured as 20 by 100.
      if(rotation == RotationEnum.Rotate90 || rotation == RotationEnum.Rotate270)
      {
        if(rotation == RotationEnum.Rotate90 || rotation == RotationEnum.Rotate270)
        {
          temp = bounds.Height;
          bounds.Height = bounds.Width;
          bounds.Width = temp;
        }
        bounds = graph.MeasureString(text, font, bounds, DefaultStringFormat);
        if(rotation == RotationEnum.Rotate90 || rotation == RotationEnum.Rotate270)
        {
          temp = bounds.Height;
          bounds.Height = bounds.Width;
          bounds.Width = temp;
        }
      }
      else
        bounds = graph.MeasureString(text, font, bounds, DefaultStringFormat);

      // Rounding up keeps fractional text sizes from being cut off when the result is truncated to
      // int by the MeasureWidth and MeasureHeight callers.
      bounds.Width = (float)Math.Ceiling((double)bounds.Width);
      bounds.Height = (float)Math.Ceiling((double)bounds.Height);

      Return.Width += bounds.Width;
      Return.Height += bounds.Height;
    }

    if(pic != null)
    {
      AlignImageEnum alignment = (AlignImageEnum)
        style.GetAttribute(StyleAttributesEnum.AlignImage);
      int spacing = (int)
        style.GetAttribute(StyleAttributesEnum.Spacing);
      // A side image adds its width plus spacing, and raises the height only by how much it is
      // taller than the measured text. With no text, bounds still holds the requested or default
      // size, and that is what it is compared to.
      if(alignment == AlignImageEnum.Left || alignment == AlignImageEnum.Right)
      {
        Return.Width += pic.Width + spacing;
        if(pic.Height > bounds.Height)
          Return.Height += pic.Height - bounds.Height;
      }
      else if(alignment == AlignImageEnum.Top || alignment == AlignImageEnum.Bottom)
      {
        Return.Height += pic.Height + spacing;
        if(pic.Width > bounds.Width)
          Return.Width += pic.Width - bounds.Width;
      }
      else if(alignment == AlignImageEnum.Scale)
      {
        // Scale fits the image into the caller's original size, keeping its aspect ratio. For
        // 100x50 and a 40x40 picture: 100*40 > 50*40, so the width becomes 50*40/40 = 50, giving
        // 50x50. Without text or insets (Return empty) that is the result; otherwise each
        // dimension takes the larger of the two.
        bounds = tempBounds;
        if(bounds.Width * pic.Height > bounds.Height * pic.Width)
          bounds.Width = bounds.Height * pic.Width / pic.Height;
        else bounds.Height = bounds.Width * pic.Height / pic.Width;
        if(Return.IsEmpty)
          Return = bounds;
        else
        {
          if(Return.Width < bounds.Width)
            Return.Width = bounds.Width;
          if(Return.Height < bounds.Height)
            Return.Height = bounds.Height;
        }
      }
    }

    return Return;
  }

  // given a particular style, return the proper width if given a height
  public virtual int MeasureWidth(Style2 style, Graphics graph, int Height, string text, Image pic)
  {
    // A width of -1 counts as unset, so MeasureContent substitutes DefaultSize.Width and only the
    // returned width is used.
    return (int)(MeasureContent(style,graph,new SizeF(-1,Height),text,pic).Width);
  }

  // given a particular style, return the proper width if given nothing.
  public virtual int MeasureWidth(Style2 style, Graphics graph, string text, Image pic)
  {
    return (int)(MeasureContent(style,graph,new SizeF(-1,-1),text,pic).Width);
  }

  // given a particular style, return the proper width if given a height + borders
  public virtual int MeasureWidthWithBorder(Style2 style, Graphics graph, int Height, string text, Image pic)
  {
    // With a border, adds the border's own padding plus its largest radius, capped at the content
    // width so a large radius cannot more than double a narrow cell.
    int Return = MeasureWidth(style, graph, Height, text, pic);
    Border2 border = (Border2)style.GetAttribute(StyleAttributesEnum.Border);
    if(border.BorderStyle != BorderStyleEnum.None)
    {
      System.Drawing.Printing.Margins margins = border.GetPadding();
      int borderWidth = Math.Min(border.GetMaxRadius(), Return);
      Return += margins.Left + margins.Right + borderWidth;
    }

    return Return;
  }

  // given a particular style, return the proper width + borders if given no
  // height.
  public virtual int MeasureWidthWithBorder(Style2 style, Graphics graph, string text, Image pic)
  {
    // Height -1 counts as unset, so DefaultSize.Height is used for the measurement.
    return MeasureWidthWithBorder(style, graph, -1, text, pic);
  }

  // given a particular style, return the proper height if given a width
  public virtual int MeasureHeight(Style2 style, Graphics graph, int width, string text, Image pic)
  {
    // The result is truncated to int, but MeasureContent has already rounded text sizes up.
    return (int)(MeasureContent(style,graph,new SizeF(width,-1),text,pic).Height);
  }

  // given a particular style, return the proper height if given a width + borders
  public virtual int MeasureHeightWithBorder(Style2 style, Graphics graph, int width, string text, Image pic)
  {
    // Same as the width version, except the radius is capped at half the content height, e.g. a
    // radius of 8 on a 10-pixel height adds 5.
    int Return = MeasureHeight(style, graph, width, text, pic);
    Border2 border = (Border2)style.GetAttribute(StyleAttributesEnum.Border);
    if(border.BorderStyle != BorderStyleEnum.None)
    {
      System.Drawing.Printing.Margins margins = border.GetPadding();
      int borderWidth = Math.Min(border.GetMaxRadius(), Return/2);
      Return += margins.Top + margins.Bottom + borderWidth;
    }

    return Return;
  }

  public virtual SizeF MeasureSizeWithBorder(Style2 style, Graphics graph, SizeF bounds, string text, Image pic)
  {
    // Unlike the single-dimension methods, the radius is not capped; it is added twice to the
    // width and once to the height.
    SizeF Return = MeasureContent(style, graph, bounds, text, pic);
    Border2 border = (Border2)style.GetAttribute(StyleAttributesEnum.Border);
    if(border.BorderStyle != BorderStyleEnum.None)
    {
      System.Drawing.Printing.Margins margins = border.GetPadding();
      int borderWidth = border.GetMaxRadius();
      Return.Width += margins.Left + margins.Right + 2*borderWidth;
      Return.Height +=  margins.Top + margins.Bottom + borderWidth;
    }

    return Return;
  }

  // paint the text using the bounds and graphic
  public virtual void DrawContent(Style2 style, Graphics graph,
                         Rectangle bounds, string text, Image pic)
  {
    // Passes rotate=true so the style's Rotation attribute is applied to the text.
    DrawContent(style, graph, bounds, text, pic, true);
  }

  /// <summary>
  /// The image is drawn over the full content rectangle first; the text rectangle is reduced only
  /// when both an image and text are present. An empty or negative rectangle, such as one left
  /// after large margins, draws nothing.
  /// </summary>
  public virtual void DrawContent(Style2 style, Graphics graph,
    Rectangle bounds, string text, Image pic, bool rotate)
  {
    // do I have anything to paint?
    if(bounds.Width <= 0 || bounds.Height <= 0)
      return;
    bool hasPic = (pic != null);
    bool hasText = (text != null && text.Length > 0);
    // neither type of text?
    if(!hasPic && !hasText) return;

    if(hasPic) this.DrawImage(style, graph, bounds, pic);
    // update the text rect accordingly
    if(hasPic && hasText)
      bounds = this.ComputeTextRectangle(style,bounds,pic);
    // paint the text
    if(hasText)
      this.DrawText(style,graph,bounds,text, rotate);
  }

  // draw the image inside the given rectangle
  public virtual void DrawImage(Style2 style, Graphics graph, Rectangle bounds, Image pic)
  {
    // get the image alignment
    AlignImageEnum imageAlignment = (AlignImageEnum)
      style.GetAttribute(StyleAttributesEnum.AlignImage);

    // Stretch and Tile cover the whole rectangle, and Hide draws nothing. The other alignments
    // place the image with ComputeImageRectangle.
    switch(imageAlignment)
    {
      case AlignImageEnum.Stretch:
        graph.DrawImage(pic,bounds);
        break;
      case AlignImageEnum.Tile:
        // The using block disposes the texture brush once the fill is done.
        using (TextureBrush tile = new TextureBrush(pic))
          graph.FillRectangle(tile, bounds);
        break;
      case AlignImageEnum.Hide:
        break;
      default:
        Rectangle image = this.ComputeImageRectangle(style, bounds, pic);
        if (image.Width > 0 && image.Height > 0) {
          // Scale draws the whole image resized into the target. The other alignments copy an
          // unscaled region from the image's top-left corner, sized to the target, so an image
          // larger than the cell is cropped.
          if (imageAlignment == AlignImageEnum.Scale) {
            graph.DrawImage(pic, image);
          } else {
            Rectangle src = new Rectangle(0, 0, image.Width, image.Height);
            graph.DrawImage(pic, image, src, GraphicsUnit.Pixel);
          }
        }
        break;
    }
  }

  public virtual void DrawText(Style2 style, Graphics graph, Rectangle bounds, string text)
  {
    DrawText(style,graph,bounds,text,true);
  }

  public virtual void DrawText(Style2 style, Graphics graph, Rectangle bounds, string text, bool rotate)
  {
    // Zero-length text or an empty rectangle returns before any font or format work. Null text is
    // not handled here; DrawContent filters it out first.
    if (text.Length == 0 || bounds.Width <= 0 || bounds.Height <= 0)
      return;

    Font font = (Font) style.GetAttribute(StyleAttributesEnum.Font);
    Brush foreBrush = (Brush) style.GetAttribute(StyleAttributesEnum.ForeColor);

    // Must run before the vertical check below, which reads the flags this call sets on the shared
    // format.
    ApplyStringFormat(style,text,graph,font);

    // find out what the rotation is
    RotationEnum rotation = rotate?
      (RotationEnum)style.GetAttribute(StyleAttributesEnum.Rotation):
      RotationEnum.Rotate0;

    // swap the rect around if its vertical
    bool vertical = (DefaultStringFormat.FormatFlags & StringFormatFlags.DirectionVertical) != 0;
    // For quarter turns the layout box is swapped about the centre, so the rotated text fills the
    // cell. For bounds (0,0,20,100) the centre is (10,50) and b becomes (-40,40,100,20), which
    // turned 90 degrees covers the original cell.
    if(rotate && rotation != RotationEnum.Rotate0)
    {
      GraphicsState save = graph.Save();
      Matrix ctm = graph.Transform.Clone();
      RectangleF b = (RectangleF) bounds;
      // find the center
      PointF center = new PointF(bounds.X + bounds.Width / 2.0f, bounds.Y + bounds.Height / 2.0f);
      float angle = 0f;
      switch(rotation)
      {
        case RotationEnum.Rotate90:
          angle = 90.0f;
          b.Width = bounds.Height;
          b.X = center.X - b.Width / 2;
          b.Height = bounds.Width;
          b.Y = center.Y - b.Height / 2;
          // Small fixed offsets nudge vertical-direction text for each rotation; they change
          // position only, not the layout size.
          if(vertical) b.Y += 2.0f;
          break;
        case RotationEnum.Rotate180:
          angle = 180.0f;
          if(vertical) b.X -= 3.0f;
          break;
        case RotationEnum.Rotate270:
          angle = 270f;
          b.Width = bounds.Height;
          b.X = center.X - b.Width / 2;
          b.Height = bounds.Width;
          b.Y = center.Y - b.Height / 2;
          if(vertical) {
            b.X -= 1.0f;
            b.Y += 1.0f;
          }
          break;
      }
      ctm.RotateAt(angle, center);
      graph.Transform = ctm;
      graph.DrawString(text, font, foreBrush, b, DefaultStringFormat);
      ctm.Dispose();
      // Restoring the saved state undoes the rotation for whatever the caller draws next.
      graph.Restore(save);
    }
    else {
      // The unrotated path also shifts vertical-direction text left by 2 pixels.
      if(vertical) bounds.X -= 2;
      graph.DrawString(text, font, foreBrush, bounds, DefaultStringFormat);
    }
  }

  void ResetStyleCount()
  {
    // Called whenever a named style is created or any style is removed or cleared, so the next
    // automatic name search starts from Style1 and fills gaps.
    _styleCount=0;
  }

  /// <summary>
  /// Tries "StyleN" from the counter plus one upward until a name is free, then keeps that N. For
  /// example, with Style1 and Style2 taken and the counter at 0, it tries Style1, Style2 and
  /// returns Style3, leaving the counter at 3.
  /// </summary>
  protected virtual string GenerateStyleName()
  {
    int x = _styleCount;
    string name = null;
    do
    {
      x++;
      name = "Style"+x.ToString();
    } while (HasStyle(name));
    _styleCount = x;
    return name;
  }

  protected virtual Rectangle ComputeImageRectangle
    (Style2 style, Rectangle bounds, Image pic)
  {
    // Stretch, Tile and Hide use the whole rectangle. The other alignments start from the image
    // size, capped at the bounds, and are offset into position.
    AlignImageEnum alignment = (AlignImageEnum)
      style.GetAttribute(StyleAttributesEnum.AlignImage);
    switch(alignment)
    {
      case AlignImageEnum.Stretch:
      case AlignImageEnum.Tile:
      case AlignImageEnum.Hide:
        return bounds;
      default: break;
    }
    Rectangle Return = bounds;
    Size size = pic.Size;
    if(size.Width < Return.Width) Return.Width = size.Width;
    if(size.Height < Return.Height) Return.Height = size.Height;
    // The spare vertical and horizontal space; the alignment cases below split or apply it. For a
    // 16x16 image in 100x20 bounds with Left, the offset is (0,2).
    int difference = bounds.Height - Return.Height;
    int horzdif = bounds.Width - Return.Width;
    switch(alignment)
    {
      case AlignImageEnum.Left:
        Return.Offset(0,Half(difference)); break;
      case AlignImageEnum.Top:
        Return.Offset(Half(horzdif),0); break;
      case AlignImageEnum.Right:
        Return.Offset(horzdif,Half(difference)); break;
      case AlignImageEnum.Bottom:
        Return.Offset(Half(horzdif),difference); break;
      case AlignImageEnum.Center:
        Return.Offset(Half(horzdif),Half(difference)); break;
      case AlignImageEnum.Scale:
        // First the capped rectangle is fitted to the image's aspect ratio. If it is still smaller
        // than the bounds in both directions, it is enlarged to fill the width, or the height if
        // filling the width would overflow. For 100x50 bounds and a 40x40 image: 40x40 becomes 100
        // tall, which is over 50, so it is set to 50x50 and centred at x offset 25.
        if(Return.Width * size.Height > Return.Height * size.Width)
          Return.Width = Divide(Return.Height * size.Width,size.Height);
        else Return.Height = Divide(Return.Width * size.Height, size.Width);
        if(Return.Width < bounds.Width && Return.Height < bounds.Height)
        {
          int height = Return.Height;
          Return.Height = bounds.Width * Return.Height / Return.Width;
          if (Return.Height <= bounds.Height) {
            Return.Width = bounds.Width;
          }
          else {
            Return.Width = Return.Width * bounds.Height / height;
            Return.Height = bounds.Height;
          }
        }
        difference = bounds.Height - Return.Height;
        horzdif = bounds.Width - Return.Width;
        Return.Offset(Half(horzdif),Half(difference)); break;
    }
    return Return;
  }

  protected virtual Rectangle ComputeTextRectangle
    (Style2 style, Rectangle bounds, Image pic)
  {
    AlignImageEnum alignment = (AlignImageEnum)
      style.GetAttribute(StyleAttributesEnum.AlignImage);
    // Stretch and Tile images lie under the text, so the text keeps the whole rectangle.
    if(alignment == AlignImageEnum.Stretch || alignment == AlignImageEnum.Tile)
      return bounds;

    int spacing = (int)style.GetAttribute(StyleAttributesEnum.Spacing);
    // The reserved space is the full image size plus spacing, even if the image was shrunk to fit.
    // For example, a 16-pixel image with spacing 2 and Left alignment turns (0,0,100,20) into
    // (18,0,82,20). Right and Bottom only shrink the width or height. Center, Scale and Hide leave
    // the text over the image.
    int horz = pic.Width + spacing;
    int vert = pic.Height + spacing;
    switch(alignment)
    {
      case AlignImageEnum.Left:
        bounds.X += horz; bounds.Width -= horz; break;
      case AlignImageEnum.Top:
        bounds.Y += vert; bounds.Height -= vert; break;
      case AlignImageEnum.Right:
        bounds.Width -= horz; break;
      case AlignImageEnum.Bottom:
        bounds.Height -= vert; break;
    }
    return bounds;
  }

  /// <summary>
  /// Swaps Near and Far and leaves Center unchanged; it is used to mirror alignments for flipped or
  /// quarter-turn text.
  /// </summary>
  StringAlignment OtherAlign(StringAlignment align)
  {
    if(align == StringAlignment.Near)
    {
      align = StringAlignment.Far;
    }
    else if(align == StringAlignment.Far)
    {
      align = StringAlignment.Near;
    }
    return align;
  }

  /// <summary>
  /// Returns the shared static format itself, so its settings hold only until the next
  /// ApplyStringFormat call by any renderer.
  /// </summary>
  internal StringFormat GetStringFormat(Style2 style, string text, Graphics graph, Font font)
  {
    ApplyStringFormat(style,text,graph,font);
    return DefaultStringFormat;
  }

  /// <summary>
  /// Overwrites the static DefaultStringFormat, which every instance shares, with this style's
  /// trimming, wrap, direction, alignment and tab settings. Callers must therefore use the format
  /// immediately after this call.
  /// </summary>
  protected virtual void ApplyStringFormat(Style2 style, string text, Graphics graph, Font font)
  {
    DefaultStringFormat.Trimming = (StringTrimming)style.GetAttribute(StyleAttributesEnum.Trimming);

    // Clearing the flags first stops NoWrap or DirectionVertical from an earlier style carrying
    // over.
    DefaultStringFormat.FormatFlags = 0;
    bool wrap = (bool) style.GetAttribute(StyleAttributesEnum.Wrap);
    if(wrap) DefaultStringFormat.FormatFlags &= ~StringFormatFlags.NoWrap;
    else DefaultStringFormat.FormatFlags |= StringFormatFlags.NoWrap;

    bool vertical = (bool) style.GetAttribute(StyleAttributesEnum.VerticalText);
    if(vertical) DefaultStringFormat.FormatFlags |= StringFormatFlags.DirectionVertical;
    else DefaultStringFormat.FormatFlags &= ~StringFormatFlags.DirectionVertical;

    AlignHorzEnum alignHorz = (AlignHorzEnum)
      style.GetAttribute(StyleAttributesEnum.AlignHorz);
    AlignVertEnum alignVert = (AlignVertEnum)
      style.GetAttribute(StyleAttributesEnum.AlignVert);
    RotationEnum rotation = (RotationEnum)
      style.GetAttribute(StyleAttributesEnum.Rotation);

    switch(rotation)
    {
      case RotationEnum.Rotate0:
      case RotationEnum.Rotate180:
        // Unrotated text maps the horizontal setting to Alignment and the vertical setting to
        // LineAlignment; Justify is drawn as Near. General picks Far for numeric text and Near for
        // other text.
        switch(alignHorz)
        {
          case AlignHorzEnum.Near:
            DefaultStringFormat.Alignment = StringAlignment.Near; break;
          case AlignHorzEnum.Far:
            DefaultStringFormat.Alignment = StringAlignment.Far; break;
          case AlignHorzEnum.Center:
            DefaultStringFormat.Alignment = StringAlignment.Center; break;
          case AlignHorzEnum.Justify:
            DefaultStringFormat.Alignment = StringAlignment.Near; break;
          case AlignHorzEnum.General:
            DefaultStringFormat.Alignment = GetAlignment(style,text); break;
        }
        switch(alignVert)
        {
          case AlignVertEnum.Top:
            DefaultStringFormat.LineAlignment = StringAlignment.Near; break;
          case AlignVertEnum.Center:
            DefaultStringFormat.LineAlignment = StringAlignment.Center; break;
          case AlignVertEnum.Bottom:
            DefaultStringFormat.LineAlignment = StringAlignment.Far; break;
        }
        break;

      case RotationEnum.Rotate90:
      case RotationEnum.Rotate270:
        // For quarter turns the roles swap: the horizontal setting drives LineAlignment, with Near
        // and Far reversed, and the vertical setting drives Alignment. General is reversed once
        // more inside GetAlignment.
        switch(alignHorz)
        {
          case AlignHorzEnum.Near:
            DefaultStringFormat.LineAlignment = StringAlignment.Far; break;
          case AlignHorzEnum.Far:
            DefaultStringFormat.LineAlignment = StringAlignment.Near; break;
          case AlignHorzEnum.Center:
            DefaultStringFormat.LineAlignment = StringAlignment.Center; break;
          case AlignHorzEnum.Justify:
            DefaultStringFormat.LineAlignment = StringAlignment.Far; break;
          case AlignHorzEnum.General:
            DefaultStringFormat.LineAlignment = GetAlignment(style,text); break;
        }
        switch(alignVert)
        {
          case AlignVertEnum.Top:
            DefaultStringFormat.Alignment = StringAlignment.Near; break;
          case AlignVertEnum.Center:
            DefaultStringFormat.Alignment = StringAlignment.Center; break;
          case AlignVertEnum.Bottom:
            DefaultStringFormat.Alignment = StringAlignment.Far; break;
        }
        break;
    }
    // reverse things
    if(vertical)
    {
      StringAlignment swap = DefaultStringFormat.Alignment;
      DefaultStringFormat.Alignment = DefaultStringFormat.LineAlignment;
      DefaultStringFormat.LineAlignment = swap;
    }
    // Half and three-quarter turns mirror both axes. For example, Rotate270 with AlignHorz Near
    // gives LineAlignment Far above, and this flips it back to Near.
    if(rotation == RotationEnum.Rotate180 || rotation == RotationEnum.Rotate270)
    {
      DefaultStringFormat.Alignment = OtherAlign(DefaultStringFormat.Alignment);
      DefaultStringFormat.LineAlignment = OtherAlign(DefaultStringFormat.LineAlignment);
    }

    SizeF size = graph.MeasureString(" ", font);
    // Tab stops are set every eight space widths of the current font.
    DefaultStringFormat.SetTabStops(0,new float[]{8 * size.Width});
  }

  // numbers are aligned far, everything else near
  internal StringAlignment GuessAlignment(string NumText)
  {
    // Any text that Double.TryParse accepts with NumberStyles.Any in the current culture, such as
    // "12.5" or "-3", aligns Far; text such as "abc" or an empty string aligns Near.
    double number;
    if(Double.TryParse(NumText, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out number))
      return StringAlignment.Far;
    else return StringAlignment.Near;
  }

  protected virtual StringAlignment GetAlignment(string NumText)
  {
    return GuessAlignment(NumText);
  }

  protected virtual StringAlignment GetAlignment(Style2 style, string NumText)
  {
    // For quarter turns the guess is mirrored, so numeric text under Rotate90 gets Near, which
    // ApplyStringFormat then assigns to LineAlignment.
    StringAlignment Return = GuessAlignment(NumText);
    RotationEnum rotation = (RotationEnum)
      style.GetAttribute(StyleAttributesEnum.Rotation);
    if(rotation == RotationEnum.Rotate90 || rotation == RotationEnum.Rotate270)
      Return = OtherAlign(Return);
    return Return;
  }

  // shrink a rectangle by the given margins
  public static Rectangle DeflateRectangle(Rectangle rect, System.Drawing.Printing.Margins margins)
  {
    // Margins wider than the rectangle give a negative width or height, which DrawContent and
    // DrawText treat as nothing to draw. For example, (10,10,100,50) with left 2, right 3, top 4
    // and bottom 5 becomes (12,14,95,41).
    rect.X += margins.Left;
    rect.Y += margins.Top;
    rect.Width -= margins.Left + margins.Right;
    rect.Height -= margins.Top + margins.Bottom;
    return rect;
  }

  // ** fields
#pragma warning disable 1591
  protected internal Style2 BaseStyle;
  /// <summary>
  /// Maps names to registered styles; BaseStyle is held separately and is never a key here.
  /// </summary>
  protected internal Hashtable Styles;
  /// <summary>
  /// Stands in for an unset or very large width or height in MeasureContent.
  /// </summary>
  protected internal SizeF DefaultSize;
  /// <summary>
  /// The number used in the last automatically generated style name; zero makes the search start at
  /// Style1.
  /// </summary>
  private int _styleCount;
  /// <summary>
  /// Static, so every StyleRenderer instance uses and overwrites this single format object.
  /// </summary>
  protected internal static StringFormat DefaultStringFormat = new StringFormat();
#pragma warning restore 1591
}
