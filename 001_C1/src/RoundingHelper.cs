using System;

/// <summary>
/// Rounds axis values to the precision of the step between them, so that sums of steps do not
/// carry binary rounding noise (0.1 + 0.2 gives 0.3, not 0.30000000000000004).
/// </summary>
internal static class RoundingHelper
{
	/// <summary>
	/// Rounds value to one decimal more than the step has; with up set, it rounds up instead.
	/// A step of 0.25 keeps two decimals, so 0.7500000001 becomes 0.75.
	/// </summary>
	internal static double RoundToStep(double value, double step, bool up)
	{
		if (step <= 0 || double.IsNaN(step) || double.IsInfinity(step) || double.IsNaN(value) || double.IsInfinity(value))
			return value;
		int decimals = -(int)Math.Floor(Math.Log10(step)) + 1;
		if (decimals < 0)
			decimals = 0;
		else if (decimals > 15)
			decimals = 15;
		if (up)
		{
			double scale = Math.Pow(10, decimals);
			return Math.Ceiling(value * scale - 1e-9) / scale;
		}
		return Math.Round(value, decimals);
	}
}
