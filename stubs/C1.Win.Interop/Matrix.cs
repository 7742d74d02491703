// Stand-in for C1.Win.Interop.Matrix: a 2D affine transform in doubles (x' = x*M11 + y*M21 + OffsetX).
namespace C1.Win.Interop
{
    public partial struct Matrix
    {
        public double M11;
        public double M12;
        public double M21;
        public double M22;
        public double OffsetX;
        public double OffsetY;

        public Matrix(double m11, double m12, double m21, double m22, double offsetX, double offsetY)
        {
            M11 = m11;
            M12 = m12;
            M21 = m21;
            M22 = m22;
            OffsetX = offsetX;
            OffsetY = offsetY;
        }

        public static Matrix Identity
        {
            get { return new Matrix(1, 0, 0, 1, 0, 0); }
        }

        /// <summary>
        /// Returns this transform followed by <paramref name="m"/>.
        /// </summary>
        public Matrix Multiply(Matrix m)
        {
            return new Matrix(
                M11 * m.M11 + M12 * m.M21,
                M11 * m.M12 + M12 * m.M22,
                M21 * m.M11 + M22 * m.M21,
                M21 * m.M12 + M22 * m.M22,
                OffsetX * m.M11 + OffsetY * m.M21 + m.OffsetX,
                OffsetX * m.M12 + OffsetY * m.M22 + m.OffsetY);
        }
    }
}
