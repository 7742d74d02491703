// Members the report engine (007_FlexReport) calls on the C1.Win.Interop stand-ins.
using System;
using System.Drawing;

namespace C1.Win.Interop
{
    public static partial class C1Colors
    {
        public static Color Black { get { return Color.Black; } }
        public static Color White { get { return Color.White; } }
        public static Color Red { get { return Color.Red; } }
        public static Color Blue { get { return Color.Blue; } }
        public static Color Transparent { get { return Color.Transparent; } }

        public static Color FromRgb(byte r, byte g, byte b)
        {
            return Color.FromArgb(255, r, g, b);
        }

        /// <summary>A packed 0xRRGGBB value, opaque.</summary>
        public static Color FromRgb(int rgb)
        {
            return Color.FromArgb(255, (rgb >> 16) & 0xFF, (rgb >> 8) & 0xFF, rgb & 0xFF);
        }

        /// <summary>Colours are equal when their ARGB values are (names do not matter).</summary>
        public static bool AreColorsEqual(Color a, Color b)
        {
            return a.ToArgb() == b.ToArgb();
        }

        public static bool IsTransparent(Color c)
        {
            return c.A == 0;
        }

        public static bool IsVisible(Color c)
        {
            return c.A != 0;
        }

        public static bool TryGetColorByName(string name, out Color color)
        {
            color = Color.Empty;
            if (string.IsNullOrEmpty(name))
                return false;
            Color c = Color.FromName(name.Trim());
            if (!c.IsKnownColor)
                return false;
            color = c;
            return true;
        }
    }

    public partial struct Rect
    {
        public static Rect Empty { get { return new Rect(); } }

        public Point Location
        {
            get { return new Point(X, Y); }
        }

        /// <summary>Moves each side outwards by its own amount (negative values move it inwards).</summary>
        public void Inflate(double left, double top, double right, double bottom)
        {
            X -= left;
            Y -= top;
            Width += left + right;
            Height += top + bottom;
        }

        public bool IntersectsWith(Rect r)
        {
            return r.X < X + Width && X < r.X + r.Width && r.Y < Y + Height && Y < r.Y + r.Height;
        }
    }
}
