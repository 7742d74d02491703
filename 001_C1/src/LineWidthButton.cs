/*
 * Line-width picker offering widths 1 to 10, drawn as samples by PenDropDownEditor.
 */
using System.Drawing;

internal class LineWidthButton : PenDropDownEditor
{
	public LineWidthButton()
	{
		DataSource = new int[]{1, 2, 3, 4, 5, 6, 7, 8, 9, 10};

		ItemList.SelectedIndex = 0;
	}

	protected override Pen CreatePen(Color color, int index)
	{
		int weight = 0;

		if (index == -1)
		{
			if (CurrentValue != null)
				weight = (int)CurrentValue;
		}
		else
			weight = (int)ItemList.Items[index];
		
		// With a client height of 10, widths above 4 are drawn as 4.
		weight = ClampToHeight(weight);

		return new Pen(color, weight);
	}
}
