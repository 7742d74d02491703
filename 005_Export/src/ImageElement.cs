/*
 * Models a picture element for export: it holds an image, fill settings, two alignment ratios
 * clamped to 0..1, four crop amounts and a caption, and reports ShapeKind.PictureFrame. Every
 * public constructor funnels into the owner-and-image constructor, which seeds both ratios at 0.5;
 * the bounds constructor then fills in missing sizes from GetTwipSize. The box-fitting constructor
 * runs that chain first and then overwrites Bounds with its own layout. That layout narrows the
 * box, sizes the image by mode and aligns it, and in Crop mode it turns any overflow into crop
 * amounts.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

internal class ImageElement : RtfShape
{
    private Image _image;
    private FillSettings _format;
    private float _halignRatio;
    private float _valignRatio;
    private float _cropLeft;
    private float _cropTop;
    private float _cropRight;
    private float _cropBottom;
    private string _tag;

    /// <summary>
    /// Negative width and height make the bounds constructor take both from the image's twip size;
    /// with no image they become zero.
    /// </summary>
    public ImageElement()
        : this(null, null, 0, 0, -1, -1)
    {
    }
    public ImageElement(Image image)
        : this(null, image, 0, 0, -1, -1)
    {
    }
    public ImageElement(Image image, int x, int y)
        : this(null, image, x, y, -1, -1)
    {
    }
    public ImageElement(Image image, int x, int y, int width, int height)
        : this(null, image, x, y, width, height)
    {
    }
    public ImageElement(Image image, Rectangle bounds)
        : this(null, image, bounds.X, bounds.Y, bounds.Width, bounds.Height)
    {
    }
    public ImageElement(Image image, Size size, ContentAlignment alignment, ImageSizeMode sizeMode)
        : this(null, image, 0, 0, -1, -1)
    {
        // This twip size at the image's own resolution is the drawn size in Crop mode and the base
        // for scaling in Zoom mode. The size parameter is a struct, so narrowing it below changes
        // only this local copy.
        Size size0 = ImageElement.GetTwipSize(image);
        // For a 1000-wide box this computes 1000 * 0.85 + 0.5 = 850.5, truncated to 850; the
        // height keeps its full value.
        size.Width = (int)(size.Width * .85f + .5f); // Margin = 15%

        // SizeMode
        switch (sizeMode)
        {
            case ImageSizeMode.Normal:
                // Normal stretches the image over the whole narrowed box, so both alignment
                // offsets below come out zero.
                size0 = size;
                break;

            case ImageSizeMode.Zoom:
                // A fractional scale fits the image inside the box keeping its aspect ratio; an
                // image of zero width or height is not handled.
                float k = Math.Min((float)size.Width / size0.Width, (float)size.Height / size0.Height);
                // Example: a 1700x400 image in an 850x800 box gives k = min(0.5, 2) = 0.5, so the
                // image becomes 850x200; the casts truncate.
                size0.Width = (int)(size0.Width * k);
                size0.Height = (int)(size0.Height * k);
                break;

            case ImageSizeMode.Crop:
                // Nothing
                break;
        }

        // Layout
        RectangleF rect = new RectangleF(Point.Empty, size0);

        // Vert
        switch (alignment)
        {
            case ContentAlignment.BottomCenter:
            case ContentAlignment.BottomLeft:
            case ContentAlignment.BottomRight:
                // Alignment moves the rectangle's origin and keeps its size, so X and Y may be
                // negative after this step when the image is larger than the box.
                rect.Y += size.Height - size0.Height;
                break;

            case ContentAlignment.MiddleCenter:
            case ContentAlignment.MiddleLeft:
            case ContentAlignment.MiddleRight:
                // Integer division drops half units; continuing the Zoom example, Y gains (800 -
                // 200) / 2 = 300 and X gains (850 - 850) / 2 = 0.
                rect.Y += (size.Height - size0.Height) / 2;
                break;
        }

        // Horz
        switch (alignment)
        {
            case ContentAlignment.BottomRight:
            case ContentAlignment.MiddleRight:
            case ContentAlignment.TopRight:
                rect.X += size.Width - size0.Width;
                break;

            case ContentAlignment.BottomCenter:
            case ContentAlignment.MiddleCenter:
            case ContentAlignment.TopCenter:
                rect.X += (size.Width - size0.Width) / 2;
                break;
        }

        // Crop
        if (sizeMode == ImageSizeMode.Crop)
        {
            // Crop amounts are only set when the rectangle overflows the box on that side.
            if (rect.Y < 0)
            {
                // Example: a 1200x900 image middle-centred in an 850x800 box starts at X = -175, Y
                // = -50. This step gives CropTop 50 and shrinks the height to 850, so the bottom
                // edge stays where it was.
                CropTop = (float)-rect.Y;
                rect.Height += rect.Y;
                rect.Y = 0f;
            }

            if (rect.X < 0)
            {
                CropLeft = (float)-rect.X;
                rect.Width += rect.X;
                rect.X = 0f;
            }

            // This is tested after the left clip, so Right already reflects the moved origin. In
            // the example, width 1025 ends at 1025 > 850, giving CropRight 175 and width 850; the
            // bottom check likewise gives CropBottom 50 and height 800.
            if (rect.Right > size.Width)
            {
                CropRight = (float)(rect.Right - size.Width);
                rect.Width = size.Width - rect.X;
            }

            if (rect.Bottom > size.Height)
            {
                CropBottom = (float)(rect.Bottom - size.Height);
                rect.Height = size.Height - rect.Y;
            }
        }

        // Rectangle.Round rounds each float coordinate to the nearest integer, and the result
        // replaces the bounds set by the chained constructor.
        Bounds = Rectangle.Round(rect);
    }
    /// <summary>
    /// Missing sizes come from the image at its resolution; a negative size with no image falls
    /// back to 0, so Bounds never gets a negative width or height.
    /// </summary>
    public ImageElement(Canvas2 owner, Image image, int x, int y, int width, int height)
        : this(owner, image)
    {
        if (image != null)
        {
            if (width < 0 || height < 0)
            {
                Size size = ImageElement.GetTwipSize(image);
                if (width < 0)
                    width = size.Width;
                if (height < 0)
                    height = size.Height;
            }
        }

        if (width < 0)
            width = 0;
        if (height < 0)
            height = 0;

        Bounds = new Rectangle(x, y, width, height);
    }
    internal ImageElement(Canvas2 owner, Image image)
        : base(owner)
    {
        _halignRatio = 0.5f;
        _valignRatio = 0.5f;
        _image = image;
    }
    public bool Content
    {
        get
        {
            return _image == null;
        }
    }
    public Image HasFill
    {
        get
        {
            return _image;
        }
        internal set
        {
            _image = value;
        }
    }
    public FillSettings Fill2
    {
        get
        {
            return _format;
        }
        set
        {
            _format = value;
        }
    }
    /// <summary>
    /// The setter clamps, so 1.7 stores 1 and -0.2 stores 0.
    /// </summary>
    public float Hidden
    {
        get
        {
            return _halignRatio;
        }
        set
        {
            _halignRatio = Math.Max(0f, Math.Min(1f, value));
        }
    }
    public float Disabled
    {
        get
        {
            return _valignRatio;
        }
        set
        {
            _valignRatio = Math.Max(0f, Math.Min(1f, value));
        }
    }
    /// <summary>
    /// Crop amounts are stored as given, with no clamping; the box-fitting constructor writes them
    /// only in Crop mode.
    /// </summary>
    public float CropLeft
    {
        get
        {
            return _cropLeft;
        }
        set
        {
            _cropLeft = value;
        }
    }
    public float CropRight
    {
        get
        {
            return _cropRight;
        }
        set
        {
            _cropRight = value;
        }
    }
    public float CropTop
    {
        get
        {
            return _cropTop;
        }
        set
        {
            _cropTop = value;
        }
    }
    public float CropBottom
    {
        get
        {
            return _cropBottom;
        }
        set
        {
            _cropBottom = value;
        }
    }
    /// <summary>
    /// A null caption reads back as an empty string.
    /// </summary>
    public string Caption
    {
        get
        {
            if (_tag == null)
                return string.Empty;
            return _tag;
        }
        set { _tag = value; }
    }
    internal override ShapeKind Kind
    {
        get
        {
            return ShapeKind.PictureFrame;
        }
    }
    internal override ElementCategory Category
    {
        get
        {
            return ElementCategory.Rectangle;
        }
    }

    /// <summary>
    /// Converts pixels to twips (1440 per inch) at the image's resolution, using 96 when a reported
    /// resolution is 0. Example: 200 px at 96 dpi gives 200 * 1440 / 96 = 3000, and at 300 dpi it
    /// gives 960; Math.Round settles fractions.
    /// </summary>
    internal static Size GetTwipSize(Image image)
    {
        float dpiX = image.HorizontalResolution;
        float dpiY = image.VerticalResolution;
        if (dpiX == 0f)
            dpiX = 96f;
        if (dpiY == 0f)
            dpiY = 96f;
        int width = (int)Math.Round(image.Width * 1440 / dpiX);
        int height = (int)Math.Round(image.Height * 1440 / dpiY);
        return new Size(width, height);
    }
}
