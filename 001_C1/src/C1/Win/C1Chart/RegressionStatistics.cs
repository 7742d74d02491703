using System.ComponentModel;

namespace C1.Win.C1Chart {
    /// <summary>
    /// Statistics of a regression fit.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class RegressionStatistics {
        // Fields:
        // coefficients of regression equation
        internal double[] coeffs;

        // sum of squares due to regression
        internal double ssr;

		// sum of squares due to error
        internal double sse;

		// standard error for the y estimate
        internal double sey;

		// coefficient of determination
        internal double rsq;

		// degrees of freedom
        internal int df;

		// F-observed
        internal double fStatistic;

        /// <summary>
        /// Sum of squares due to regression.
        /// </summary>
        [LocalizedDescription("Gets the sum of squares due to regression.")]
        public double Ssr {
            // Only set when Fit is given a statistics object.
            get { return ssr; }
        }

        /// <summary>
        /// Sum of squares due to error.
        /// </summary>
        [LocalizedDescription("Gets the sum of squares due to error.")]
        public double Sse {
            get { return sse; }
        }

        /// <summary>
        /// Standard error for the y estimate.
        /// </summary>
        [LocalizedDescription("Gets the standard error for the y estimate.")]
        public double Sey {
            get { return sey; }
        }

        /// <summary>
        /// Coefficients of regression equation.
        /// </summary>
        [LocalizedDescription("Gets the coefficients of regression equation.")]
        public double[] Coeffs {
            get { return coeffs; }
        }

        /// <summary>
        /// Degrees of freedom.
        /// </summary>
        [LocalizedDescription("Gets the degrees of freedom.")]
        public int DF {
            // In the fixed-intercept case this is count - terms + 1, because one coefficient is
            // not estimated. Otherwise it is count - terms.
            get { return df; }
        }

        /// <summary>
        /// Coefficient of determination(R-squared).
        /// </summary>
        [LocalizedDescription("Gets the coefficient of determination(R-squared).")]
        public double Rsq {
            get { return rsq; }
        }

        /// <summary>
        /// F-observed(F-statistic) value.
        /// </summary>
        [LocalizedDescription("Gets the F-observed(F-statistic) value.")]
        public double F {
            // Derived from Ssr, Sse and DF. It is infinite or NaN when Sse is zero.
            get { return fStatistic; }
        }

		/// <summary>
        /// Initializes a new instance of the <see cref="RegressionStatistics"/> class.
        /// </summary>
        public RegressionStatistics() {
        }
    }
}
