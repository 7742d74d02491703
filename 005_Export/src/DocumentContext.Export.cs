/// <summary>
/// The piece of DocumentContext that DocumentContext.cs uses and does not hold: the drawing
/// frame that shapes are drawn into, the change notice of the document, and the output step of
/// the export filter.
/// </summary>
internal partial class DocumentContext
{
	private DrawingNode currentFrame;

	/// <summary>
	/// Writes the built document to <paramref name="stream"/> in the format the export filter
	/// chose (RtfFilter.GenerateSection). The stream stays open: the DOCX archive, which closes
	/// the stream it is written to, is built in memory first.
	/// </summary>
	internal void PerformGenerationAction(System.IO.Stream stream, C1.Win.Document.Export.OutputFormat format)
	{
		if (format == C1.Win.Document.Export.OutputFormat.OpenXml)
		{
			var buffer = new System.IO.MemoryStream();
			SaveDocxStream(buffer);
			byte[] bytes = buffer.ToArray();
			stream.Write(bytes, 0, bytes.Length);
		}
		else
			SaveRtfStream(stream);
	}

	/// <summary>Called by the document when it changes under the context.</summary>
	internal void DocumentChanged()
	{
		contentChanged = true;
	}
}
