using System;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Event arguments for chart data series events.
	/// </summary>
	public class ChartDataSeriesEventArgs : EventArgs
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ChartDataSeriesEventArgs"/> class.
		/// </summary>
		public ChartDataSeriesEventArgs()
		{
		}
	}
}
