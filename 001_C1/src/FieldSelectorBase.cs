/*
 * Base for swatch buttons that pick one value from a list shown in a separate popup form. The
 * constructor builds a borderless ListBox docked inside a fixed-dialog form with no control box.
 * The popup hides itself on Escape, when it loses activation, or when the mouse button is released
 * inside the list. CurrentValue holds the committed value: SelectedValue sets it together with the
 * list selection, and a click copies the list selection into it before the base click runs.
 * Subclasses fill the list through DataSource and reach the items through Entries.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;

internal class FieldSelectorBase : FillSwatchBase
{
	protected ListBox	ItemList;
	protected Form		DropDownForm;
	protected object	CurrentValue;

	public FieldSelectorBase()
	{
		ItemList = new ListBox();
		// The list and popup take the button's font, and the list later takes the popup's
		// background color, so the rows blend into the popup.
		ItemList.Font = Font;
		ItemList.BorderStyle = System.Windows.Forms.BorderStyle.None;
		ItemList.IntegralHeight = false;
		ItemList.Dock = DockStyle.Fill;
		ItemList.MouseUp += new MouseEventHandler(list_MouseUp);

		DropDownForm = new Form();
		DropDownForm.FormBorderStyle = FormBorderStyle.FixedDialog;
		DropDownForm.StartPosition = FormStartPosition.Manual;
		DropDownForm.Font = Font;
		DropDownForm.Controls.Add(ItemList);
		DropDownForm.Deactivate += new EventHandler(listPopup_Deactivate);
		DropDownForm.KeyDown += new KeyEventHandler(listPopup_KeyDown);
		DropDownForm.KeyPreview = true;
		DropDownForm.Name = "";
		DropDownForm.ControlBox = false;
		DropDownForm.ShowInTaskbar = false;
		ItemList.BackColor = DropDownForm.BackColor;
	}

	public IEnumerable DataSource
	{
		set
		{
			// Replaces all items with the enumerated values in order; the old selection goes with
			// the cleared items.
			ItemList.Items.Clear();
			foreach (object item in value)
				ItemList.Items.Add(item);
		}
	}

	public object SelectedValue
	{
		get
		{
			return CurrentValue;
		}
		set
		{
			ItemList.SelectedItem = value;
			CurrentValue = value;
			Invalidate();
		}
	}

	public ListBox.ObjectCollection Entries
	{
		get
		{
			return ItemList.Items;
		}
	}

	protected override void OnClick(EventArgs e)
	{
		// processPaint is held true only while base.OnClick runs, and is reset afterwards.
		processPaint = true;

		// An empty selection keeps the previous CurrentValue.
		if (ItemList.SelectedItem != null)
			CurrentValue = ItemList.SelectedItem;

		Invalidate();

		base.OnClick (e);

		processPaint = false;
	}

	private DialogResult ShowPopup(Control owner)
	{
		DropDownForm.Location = PointToScreen(new Point(0, Height));

		int height = ItemList.ItemHeight * (ItemList.Items.Count + 1);

		if (height > 400)
			height = 400;

		DropDownForm.SuspendLayout();

		DropDownForm.MaximumSize = new Size(Width, height);
		DropDownForm.MinimumSize = new Size(Width, height);
		DropDownForm.Size = new Size(Width, height);

		DropDownForm.ResumeLayout();

		if (owner != null)
			ChartMath.PositionFormBelowControl(owner, DropDownForm);

		DropDownForm.Show();
		DropDownForm.Width = Width;

		while (DropDownForm.Visible)
			Application.DoEvents();

		if (owner != null)
			owner.Focus();

		return DropDownForm.DialogResult;
	}

	private void listPopup_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
	{
		if (e.KeyCode == Keys.Escape)
			DropDownForm.Hide();
	}

	private void listPopup_Deactivate(object sender, EventArgs e)
	{
		DropDownForm.Hide();
	}

	private void list_MouseUp(object sender, MouseEventArgs e)
	{
		// Hides only when the release point lies inside the list's client area; a release after
		// dragging outside leaves the popup open.
		if (((Control)sender).ClientRectangle.Contains(new System.Drawing.Point(e.X, e.Y)))
		{
			DropDownForm.Hide();
		}
	}
}
