/*
 * Text box that filters typed characters to digits, signs, the decimal point and the exponent, and
 * never stays empty.
 */
using System;
using System.Windows.Forms;

internal class NumericTextBox : TextBox
{
	private string allowedChars = "e+-.01234567890";

	public NumericTextBox()
	{
		Text = "0";
		TextAlign = HorizontalAlignment.Right;
	}

	protected override void OnTextChanged(EventArgs e)
	{
		if (Text.Length == 0)
			Text = "0";
		base.OnTextChanged (e);
	}

	protected override void OnKeyPress(KeyPressEventArgs e)
	{
		// Characters up to and including space, such as Backspace, pass through unfiltered.
		if (e.KeyChar > ' ' && allowedChars.IndexOf(e.KeyChar) < 0)
		{
			e.Handled = true;
			return;
		}
		
		base.OnKeyPress (e);
	}
}
