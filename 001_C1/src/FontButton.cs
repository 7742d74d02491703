/*
 * Button that displays a font chosen through a FontDialog.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

internal class FontButton : Button
{
	private Font _font;

	public Font SelectedFont
	{
		get
		{
			return _font;
		}
		set
		{
			_font = value;

			if (_font != null)
			{
				// Shows the name and point size on two lines, for example "Arial" over "12pt". The
				// button keeps its own font size and unit but takes the chosen family and style. A
				// null value is stored but leaves the text and font unchanged.
				Text = string.Format("{0}\n{1}pt", _font.Name, _font.SizeInPoints);
				Font = new System.Drawing.Font(_font.FontFamily, Font.Size, _font.Style, Font.Unit);
			}
		}
	}

	protected override void OnClick(EventArgs e)
	{
		FontDialog fd = new FontDialog();

		fd.Font = _font;

		// Cancelling the dialog returns early, so Click is not raised.
		if (fd.ShowDialog() != DialogResult.OK)
			return;

		SelectedFont = fd.Font;

		base.OnClick (e);
	}
}
