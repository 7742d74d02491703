// Stand-in for C1.Win.Interop.Size: a size in double units.
namespace C1.Win.Interop
{
    public partial struct Size
    {
        public double Width;
        public double Height;

        public Size(double width, double height)
        {
            Width = width;
            Height = height;
        }
    }
}
