using System.Drawing;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The link of a chart to a wizard that edits it: while the wizard shows a picture of its
	/// own (the surface), the chart draws that picture instead of itself.
	/// </summary>
	internal class ChartWizard
	{
		internal Image Surface;
	}
}
