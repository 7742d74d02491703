namespace C1.Win.C1Chart
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// Defines the scaling action in plot area.
	/// </summary>
	internal class ScaleAction : Action
	{
		/// <summary>
		/// Creates a new instance of <see cref="ScaleAction"/> object.
		/// </summary>
		/// <param name="button"></param>
		/// <param name="modifier"></param>
        public ScaleAction(MouseButtons button, Keys modifier) : base("Scale", button, modifier, ActionResult.Scale)
		{
		}
	}
}
