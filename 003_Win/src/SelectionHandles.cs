/*
 * Draws a selection outline with eight small handles, one at each corner and each edge midpoint of
 * a stored rectangle, and tests points against a separate HitArea rectangle.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;

#region internal classes
internal class SelectionHandles
{
	private Rectangle m_rect = Rectangle.Empty;
	private Rectangle m_checked = Rectangle.Empty;
	public Rectangle HitArea
	{
		get
		{
			return m_checked;
		}
	}
	public Rectangle Bounds
	{
		get
		{
			return m_rect;
		}
		set
		{
			m_rect = value;
		}
	}
	public bool HitTest(Point pt)
	{
		return m_checked.Contains(pt);
	}
	/// <summary>
	/// Static, so callers can draw handles for any rectangle; an empty rectangle draws nothing.
	/// </summary>
	public static void DrawHandles(Graphics g, Rectangle rect)
	{
		if (!rect.IsEmpty)
		{
			Pen pen = System.Drawing.SystemPens.ControlText;
			g.DrawRectangle(pen, rect);
			// Each handle is a 4×4 white square centered on its point and outlined with the
			// control-text pen: corner (10, 10) gives a square from (8, 8) to (12, 12).
			g.FillRectangle(Brushes.White, rect.Left - 2, rect.Top - 2, 4, 4);
			g.DrawRectangle(pen, rect.Left - 2, rect.Top - 2, 4, 4);

			g.FillRectangle(Brushes.White, rect.Left - 2, rect.Bottom - 2, 4, 4);
			g.DrawRectangle(pen, rect.Left - 2, rect.Bottom - 2, 4, 4);

			g.FillRectangle(Brushes.White, rect.Right - 2, rect.Bottom - 2, 4, 4);
			g.DrawRectangle(pen, rect.Right - 2, rect.Bottom - 2, 4, 4);

			g.FillRectangle(Brushes.White, rect.Right - 2, rect.Top - 2, 4, 4);
			g.DrawRectangle(pen, rect.Right - 2, rect.Top - 2, 4, 4);

			// Midpoints use integer division, so a rectangle at x 10 with width 21 puts the top
			// and bottom handles at x 20.
			int mx = rect.X + rect.Width / 2;
			int my = rect.Y + rect.Height / 2;
			g.FillRectangle(Brushes.White, rect.Left - 2, my - 2, 4, 4);
			g.DrawRectangle(pen, rect.Left - 2, my - 2, 4, 4);

			g.FillRectangle(Brushes.White, mx - 2, rect.Top - 2, 4, 4);
			g.DrawRectangle(pen, mx - 2, rect.Top - 2, 4, 4);

			g.FillRectangle(Brushes.White, rect.Right - 2, my - 2, 4, 4);
			g.DrawRectangle(pen, rect.Right - 2, my - 2, 4, 4);

			g.FillRectangle(Brushes.White, mx - 2, rect.Bottom - 2, 4, 4);
			g.DrawRectangle(pen, mx - 2, rect.Bottom - 2, 4, 4);
		}
	}
	public void Paint(Graphics g, string text)
	{
		SelectionHandles.DrawHandles(g, m_rect);
	}
}
#endregion
