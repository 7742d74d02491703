// Stand-in for C1.Win.Interop.C1Colors: colour helpers over System.Drawing.Color.
using System.Drawing;

namespace C1.Win.Interop
{
    public static partial class C1Colors
    {
        public static Color FromArgb(byte a, byte r, byte g, byte b)
        {
            return Color.FromArgb(a, r, g, b);
        }
    }
}
