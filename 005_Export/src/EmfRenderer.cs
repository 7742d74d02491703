using System.Drawing;
using System.Drawing.Imaging;

/// <summary>
/// Puts a metafile into the current drawing frame of a document. The metafile is placed as one
/// picture that fills the frame; its records are not taken apart into separate shapes.
/// </summary>
internal class EmfRenderer
{
	private readonly DocumentContext context;

	public EmfRenderer(DocumentContext context)
	{
		this.context = context;
	}

	/// <summary>Draws the metafile over the frame's area, scaled as the context's shape scale says.</summary>
	public void Render(Metafile metafile, bool e)
	{
		DrawingNode frame = context.CurrentFrame;
		SizeF size = metafile.PhysicalDimension;
		RectangleF bounds = new RectangleF(frame.GroupLeft, frame.GroupTop, frame.GroupRight - frame.GroupLeft, frame.GroupBottom - frame.GroupTop);
		if (bounds.Width <= 0f || bounds.Height <= 0f)
			bounds.Size = new SizeF(size.Width * context.ShapeScaleX, size.Height * context.ShapeScaleY);
		context.DrawImage(metafile, bounds);
	}
}
