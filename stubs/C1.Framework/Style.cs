// Stand-in for C1.Framework.Style: the default font and text brush of an element.
using System.Drawing;

namespace C1.Framework
{
    public class Style
    {
        public Font Font { get; set; }

        public Brush ForeBrush { get; set; }
    }
}
