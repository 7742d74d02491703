/*
 * Symbol-shape picker whose list holds the SymbolShapeEnum values. The closed control shows a
 * localized label and, for any shape other than None, draws that shape as a 7-pixel PointMarker in
 * the foreground color.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using C1.Win.C1Chart;

internal class SymbolShapeButton : FieldSelectorBase
{
	private static string none;
	private static string marker;

	public SymbolShapeButton()
	{
		// The first instance loads the labels once and shares them through static fields.
		if (none == null)
		{
			none = LocalizationManager.GetString("No symbol");
			marker = LocalizationManager.GetString("Symbol");
		}

		this.DataSource = Enum.GetValues(typeof(SymbolShapeEnum));
		ItemList.DrawItem += new DrawItemEventHandler(list_DrawItem);
	}

	private void list_DrawItem(object sender, DrawItemEventArgs e)
	{
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		SymbolShapeEnum ss = SymbolShapeEnum.None;

		if (ItemList.SelectedItem != null)
		{
			ss = (SymbolShapeEnum)ItemList.SelectedItem;

			if (ss == SymbolShapeEnum.None)
				Text = none;
			else
				Text = marker;
		}
		
		base.OnPaint(e);

		if (ItemList.SelectedItem == null)
			return;

		// The marker center lies 36 pixels left of the right edge at mid-height: a client 120
		// pixels wide puts it at x = 84.
		int x = ClientRectangle.Right - 34 - 4 + 2;
		int y = ClientRectangle.Y + ClientRectangle.Height / 2;

		if (ss != SymbolShapeEnum.None)
		{
			// The shape converts to SymbolShape by numeric value, and the marker's resources are
			// released right after drawing.
			PointMarker sr = new PointMarker((SymbolShape)ss, ForeColor, 7);
			sr.DrawMarker(e.Graphics, new Point(x, y));
			sr.ReleaseResources();
		}
	}
}
