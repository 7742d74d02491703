/*
 * Abstract owner-drawn list picker whose rows and closed face show a line sample drawn with a pen
 * from the subclass's CreatePen. CreatePen receives a list index for a row, or -1 for the closed
 * control, and may return null to draw no line. The constructor loads LinePatternEnum values,
 * which subclasses replace by assigning their own DataSource afterwards.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using C1.Win.C1Chart;

internal abstract class PenDropDownEditor : FieldSelectorBase
{
	private const int MARK_HEIGHT = 6;

	protected abstract Pen CreatePen(Color color, int index);

	public PenDropDownEditor()
	{
		this.DataSource = Enum.GetValues(typeof(LinePatternEnum));
		
		ItemList.DrawMode = DrawMode.OwnerDrawFixed;

		ItemList.DrawItem += new DrawItemEventHandler(list_DrawItem);
	}

	protected int ClampToHeight(int height)
	{
		// Limits a pen width to the client height minus MARK_HEIGHT: a control 20 pixels high
		// allows at most 14.
		if (height > ClientSize.Height - MARK_HEIGHT)
			height = ClientSize.Height- MARK_HEIGHT;

		return height; 
	}

	private void list_DrawItem(object sender, DrawItemEventArgs e)
	{
		e.DrawBackground();

		SolidBrush pb = new SolidBrush(e.ForeColor);
		Pen li = CreatePen(e.ForeColor, e.Index);

		if (li != null)
		{
			int y = e.Bounds.Y + e.Bounds.Height / 2;
			// The sample line runs from 2 pixels into the row to x = 30, at the row's vertical
			// middle; the text starts at 34.
			e.Graphics.DrawLine(li, e.Bounds.X + 2, y, 30, y);
			li.Dispose();
		}

		e.Graphics.DrawString(ItemList.Items[e.Index].ToString(), e.Font, pb, e.Bounds.X + 34, e.Bounds.Y);

		pb.Dispose();

		if (e.State == DrawItemState.Selected)
		{
			e.DrawFocusRectangle();
		}
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint(e);

		Pen pen = CreatePen(ForeColor, -1);

		if (pen != null)
		{
			int ym = ClientRectangle.Y + ClientRectangle.Height / 2;
			// The closed-face sample is 30 pixels long and ends 21 pixels from the right edge.
			e.Graphics.DrawLine(pen, ClientRectangle.Right - 51, ym, ClientRectangle.Right - 21, ym);
			pen.Dispose();
		}
	}
}
