namespace C1.Win.C1Chart
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// Defines the rotation action in plot area.
	/// </summary>
	internal class RotateAction : Action
	{
		/// <summary>
		/// Creates a new instance of <see cref="RotateAction"/> object.
		/// </summary>
		/// <param name="button"></param>
		/// <param name="modifier"></param>
        public RotateAction(MouseButtons button, Keys modifier) : base("Rotate", button, modifier, ActionResult.Rotate)
		{
		}
	}
}
