/// <summary>
/// The piece of DocumentContext that C1.Win.Document.8.cs uses and does not hold: the drawing
/// frame that shapes are drawn into, and the change notice of the document.
/// </summary>
public partial class DocumentContext
{
	private DrawingNode currentFrame;

	/// <summary>Called by the document when it changes under the context.</summary>
	internal void DocumentChanged()
	{
		contentChanged = true;
	}
}
