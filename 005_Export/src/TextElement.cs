/*
 * Models a text box element for export that reports ShapeKind.TextBox, with four insets, a text
 * direction and a link to another TextElement. The public constructors chain into one that sizes
 * the box from the text when a dimension is negative. That constructor also sets the insets and
 * direction to the values their DefaultValue attributes name. The two internal owner-only
 * constructors skip all of this, so their insets stay at zero.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

internal class TextElement : RtfShape
{
    private int _LeftIndent;
    private int _TopIndent;
    private int _RightIndent;
    private int _BottomIndent;
    private RtfTextDirection _style;
    private TextElement _tag;

    public TextElement()
        : this(null, null, 0, 0, -1, -1)
    {
    }
    public TextElement(string text)
        : this(null, text, 0, 0, -1, -1)
    {
    }
    public TextElement(string text, int x, int y)
        : this(null, text, x, y, -1, -1)
    {
    }
    public TextElement(string text, int x, int y, int width, int height)
        : this(null, text, x, y, width, height)
    {
    }
    public TextElement(Canvas2 owner, string text, int x, int y, int width, int height)
        : base(owner)
    {
        // Null text is measured as empty. A measured size replaces only a negative dimension:
        // width 2000 with height -1 keeps 2000 and takes the rounded measured height.
        string text0 = (text != null) ? text : string.Empty;
        if (width < 0 || height < 0)
        {
            Font font = new Font("Times New Roman", 10f);
            SizeF size = DocumentContext.MeasureTextSize(text0, font);

            if (width < 0)
                width = (int)Math.Round(size.Width);
            if (height < 0)
                height = (int)Math.Round(size.Height);
        }

        Bounds = new Rectangle(x, y, width, height);

        // These match the DefaultValue attributes on the indent properties; the internal
        // constructors leave all four at zero.
        _LeftIndent = 4500;
        _TopIndent = 2340;
        _RightIndent = 4500;
        _BottomIndent = 2340;

        _style = RtfTextDirection.Horizontal;
    }
    internal TextElement(Canvas2 owner)
        : base(owner)
    {
    }
    internal TextElement(Canvas2 owner, ContentCollection style)
        : base(owner)
    {
        // Sets the base class's Content.
        base.Content = style;
    }
    [DefaultValue(RtfTextDirection.Horizontal)]
    public RtfTextDirection TextDirection
    {
        get
        {
            return _style;
        }
        set
        {
            _style = value;
        }
    }
    [DefaultValue(4500)]
    public int LeftIndent
    {
        get
        {
            return _LeftIndent;
        }
        set
        {
            _LeftIndent = value;
        }
    }
    [DefaultValue(2340)]
    public int TopIndent
    {
        get
        {
            return _TopIndent;
        }
        set
        {
            _TopIndent = value;
        }
    }
    [DefaultValue(4500)]
    public int RightIndent
    {
        get
        {
            return _RightIndent;
        }
        set
        {
            _RightIndent = value;
        }
    }
    [DefaultValue(2340)]
    public int BottomIndent
    {
        get
        {
            return _BottomIndent;
        }
        set
        {
            _BottomIndent = value;
        }
    }
    /// <summary>
    /// Stores the given TextElement reference as is, and null is accepted.
    /// </summary>
    public TextElement Reversed
    {
        get
        {
            return _tag;
        }
        set
        {
            _tag = value;
        }
    }
    internal override ShapeKind Kind
    {
        get
        {
            return ShapeKind.TextBox;
        }
    }
    internal override ElementCategory Category
    {
        get
        {
            return ElementCategory.Default2;
        }
    }
}
