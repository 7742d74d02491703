/*
 * Models a self-drawn toolbar button, sized by Measure and painted by Draw. Draw also records the
 * rectangle later used for hit testing and for placing the drop-down menu. Content is an optional
 * image picked from an array by index, text, and an optional 12 px combo arrow on the right. When
 * an image is present, the texts ">" and "<" are neither measured nor drawn, and the image is
 * recoloured to follow the system text colour. OnClick shows the pushed look, raises Clicked and
 * opens DropDownMenu below the button.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

internal class ToolbarButton
{
    private string text = "";

    private System.Drawing.Rectangle bounds = System.Drawing.Rectangle.Empty;
    private System.Drawing.Size measuredSize = System.Drawing.Size.Empty;
    private System.Drawing.Size imageSize = System.Drawing.Size.Empty;
    private bool dropDown = false;
    private System.Drawing.Image[] images = null;
    private bool enabled = true;
    private const int ButtonMargin = 2;
    private const int DropDownWidth = 12;
    private int imageIndex = 0;
    private string toolTip = "";
    private System.Drawing.Point location = System.Drawing.Point.Empty;
    private System.Windows.Forms.ContextMenuStrip dropDownMenu;

    public ToolbarButton(string caption)
    {
        text = caption;
    }
    public ToolbarButton(string caption, bool hasDropDown)
    {
        text = caption;
        dropDown = hasDropDown;
    }
    public ToolbarButton(System.Drawing.Image[] buttonImages, bool hasDropDown)
    {
        images = buttonImages;
        dropDown = hasDropDown;
    }
    /// <summary>
    /// ToolTip文字列
    /// </summary>
    public string ToolTip
    {
        get
        {
            return toolTip;
        }
        set
        {
            toolTip = value;
        }
    }
    public bool Enabled
    {
        get
        {
            return enabled;
        }
        set
        {
            enabled = value;
        }
    }
    // The name the 3D designer hides a button by: the same flag as Enabled, so a hidden button is
    // left out of the toolbar's layout, painting and hit tests (ButtonBounds).
    public bool Visible
    {
        get { return enabled; }
        set { enabled = value; }
    }
    /// <summary>
    /// Null when there are no images or ImageIndex is outside the array; Measure and Draw then lay
    /// out text alone.
    /// </summary>
    private System.Drawing.Image CurrentImage
    {
        get
        {
            if (images != null)
            {
                if (imageIndex >= 0)
                {
                    if (imageIndex < images.Length)
                    {
                        return images[imageIndex];
                    }
                }
            }
            return null;
        }
    }
    public int ImageIndex
    {
        get
        {
            return imageIndex;
        }
        set
        {
            imageIndex = value;
        }
    }
    public System.Drawing.Image[] Images
    {
        get
        {
            return images;
        }
        set
        {
            if (images != value)
            {
                images = value;
            }
        }
    }
    public System.Drawing.Size ImageSize
    {
        get
        {
            return imageSize;
        }
        set
        {
            imageSize = value;
        }
    }
    internal System.Drawing.Size MeasuredSize
    {
        get
        {
            return measuredSize;
        }
    }
    /// <summary>
    /// A disabled (hidden) button reports an empty rectangle, which contains no point. Otherwise
    /// this is whatever rectangle the last Draw was given.
    /// </summary>
    internal System.Drawing.Rectangle ButtonBounds
    {
        get
        {
            return enabled ? bounds : Rectangle.Empty;
        }
    }
    public string Text
    {
        get
        {
            return text;
        }
        set
        {
            text = value;
        }
    }
    internal Point Location
    {
        get
        {
            return location;
        }
        set
        {
            location = value;
        }
    }
    public bool ShowComboButton
    {
        get
        {
            return dropDown;
        }
        set
        {
            dropDown = value;
        }
    }
    public ContextMenuStrip DropDownMenu
    {
        get
        {
            return dropDownMenu;
        }
        set
        {
            dropDownMenu = value;
        }
    }

    public event EventHandler Clicked;

    /// <summary>
    /// Uses the bounds from the last Draw. The pushed look is painted straight onto the sender's
    /// Graphics and lasts until the next repaint. Clicked is then raised and the menu opens at the
    /// button's bottom-left corner.
    /// </summary>
    internal void OnClick(object sender, EventArgs e)
    {
        Control c = sender as Control;
        if (c != null)
        {
            Graphics g = c.CreateGraphics();
            Draw(g, Control.DefaultFont, bounds, ButtonState.Flat | ButtonState.Pushed);
            g.Dispose();
        }
        if (Clicked != null)
        {
            Clicked(this, e);
        }
        if (dropDownMenu != null)
        {
            dropDownMenu.Show(c, new System.Drawing.Point(bounds.Left, bounds.Bottom));
        }
    }

    internal Size Measure(Graphics g, Font font)
    {
        Size size = Size.Empty;
        if (text.Length > 0)
        {
            // Text is measured unless it is an arrow glyph with an image standing in for it.
            if (text != ">" && text != "<" || CurrentImage == null)
            {
                // Text and image each get 4 px padding and sit side by side, with the height
                // taking the larger. Text of 40 by 13 with a 16 by 16 image gives 44 + 20 = 64
                // wide and 20 high, or 76 by 20 with the drop-down.
                size = g.MeasureString(text, font).ToSize();
                size.Width += 4;
                size.Height += 4;
            }
        }
        if (CurrentImage != null)
        {
            // An empty ImageSize means the image's own size.
            Size sizeImage = imageSize.IsEmpty ? CurrentImage.Size : imageSize;

            size.Width += sizeImage.Width + 4;
            if (sizeImage.Height + 4 > size.Height)
            {
                size.Height = sizeImage.Height + 4;
            }
        }
        if (dropDown)
        {
            measuredSize = new Size(size.Width + DropDownWidth, size.Height);
        }
        else
        {
            measuredSize = new Size(size.Width, size.Height);
        }
        return measuredSize;
    }

    /// <summary>
    /// Redraws the image in the system text colour: black is remapped to ControlText, and the pixel
    /// at (3, 1) is taken as background and made transparent. The image must therefore be at least
    /// 4 by 2 pixels. Saving to an in-memory BMP and reloading yields a Bitmap whose pixel can be
    /// read. If ControlText equals the background colour, the low bit of red, green and blue is
    /// flipped so the glyph still differs. With ControlText already black the input is returned
    /// unchanged.
    /// </summary>
    Image DeadColormap(Image image2)
    {
        ColorMap colormap = new ColorMap();
        colormap.OldColor = Color.FromArgb(Color.Black.ToArgb());
        colormap.NewColor = Color.FromArgb(SystemColors.ControlText.ToArgb());

        if (colormap.OldColor != colormap.NewColor)
        {
            using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
            {
                image2.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
                image2 = new Bitmap(ms);
                Rectangle rect = new Rectangle(new Point(0), image2.Size);
                Bitmap org = new Bitmap(rect.Width, rect.Height);
                Graphics g = Graphics.FromImage(org);

                Color basecolor = (image2 as Bitmap).GetPixel(3, 1);

                if (colormap.NewColor == Color.FromArgb(basecolor.ToArgb()))
                {
                    colormap.NewColor = Color.FromArgb(basecolor.ToArgb() ^ 65536 ^ 256 ^ 1);
                }

                System.Drawing.Imaging.ImageAttributes attr = new System.Drawing.Imaging.ImageAttributes();
                attr.SetRemapTable(new ColorMap[] { colormap });
                attr.SetColorKey(basecolor, basecolor);
                g.DrawImage(image2, rect, rect.X, rect.Y, rect.Width, rect.Height, GraphicsUnit.Pixel, attr);
                g.Dispose();
                ms.Close();
                image2 = org;
            }
        }
        return image2;
    }

    internal void Draw(Graphics g, Font font, Rectangle ControlRect, ButtonState state)
    {
        // Bounds are stored before the size check, so even a zero-size layout updates
        // ButtonBounds; such a button draws nothing.
        bounds = ControlRect;
        if (ControlRect.Width <= 0 || ControlRect.Height <= 0)
        {
            return;
        }
        ControlPaint.DrawButton(g, ControlRect, state);
        Rectangle rc = ControlRect;
        Image image = CurrentImage;
        if (image != null)
        {
            Size sizeImage = imageSize.IsEmpty ? image.Size : imageSize;

            // Centres the image when the button is taller than the image plus padding. A 24 px
            // button with a 16 px image gives v = 2, drawing the image at Y + 4 with 4 px above
            // and below.
            int v = 0;
            if (ControlRect.Height > sizeImage.Height + 4)
            {
                v = (ControlRect.Height - sizeImage.Height) / 2 - 2;
            }
            // Only arrow glyphs are recoloured, and only when the system text colour is not black.
            if (text == ">" || text == "<")
            {
                if (SystemColors.ControlText.ToArgb() != Color.Black.ToArgb())
                {
                    image = DeadColormap(CurrentImage);
                }
            }
            g.DrawImage(image, ControlRect.X + 2, ControlRect.Y + 2 + v, sizeImage.Width, sizeImage.Height);
            // The text area starts after the image and its padding and, with a drop-down, ends
            // before the 12 px combo strip at the right edge.
            rc.X += sizeImage.Width + 4;
            rc.Width -= sizeImage.Width + 4;
        }
        if (dropDown)
        {
            rc.Width -= DropDownWidth;
            ControlPaint.DrawComboButton(g, ControlRect.Right - DropDownWidth, ControlRect.Y, DropDownWidth, ControlRect.Height, state);
        }
        if (text.Length > 0)
        {
            if (text != ">" && text != "<" || CurrentImage == null)
            {
                StringFormat sf = new StringFormat();
                sf.Alignment = StringAlignment.Center;
                sf.LineAlignment = StringAlignment.Center;
                g.DrawString(text, font, SystemBrushes.ControlText, rc, sf);
                sf.Dispose();
            }
        }
    }
}
