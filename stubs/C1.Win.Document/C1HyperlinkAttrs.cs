// Stand-in for the document engine's C1HyperlinkAttrs (C1.Win.Document): how a hyperlink looks in one of
// its states (Style.HyperlinkAttrs, ActiveHyperlinkAttrs, HoverHyperlinkAttrs, VisitedHyperlinkAttrs).
using System.Drawing;

namespace C1.Win.Document
{
    /// <summary>Colours and underline of a hyperlink; an unset Underline means "as the text is".</summary>
    public class C1HyperlinkAttrs
    {
        public Color ForeColor { get; set; } = Color.Blue;
        public Color BackColor { get; set; } = Color.Transparent;
        public bool? Underline { get; set; } = true;
    }
}
