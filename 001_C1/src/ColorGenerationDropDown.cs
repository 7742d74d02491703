/*
 * Shows the ColorGeneration values in an owner-drawn drop-down list where each row and the closed
 * control carry a color swatch painted by ColorGenerationEditor.PaintCGValue. The constructor
 * reorders the enum values before loading them. The list's DrawItem handler paints a swatch and
 * the value's text for each row, and OnPaint adds the selected value's swatch to the closed face.
 * The typed DataSource property reads and writes the list selection directly.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Chart;

internal class ColorGenerationDropDown : FieldSelectorBase
{
	const int MARK_HEIGHT = 4;

	public ColorGenerationDropDown()
	{
		// Rotates the enum order so its last two values come first: with five values v0..v4 the
		// list becomes v3, v4, v0, v1, v2.
		Array fromEnum = Enum.GetValues(typeof(ColorGeneration));
		Array toEnum = new ColorGeneration[fromEnum.Length];

		Array.Copy(fromEnum, fromEnum.Length - 2, toEnum, 0,                    2);
		Array.Copy(fromEnum, 0,                   toEnum, 2, fromEnum.Length - 2);

		fromEnum = null;

		base.DataSource = toEnum;

		ItemList.DrawMode = DrawMode.OwnerDrawFixed;

		// Adds MARK_HEIGHT pixels to each row so the swatch, inset 2 pixels top and bottom, has
		// room.
		ItemList.ItemHeight += MARK_HEIGHT;

		ItemList.DrawItem += new DrawItemEventHandler(list_DrawItem);
	}

	public new ColorGeneration DataSource
	{
		get
		{
			// Unboxes the current selection, so an item must be selected; a null SelectedItem
			// cannot be cast to the enum.
			return (ColorGeneration)ItemList.SelectedItem;
		}
		set
		{
			ItemList.SelectedItem = value;
		}
	}

	private void PaintItem(Graphics graph, Rectangle r, Color border, int index)
	{
		ColorGeneration cgFill = (ColorGeneration)Entries[index];
		ColorGenerationEditor.PaintCGValue(graph, r, cgFill);
		using (Pen pen = new Pen(border))
		graph.DrawRectangle(pen, r);
	}

	private void list_DrawItem(object sender, DrawItemEventArgs e)
	{
		e.DrawBackground();

		// The row swatch sits 2 pixels inside the row bounds and is 30 wide; the text starts 4
		// pixels after it.
		Rectangle r = new Rectangle(e.Bounds.X + 2, e.Bounds.Y + 2, 30, e.Bounds.Height - 4);
		PaintItem(e.Graphics, r, e.ForeColor, e.Index);
	
		using (SolidBrush pb = new SolidBrush(e.ForeColor))
			e.Graphics.DrawString(ItemList.Items[e.Index].ToString(), e.Font, pb, e.Bounds.X + r.Width + 4, e.Bounds.Y + 2);

		if (e.State == DrawItemState.Selected)
		{
			e.DrawFocusRectangle();
		}
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint(e);

		int index = ItemList.SelectedIndex;

		if (index >= 0 && index < ItemList.Items.Count)
		{

			// The swatch is 30 wide, 10 pixels shorter than the control, and starts 64 pixels left
			// of the right edge: a 120x24 client gives a 30x14 rectangle at (56, 4).
			Size s = new Size(30, ClientRectangle.Height - 10);
			Point p = new Point(ClientRectangle.Right - 34 - s.Width, ClientRectangle.Y - 1 + (ClientRectangle.Height - s.Height) / 2);
			Rectangle r = new Rectangle(p, s);

			PaintItem(e.Graphics, r, ForeColor, ItemList.SelectedIndex);
		}
	}
}
