internal class BitShiftHelpers
{
    internal class BitShifter
    {
        /// <summary>
        /// Each step divides by two and truncates toward zero, so negative values round up; e.g.
        /// (-5, 1) gives -2, not -3 as -5 &gt;&gt; 1 does.
        /// </summary>
        public static int DivideByPowerOfTwo(int a, int b)
        {
            while (b > 0)
            {
                a /= 2;
                b--;
            }
            return a;
        }

        public static int MultiplyByPowerOfTwo(int a, int b)
        {
            // Products beyond int range wrap without a check; b of zero or less returns a
            // unchanged.
            while (b > 0)
            {
                a *= 2;
                b--;
            }
            return a;
        }
    }
}
