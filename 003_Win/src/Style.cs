/*
 * Keeps named style objects whose attribute values are looked up first in the style itself, then
 * up its parent chain, then in the context's base style. Every change to a style's attributes or
 * parent raises the style's own event and then tells the owning StyleRenderer. Drawing and
 * measuring calls on a style are passed to that context with the style as an argument. Border2
 * owns a brush and per-side padding. It fills the border band as plain rectangles, mitred polygons
 * or rounded outer and inner paths, with corner radii clamped to half the smaller side of the
 * bounds.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using System.Collections;
using System.Drawing.Printing;
using C1.Util.Styles;
using C1.Util.Styles.Borders;

#region --- class Style2 ---

/// <summary>
/// A named set of attribute overrides tied to one StyleRenderer. The attributes it holds are the
/// base style's attributes with values changed for this style, and reads fall through to the parent
/// and then to the base style.
/// </summary>
internal class Style2
{
	internal StyleRenderer Context;
	internal string Name;
	internal Style2 ParentStyle;
	/// <summary>
	/// Holds only this style's own overrides, keyed by attribute name; inherited values are never
	/// copied in here.
	/// </summary>
	internal Hashtable Attributes;

	/// <summary>
	/// The context must be non-null, the name must be non-empty and not already reported by the
	/// context's HasStyle, and any parent must belong to the same context; otherwise an
	/// ArgumentException is thrown.
	/// </summary>
	public Style2(StyleRenderer context, string stylename, Style2 parentStyle)
	{
		if (context == null)
			throw new ArgumentException(LocalizationManager.GetString("Invalid context"));

		if ((stylename == null) || (stylename.Length == 0) || context.HasStyle(stylename))
			throw new ArgumentException(LocalizationManager.GetString("Invalid name"));

		if ((parentStyle != null) && ((object)parentStyle.GetContext() != (object)context))
			throw new ArgumentException(LocalizationManager.GetString("Invalid parent style"));

		Context = context;
		Attributes = new Hashtable();
		Name = stylename;
		ParentStyle = parentStyle;
	}

	#region --- public event handlers ---

	public event StyleChangedEventHandler StyleChanged3;
	#endregion

	#region --- public virtual methods ---
	// Raises the change event and notifies the context
	public virtual void OnChanged(MessageEventArgs e)
	{
		// Handlers on this style run first and the context is notified afterwards, so style-level
		// listeners see the change before the sheet does.
		if (StyleChanged3 != null)
			StyleChanged3(this, e);

		Context.OnStyleChanged(e);

	}

	/// <summary>
	/// Wraps the change in MessageEventArgs with this style as source; name is the attribute name,
	/// or "Parent" or "clear" for structural changes.
	/// </summary>
	public virtual void NotifyChanged(string name, object oldValue, object newValue)
	{
		MessageEventArgs e = new MessageEventArgs(this, name, oldValue, newValue);
		this.OnChanged(e);

	}

	#endregion
	#region --- public methods ---

	public string GetName()
	{
		return Name;
	}

	public Style2 GetParent()
	{
		return ParentStyle;
	}

	public void SetParent(Style2 parentStyle , bool raiseEvent )
	{
		// Setting the same parent again returns without raising an event.
		if (ParentStyle == parentStyle)
			return;

		// The base style is stored as null. That is equivalent, because GetAttribute falls back to
		// the base style once the chain ends. For example, SetParent(base) reports a new value of
		// null.
		if (parentStyle == Context.GetBaseStyle())
			parentStyle = null;

		object oldVal = ParentStyle;
		ParentStyle = parentStyle;

		// With raiseEvent false the parent changes but neither the style's listeners nor the
		// context hear of it.
		if (raiseEvent)
			NotifyChanged("Parent", oldVal, ParentStyle);
	}

	/// <summary>
	/// The default overload always raises the change event.
	/// </summary>
	public void SetParent(Style2 parentStyle)
	{
		SetParent(parentStyle, true);
	}

	public StyleRenderer GetContext()
	{
		return Context;
	}

	// The styles of the sheet whose parent is this style.
	public ArrayList Children
	{
		// Built fresh on each read by scanning every style in the context, so it costs one pass
		// over the sheet. Changing the returned list does not reparent anything.
		get
		{
			ArrayList children = new ArrayList();
			foreach (Style2 style in Context.GetStyleValues())
			{
				if (style.ParentStyle == this)
					children.Add(style);
			}
			return children;
		}
	}

	public void SetAttribute(string attributename, object val)
	{
		// The base style defines which attribute names exist and what type each takes; a name
		// without a base value is rejected.
		object defval = Context.GetBaseStyle().GetAttribute(attributename);
		if (defval == null)
			throw new ArgumentException(LocalizationManager.GetString("Invalid attribute name"));

		// The value's type must equal the base value's type or derive from it. For example, if the
		// default is a Font, a Font is accepted and a string throws. val must be non-null; use
		// RemoveAttribute to drop an override.
		if (!defval.GetType().IsAssignableFrom(val.GetType()))
			throw new ArgumentException(LocalizationManager.GetString("Incompatible attribute value for") + " '" + attributename + "'");

		// get current value and store new one
		object curVal = this.Attributes[attributename];
		// curVal is only this style's own override, null when the value was inherited, so the
		// event's old value may be null even though an inherited value was in effect. The event is
		// raised even when the new value equals the old one.
		this.Attributes[attributename] = val;

		// notify changes to listeners

		NotifyChanged(attributename, curVal, val);
	}

	public void SetAttribute(StyleAttributesEnum attributename, object val)
	{
		this.SetAttribute(attributename.ToString(), val);
	}

	public object GetAttribute(string attributename)
	{

		// A missing key and a stored null both read as null here and fall through to the parent.
		object val = Attributes[attributename];

		if (val != null)
			return val;

		// Recurses up the chain. For example, if A's parent is B and only B sets a value, A
		// returns B's value. A style with no parent reads the base style's table directly.
		if (ParentStyle != null)
			return ParentStyle.GetAttribute(attributename);

		// return default style value...
		return Context.GetBaseStyle().Attributes[attributename];
	}
	public object GetAttribute(StyleAttributesEnum attributename)
	{
		return GetAttribute(attributename.ToString());
	}

	/// <summary>
	/// Checks only this style's own table, so inherited attributes report false.
	/// </summary>
	public bool HasAttribute(string attributename)
	{
		return Attributes.Contains(attributename);
	}

	public bool HasAttribute(StyleAttributesEnum attributename)
	{
		return HasAttribute(attributename.ToString());
	}

	public void RemoveAttribute(string attributename)
	{
		Attributes.Remove(attributename);
		// Raises the event even when the attribute was not set, with both old and new values null.
		NotifyChanged(attributename, null, null);
	}

	public void RemoveAttribute(StyleAttributesEnum attributename)
	{
		RemoveAttribute(attributename.ToString());
	}

	/// <summary>
	/// Raises a single event named "clear" rather than one per removed attribute.
	/// </summary>
	public void ClearAttributes()
	{
		Attributes.Clear();
		NotifyChanged("clear", null, null);
	}

	// makes the style clear of attributes
	// do not raises events
	public void ClearAttributesQuietly()
	{
		// No listener or context hears of this clear.
		Attributes.Clear();
	}

	public ICollection GetAttributeValues()
	{
		return Attributes.Values;
	}

	public int GetAttributeCount()
	{
		return Attributes.Count;
	}

	// Makes a clone of style, including parent reference
	public Style2 Clone()
	{
		// The clone gets an empty name and is built through the private constructor, so it skips
		// the name and HasStyle checks. Hashtable.Clone is shallow, so attribute value objects are
		// shared with this style.
		Style2 clone = new Style2(Context, ParentStyle);
		clone.Attributes = (Hashtable)(Attributes.Clone());

		return clone;
	}

	/// <summary>
	/// Does no validation. It is used only for unnamed copies made by Clone and ResolveAll.
	/// </summary>
	private Style2(StyleRenderer context, Style2 parent)
	{
		Context = context;
		Attributes = new Hashtable();
		Name = "";
		ParentStyle = parent;
	}

	// flatten clone: all the values are taken from the hierarchy

	public Style2 ResolveAll()
	{
		// The result has no parent and one entry for every base-style key, each holding the value
		// GetAttribute resolves through the chain. Its reads therefore never need the hierarchy.
		Style2 clone = new Style2(Context, null);
		foreach (string key in Context.GetBaseStyle().Attributes.Keys)
		{
			// Keys resolving to null are still stored, as null entries.
			clone.Attributes[key] = GetAttribute(key);
		}
		return clone;

	}

	// Copies all sylte attributes except for parent
	public void CopyAttributesTo(Style2 dstStyle)
	{
		// Writes straight into the destination table with no type check and no events. Keys the
		// source lacks are left as they are in the destination.
		if (Attributes.Count > 0)
		{
			foreach (object key in Attributes.Keys)
			{
				dstStyle.Attributes[key] = Attributes[key];
			}
		}
	}
	#endregion

	/// <summary>
	/// Passes the value to the context's Half method and returns its result unchanged.
	/// </summary>
	internal int ScaleValue(int width)
	{
		return Context.Half(width);
	}

	// methods:

	public void DrawText(Graphics graphics, Rectangle bounds, string text)
	{
		// This and the drawing and measuring methods below only forward to the context, passing
		// this style. For example, DrawBackground calls the context's DrawBorder and
		// GetFittedTextWidth calls MeasureHeight.
		this.GetContext().DrawText(this, graphics, bounds, text);
	}

	public void DrawImage(Graphics graphics, Rectangle bounds, Image image)
	{
		this.GetContext().DrawImage(this, graphics, bounds, image);
	}

	public void DrawTextAndImage(Graphics graphics, Rectangle bounds, string text, Image image)
	{
		this.GetContext().DrawContent(this, graphics, bounds, text, image);
	}

	public void DrawTextAndImageWithScale(Graphics graphics, Rectangle bounds, string text, Image image, double rotationAngle)
	{
		this.GetContext().PaintCell(this, graphics, bounds, text, image, rotationAngle);
	}

	public void DrawTextAndImageWithScaleAndOffset(Graphics graphics, Rectangle bounds, string text, Image image, double rotationAngle, PointF center)
	{
		this.GetContext().PaintCell(this, graphics, bounds, text, image, rotationAngle, center);
	}

	public void DrawTextAndImageLayout(Graphics graphics, Rectangle bounds, string text, Image image)
	{
		this.GetContext().PaintCell(this, graphics, bounds, text, image);
	}

	public void DrawBackground(Graphics graphics, Rectangle bounds)
	{
		this.GetContext().DrawBorder(this, graphics, bounds);
	}

	public void DrawContent(Graphics graphics, Rectangle bounds, string text, Image image)
	{
		this.GetContext().DrawCell(this, graphics, bounds, text, image);
	}

	public virtual int MeasureText(Graphics graphics, string text, Image image)
	{
		// The text-only and image-only overloads pass null for the other argument.
		return this.GetContext().MeasureWidthWithBorder(this, graphics, text, image);
	}

	public virtual int MeasureText(Graphics graphics, string text)
	{
		return this.GetContext().MeasureWidthWithBorder(this, graphics, text, null);
	}

	public virtual int MeasureText(Graphics graphics, Image image)
	{
		return this.GetContext().MeasureWidthWithBorder(this, graphics, null, image);
	}

	public virtual int MeasureText(Graphics graphics, int height, string text, Image image)
	{
		return this.GetContext().MeasureWidthWithBorder(this, graphics, height, text, image);
	}

	public virtual int MeasureText(Graphics graphics, int height, string text)
	{
		return this.GetContext().MeasureWidthWithBorder(this, graphics, height, text, null);
	}

	public virtual int MeasureText(Graphics graphics, int height, Image image)
	{
		return this.GetContext().MeasureWidthWithBorder(this, graphics, height, null, image);
	}

	public virtual int MeasureTextLines(Graphics graphics, int height, string text, Image image)
	{
		return this.GetContext().MeasureHeightWithBorder(this, graphics, height, text, image);
	}

	public virtual int MeasureTextLines(Graphics graphics, int height, string text)
	{
		return this.GetContext().MeasureHeightWithBorder(this, graphics, height, text, null);
	}

	public virtual int MeasureTextLines(Graphics graphics, int height, Image image)
	{
		return this.GetContext().MeasureHeightWithBorder(this, graphics, height, null, image);
	}

	public virtual SizeF MeasureTextSize(Graphics graphics, SizeF size, string text, Image image)
	{
		return this.GetContext().MeasureSizeWithBorder(this, graphics, size, text, image);
	}

	public virtual SizeF MeasureTextSize(Graphics graphics, SizeF size, string text)
	{
		return this.GetContext().MeasureSizeWithBorder(this, graphics, size, text, null);
	}

	public virtual SizeF MeasureTextSize(Graphics graphics, SizeF size, Image image)
	{
		return this.GetContext().MeasureSizeWithBorder(this, graphics, size, null, image);
	}

	public virtual int GetTextExtent(Graphics graphics, string text, Image image)
	{
		return this.GetContext().MeasureWidth(this, graphics, text, image);
	}

	public virtual int GetTextExtent(Graphics graphics, int width, string text, Image image)
	{
		return this.GetContext().MeasureWidth(this, graphics, width, text, image);
	}

	public virtual int GetFittedTextWidth(Graphics graphics, int width, string text, Image image)
	{
		return this.GetContext().MeasureHeight(this, graphics, width, text, image);
	}

	public virtual SizeF GetFittedTextSize(Graphics graphics, SizeF size, string text, Image image)
	{
		return this.GetContext().MeasureContent(this, graphics, size, text, image);
	}

	public virtual Rectangle GetContentRectangle(Rectangle bounds)
	{
		return this.GetContext().GetContentRectangle(this, bounds);
	}

	public virtual AlignHorzEnum GetHorizontalAlignment(string text)
	{
		// Only a Far guess maps to Far; Near and Center both become Near.
		if (this.GetContext().GuessAlignment(text) == StringAlignment.Far)
			return AlignHorzEnum.Far;
		else
			return AlignHorzEnum.Near;
	}

	// creates stringFormat
	public StringFormat CreateStringFormat(string text, Graphics graphics, Font font)
	{
		return this.GetContext().GetStringFormat(this, text, graphics, font);
	}

	public override string ToString()
	{
		// Unnamed clones print as "{Style: }".
		return "{Style: " + this.GetName() + "}";
	}
}
#endregion

#region --- class Border2 ---
/// <summary>
/// Draws borders with optional rounded corners.
/// </summary>
internal class Border2 : IDisposable
{
	#region --- protected fields (properties) ---
	/// <summary>
	/// Per-side border widths; they are also how far GetPaddedRectangle insets content.
	/// </summary>
	protected internal Margins Padding = new Margins(0, 0, 0, 0);
	#region --- borders ---
	/// <summary>
	/// The default None makes a parameterless Border2 draw nothing.
	/// </summary>
	protected internal BorderStyleEnum LineStyle = BorderStyleEnum.None;
	/// <summary>
	/// The thickness that Padding currently corresponds to; the Scale setter divides by it when
	/// rescaling the margins.
	/// </summary>
	protected internal int CurrentScale = 1;
	#endregion
	#endregion

	#region --- protected fields ---
	/// <summary>
	/// Owned by the border. Dispose and the Color setter dispose it, including brushes handed to
	/// the constructors.
	/// </summary>
	protected internal Brush Brush;
	// rounded corners
	internal int TopLeftRadius = 0;
	internal int TopRightRadius = 0;
	internal int BottomRightRadius = 0;
	internal int BottomLeftRadius = 0;
	/// <summary>
	/// When true, inner corner arcs keep the outer diameter and are shifted inward by the band
	/// widths; when false, they shrink by twice the band width.
	/// </summary>
	internal bool InnerArcs = false;
	/// <summary>
	/// When false, Draw paints four overlapping rectangles and ignores rounded corners.
	/// </summary>
	internal bool Rectangular = true;
	/// <summary>
	/// A non-empty value enables the gradient corner fill in DrawRoundedCorners when one side has
	/// no border.
	/// </summary>
	internal Color GradientStart = Color.Empty;
	/// <summary>
	/// Stores the thickness as the current scale; each constructor sets Padding itself.
	/// </summary>
	private void Init(BorderStyleEnum borderStyle, Brush brush, int borderThickness)
	{
		this.LineStyle = borderStyle;
		this.Brush = brush;
		this.CurrentScale = borderThickness;
	}
	#endregion

	public virtual void Dispose()
	{
		if (this.Brush != null)
		{
			this.Brush.Dispose();
			this.Brush = null;
		}
	}

	#region --- public constructors ---
	public Border2()
	{
	}

	// Solid with brush
	public Border2(Brush brush, int borderThickness)
	{
		// Brush-taking constructors keep the caller's brush and will dispose it.
		this.Init(BorderStyleEnum.Solid, brush, borderThickness);
		this.Padding = new Margins(borderThickness, borderThickness, borderThickness, borderThickness);
	}

	// Specified style with brush
	public Border2(BorderStyleEnum borderStyle, Brush brush, int borderThickness)
	{
		this.Init(borderStyle, brush, borderThickness);
		this.Padding = new Margins(borderThickness, borderThickness, borderThickness, borderThickness);
	}

	// Solid with brush and margins
	public Border2(Brush brush, int left, int right, int top, int bottom)
	{
		// The margin-taking constructors use scale 1, so a later Scale of 2 doubles every side.
		Init(BorderStyleEnum.Solid, brush, 1);
		this.Padding = new Margins(left, right, top, bottom);
	}

	// Solid with color
	public Border2(Color color, int borderThickness)
	{
		Init(BorderStyleEnum.Solid, new SolidBrush(color), borderThickness);
		this.Padding = new Margins(borderThickness, borderThickness, borderThickness, borderThickness);
	}

	// Specified style with color
	public Border2(BorderStyleEnum borderStyle, Color color, int borderThickness)
	{
		Init(borderStyle, new SolidBrush(color), borderThickness);
		this.Padding = new Margins(borderThickness, borderThickness, borderThickness, borderThickness);
	}

	// Solid with color and margins
	public Border2(Color color, int left, int right, int top, int bottom)
	{
		Init(BorderStyleEnum.Solid, new SolidBrush(color), 1);
		this.Padding = new Margins(left, right, top, bottom);
	}
	#endregion

	#region --- public properties ---
	// Current border style
	public BorderStyleEnum BorderStyle
	{
		get { return this.LineStyle; }
	}

	// Border color -	this color is used to draw borders
	// considers Brush while changing.
	public virtual Color Color
	{
		get
		{
			// Any brush other than a SolidBrush, including a null brush, reports Transparent.
			if (this.Brush is SolidBrush)
				return ((SolidBrush)this.Brush).Color;
			else
				return Color.Transparent;
		}
		set
		{
			// Replaces whatever brush was set, even a non-solid one, with a new SolidBrush.
			if (this.Brush != null)
				this.Brush.Dispose();
			this.Brush = new SolidBrush(value);
		}
	}

	// Uniform border width: every side of the padding gets the value.
	public int Thickness
	{
		// Reads only the left side, so with unequal margins it does not describe the other sides.
		get { return Padding.Left; }
		set
		{
			if (value < 0)
				value = 0;
			Padding = new Margins(value, value, value, value);
			// Scale is kept at 1 for zero thickness so it stays a usable divisor in the Scale
			// setter.
			CurrentScale = (value > 0) ? value : 1;
		}
	}

	// Checks for forbidden value (smaller then 1)
	public virtual int Scale
	{
		get { return this.CurrentScale; }
		set
		{
			// Zero and negative scales become 1. Margins are rescaled only from a nonzero current
			// scale.
			if (value <= 0)
				value = 1;
			
			// Equal values leave the margins untouched.
			if (value != CurrentScale)
			{
				// Recalculate Margins according to border thickness				
				if (CurrentScale != 0)
				{
					// Each side is scaled proportionally, truncating. For example, Left 2 at scale
					// 2 set to 3 gives 2*3/2 = 3, and Left 1 gives 3/2 = 1.
					Padding.Left = Divide(Padding.Left * value, CurrentScale);
					Padding.Right = Divide(Padding.Right * value, CurrentScale);
					Padding.Top = Divide(Padding.Top * value, CurrentScale);
					Padding.Bottom = Divide(Padding.Bottom * value, CurrentScale);
				}
				
				CurrentScale = value;
			}
		}
	}
	// Shrink bounds according to Borders and rounded corners
	public Rectangle GetInnerRectangle(Rectangle bounds)
	{
		// GetPadding returns a copy, so deflating here cannot change the stored margins.
		Margins margin = GetPadding();
		
		Rectangle returnBounds = StyleRenderer.DeflateRectangle(bounds, margin);

		// shrink bounds according to rounded corners
		if (this.HasRoundedCorners && BorderStyle != BorderStyleEnum.Opaque)
		{
			int topLeft, topRight, bottomRight, bottomLeft;
			GetClampedCornerRadii(bounds, out topLeft, out topRight, out bottomRight, out bottomLeft);

			// The corner allowance uses the full radius sideways but half of it vertically. For
			// example, 100x40 bounds with all radii 10 (clamp limit 20) move X by 10 and Y by 5,
			// and shrink the width by 20 and the height by 10.
			int left = Math.Max(topLeft, bottomLeft);
			int right = Math.Max(topRight, bottomRight);
			int top = Math.Max(topLeft, topRight) / 2;
			int bottom = Math.Max(bottomRight, bottomLeft) / 2;

			returnBounds.X += left;
			returnBounds.Y += top;
			returnBounds.Width -= left + right;
			returnBounds.Height -= top + bottom;
		}
		
		return returnBounds;
	}

	// It is not modified with rounded corners
	public Rectangle GetPaddedRectangle(Rectangle bounds)
	{
		Margins margin = GetPadding();
		return StyleRenderer.DeflateRectangle(bounds, margin);
	}

	#endregion // public methods

	// returns true if a brush is assigned
	public virtual bool HasBrush()
	{
		return (this.Brush != null);
	}

	public virtual Margins GetPadding()
	{
		// A clone, so callers such as Draw may clamp the result freely.
		return (Margins)(Padding.Clone());
	}

	#region --- public [virtual]methods ---
	/// <summary>
	/// Draw - draws borders according to Style
	/// </summary>
	/// <param name="graphics">Graphics to draw onto</param>
	/// <param name="bounds">where to draw borders</param>
	public virtual void Draw(Graphics graphics, Rectangle bounds)
	{
		// Nothing is drawn for a None or zero style, a missing brush or an empty rectangle.
		if (LineStyle == 0 || LineStyle == BorderStyleEnum.None)
			return;

		int width = bounds.Width;
		int height = bounds.Height;
		if (this.Brush == null || width <= 0 || height <= 0)
			return;


		// if an Opaque style, switch off antialiasing
		SmoothingMode oldMode = graphics.SmoothingMode;
		// Opaque borders are drawn without antialiasing, and they skip the rounded-corner path.
		if (this.LineStyle == BorderStyleEnum.Opaque)
		{
			if (oldMode != SmoothingMode.None)
				graphics.SmoothingMode = SmoothingMode.None;
		}

		// draw border
		Margins m = this.GetPadding();

		// clamp borders thickness
		if (m.Left > width)
			m.Left = width;
		// Each side is clamped to the bounds. For example, Left 5 on a width of 3 draws 3.
		if (m.Right > width)
			m.Right = width;

		if (m.Top > height)
			m.Top = height;
		if (m.Bottom > height)
			m.Bottom = height;

		// The rectangles cover the full edges, so the corner squares are painted twice.
		if (!Rectangular)
		{
			if (m.Left > 0)
				graphics.FillRectangle(this.Brush, bounds.X, bounds.Y, m.Left, bounds.Height);

			if (m.Top > 0)
				graphics.FillRectangle(this.Brush, bounds.X, bounds.Y, bounds.Width, m.Top);

			if (m.Right > 0)
				graphics.FillRectangle(this.Brush, bounds.X + bounds.Width - m.Right, bounds.Y, m.Right, bounds.Height);

			if (m.Bottom > 0)
				graphics.FillRectangle(this.Brush, bounds.X, bounds.Y + bounds.Height - m.Bottom, bounds.Width, m.Bottom);
		}
		else
		{
			// Rounded drawing runs under a scope that forces antialiasing and restores the
			// previous mode afterwards.
			if (this.HasRoundedCorners && BorderStyle != BorderStyleEnum.Opaque)
			{
				using (new SmoothingModeScope(graphics))
					DrawRoundedCorners(graphics, bounds, m);
			}
			else
			{
				// Each side is a trapezoid whose inner corners are cut diagonally to meet the
				// neighbouring side. When a neighbour has no margin, the side's own thickness is
				// used instead.
				Point[] points = new Point[4];
				int thickness = 0;
				// For example, bounds (0,0,100,50) with Left 4, Top 2 and Bottom 3 give the left
				// band (0,0), (4,2), (4,47), (0,50).
				if (m.Left > 0)
				{
					thickness = m.Left;
					points[0].X = bounds.Left;
					points[0].Y = bounds.Top;
					points[1].X = points[0].X + thickness;
					points[1].Y = points[0].Y;
					if (m.Top > 0)
						points[1].Y += m.Top;
					else
						points[1].Y += thickness;
					points[2].X = points[1].X;
					points[2].Y = bounds.Bottom;
					if (m.Bottom > 0)
						points[2].Y -= m.Bottom;
					else
						points[2].Y -= thickness;
					points[3].X = points[0].X;
					points[3].Y = bounds.Bottom;
					graphics.FillPolygon(this.Brush, points);
				}
				if (m.Top > 0)
				{
					thickness = m.Top;
					points[0].X = bounds.Left;
					points[0].Y = bounds.Top;
					points[1].X = points[0].X;
					if (m.Left > 0)
						points[1].X += m.Left;
					else
						points[1].X += thickness;
					points[1].Y = points[0].Y + thickness;
					points[2].X = bounds.Right;
					if (m.Right > 0)
						points[2].X -= m.Right;
					else
						points[2].X -= thickness;
					points[2].Y = points[1].Y;
					points[3].X = bounds.Right;
					points[3].Y = points[0].Y;
					graphics.FillPolygon(this.Brush, points);
				}
				if (m.Right > 0)
				{
					thickness = m.Right;
					points[0].X = bounds.Right;
					points[0].Y = bounds.Top;
					points[1].X = points[0].X - thickness;
					points[1].Y = points[0].Y;
					if (m.Top > 0)
						points[1].Y += m.Top;
					else
						points[1].Y += thickness;
					points[2].X = points[1].X;
					points[2].Y = bounds.Bottom;
					if (m.Bottom > 0)
						points[2].Y -= m.Bottom;
					else
						points[2].Y -= thickness;
					points[3].X = points[0].X;
					points[3].Y = bounds.Bottom;
					graphics.FillPolygon(this.Brush, points);
				}
				if (m.Bottom > 0)
				{
					thickness = m.Bottom;
					points[0].X = bounds.Left;
					points[0].Y = bounds.Bottom;
					points[1].X = points[0].X;
					if (m.Left > 0)
						points[1].X += m.Left;
					else
						points[1].X += thickness;
					points[1].Y = points[0].Y - thickness;
					points[2].X = bounds.Right;
					if (m.Right > 0)
						points[2].X -= m.Right;
					else
						points[2].X -= thickness;
					points[2].Y = points[1].Y;
					points[3].X = bounds.Right;
					points[3].Y = points[0].Y;
					graphics.FillPolygon(this.Brush, points);
				}
			}

			// Puts back the smoothing mode that the Opaque case switched off.
			if (graphics.SmoothingMode != oldMode)
				graphics.SmoothingMode = oldMode;
		}
	}


	/// <summary>
	/// Builds an outer outline through the corner arcs and an inner outline inset by the band
	/// widths, then fills the area between them. When both the left and right margins are set it
	/// draws a full ring; otherwise it draws only one side column.
	/// </summary>
	private void DrawRoundedCorners(Graphics graphics, Rectangle bounds, Margins m)
	{
		int width = 0;
		int height = 0;

		int topLeft, topRight, bottomRight, bottomLeft;
		// Radii are clamped against the same bounds as the rest of Draw, so large radii cannot
		// exceed half the smaller side.
		GetClampedCornerRadii(bounds, out topLeft, out topRight, out bottomRight, out bottomLeft);

		int diameter, innerWidth, innerHeight;
		float start, angle;

		GraphicsPath outer = new GraphicsPath();
		GraphicsPath inner = new GraphicsPath();

		// Left column
		if (m.Left > 0)
		{
			// bottom left corner
			width = m.Left;
			height = m.Bottom;

			// A corner whose neighbouring side has no margin uses this side's width for both
			// directions.
			if (width == 0)
				width = height;
			if (height == 0)
				height = width;

			diameter = bottomLeft * 2;
			start = 90;
			angle = 90;

			// Without a right column only the lower part of the bottom-left arc is traced (134 to
			// 180 degrees), leaving the path to run along the bottom edge.
			if (m.Right == 0)
			{
				start = 134;
				angle = 46;
			}

			if (diameter > 0)
				outer.AddArc(bounds.Left, bounds.Bottom - diameter, diameter, diameter, start, angle);
			else
				outer.AddLine(bounds.Left, bounds.Bottom, bounds.Left, bounds.Bottom);

			if (InnerArcs)
			{
				if (diameter > 0)
					inner.AddArc(bounds.Left + width, bounds.Bottom - diameter - height, diameter, diameter, start, angle);
				else
					inner.AddLine(bounds.Left + width, bounds.Bottom - height, bounds.Left + width, bounds.Bottom - height);
			}
			else
			{
				// For example, diameter 20 with band 3 gives a 14x14 inner arc; a non-positive
				// size becomes a single point.
				innerWidth = diameter - 2 * width;
				innerHeight = diameter - 2 * height;

				if (innerWidth > 0 && innerHeight > 0)
					inner.AddArc(bounds.Left + width, bounds.Bottom - diameter + height, innerWidth, innerHeight, start, angle);
				else
					inner.AddLine(bounds.Left + width, bounds.Bottom - height, bounds.Left + width, bounds.Bottom - height);
			}


			// top left corner
			width = m.Left;
			height = m.Top;

			if (width == 0)
				width = height;
			if (height == 0)
				height = width;

			// Top corners always use the full 90-degree arc, even when only one column is drawn.
			diameter = topLeft * 2;
			if (diameter > 0)
				outer.AddArc(bounds.Left, bounds.Top, diameter, diameter, 180, 90);
			else
				outer.AddLine(bounds.Left, bounds.Top, bounds.Left, bounds.Top);

			if (InnerArcs)
			{
				if (diameter > 0)
					inner.AddArc(bounds.Left + width, bounds.Top + height, diameter, diameter, 180, 90);
				else
					inner.AddLine(bounds.Left + width, bounds.Top + height, bounds.Left + width, bounds.Top + height);
			}
			else
			{
				innerWidth = diameter - 2 * width;
				innerHeight = diameter - 2 * height;

				if (innerWidth > 0 && innerHeight > 0)
					inner.AddArc(bounds.Left + width, bounds.Top + height, innerWidth, innerHeight, 180, 90);
				else
					inner.AddLine(bounds.Left + width, bounds.Top + height, bounds.Left + width, bounds.Top + height);
			}
		}

		// Right column
		if (m.Right > 0)
		{
			// top right corner
			width = m.Right;
			height = m.Top;

			if (width == 0)
				width = height;
			if (height == 0)
				height = width;

			diameter = topRight * 2;
			start = 270;
			angle = 90;

			// Mirrors the bottom-left case: with no left column only the right part of the
			// top-right arc (314 to 360 degrees) is traced.
			if (m.Left == 0)
			{
				start = 314;
				angle = 46;
			}

			if (diameter > 0)
				outer.AddArc(bounds.Right - diameter, bounds.Top, diameter, diameter, start, angle);
			else
				outer.AddLine(bounds.Right, bounds.Top, bounds.Right, bounds.Top);


			if (InnerArcs)
			{
				if (diameter > 0)
					inner.AddArc(bounds.Right - diameter - width, bounds.Top + height, diameter, diameter, start, angle);
				else
					inner.AddLine(bounds.Right - width, bounds.Top + height, bounds.Right - width, bounds.Top + height);
			}
			else
			{
				innerWidth = diameter - 2 * width;
				innerHeight = diameter - 2 * height;

				if (innerWidth > 0 && innerHeight > 0)
					inner.AddArc(bounds.Right - diameter + width, bounds.Top + height, innerWidth, innerHeight, start, angle);
				else
					inner.AddLine(bounds.Right - width, bounds.Top + height, bounds.Right - width, bounds.Top + height);
			}


			// bottom right corner
			width = m.Right;
			height = m.Bottom;

			if (width == 0)
				width = height;
			if (height == 0)
				height = width;

			diameter = bottomRight * 2;
			if (diameter > 0)
				outer.AddArc(bounds.Right - diameter, bounds.Bottom - diameter, diameter, diameter, 0, 90);
			else
				outer.AddLine(bounds.Right, bounds.Bottom, bounds.Right, bounds.Bottom);

			if (InnerArcs)
			{
				if (diameter > 0)
					inner.AddArc(bounds.Right - diameter - width, bounds.Bottom - diameter - height, diameter, diameter, 0, 90);
				else
					inner.AddLine(bounds.Right - width, bounds.Bottom - height, bounds.Right - width, bounds.Bottom - height);
			}
			else
			{
				innerWidth = diameter - 2 * width;
				innerHeight = diameter - 2 * height;

				if (innerWidth > 0 && innerHeight > 0)
					inner.AddArc(bounds.Right - diameter + width, bounds.Bottom - diameter + height, innerWidth, innerHeight, 0, 90);
				else
					inner.AddLine(bounds.Right - width, bounds.Bottom - height, bounds.Right - width, bounds.Bottom - height);
			}
			// Only the right column is drawn, so the outline is closed along the bottom edge
			// toward the bottom-left radius; height still holds the bottom-right corner's value.
			if (m.Left <= 0)
			{
				// horizontal border - to the left corner
				outer.AddLine(bounds.Right - bottomRight, bounds.Bottom, bounds.Left + bottomLeft, bounds.Bottom);
				// vertical border - to the left corner
				if ((m.Right > bottomLeft) && (!(InnerArcs)))
					outer.AddLine(bounds.Left + bottomLeft, bounds.Bottom, bounds.Left + bottomLeft, bounds.Bottom - bottomLeft);

				// horizontal inner
				if ((width > bottomLeft) && (InnerArcs) && (bottomLeft > 0))
				{
					// The inner edge runs along the bottom, bends through a 45-degree arc of the
					// bottom-left corner and ends at a point that meets the outer line.
					inner.AddLine(bounds.Right - Math.Max(bottomRight, m.Right), bounds.Bottom - height, bounds.Left + bottomLeft + m.Right, bounds.Bottom - height);
					inner.AddArc(bounds.Left + m.Right, bounds.Bottom - height - bottomLeft * 2, bottomLeft * 2, bottomLeft * 2, 90, 45);
					inner.AddLine(bounds.Left + bottomLeft, bounds.Bottom - bottomLeft, bounds.Left + bottomLeft, bounds.Bottom - bottomLeft);
				}
				else
					inner.AddLine(bounds.Right - Math.Max(bottomRight, m.Right), bounds.Bottom - height, bounds.Left + Math.Max(bottomLeft, m.Right), bounds.Bottom - height);
			}
		}
		else
		{
			// horizontal border
			outer.AddLine(bounds.Left + topLeft, bounds.Top, bounds.Right - topRight, bounds.Top);
			// vertical border - to the right corner
			if ((m.Left > topRight) && (!(InnerArcs)))
				outer.AddLine(bounds.Right - topRight, bounds.Top, bounds.Right - topRight, bounds.Top + topRight);

			// horizontal inner
			if ((width > topRight) && (InnerArcs) && (topRight > 0))
			{
				// Only the left column is drawn, so the outlines close along the top edge toward
				// the top-right radius; width and height still hold the top-left corner's values.
				inner.AddLine(bounds.Left + Math.Max(topLeft, m.Left), bounds.Top + height, bounds.Right - topRight - m.Left, bounds.Top + height);
				inner.AddArc(bounds.Right - m.Left - topRight * 2, bounds.Top + height, topRight * 2, topRight * 2, 270, 45);
				inner.AddLine(bounds.Right - topRight, bounds.Top + topRight, bounds.Right - topRight, bounds.Top + topRight);
			}
			else
				inner.AddLine(bounds.Left + Math.Max(topLeft, m.Left), bounds.Top + height, bounds.Right - Math.Max(topRight, m.Left), bounds.Top + height);
		}

		// create path
		if (m.Left == 0 || m.Right == 0)
		{
			// Reversing the inner outline makes it continue from where the outer one ends, so
			// appending it connected gives one closed band shape.
			inner.Reverse();
			outer.AddPath(inner, true);
			graphics.FillPath(this.Brush, outer);

			// add extra fill
			if (m.Left > 0 && !this.GradientStart.IsEmpty && bottomLeft > 0)
				DrawGradientArc(graphics, bounds.Left, bounds.Bottom - bottomLeft * 2, bottomLeft * 2, bottomLeft * 2, 90, 90, m.Left);
			// Like the bottom-left corner for the left column, this paints the top-right corner's
			// full 90-degree arc with a gradient, where the outline traced only part of it.
			if (m.Right > 0 && !this.GradientStart.IsEmpty && topRight > 0)
				DrawGradientArc(graphics, bounds.Right - topRight * 2, bounds.Top, topRight * 2, topRight * 2, 270, 90, m.Right);
		}
		else
		{
			// With both columns present the outlines are two closed figures; GraphicsPath's
			// default alternate fill mode leaves the inner one hollow.
			outer.CloseFigure();
			inner.CloseFigure();
			outer.AddPath(inner, false);

			graphics.FillPath(this.Brush, outer);
		}

		// Both paths are created per call and released here.
		inner.Dispose();
		outer.Dispose();
	}
	public void FillArea(Graphics graphics, Brush brush, Rectangle bounds)
	{
		// Empty bounds paint nothing. The caller's brush is used but not disposed.
		if (bounds.Width > 0 && bounds.Height > 0)
		{
			if (this.HasRoundedCorners && BorderStyle != BorderStyleEnum.Opaque)
			{
				// Rounded fills use the same outline as the border, drawn with antialiasing.
				GraphicsPath path = CreateRoundedPath(bounds);
				using (new SmoothingModeScope(graphics))
					graphics.FillPath(brush, path);
				path.Dispose();
			}
			else
				graphics.FillRectangle(brush, bounds);
		}
	}

	/// <summary>
	/// Arcs run bottom-left, top-left, top-right, bottom-right; GraphicsPath joins them with
	/// straight edges, and FillPath closes the figure. A zero radius adds a point so the square
	/// corner is kept. The caller disposes the path.
	/// </summary>
	internal GraphicsPath CreateRoundedPath(Rectangle bounds)
	{
		int topLeft, topRight, bottomRight, bottomLeft;
		GetClampedCornerRadii(bounds, out topLeft, out topRight, out bottomRight, out bottomLeft);

		GraphicsPath gp = new GraphicsPath();

		// bottom left corner
		if (bottomLeft > 0)
			gp.AddArc(bounds.Left, bounds.Bottom - bottomLeft * 2, bottomLeft * 2, bottomLeft * 2, 90, 90);
		else
			gp.AddLine(bounds.Left, bounds.Bottom, bounds.Left, bounds.Bottom);

		// top left corner
		if (topLeft > 0)
			gp.AddArc(bounds.Left, bounds.Top, topLeft * 2, topLeft * 2, 180, 90);
		else
			gp.AddLine(bounds.Left, bounds.Top, bounds.Left, bounds.Top);

		// top right corner
		if (topRight > 0)
			gp.AddArc(bounds.Right - topRight * 2, bounds.Top, topRight * 2, topRight * 2, 270, 90);
		else
			gp.AddLine(bounds.Right, bounds.Top, bounds.Right, bounds.Top);

		// bottom right corner
		if (bottomRight > 0)
			gp.AddArc(bounds.Right - bottomRight * 2, bounds.Bottom - bottomRight * 2, bottomRight * 2, bottomRight * 2, 0, 90);
		else
			gp.AddLine(bounds.Right, bounds.Bottom, bounds.Right, bounds.Bottom);

		return gp;
	}

	/// <summary>
	/// For example, 30x50 bounds give a limit of 15, so a radius of 20 becomes 15 and a radius of 8
	/// stays 8. Negative radii are not raised.
	/// </summary>
	internal void GetClampedCornerRadii(Rectangle bounds, out int topLeft, out int topRight, out int bottomRight, out int bottomLeft)
	{
		// The corner dimension cannot exceed half of the smaller bound dimension
		int max = Math.Min(bounds.Width, bounds.Height) / 2;
		// Uses integer halving, so 1-pixel bounds clamp every radius to 0.
		topLeft = Math.Min(max, TopLeftRadius);
		topRight = Math.Min(max, TopRightRadius);
		bottomRight = Math.Min(max, BottomRightRadius);
		bottomLeft = Math.Min(max, BottomLeftRadius);
	}

	internal bool HasRoundedCorners
	{
		// Tests the unclamped radii, so it stays true even when the bounds clamp every corner to
		// zero.
		get{ return TopLeftRadius > 0 || TopRightRadius > 0 || BottomRightRadius > 0 || BottomLeftRadius > 0;}
	}

	/// <summary>
	/// Unclamped, so it may exceed what any given bounds allow.
	/// </summary>
	internal int GetMaxRadius()
	{
		return Math.Max( Math.Max(TopLeftRadius, TopRightRadius), Math.Max(BottomRightRadius, BottomLeftRadius) );
	}
	#endregion
	#region --- additional properties: rounded corners

	// Corner radius
	public virtual int TopLeftRadius2
	{
		// The radius properties assign without validation; clamping happens only at draw time.
		get { return TopLeftRadius; }
		set { TopLeftRadius = value; }
	}

	public virtual int TopRightRadius2
	{
		get { return TopRightRadius; }
		set { TopRightRadius = value; }
	}

	public virtual int BottomRightRadius2
	{
		get { return BottomRightRadius; }
		set { BottomRightRadius = value; }
	}

	public virtual int BottomLeftRadius2
	{
		get { return BottomLeftRadius; }
		set { BottomLeftRadius = value; }
	}

	#endregion

	#region --- private methods ---
	internal Color BlendColors(Color color1, Color color2)
	{
		// Per-channel midpoint with integer division, which truncates toward zero. For example, R
		// 10 and 15 give 10 + 5/2 = 12, while 15 and 10 give 15 + (-5)/2 = 13.
		return Color.FromArgb(
			color1.A + (color2.A - color1.A) / 2,
			color1.R + (color2.R - color1.R) / 2,
			color1.G + (color2.G - color1.G) / 2,
			color1.B + (color2.B - color1.B) / 2);
	}

	// Color modification methods

	//  Returns a new Color, which blends the two supplied colors together
	public Color InterpolateColor(Color color1, Color color2, float amount)
	{
		// amount is clamped to 0..1, where 0 returns color1 and 1 returns color2.
		if (amount < 0.0f) amount = 0.0f;
		if (amount > 1.0f) amount = 1;

		// Truncates each channel. For example, R 0 to 255 at 0.5 gives 127.
		return Color.FromArgb(
			(int)(color1.A + (color2.A - color1.A) * amount),
			(int)(color1.R + (color2.R - color1.R) * amount),
			(int)(color1.G + (color2.G - color1.G) * amount),
			(int)(color1.B + (color2.B - color1.B) * amount));
	}

	#endregion
	#region --- pie fill ---
	internal void DrawGradientArc(Graphics graphics, int x, int y, int width, int height, float pieStart, float pieRange, int thickness)
	{
		// w and h are the inner arc size for the non-InnerArcs ring case.
		int w = width - (thickness * 2);
		int h = height - (thickness * 2);

		int max = Math.Min(width, height);
		// The arc is cut into one slice per pixel of the smaller side. For example, 20x20 over 90
		// degrees gives 20 slices of 4.5 degrees.
		float fill = pieRange / max;

		SolidBrush brush = new SolidBrush(GradientStart);
		for (int i = 0; i < max; i++)
		{
			// The colour runs from GradientStart on the first slice to the border Color on the
			// last.
			brush.Color = InterpolateColor(GradientStart, this.Color, (float)i/(float)(max - 1));
			if ((thickness > 0) && (w > 0) && (h > 0))
			{
				GraphicsPath TransparentRoundedGraphicsPath = new GraphicsPath();

				// Each slice starts half a degree early and is half a degree wider, so
				// neighbouring slices overlap and no gaps show between them.
				TransparentRoundedGraphicsPath.AddArc(x, y, width, height, pieStart + fill * i - 0.5f, fill + 0.5f);
				// The reversed outer arc plus the inner arc form one closed slice of the ring.
				TransparentRoundedGraphicsPath.Reverse();

				// With InnerArcs the inner arc keeps the full size and is shifted diagonally by
				// the thickness: left and down for the top-right corner (start above 180), right
				// and up otherwise.
				if (InnerArcs)
				{
					// Out of the control bounds case correction
					if (pieStart > 180)
						TransparentRoundedGraphicsPath.AddArc(x - thickness, y + thickness, width, height, pieStart + fill * i - 0.5f, fill + 0.5f);
					else
						TransparentRoundedGraphicsPath.AddArc(x + thickness, y - thickness, width, height, pieStart + fill * i - 0.5f, fill + 0.5f);
				}
				else
					TransparentRoundedGraphicsPath.AddArc(x + thickness, y + thickness, w, h, pieStart + fill * i - 0.5f, fill + 0.5f);

				// Without a positive thickness and inner size, the branch below paints a full pie
				// slice instead.
				graphics.FillPath(brush, TransparentRoundedGraphicsPath);
				TransparentRoundedGraphicsPath.Dispose();
			}
			else
				graphics.FillPie(brush, (float)x, (float)y, (float)width, (float)height, pieStart + fill * i - 0.5f, fill + 0.5f);
		}

		brush.Dispose();
	}
	#endregion

	#region --- duplicated methods ---
	public int Divide(int a, int b)
	{
		// Integer division truncating toward zero; a zero divisor throws DivideByZeroException.
		return a / b;
	}

	public int ToInt(float a)
	{
		// Truncates toward zero. For example, 2.9 gives 2 and -2.9 gives -2.
		return (int)a;
	}

	public int ToInt(double a)
	{
		return (int)a;
	}
	#endregion

	#region --- protected classes ---
	// Class to enable / disable Antialiasing
	protected internal class SmoothingModeScope : IDisposable
	{
		/// <summary>
		/// Disposing this scope restores the smoothing mode on m_g; the scope is meant for a using
		/// block.
		/// </summary>
		private Graphics m_g;
		private SmoothingMode m_mode = SmoothingMode.AntiAlias;
		private SmoothingModeScope()
		{
		}

		// Assignes antialiasing
		public SmoothingModeScope(Graphics graphics)
		{
			// Records the current mode, then forces AntiAlias if it is not already set.
			m_g = graphics;
			m_mode = graphics.SmoothingMode;
			if (m_mode != SmoothingMode.AntiAlias)
				graphics.SmoothingMode = SmoothingMode.AntiAlias;
		}

		// Sets back the old antialiasing
		public void Dispose()
		{
			// Restores only when the constructor changed the mode, so nested scopes leave
			// AntiAlias in place.
			if (m_mode != SmoothingMode.AntiAlias)
				m_g.SmoothingMode = m_mode;
		}
	}
	#endregion

}
#endregion
