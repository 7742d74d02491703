/*
 * Fits curves to x/y data by least squares and clips polygons against a rectangle. Regression
 * keeps the settings and the last coefficients, and calls RegressionFitter. For exponential, power
 * and logarithmic data, RegressionFitter takes logarithms to turn the problem into a straight
 * line. It builds a design matrix, solves it through the normal equations and LinearSolver or
 * through an orthogonalizing solve, then maps the coefficients back into the form Evaluate reads.
 * Changing any Regression setting clears its fitted flag until Fit runs again. PolygonClipper
 * clips against the four rectangle edges in turn, using two point buffers that swap roles between
 * passes.
 */
using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Chart;

/// <summary>
/// Least-squares curve fitting routines.
/// </summary>
internal class RegressionFitter
{
    /// <summary>
    /// The first five members share their numeric values with Regression.RegressionType2, whose
    /// FitType property casts one enum to the other, so their order must match.
    /// </summary>
    public enum CurveFitType { Polynomial, Exponential, Logarithmic, Power, Fourier };

    public RegressionFitter()
    {
    }

    /// <summary>
    /// Fills one design-matrix row per point with powers of x. Normally the columns are 1, x, x²,
    /// …; with fixedIntercept the constant column is left out and they are x, x², …, because the
    /// intercept is held at a given value and already removed from y. The normal branch writes
    /// column 1 unconditionally, so it needs a matrix at least two columns wide.
    /// </summary>
    static private void BuildPolynomialMatrix(int count, int terms, double[] x, double[,] matrix, bool fixedIntercept)
    {
        for (int row = 0; row < count; row++)
        {
            if (fixedIntercept)
            {
                matrix[row, 0] = x[row];
                if (terms > 1) matrix[row, 1] = x[row] * x[row];
            }
            else
            {
                matrix[row, 0] = 1.0;
                matrix[row, 1] = x[row];
            }
            for (int col = 2; col < terms; col++)
            {
                // Each column is the previous one times x: for x = 2 and terms = 4 the row is 1,
                // 2, 4, 8, or 2, 4, 8, 16 with fixedIntercept.
                matrix[row, col] = x[row] * matrix[row, col - 1];
            }
        }
    }

    /// <summary>
    /// Columns are 1, cos x, sin x, cos 2x, sin 2x, and so on, the same layout Evaluate reads back.
    /// </summary>
    static private void BuildFourierMatrix(int count, int terms, double[] x, double[,] matrix)
    {
        for (int row = 0; row < count; row++)
        {
            matrix[row, 0] = 1.0;
            if (terms > 1) matrix[row, 1] = Math.Cos(x[row]);
            if (terms > 2) matrix[row, 2] = Math.Sin(x[row]);
            for (int col = 3; col < terms; col++)
            {
                // Odd columns take cosines and even ones sines of the same harmonic: column 3
                // gives cos 2x, column 4 sin 2x, column 5 cos 3x.
                int harmonic = (col + 1) / 2;
                if ((col % 2) == 1)
                {
                    matrix[row, col] = Math.Cos((double)harmonic * x[row]);
                }
                else
                {
                    matrix[row, col] = Math.Sin((double)harmonic * x[row]);
                }
            }
        }
    }

    /// <summary>
    /// Linearizes y = a·x^b as ln|y| = ln|a| + b·ln x. The sign of y[0] is required of every y and
    /// is returned so the fitter can restore it on a. Any x ≤ 0, or any y that is zero or of the
    /// other sign, throws. Example: y = -2, -8 gives sign -1 and logY = ln 2, ln 8.
    /// </summary>
    static private double TransformPowerData(int count, double[] x, double[] y, double[] logX, double[] logY)
    {
        double sign = ((y[0] < 0.0) ? -1 : 1);
        for (int i = 0; i < count; i++)
        {
            if (x[i] <= 0.0)
            {
                throw new Exception(LocalizationManager.GetString("Incompatible data: x values should be positive."));
            }
            double value = sign * y[i];
            if (value <= 0.0)
            {
                throw new Exception(LocalizationManager.GetString("Incompatible data: y values must all have the same sign."));
            }
            logX[i] = Math.Log(x[i]);
            logY[i] = Math.Log(value);
        }
        return sign;
    }

    /// <summary>
    /// Here x holds ln x from TransformPowerData, so the solved coefficients are ln|a| and b.
    /// </summary>
    static private void BuildPowerMatrix(int count, double[] x, double[,] matrix)
    {
        for (int row = 0; row < count; row++)
        {
            matrix[row, 0] = 1.0;
            matrix[row, 1] = x[row];
        }
    }
    /// <summary>
    /// Linearizes y = a·e^(b·x) as ln|y| = ln|a| + b·x. x is copied unchanged, and every y must be
    /// nonzero with the sign of y[0], which is returned as the sign of a.
    /// </summary>
    static private double TransformExponentialData(int count, double[] x, double[] y, double[] outX, double[] logY)
    {
        double sign;
        for (int i = 0; i < count; i++)
        {
            outX[i] = x[i];
        }
        sign = ((y[0] < 0.0) ? -1 : 1);
        for (int i = 0; i < count; i++)
        {
            double value = sign * y[i];
            if (value <= 0.0)
            {
                throw new Exception(LocalizationManager.GetString("Incompatible data: for expo fit all Y values must have the same sign"));
            }
            logY[i] = Math.Log(value);
        }
        return sign;
    }

    static private void BuildExponentialMatrix(int count, double[] x, double[,] matrix)
    {
        for (int row = 0; row < count; row++)
        {
            matrix[row, 0] = 1.0;
            matrix[row, 1] = x[row];
        }
    }

    /// <summary>
    /// Keeps y unchanged and replaces x by ln(sign·x), where sign comes from x[0]. Every x must be
    /// nonzero and share that sign, or an exception is thrown. Since ln(sign·x) equals ln|x|,
    /// Evaluate later uses |x|.
    /// </summary>
    static private double TransformLogarithmicData(int count, double[] x, double[] y, double[] logX, double[] outY)
    {
        double sign;
        for (int i = 0; i < count; i++)
        {
            outY[i] = y[i];
        }
        sign = ((x[0] < 0.0) ? -1 : 1);
        for (int i = 0; i < count; i++)
        {
            double value = sign * x[i];
            if (value <= 0.0)
            {
                throw new Exception(LocalizationManager.GetString("Incompatible data: for log fit all Y values must have the same sign"));
            }
            logX[i] = Math.Log(value);
        }
        return sign;
    }

    /// <summary>
    /// The log column comes first and the constant second, so coefficients[0] is the factor on ln x
    /// and coefficients[1] the constant, the order Evaluate uses.
    /// </summary>
    static private void BuildLogarithmicMatrix(int count, double[] x, double[,] matrix)
    {
        for (int row = 0; row < count; row++)
        {
            matrix[row, 0] = x[row];
            matrix[row, 1] = 1.0;
        }
    }

    /// <summary>
    /// Requires at least two points, at least one term and no more terms than points. It then
    /// clears the coefficients and fills the design matrix for the chosen curve type. Power,
    /// exponential and logarithmic matrices always get two columns, whatever terms says.
    /// </summary>
    static private void PrepareDesignMatrix(int count, double[] x, double[] y, int terms, double[] coefficients, double[,] matrix, CurveFitType fitType, bool fixedIntercept)
    {
        if (count < 2)
        {
            throw new Exception(LocalizationManager.GetString("Incompatible data: Less than 2 data points"));
        }
        if (terms < 1)
        {
            throw new Exception(LocalizationManager.GetString("Incompatible data: Less than 1 coefficient in the fit"));
        }
        if (terms > count)
        {
            throw new Exception(LocalizationManager.GetString("Incompatible data: Number of data points less than number of terms"));
        }
        // Only the first terms entries are cleared; with a fixed intercept the caller has already
        // read coefficients[0] before this call.
        for (int i = 0; i < terms; i++)
        {
            coefficients[i] = 0.0;
        }
        switch (fitType)
        {
            case CurveFitType.Polynomial:
                RegressionFitter.BuildPolynomialMatrix(count, terms, x, matrix, fixedIntercept);
                break;
            case CurveFitType.Power:
                RegressionFitter.BuildPowerMatrix(count, x, matrix);
                break;
            case CurveFitType.Exponential:
                RegressionFitter.BuildExponentialMatrix(count, x, matrix);
                break;
            case CurveFitType.Logarithmic:
                RegressionFitter.BuildLogarithmicMatrix(count, x, matrix);
                break;
            case CurveFitType.Fourier:
                RegressionFitter.BuildFourierMatrix(count, terms, x, matrix);
                break;
        }
    }

    /// <summary>
    /// Builds the normal equations: the product of the transposed data matrix with itself
    /// and with the right side vector, the latter stored as the last column.
    /// </summary>
    /// <param name="count">Number of data points</param>
    /// <param name="terms">Number of terms</param>
    /// <param name="matrix">Data matrix</param>
    /// <param name="rightSide">Right side vector</param>
    /// <param name="system">Resulting linear system</param>
    static private void BuildNormalEquations(int count, int terms, double[,] matrix, double[] rightSide, double[,] system)
    {
        double sum;
        for (int j = 0; j < terms; j++)
        {
            sum = 0.0;
            for (int i = 0; i < count; i++)
            {
                // Entry j of the last column is the dot product of design column j with the right
                // side, which gives Aᵀy.
                sum = sum + (rightSide[i] * matrix[i, j]);
            }
            system[j, terms] = sum;
            // AᵀA is symmetric, so only k ≥ j is computed and each sum is written to both mirrored
            // cells.
            for (int k = j; k < terms; k++)
            {
                sum = 0.0;
                for (int i = 0; i < count; i++)
                {
                    sum = sum + (matrix[i, k] * matrix[i, j]);
                }
                system[k, j] = sum;
                system[j, k] = sum;
            }
        }
    }

    /// <summary>
    /// Builds the normal equations, solves them as a linear system and puts the solution to the output array
    /// </summary>
    /// <param name="count">Number of data points</param>
    /// <param name="terms">Number of terms</param>
    /// <param name="matrix">Data matrix</param>
    /// <param name="rightSide">Right side vector</param>
    /// <param name="solution">Array to put the solution to</param>
    static private void SolveNormalEquations(int count, int terms, double[,] matrix, double[] rightSide, double[] solution)
    {
        // Tolerance 0.0 makes only an exactly zero pivot count as no solution.
        double[,] system = new double[terms, terms + 1];
        BuildNormalEquations(count, terms, matrix, rightSide, system);
        if (!LinearSolver.SolveGaussian(system, solution, 0.0))
        {
            throw new Exception(LocalizationManager.GetString("Incompatible data: No solution"));
        }
    }

    /// <summary>
    /// Solves the least-squares problem without forming AᵀA. Each column in turn is made orthogonal
    /// to the earlier ones. Its squared norm and its dot products with the later columns are packed
    /// row by row into an upper-triangular array, and its dot product with the right side goes to
    /// solution. Back substitution on that triangle then yields the coefficients. Returns false for
    /// empty input or when a column becomes exactly zero, meaning it depends linearly on earlier
    /// columns.
    /// </summary>
    private static bool SolveOrthogonal(int count, int terms, double[,] matrix, double[] rightSide, double[] solution)
    {
        if (count <= 0 || terms <= 0)
        {
            return false;
        }
        double[] column = new double[count];
        // The caller's matrix is copied because the orthogonalization overwrites columns.
        double[,] work = new double[count, terms];
        // Packed triangle of terms·(terms+1)/2 entries. For terms = 3 the layout is n0, d01, d02,
        // n1, d12, n2, where n are the squared norms and d the dot products.
        double[] reduced = new double[(terms * (terms + 1)) / 2];
        double value;
        int index;
        bool success;

        for (int i = 0; i < count; i++)
        {
            for (int j = 0; j < terms; j++)
            {
                work[i, j] = matrix[i, j];
            }
        }

        index = -1;
        success = true;

        for (int col = 0; col < terms; col++)
        {
            double norm = 0.0;

            for (int row = 0; row < count; row++)
            {
                value = column[row] = work[row, col];
                norm += value * value;
            }

            if (norm == 0.0)
            {
                success = false;
                break;
            }

            reduced[++index] = norm;
            value = 0.0;

            for (int row = 0; row < count; row++)
            {
                value += column[row] * rightSide[row];
            }

            // The processed columns are mutually orthogonal, so the dot product with the
            // unmodified right side is enough and the right side itself is never reduced.
            solution[col] = value;

            for (int next = col + 1; next < terms; next++)
            {
                value = 0.0;

                for (int row = 0; row < count; row++)
                {
                    value += column[row] * work[row, next];
                }

                reduced[++index] = value;
                // Dividing by the squared norm gives the projection factor; subtracting that
                // multiple of the column removes its component from the later column.
                value /= norm;

                for (int row = 0; row < count; row++)
                {
                    work[row, next] -= column[row] * value;
                }
            }
        }

        // After the loop, index points at the last diagonal entry. Each row k is solved as
        // (solution[k] − Σ reduced[k,j]·solution[j]) / diagonal, and index then moves back to the
        // previous row's diagonal. For terms = 3: k = 2 divides by entry 5 and index becomes 3; k
        // = 1 uses entry 4, divides by 3 and index becomes 0; k = 0 uses entries 1 and 2 and
        // divides by 0.
        if (success)
        {
            int stride = terms + 1;
            int k = terms;
            while (--k >= 0)
            {
                // offset maps column j of row k to its packed position, so j + offset lands on the
                // entries just after the diagonal.
                int offset = index - k;
                double sum = solution[k];

                for (int j = k + 1; j < terms; j++)
                {
                    sum -= reduced[j + offset] * solution[j];
                }

                solution[k] = sum / (double)reduced[index];
                index += k - stride;
            }
        }

        return success;
    }

    /// <summary>
    /// Computes each fitted value as a design-matrix row times the coefficients, still in
    /// linearized form, then the residuals, their sum of squares and the standard error. For
    /// Exponential and Power the linear value is ln|y|, so it is mapped back with scale·e^value,
    /// scale being the sign found by the transform; other types use the linear value directly. For
    /// a fixed-intercept polynomial the row has no constant column, so y here must already have the
    /// intercept removed.
    /// </summary>
    static private void ComputeResiduals(int count, int terms, double scale, double[] y, double[] coefficients, double[,] matrix, double[] fitted, double[] residuals, ref double standardError, ref double sumSquares, CurveFitType fitType)
    {
        double sum = 0.0;
        for (int row = 0; row < count; row++)
        {
            fitted[row] = 0.0;
            for (int col = 0; col < terms; col++)
            {
                fitted[row] += coefficients[col] * matrix[row, col];
            }
            if (fitType != CurveFitType.Exponential)
            {
                if (fitType == CurveFitType.Power)
                {
                    fitted[row] = scale * Math.Exp(fitted[row]);
                }
            }
            else
            {
                fitted[row] = scale * Math.Exp(fitted[row]);
            }
            residuals[row] = y[row] - fitted[row];
            sum += residuals[row] * residuals[row];
        }
        sumSquares = sum;
        // With as many terms as points no degrees of freedom are left, so the standard error is
        // set to zero instead of dividing by zero. Otherwise it is √(SSE/(count − terms)): SSE 12
        // with 5 points and 2 terms gives √4 = 2.
        if (count == terms)
        {
            standardError = 0.0;
        }
        else
        {
            standardError = Math.Sqrt(sum / (double)(count - terms));
        }
    }

    /// <summary>
    /// Passes no fitted or residual arrays, so no statistics are computed, and always solves
    /// through the normal equations.
    /// </summary>
    static public void Fit(int count, double[] x, double[] y, int terms, double[] coefficients, CurveFitType fitType, bool fixedIntercept)
    {
        double standardError = 0.0, sumSquares = 0.0;
        RegressionFitter.FitWithStatistics(count, x, y, terms, coefficients, fitType, null, null, ref standardError, ref sumSquares, fixedIntercept, false);
    }

    /// <summary>
    /// Drives one fit. Exponential, logarithmic and power curves are forced to two terms and
    /// linearized into new arrays, and a fixed-intercept polynomial drops the constant column. The
    /// design matrix is then built and solved, and residuals are computed when both output arrays
    /// are given. Finally the solved coefficients are turned back into the form Evaluate expects.
    /// scale carries the transform's sign or the fixed intercept between these steps.
    /// </summary>
    static public void FitWithStatistics(int count, double[] x, double[] y, int terms, double[] coefficients, CurveFitType fitType, double[] fitted, double[] residuals, ref double standardError, ref double sumSquares, bool fixedIntercept, bool orthogonal)
    {
        double scale = 0.0;
        double[] fitX = x;
        double[] fitY = y;
        if (fitType == CurveFitType.Exponential || fitType == CurveFitType.Logarithmic || fitType == CurveFitType.Power)
        {
            terms = 2;
            fitX = new double[count];
            fitY = new double[count];
            switch (fitType)
            {
                case CurveFitType.Power:
                    scale = RegressionFitter.TransformPowerData(count, x, y, fitX, fitY);
                    break;
                case CurveFitType.Exponential:
                    scale = RegressionFitter.TransformExponentialData(count, x, y, fitX, fitY);
                    break;
                case CurveFitType.Logarithmic:
                    scale = RegressionFitter.TransformLogarithmicData(count, x, y, fitX, fitY);
                    break;
            }
        }

        if (fixedIntercept && fitType == CurveFitType.Polynomial)
        {
            // The caller puts the fixed intercept in coefficients[0], and it must be read here,
            // before PrepareDesignMatrix clears the array. One fewer term is solved because the
            // constant column is left out.
            scale = coefficients[0];
            terms--;
        }

        double[,] matrix = new double[count, terms];
        RegressionFitter.PrepareDesignMatrix(count, fitX, fitY, terms, coefficients, matrix, fitType, fixedIntercept);
        if (orthogonal)
        {
            if (!RegressionFitter.SolveOrthogonal(count, terms, matrix, fitY, coefficients))
            {
                throw new Exception(LocalizationManager.GetString("Incompatible data: No solution"));
            }
        }
        else
        {
            RegressionFitter.SolveNormalEquations(count, terms, matrix, fitY, coefficients);
        }

        if (fitted != null && residuals != null)
        {
            // Runs before the coefficient conversion below, because residuals are computed from
            // the coefficients in their linearized form. y is the untransformed data, so
            // exponential and power residuals come out in original units.
            ComputeResiduals(count, terms, scale, y, coefficients, matrix, fitted, residuals, ref standardError, ref sumSquares, fitType);
        }

        // Power and exponential fits solved for ln|a|, so this restores a = sign·e^coefficient.
        // Logarithmic and Fourier coefficients are used as solved.
        switch (fitType)
        {
            case CurveFitType.Power:
                coefficients[0] = scale * Math.Exp(coefficients[0]);
                break;
            case CurveFitType.Exponential:
                coefficients[0] = scale * Math.Exp(coefficients[0]);
                break;
            case CurveFitType.Polynomial:
                if (fixedIntercept)
                {
                    // The slopes were solved into slots from 0 upward and move up one place so the
                    // intercept can sit at index 0. For example, intercept 5 with slopes b1, b2 in
                    // slots 0 and 1 becomes 5, b1, b2. The shift runs over the whole array, so its
                    // length must equal the term count before the decrement.
                    for (int i = coefficients.Length - 1; i > 0; i--)
                    {
                        coefficients[i] = coefficients[i - 1];
                    }

                    coefficients[0] = scale;
                }

                break;
        }
    }

    /// <summary>
    /// Computes y at x from coefficients laid out as FitWithStatistics leaves them. Polynomial
    /// coefficients are in rising powers, with each power built by repeated multiplication:
    /// coefficients 1, 2, 3 at x = 2 give 1 + 4 + 12 = 17.
    /// </summary>
    static public double Evaluate(CurveFitType fitType, double[] coefficients, double x)
    {
        double result = 0.0;
        switch (fitType)
        {
            case CurveFitType.Polynomial:
                {
                    double power = 1.0;
                    for (int i = 0; i < coefficients.Length; i++)
                    {
                        if (i > 0)
                        {
                            power *= x;
                        }
                        result += coefficients[i] * power;
                    }
                }
                break;
            case CurveFitType.Power:
                result = coefficients[0] * Math.Pow(x, coefficients[1]);
                break;
            case CurveFitType.Exponential:
                result = coefficients[0] * Math.Exp(x * coefficients[1]);
                break;
            case CurveFitType.Logarithmic:
                // The logarithmic fit used ln|x|, so a negative x is mirrored to match; x = 0
                // gives ln 0, which is negative infinity.
                if (x < 0.0)
                {
                    x = -x;
                }
                result = coefficients[0] * Math.Log(x) + coefficients[1];
                break;
            case CurveFitType.Fourier:
                result = coefficients[0];
                for (int i = 1; i < coefficients.Length; i++)
                {
                    // Same harmonic mapping as BuildFourierMatrix: odd indices are cosines and
                    // even ones sines.
                    int harmonic = (i + 1) / 2;
                    if (i % 2 == 1)
                    {
                        result += coefficients[i] * Math.Cos(harmonic * x);
                    }
                    else
                    {
                        result += coefficients[i] * Math.Sin(harmonic * x);
                    }
                }
                break;
        }
        return result;
    }
}

/// <summary>
///  Solves linear systems by Gaussian elimination
/// </summary>
internal class LinearSolver
{
    public LinearSolver()
    {
    }

/// <summary>
/// Solves a[n,n+1] linear system using Gaussian elimination with partial pivoting
/// </summary>
/// <returns>False if no solution exists</returns>
    public static bool SolveGaussian(double[,] matrix, double[] solution, double tolerance)
    {
        // The matrix needs n rows and at least n + 1 columns, with the last column holding the
        // right side. It is reduced in place, so the caller's contents are overwritten.
        int n = matrix.GetLength(0);
        if (solution.Length < n || matrix.GetLength(1) < n + 1)
        {
            throw new System.ArgumentException();
        }
        int j;
        int j2, k; double y, temp;
        bool solved = true;

        // Forward solution 
        for (j = 0; j < n; j++)
        {
            // Partial pivoting: finds the row at or below j with the largest absolute value in
            // column j, which limits round-off growth.
            k = j;
            y = Math.Abs(matrix[j, j]);
            for (j2 = j + 1; j2 < n; j2++)
            {
                if (y < Math.Abs(matrix[j2, j]))
                {
                    y = Math.Abs(matrix[j2, j]);
                    k = j2;
                }
            }

            // Rows j and k are swapped only from column j on, since both already hold zeros in the
            // earlier columns.
            if (Math.Abs(y) > tolerance)
            {
                for (j2 = j; j2 <= n; j2++)
                {
                    temp = matrix[j, j2];
                    matrix[j, j2] = matrix[k, j2];
                    matrix[k, j2] = temp;
                }
                // Subtracting a multiple of the pivot row zeroes column j in every lower row,
                // leaving an upper-triangular system.
                for (k = j + 1; k < n; k++)
                {
                    temp = matrix[k, j] / matrix[j, j];
                    matrix[k, j] = 0.0;
                    for (j2 = j + 1; j2 <= n; j2++)
                    {
                        matrix[k, j2] = matrix[k, j2] - temp * matrix[j, j2];
                    }
                }
            }
            else
            {
                // A pivot no larger than tolerance makes the system singular at this step.
                // Elimination stops and solution is left unwritten.
                solved = false;
                break;
            }
        }
        if (solved)
        {
            // Backward substitution into the solution vector
            for (j = n - 1; j >= 0; j--)
            {
                // Each unknown is the right side minus the already known later unknowns times
                // their coefficients, divided by the diagonal.
                solution[j] = matrix[j, n];
                for (j2 = j + 1; j2 < n; j2++)
                {
                    solution[j] = solution[j] - matrix[j, j2] * solution[j2];
                }
                solution[j] = solution[j] / matrix[j, j];
            }
        }

        return solved;
    }
}

/// <summary>
/// Clips polygons against a rectangle, one rectangle edge at a time.
/// </summary>
internal class PolygonClipper
{
    /// <summary>
    /// Points produced by the current edge pass; AddOutputPoint grows it as needed.
    /// </summary>
    private PointF[] output;
    /// <summary>
    /// Points fed to the current edge pass; SwapBuffers exchanges it with output after each edge.
    /// </summary>
    private PointF[] input;
    /// <summary>
    /// Spare slots added beyond the point count when buffers are allocated or grown.
    /// </summary>
    private int growth = 20;

    private PolygonClipper()
    {
    }

    /// <summary>
    /// Returns null for null or empty input; otherwise it clips on a fresh instance, because the
    /// buffers live in fields.
    /// </summary>
    public static Point[] ClipPoints(Point[] points, RectangleF rect)
    {
        if (points == null || points.Length == 0)
        {
            return null;
        }
        PolygonClipper clipper = new PolygonClipper();
        return clipper.ClipIntegerPoints(points, rect);
    }

    public static PointF[] ClipPointsF(PointF[] points, RectangleF rect)
    {
        if (points == null || points.Length == 0)
        {
            return null;
        }
        PolygonClipper clipper = new PolygonClipper();
        return clipper.ClipFloatPoints(points, rect);
    }

    /// <summary>
    /// Converts every point except the last to floating point, clips them, and rounds the result
    /// back with Point.Round. A single point leaves an empty array, which ClipFloatPoints turns
    /// into null.
    /// </summary>
    public Point[] ClipIntegerPoints(Point[] points, RectangleF rect)
    {
        int i;
        PointF[] pointsF = new PointF[points.Length - 1];
        for (i = 0; i < points.Length - 1; i++)
        {
            pointsF[i] = new PointF((float)points[i].X, (float)points[i].Y);
        }
        pointsF = this.ClipFloatPoints(pointsF, rect);
        if (pointsF == null)
        {
            return null;
        }
        Point[] result = new Point[pointsF.Length];
        for (i = 0; i < pointsF.Length; i++)
        {
            result[i] = Point.Round(pointsF[i]);
        }
        return result;
    }

    /// <summary>
    /// Clips against the left, bottom, right and top edges in turn, and each pass's result becomes
    /// the next pass's input. Any pass that leaves no points ends the clip with null. The last pass
    /// is read straight from output without a swap.
    /// </summary>
    public PointF[] ClipFloatPoints(PointF[] points, RectangleF rect)
    {
        int count, clippedCount;
        PointF[] edge = new PointF[2];
        output = new PointF[points.Length + growth];
        input = new PointF[points.Length + growth];
        Array.Copy(points, input, points.Length);

        // Each edge is given as two corners, and their direction tells IsInside which side of the
        // line is inside.
        edge[0] = new PointF(rect.Left, rect.Top);
        edge[1] = new PointF(rect.Left, rect.Bottom);
        count = points.Length;
        if (count == 0)
        {
            return null;
        }
        clippedCount = this.ClipAgainstEdge(count, edge);
        this.SwapBuffers(count, ref clippedCount);

        edge[0] = new PointF(rect.Left, rect.Bottom);
        edge[1] = new PointF(rect.Right, rect.Bottom);
        count = clippedCount;
        if (count == 0)
        {
            return null;
        }
        clippedCount = this.ClipAgainstEdge(count, edge);
        this.SwapBuffers(count, ref clippedCount);

        edge[0] = new PointF(rect.Right, rect.Bottom);
        edge[1] = new PointF(rect.Right, rect.Top);
        count = clippedCount;
        if (count == 0)
        {
            return null;
        }
        clippedCount = this.ClipAgainstEdge(count, edge);
        this.SwapBuffers(count, ref clippedCount);

        edge[0] = new PointF(rect.Right, rect.Top);
        edge[1] = new PointF(rect.Left, rect.Top);
        count = clippedCount;
        if (count == 0)
        {
            return null;
        }
        clippedCount = this.ClipAgainstEdge(count, edge);
        if (clippedCount == 0)
        {
            return null;
        }

        PointF[] result = new PointF[clippedCount];
        for (int i = 0; i < clippedCount; i++)
        {
            result[i] = output[i];
        }
        return result;
    }

    /// <summary>
    /// One pass of the polygon edge clip; starting previous at the last point closes the polygon.
    /// For each side from previous to current: if both are inside it adds current, if entering it
    /// adds the crossing point and current, if leaving it adds only the crossing point, and if both
    /// are outside it adds nothing.
    /// </summary>
    private int ClipAgainstEdge(int count, PointF[] edge)
    {
        PointF previous, current, intersection;
        int i;
        int outCount = 0;
        previous = input[count - 1];
        for (i = 0; i < count; i++)
        {
            current = input[i];
            if (this.IsInside(current, edge))
            {
                if (this.IsInside(previous, edge))
                {
                    outCount = this.AddOutputPoint(current, outCount);
                }
                else
                {
                    intersection = this.Intersect(previous, current, edge);
                    outCount = this.AddOutputPoint(intersection, outCount);
                    outCount = this.AddOutputPoint(current, outCount);
                }
            }
            else if (this.IsInside(previous, edge))
            {
                intersection = this.Intersect(previous, current, edge);
                outCount = this.AddOutputPoint(intersection, outCount);
            }
            previous = current;
        }
        return outCount;
    }

    /// <summary>
    /// Makes this pass's output the next pass's input. A two-point input that straddles the edge
    /// comes back as three points, the crossing point twice plus the kept end. That case is cut
    /// back to two points written directly into input, without a swap.
    /// </summary>
    private void SwapBuffers(int count, ref int clippedCount)
    {
        // Example: with P0 kept and P1 outside the pass gives I, P0, I, so input becomes I, P0.
        // With P0 outside and P1 kept it gives I, I, P1, so input becomes I, P1.
        if (count == 2 && clippedCount == 3)
        {
            clippedCount = 2;
            // The first point stayed inside when it is the second point out; else the second is.
            bool firstKept = output[1] == input[0];
            input[0].X = output[0].X;
            input[0].Y = output[0].Y;
            if (!firstKept)
            {
                input[1].X = output[2].X;
                input[1].Y = output[2].Y;
                return;
            }
            input[1].X = output[1].X;
            input[1].Y = output[1].Y;
            return;
        }
        // input is about to become the output buffer, whose contents get overwritten, so it can be
        // replaced by a larger empty array; AddOutputPoint grows it further if needed.
        if (clippedCount > input.Length)
        {
            input = new PointF[count + growth];
        }
        PointF[] temp = input;
        input = output;
        output = temp;
    }

    /// <summary>
    /// A point on the edge line counts as inside. With positive width and height, the downward left
    /// edge keeps x ≥ left, the rightward bottom edge keeps y ≤ bottom, the upward right edge keeps
    /// x ≤ right, and the leftward top edge keeps y ≥ top.
    /// </summary>
    private bool IsInside(PointF point, PointF[] edge)
    {
        if (edge[1].X > edge[0].X && point.Y <= edge[0].Y)
        {
            return true;
        }
        if (edge[1].X < edge[0].X && point.Y >= edge[0].Y)
        {
            return true;
        }
        if (edge[1].Y < edge[0].Y && point.X <= edge[1].X)
        {
            return true;
        }
        if (edge[1].Y > edge[0].Y && point.X >= edge[1].X)
        {
            return true;
        }
        return false;
    }

    /// <summary>
    /// Intersects the segment with the full horizontal or vertical line of the edge. It is called
    /// only when one end is inside and the other outside, so the ends differ in the coordinate used
    /// as divisor.
    /// </summary>
    private PointF Intersect(PointF start, PointF end, PointF[] edge)
    {
        PointF result = PointF.Empty;
        if (edge[0].Y == edge[1].Y)
        {
            result.Y = edge[0].Y;
            result.X = start.X + (edge[0].Y - start.Y) * (end.X - start.X) / (end.Y - start.Y);
        }
        else
        {
            result.X = edge[0].X;
            result.Y = start.Y + (edge[0].X - start.X) * (end.Y - start.Y) / (end.X - start.X);
        }
        return result;
    }

    /// <summary>
    /// Appends point and returns the new count. The buffer grows when the count reaches its length,
    /// so one free slot always remains, and the existing outCount − 1 points are copied over.
    /// </summary>
    private int AddOutputPoint(PointF point, int outCount)
    {
        outCount++;
        if (outCount >= output.Length)
        {
            PointF[] grown = new PointF[outCount + growth];
            Array.Copy(output, grown, outCount - 1);
            output = grown;
        }
        output[outCount - 1] = point;
        return outCount;
    }
}

/// <summary>
/// Regression curve fit with the given data.
/// </summary>
internal class Regression
{
    //Equition types
    public enum RegressionType2
    {
        // Polynomial of the n order . y = a + b * x
        Polynomial = 0,
        // Exponential y = a * e^(b * x)
        Exponential = 1,
        // Logarithmic y = a * log(x) + b
        Logarithmic = 2,
        // Power y = a * x b
        Power = 3,
        // Fourier series
        Fourier = 4,
        // Linear
        Linear = 5
    };

    /// <summary>
    /// Data of the last Fit; fitY may be a copy with the intercept subtracted.
    /// </summary>
    private double[] fitX;
    private double[] fitY;
    /// <summary>
    /// Reused between fits when its length already matches the coefficient count, so an array
    /// handed out earlier can change on a later Fit.
    /// </summary>
    private double[] coefficients;
    private RegressionType2 regressionType;
    /// <summary>
    /// Set only by a Fit that completes; every changed setting clears it.
    /// </summary>
    private bool isFitted;
    private bool hasIntercept;
    private double intercept;
    /// <summary>
    /// Makes Coefficients return null until Fit runs again, though the stored coefficients are
    /// kept.
    /// </summary>
    internal void Invalidate()
    {
        this.isFitted = false;
    }
    /// <summary>
    /// Number of coefficients for Polynomial and Fourier fits, not the polynomial degree: 2 gives a
    /// + b·x, and 3 adds c·x².
    /// </summary>
    private int order;

    /// <summary>
    /// The fit the fitter computes: Linear is the polynomial of two terms, y = a + b * x.
    /// </summary>
    private RegressionFitter.CurveFitType FitType
    {
        get
        {
            if (this.regressionType == RegressionType2.Linear)
            {
                return RegressionFitter.CurveFitType.Polynomial;
            }
            // The cast relies on Polynomial through Fourier having the same numeric values in both
            // enums.
            return (RegressionFitter.CurveFitType)this.regressionType;
        }
    }

    public Regression()
    {
        // Two coefficients, which gives a straight line.
        this.order = 2;
    }

    public Regression(double[] xData, double[] yData, RegressionType2 type) :
        this(xData, yData, type, 2)
    {
    }

    /// <summary>
    /// Fits right away. Except for mismatched array lengths, a failed fit does not throw and just
    /// leaves IsFitted false.
    /// </summary>
    public Regression(double[] xData, double[] yData, RegressionType2 type, int order)
    {
        this.regressionType = type;
        this.order = order;
        this.Fit(xData, yData, null);
    }

    public RegressionType2 RegressionType
    {
        get
        {
            return this.regressionType;
        }
        // Setting the same value keeps the current fit; any other value requires a new Fit.
        set
        {
            if (this.regressionType != value)
            {
                this.regressionType = value;
                this.isFitted = false;
            }
        }
    }

    /// <summary>
    /// Gets or sets the degree of regression function
    /// </summary>
    public int Order
    {
        get
        {
            return this.order;
        }
        set
        {
            if (this.order != value)
            {
                this.order = value;
                this.isFitted = false;
            }
        }
    }

    /// <summary>
    /// Gets a Regression function expression as coefficients
    /// </summary>
    public double[] Coefficients
    {
        get
        {
            if (this.isFitted)
            {
                return coefficients;
            }
            return null;
        }
    }

    /// <summary>
    /// Gets a flag determining if regression function is calculated
    /// </summary>
    public bool IsFitted
    {
        get
        {
            return this.isFitted;
        }
    }

    /// <summary>
    /// Gets or sets a flag determining if we force regression function to be passed through the point (0.0, FitConstant)
    /// </summary>
    public bool HasIntercept
    {
        get
        {
            return this.hasIntercept;
        }
        // Takes effect only when FitType is Polynomial, which includes Linear; other types ignore
        // it.
        set
        {
            if (this.hasIntercept != value)
            {
                this.hasIntercept = value;
                this.isFitted = false;
            }
        }
    }

    /// <summary>
    /// Gets or sets a value of the fit constant to be used with the regression function pass through the FitConstant point
    /// </summary>
    public double Intercept
    {
        get
        {
            return this.intercept;
        }
        set
        {
            if (this.intercept != value)
            {
                this.intercept = value;
                this.isFitted = false;
            }
        }
    }

    /// <summary>
    /// Does regression curve fit with the given data
    /// </summary>
    /// <param name="xData"></param>
    /// <param name="yData"></param>
    /// <param name="statistics"></param>
    public bool Fit(double[] xData, double[] yData, RegressionStatistics statistics)
    {
        // Cleared first, so any exit before the end reports no fit.
        this.isFitted = false;
        int count = xData.Length;
        // Thrown outside the try block, so unlike data errors it reaches the caller.
        if (yData.Length != count)
        {
            throw new System.ArgumentException(LocalizationManager.GetString("x and y arrays must have the same length"));
        }
        try
        {
            // set fit data
            fitX = xData;
            fitY = yData;
            // Linear always fits two coefficients, whatever Order holds.
            int order = this.regressionType == RegressionType2.Linear ? 2 : this.order;
            if (coefficients == null || coefficients.Length != order)
            {
                coefficients = new double[order];
            }
            // With a fixed intercept the curve is made to pass through (0, intercept). The
            // intercept is removed from y and the fitter solves only the slopes: intercept 3 with
            // y = 5, 7 gives fitY = 2, 4.
            if (this.FitType == RegressionFitter.CurveFitType.Polynomial && this.hasIntercept)
            {
                if (this.intercept != 0.0)
                {
                    fitY = (double[])yData.Clone();
                    for (int i = 0; i < fitY.Length; i++)
                    {
                        // The intercept is subtracted from a copy, so the caller's y array stays
                        // as it was and a repeated Fit on it gives the same result.
                        fitY[i] -= this.intercept;
                    }
                }
                // FitWithStatistics reads the intercept from here before it clears the array.
                coefficients[0] = this.intercept;
            }
            if (statistics != null)
            {
                double[] fitted = new double[count];
                double[] residuals = new double[count];
                int terms = this.order;
                // terms here only feeds the degrees of freedom: it is order for Fourier and
                // Polynomial and 2 for every other type, Linear included.
                bool flag = this.regressionType == RegressionType2.Fourier || this.regressionType == RegressionType2.Polynomial;
                if (flag)
                {
                    terms = this.order;
                }
                else
                {
                    terms = 2;
                }
                double sey = 0.0, sse = 0.0;
                RegressionFitter.FitWithStatistics(count, fitX, fitY, order, coefficients, this.FitType, fitted, residuals, ref sey, ref sse, this.hasIntercept, false);
                // Shares the coefficient array rather than copying it.
                statistics.coeffs = coefficients;
                statistics.sey = sey;
                statistics.sse = sse;
                if (this.FitType == RegressionFitter.CurveFitType.Polynomial && this.hasIntercept)
                {
                    // With the intercept fixed, sums are taken about zero rather than the mean. R²
                    // is 1 − SSE/Σy² over the shifted y, and SSR is Σ fitted·y.
                    double sumY2 = 0.0;
                    statistics.ssr = 0.0;
                    for (int j = 0; j < count; j++)
                    {
                        sumY2 += fitY[j] * fitY[j];
                        statistics.ssr += fitted[j] * fitY[j];
                    }
                    statistics.rsq = 1.0 - statistics.sse / sumY2;
                    // Example: 10 points and 3 terms give df = 8 and count − df = 2, the number of
                    // fitted slopes, so F = (SSR/2)/(SSE/8).
                    statistics.df = count - terms + 1;
                    statistics.fStatistic = statistics.ssr * statistics.df / statistics.sse / (count - statistics.df);
                }
                else
                {
                    // Example: 10 points and 3 terms give df = 7 and count − df − 1 = 2, so F =
                    // (SSR/2)/(SSE/7).
                    statistics.ssr = Statistics.Variance(fitted) * (count - 1);
                    statistics.df = count - terms;
                    statistics.fStatistic = statistics.ssr * statistics.df / statistics.sse / (count - statistics.df - 1);
                    statistics.rsq = Statistics.RSquared(fitY, fitted);
                }
            }
            else
            {
                // Without statistics the plain normal-equations fit is used.
                RegressionFitter.Fit(count, fitX, fitY, order, coefficients, this.FitType, this.hasIntercept);
            }
            this.isFitted = true;
        }
        catch
        {
            // Any exception from the fitter, such as too few points, mixed signs or a singular
            // system, becomes a false return.
            this.isFitted = false;
        }
        return this.isFitted;
    }

    /// <summary>
    /// Gets y at specific x 
    /// </summary>
    public double Predict(double x)
    {
        // Checks only that an array exists, so it throws only when Fit has never allocated
        // coefficients; otherwise it evaluates whatever coefficients are stored.
        if (coefficients != null)
        {
            return RegressionFitter.Evaluate(this.FitType, coefficients, x);
        }
        throw new Exception(LocalizationManager.GetString("Regression coefficients are not calculated"));
    }
}
