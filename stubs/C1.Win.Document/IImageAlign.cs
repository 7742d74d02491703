// Stand-in for the document engine's IImageAlign (C1.Win.Document): the read side of an image
// alignment, which ImageAlign implements and the RTF/DOCX export filter of 005_Export reads.
namespace C1.Win.Document
{
    public interface IImageAlign
    {
        ImageAlignHorzEnum AlignHorz { get; }
        ImageAlignVertEnum AlignVert { get; }
        bool StretchHorz { get; }
        bool StretchVert { get; }
        bool KeepAspectRatio { get; }
    }
}
