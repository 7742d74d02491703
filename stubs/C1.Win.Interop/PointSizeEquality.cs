// Stand-in for the value equality of C1.Win.Interop.Point and Size (the report's chart parts compare them).
namespace C1.Win.Interop
{
    public partial struct Point
    {
        public static bool operator ==(Point a, Point b) => a.X == b.X && a.Y == b.Y;

        public static bool operator !=(Point a, Point b) => !(a == b);

        public override bool Equals(object obj) => obj is Point p && p == this;

        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 31);
    }

    public partial struct Size
    {
        public static bool operator ==(Size a, Size b) => a.Width == b.Width && a.Height == b.Height;

        public static bool operator !=(Size a, Size b) => !(a == b);

        public override bool Equals(object obj) => obj is Size s && s == this;

        public override int GetHashCode() => Width.GetHashCode() ^ (Height.GetHashCode() * 31);
    }
}
