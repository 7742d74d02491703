// Stand-in for the document engine's ILine (C1.Win.Document): the read side of a line (a border side or a
// shape outline), which Line implements and the RTF/DOCX export filter of 005_Export reads.
using System.Drawing;

namespace C1.Win.Document
{
    public interface ILine
    {
        double Width { get; }
        Color Color { get; }
        DashStyle Style { get; }
    }
}
