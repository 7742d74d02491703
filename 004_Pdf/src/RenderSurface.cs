/*
 * Bundles a Graphics and a Bitmap into one value type that exposes both read-only.
 */
using System.Drawing;

internal struct RenderSurface
{
    private Graphics graphics;
    private Bitmap bitmap;

    /// <summary>
    /// Keeps both references as given, with no null checks.
    /// </summary>
    public RenderSurface(Graphics graphics, Bitmap bitmap)
    {
        this.graphics = graphics;
        this.bitmap = bitmap;
    }

    public Graphics Graphics
    {
        get { return graphics; }
    }

    public Bitmap Bitmap
    {
        get { return bitmap; }
    }
}
