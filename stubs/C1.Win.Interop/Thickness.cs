// Stand-in for C1.Win.Interop.Thickness: the widths of the four sides of a frame.
namespace C1.Win.Interop
{
    public partial struct Thickness
    {
        public double Left;
        public double Top;
        public double Right;
        public double Bottom;

        public Thickness(double left, double top, double right, double bottom)
        {
            Left = left;
            Top = top;
            Right = right;
            Bottom = bottom;
        }
    }
}
