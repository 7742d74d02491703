namespace C1.Win.C1Chart
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// Defines the zoom action in plot area.
	/// </summary>
	internal class ZoomAction : Action
	{
		/// <summary>
		/// Creates a new instance of <see cref="ZoomAction"/> object.
		/// </summary>
		/// <param name="button"></param>
		/// <param name="modifier"></param>
        public ZoomAction(MouseButtons button, Keys modifier) : base("Zoom", button, modifier, ActionResult.Zoom)
		{
		}
	}
}
