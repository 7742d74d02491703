/*
 * Line-pattern picker built on PenDropDownEditor: the list holds every LinePatternEnum value, and
 * CreatePen turns a pattern into a 2-pixel dashed pen for the row samples and the closed control.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using C1.Win.C1Chart;

internal class LinePatternButton : PenDropDownEditor
{
	private static string none;
	private static string line;

	public LinePatternButton()
	{
		// The first instance looks up the localized labels once and shares them through static
		// fields.
		if (none == null)
		{
			none = LocalizationManager.GetString("No line");
			line = LocalizationManager.GetString("Line");
		}

		DataSource = Enum.GetValues(typeof(LinePatternEnum));

		ItemList.SelectedIndex = 0;
	}

	protected override Pen CreatePen(Color color, int index)
	{
		LinePatternEnum lp = LinePatternEnum.None;

		// Index -1 asks for the closed control's pen, taken from CurrentValue; a null CurrentValue
		// falls back to None.
		if (index == -1)
		{
			if (CurrentValue != null)
				lp = (LinePatternEnum)CurrentValue;
		}
		else
			lp = (LinePatternEnum)ItemList.Items[index];

		if (lp != LinePatternEnum.None)
		{
			Pen li = new Pen(color, 2);
			// The pattern's numeric value is reused directly as a DashStyle.
			li.DashStyle = (DashStyle)lp;
			return li;
		}

		// None yields no pen, so no sample line is drawn.
		return null;
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		if (ItemList.SelectedItem != null)
		{
			// Switches the text between the two labels before the base paint.
			if ((LinePatternEnum)ItemList.SelectedItem == LinePatternEnum.None)
				Text = none;
			else
				Text = line;
		}

		base.OnPaint(e);
	}
}
