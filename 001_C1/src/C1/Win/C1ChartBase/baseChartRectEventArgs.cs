using System;

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// Contains event data for rectanbgle event.
	/// </summary>
	public class baseChartRectEventArgs : EventArgs
	{
		/// <summary>
		/// A read-only reference to the rectangle.
		/// </summary>
		public readonly baseChartRect rect;

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="l">The rectangle.</param>
		public baseChartRectEventArgs(baseChartRect l) { rect = l; }
	}
}
