/// <summary>
/// Adds two more border sides, gl and gr, to the shading and border handling it inherits, each with
/// its own width, colour and style. Reading and writing go through the ReadBorderSide and
/// WriteBorderSide overrides: the last two letters of the control word pick the side, and any other
/// side is passed on to the base class. WriteBorders writes the inherited sides first and then
/// brdgl and brdgr. RegisterColors adds both colours to the document context ahead of the base
/// colours. Reset restores the same defaults the constructors set.
/// </summary>
abstract class BorderedFrame: RtfShading
{
    float glWidth;
    float grWidth;
    System.Drawing.Color glColor;
    System.Drawing.Color grColor;
    BorderStyle glStyle;
    BorderStyle grStyle;
    internal BorderedFrame(RtfNode parent):
            base(parent)
    {
        this.Initialize();
    }
    internal BorderedFrame()
    {
        this.Initialize();
    }
    /// <summary>
    /// Shared by both constructors and Reset: zero width, opaque black and no style, so neither
    /// extra side counts as a border until one of these values changes.
    /// </summary>
    void Initialize()
    {
        this.glWidth = 0;
        this.grWidth = 0;
        this.glColor = System.Drawing.Color.FromArgb(255, 0, 0, 0);
        this.grColor = System.Drawing.Color.FromArgb(255, 0, 0, 0);
        this.glStyle = BorderStyle.None;
        this.grStyle = BorderStyle.None;
    }
    public float GlBorderWidth
    {
        get
        {
            return this.glWidth;
        }
        set
        {
            this.glWidth = value;
        }
    }
    public float GrBorderWidth
    {
        get
        {
            return this.grWidth;
        }
        set
        {
            this.grWidth = value;
        }
    }
    public System.Drawing.Color GlBorderColor
    {
        get
        {
            return this.glColor;
        }
        set
        {
            this.glColor = value;
        }
    }
    public System.Drawing.Color GrBorderColor
    {
        get
        {
            return this.grColor;
        }
        set
        {
            this.grColor = value;
        }
    }
    public BorderStyle GlBorderStyle
    {
        get
        {
            return this.glStyle;
        }
        set
        {
            this.glStyle = value;
        }
    }
    public BorderStyle GrBorderStyle
    {
        get
        {
            return this.grStyle;
        }
        set
        {
            this.grStyle = value;
        }
    }
    /// <summary>
    /// A side counts as present when it has a positive width or any style other than None. A styled
    /// side of width 0 still counts here, although WriteBorderSide writes its settings only when
    /// the width is positive.
    /// </summary>
    internal bool HasGlBorder
    {
        get
        {
            return this.GlBorderWidth > 0 || this.GlBorderStyle != BorderStyle.None;
        }
    }
    internal bool HasGrBorder
    {
        get
        {
            return this.GrBorderWidth > 0 || this.GrBorderStyle != BorderStyle.None;
        }
    }
    internal override void ReadBorderSide(RtfReader reader, string keyword)
    {
        // The side comes from the last two characters, so brdgl gives gl. A keyword shorter than
        // two characters makes Substring throw.
        string side = keyword.Substring(keyword.Length - 2);
        if (side == "gl" || side == "gr")
        {
            System.Drawing.Color color;
            float width;
            BorderStyle style;
            // The three out values from ReadBorder are stored together for the chosen side.
            this.ReadBorder(reader, out width, out color, out style);
            if (side.Equals("gl"))
            {
                this.glColor = color;
                this.glWidth = width;
                this.glStyle = style;
            }
            else
            {
                this.grColor = color;
                this.grWidth = width;
                this.grStyle = style;
            }
            return;
        }
        base.ReadBorderSide(reader, keyword);
    }
    internal override void WriteBorderSide(RtfWriter writer, string keyword)
    {
        string side = keyword.Substring(keyword.Length - 2);
        if (side == "gl" || side == "gr")
        {
            float width = 0;
            System.Drawing.Color color = System.Drawing.Color.FromArgb(255, 0, 0, 0);
            BorderStyle style = BorderStyle.None;
            if (side.Equals("gl"))
            {
                color = this.glColor;
                width = this.glWidth;
                style = this.glStyle;
            }
            else
            {
                color = this.grColor;
                width = this.grWidth;
                style = this.grStyle;
            }
            // Only a side with positive width is written with its settings. For a zero-width side,
            // a keyword starting with ts is still written bare and any other keyword is left out,
            // so a side with a style but no width produces no output.
            if (width > 0)
            {
                writer.WriteControlWord(keyword);
                this.WriteBorder(writer, width, color, style);
            }
            else
            {
                if (keyword.StartsWith("ts"))
                {
                    writer.WriteControlWord(keyword);
                }
            }
        }
        else
        {
            base.WriteBorderSide(writer, keyword);
        }
    }
    internal override void WriteBorders(RtfWriter writer)
    {
        // The inherited sides are written first, so brdgl and brdgr always follow them.
        base.WriteBorders(writer);
        this.WriteBorderSide(writer, "brdgl");
        this.WriteBorderSide(writer, "brdgr");
    }
    internal override void Reset()
    {
        base.Reset();
        this.Initialize();
    }
    internal override void RegisterColors(DocumentContext context)
    {
        // Both colours are registered even for a side that has no border.
        context.AddColor(this.glColor);
        context.AddColor(this.grColor);
        base.RegisterColors(context);
    }
    internal override bool HasAnyBorder
    {
        get
        {
            // The inherited sides combined with the same width-or-style test that HasGlBorder and
            // HasGrBorder use.
            if (base.HasAnyBorder || this.GlBorderWidth > 0 || this.GrBorderWidth > 0 || this.GlBorderStyle != BorderStyle.None || this.GrBorderStyle != BorderStyle.None)
            {
                return true;
            }
            return false;
        }
    }
}
