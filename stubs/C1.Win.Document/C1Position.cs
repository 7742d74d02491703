// Stand-in for the document engine's C1Position (C1.Win.Document): where a render object was placed,
// as RenderObject.Position gives it to the RTF/DOCX export filter of 005_Export.
namespace C1.Win.Document
{
    /// <summary>The box of a placed render object: left, top, width and height.</summary>
    public class C1Position
    {
        public Unit X { get; set; }
        public Unit Y { get; set; }
        public Unit Width { get; set; }
        public Unit Height { get; set; }
    }
}
