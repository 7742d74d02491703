internal class BitShiftHelpers
{
    internal class BitShifter
    {
        /// <summary>
        /// Each step divides by two and truncates toward zero, so negative values round up; e.g.
        /// (-5, 1) gives -2, not -3 as -5 &gt;&gt; 1 does.
        /// </summary>
        public static int DivideByPowerOfTwo(int value, int power)
        {
            while (power > 0)
            {
                value /= 2;
                power--;
            }
            return value;
        }

        public static int MultiplyByPowerOfTwo(int value, int power)
        {
            // Products beyond int range wrap without a check; power of zero or less returns value
            // unchanged.
            while (power > 0)
            {
                value *= 2;
                power--;
            }
            return value;
        }
    }
}
