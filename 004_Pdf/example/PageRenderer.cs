/*
 * Turns the interpreter's callbacks into GDI+ calls on one Graphics. Paths are mapped through the
 * current transform into GraphicsPath objects and then filled and stroked. Each clip pushes a
 * graphics container that FinishClipping pops. Text is drawn in a generic sans-serif font and also
 * collected in Text, and images are loaded by LoadImage and stretched over the unit square of user
 * space.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;
using C1.Pdf.Reader;
using Matrix = C1.Win.Interop.Matrix;

/// <summary>
/// The caller's subclass of the page interpreter: paints paths, text and images of a page with GDI+.
/// </summary>
internal class PageRenderer : PageContentInterpreter
{
    private readonly Graphics graphics;
    private readonly Stack<GraphicsContainer> clips = new Stack<GraphicsContainer>();
    public readonly StringBuilder Text = new StringBuilder();

    public PageRenderer(PdfPage page, double dpi, Graphics graphics)
        : base(page, dpi, dpi)
    {
        this.graphics = graphics;
    }

    private GraphicsPath ToGraphicsPath(PathBuilder path, FillRule fillRule)
    {
        // EvenOdd maps to GDI+ Alternate filling and NonZero to Winding.
        var result = new GraphicsPath(fillRule == FillRule.EvenOdd ? System.Drawing.Drawing2D.FillMode.Alternate : System.Drawing.Drawing2D.FillMode.Winding);
        Matrix m = GraphicsState.Transform;
        foreach (PathFigure figure in path.Figures)
        {
            var points = new List<PointF>();
            var types = new List<byte>();
            foreach (PathPoint p in figure.Points)
            {
                // Applies the affine transform by hand: x' = x·M11 + y·M21 + OffsetX and y' =
                // x·M12 + y·M22 + OffsetY.
                points.Add(new PointF((float)(p.X * m.M11 + p.Y * m.M21 + m.OffsetX), (float)(p.X * m.M12 + p.Y * m.M22 + m.OffsetY)));
                // The first point of each figure starts a subpath; each later point is a Bezier or
                // a line point according to its Curve flag.
                types.Add((byte)(types.Count == 0 ? PathPointType.Start : p.Curve ? PathPointType.Bezier : PathPointType.Line));
            }
            if (figure.Closed)
                types[types.Count - 1] |= (byte)PathPointType.CloseSubpath;
            // Passing false for connect keeps each figure as a separate subpath.
            result.AddPath(new GraphicsPath(points.ToArray(), types.ToArray()), false);
        }
        return result;
    }

    protected override void PaintPath(PathBuilder path, bool stroke, FillRule? fillRule)
    {
        // A null fill rule means the path is only stroked; NonZero then serves only to build the
        // path.
        using (GraphicsPath gp = ToGraphicsPath(path, fillRule ?? FillRule.NonZero))
        {
            if (fillRule.HasValue)
            {
                using (var brush = new SolidBrush(GraphicsState.FillColor.Color))
                    graphics.FillPath(brush, gp);
            }
            if (stroke)
            {
                // Line width is in user space and is scaled by the absolute value of M11, so at
                // 144 dpi a width of 1 is drawn 2 pixels wide.
                float scale = (float)System.Math.Abs(GraphicsState.Transform.M11);
                using (var pen = new Pen(GraphicsState.StrokeColor.Color, (float)GraphicsState.LineWidth * scale))
                    graphics.DrawPath(pen, gp);
            }
        }
    }

    protected override void ApplyClip(PathBuilder path, FillRule fillRule)
    {
        // The container saves the current clip so FinishClipping can restore it; SetClip then
        // intersects with that clip, so nested clips only narrow.
        clips.Push(graphics.BeginContainer());
        using (GraphicsPath gp = ToGraphicsPath(path, fillRule))
            graphics.SetClip(gp, CombineMode.Intersect);
    }

    protected override void FinishClipping()
    {
        // An end with no open container is ignored.
        if (clips.Count > 0)
            graphics.EndContainer(clips.Pop());
    }

    protected override void ShowText(byte[] text)
    {
        // Code page 1252 turns each byte into one char.
        string s = Encoding.GetEncoding(1252).GetString(text);
        Text.Append(s).Append(' ');
        Matrix m = GetTextMatrix();
        // The size in pixels is the length of the text matrix's y column, so both scaling and
        // rotation of the matrix are taken into account.
        float size = (float)System.Math.Sqrt(m.M21 * m.M21 + m.M22 * m.M22);
        using (var font = new Font(FontFamily.GenericSansSerif, size * 0.9f, GraphicsUnit.Pixel))
        using (var brush = new SolidBrush(GraphicsState.FillColor.Color))
            graphics.DrawString(s, font, brush, (float)m.OffsetX, (float)m.OffsetY - size * 0.8f, StringFormat.GenericTypographic);
        TextState ts = GraphicsState.TextState;
        // Advancing by width × font size × horizontal scale puts the next shown text right after
        // this one.
        GraphicsState.TextState.Advance(MeasureTextWidth(text) * ts.FontSize * ts.HorizontalScale);
    }

    protected override Image CreateImage(int width, int height, Color? fillColor)
    {
        // pixels are set one by one (libgdiplus does not see SetPixel changes after a Graphics has drawn on the bitmap)
        var bitmap = new Bitmap(width, height);
        // The loop condition checks fillColor first, so without a fill colour the new bitmap is
        // returned as it was created.
        for (int y = 0; fillColor.HasValue && y < height; y++)
        {
            for (int x = 0; x < width; x++)
                bitmap.SetPixel(x, y, fillColor.Value);
        }
        return bitmap;
    }

    protected override void DrawImage(PdfDictionary image)
    {
        using (Image bitmap = LoadImage(image))
        {
            if (bitmap == null)
                return;
            // the image fills the unit square of user space, its first row at the top
            Matrix m = GraphicsState.Transform;
            // GDI+ images run top-down while PDF's unit square has y pointing up. Negating the y
            // column and adding it to the offset maps image (0, 0) to user (0, 1) and image (0, 1)
            // to user (0, 0).
            var transform = new System.Drawing.Drawing2D.Matrix((float)m.M11, (float)m.M12, (float)-m.M21, (float)-m.M22, (float)(m.M21 + m.OffsetX), (float)(m.M22 + m.OffsetY));
            var saved = graphics.Save();
            graphics.MultiplyTransform(transform);
            // Nearest-neighbour sampling keeps each image pixel a hard-edged block when it is
            // scaled.
            graphics.InterpolationMode = InterpolationMode.NearestNeighbor;
            graphics.DrawImage(bitmap, new RectangleF(0, 0, 1, 1), new RectangleF(0, 0, bitmap.Width, bitmap.Height), GraphicsUnit.Pixel);
            // Brings back the transform and interpolation mode saved before the image was drawn.
            graphics.Restore(saved);
        }
    }
}
