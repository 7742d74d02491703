namespace C1.Win.C1Chart
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// Defines the translation action in plot area.
	/// </summary>
	internal class TranslateAction : Action
	{
		/// <summary>
		/// Creates a new instance of <see cref="TranslateAction"/> object.
		/// </summary>
		/// <param name="button"></param>
		/// <param name="modifier"></param>
        public TranslateAction(MouseButtons button, Keys modifier) : base("Translate", button, modifier, ActionResult.Translate)
		{
		}
	}
}
