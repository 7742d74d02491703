// Stand-in for C1.Win.Interop.Point: a point in double coordinates.
namespace C1.Win.Interop
{
    public partial struct Point
    {
        public double X;
        public double Y;

        public Point(double x, double y)
        {
            X = x;
            Y = y;
        }

        public static explicit operator Point(System.Drawing.Point p)
        {
            return new Point(p.X, p.Y);
        }
    }
}
