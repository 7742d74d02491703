using System;
using System.ComponentModel;

namespace C1.Win.FlexReport.Rendering
{
    #region Flex Charts

    /// <summary>Extension methods that compare <see cref="double"/> values within a fixed tolerance.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class DoubleExtensions
    {
        /// <summary>Defines the precision of floating-point comparison operations.</summary>
        internal const double Tolerance = 0.01;

        /// <summary>Performs an equality comparison of two <see cref="double"/> values.</summary>
        /// <param name="v1">Left argument.</param>
        /// <param name="v2">Right argument.</param>
        /// <returns>Result of the '==' operation.</returns>
        public static bool IsEqual(this double v1, double v2)
        {
            // The tolerance is absolute, not relative, so 1000.004 and 1000.012 count as equal,
            // and so do 0.001 and 0.009, whatever their scale.
            return Math.Abs(v1 - v2) <= Tolerance;
        }

        /// <summary>Performs a less-than-or-equal comparison of two <see cref="double"/> values.</summary>
        /// <param name="v1">Left argument.</param>
        /// <param name="v2">Right argument.</param>
        /// <returns>Result of the '&lt;=' operation.</returns>
        public static bool IsLessOrEqual(this double v1, double v2)
        {
            // Values within the tolerance count as equal, so 2.005 is less-or-equal to 2.0 even
            // though it is numerically greater.
            return v1 < v2 || Math.Abs(v1 - v2) <= Tolerance;
        }

        /// <summary>Performs a greater-than-or-equal comparison of two <see cref="double"/> values.</summary>
        /// <param name="v1">Left argument.</param>
        /// <param name="v2">Right argument.</param>
        /// <returns>Result of the '&gt;=' operation.</returns>
        public static bool IsGreaterOrEqual(this double v1, double v2)
        {
            return v1 > v2 || Math.Abs(v1 - v2) <= Tolerance;
        }

        /// <summary>Performs a less-than comparison of two <see cref="double"/> values.</summary>
        /// <param name="v1">Left argument.</param>
        /// <param name="v2">Right argument.</param>
        /// <returns>Result of the '&lt;' operation.</returns>
        public static bool IsLess(this double v1, double v2)
        {
            // Strictly less only when the gap exceeds the tolerance: 1.99 is not less than 2.0,
            // but 1.98 is. This keeps IsLess the exact negation of IsGreaterOrEqual.
            return v1 < v2 && Math.Abs(v1 - v2) > Tolerance;
        }

        /// <summary>Performs a greater-than comparison of two <see cref="double"/> values.</summary>
        /// <param name="v1">Left argument.</param>
        /// <param name="v2">Right argument.</param>
        /// <returns>Result of the '&gt;' operation.</returns>
        public static bool IsGreater(this double v1, double v2)
        {
            // Mirror of IsLess: 2.01 is not greater than 2.0, since a gap of exactly the tolerance
            // still counts as equal.
            return v1 > v2 && Math.Abs(v1 - v2) > Tolerance;
        }
    }
    #endregion
}
