using System;
using System.Drawing;
using System.Windows.Forms;
using PushButtonState = System.Windows.Forms.VisualStyles.PushButtonState;

/// <summary>
/// A button of the chart's editors that shows its text, room for a sample that the derived
/// button draws, and a drop-down arrow; the derived button opens its picker when clicked.
/// </summary>
internal class FillSwatchBase : Control
{
	const int ArrowWidth = 16;

	bool _poppedUp;
	ContentAlignment _textAlign = ContentAlignment.MiddleLeft;

	/// <summary>
	/// While set, the button repaints at once when it is invalidated, so that a new value shows
	/// before the click handlers run.
	/// </summary>
	protected bool processPaint;

	public FillSwatchBase()
	{
		SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint |
			ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
		Size = new Size(120, 24);
	}

	/// <summary>Whether the button is pressed and its picker is open.</summary>
	public bool IsPoppedUp
	{
		get { return _poppedUp; }
	}

	/// <summary>Where the text stands in the button.</summary>
	public ContentAlignment TextAlign
	{
		get { return _textAlign; }
		set
		{
			_textAlign = value;
			Invalidate();
		}
	}

	protected override void OnTextChanged(EventArgs e)
	{
		base.OnTextChanged(e);
		Invalidate();
	}

	protected override void OnMouseDown(MouseEventArgs e)
	{
		base.OnMouseDown(e);
		if (e.Button == MouseButtons.Left)
		{
			_poppedUp = true;
			Focus();
			Invalidate();
		}
	}

	protected override void OnMouseUp(MouseEventArgs e)
	{
		base.OnMouseUp(e);
		_poppedUp = false;
		Invalidate();
	}

	/// <summary>The derived button's picker has closed when this runs.</summary>
	protected override void OnClick(EventArgs e)
	{
		base.OnClick(e);
		_poppedUp = false;
		Invalidate();
	}

	protected override void OnKeyDown(KeyEventArgs e)
	{
		base.OnKeyDown(e);
		if (e.KeyCode == Keys.Space || e.KeyCode == Keys.Enter || e.KeyCode == Keys.F4)
			OnClick(EventArgs.Empty);
	}

	protected override void OnInvalidated(InvalidateEventArgs e)
	{
		base.OnInvalidated(e);
		if (processPaint && IsHandleCreated)
			Update();
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		Graphics g = e.Graphics;
		Rectangle rc = ClientRectangle;
		PushButtonState state = !Enabled ? PushButtonState.Disabled :
			(_poppedUp ? PushButtonState.Pressed : (Focused ? PushButtonState.Default : PushButtonState.Normal));
		ButtonRenderer.DrawButton(g, rc, state);

		Rectangle textRect = new Rectangle(rc.X + 4, rc.Y, Math.Max(0, rc.Width - ArrowWidth - 8), rc.Height);
		TextRenderer.DrawText(g, Text, Font, textRect, Enabled ? ForeColor : SystemColors.GrayText, ToTextFlags(_textAlign));

		// the drop-down arrow
		int cx = rc.Right - ArrowWidth / 2 - 3;
		int cy = rc.Y + rc.Height / 2;
		Point[] arrow = new Point[] { new Point(cx - 4, cy - 2), new Point(cx + 4, cy - 2), new Point(cx, cy + 2) };
		using (Brush brush = new SolidBrush(Enabled ? ForeColor : SystemColors.GrayText))
			g.FillPolygon(brush, arrow);
	}

	static TextFormatFlags ToTextFlags(ContentAlignment align)
	{
		TextFormatFlags flags = TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis;
		switch (align)
		{
			case ContentAlignment.TopLeft: case ContentAlignment.TopCenter: case ContentAlignment.TopRight:
				flags |= TextFormatFlags.Top; break;
			case ContentAlignment.BottomLeft: case ContentAlignment.BottomCenter: case ContentAlignment.BottomRight:
				flags |= TextFormatFlags.Bottom; break;
			default:
				flags |= TextFormatFlags.VerticalCenter; break;
		}
		switch (align)
		{
			case ContentAlignment.TopCenter: case ContentAlignment.MiddleCenter: case ContentAlignment.BottomCenter:
				flags |= TextFormatFlags.HorizontalCenter; break;
			case ContentAlignment.TopRight: case ContentAlignment.MiddleRight: case ContentAlignment.BottomRight:
				flags |= TextFormatFlags.Right; break;
			default:
				flags |= TextFormatFlags.Left; break;
		}
		return flags;
	}
}

/// <summary>
/// A button of the chart's editors that shows a colour and lets the user pick another one.
/// </summary>
internal class ColorButton : FillSwatchBase
{
	Color _color = Color.Empty;

	/// <summary>The colour shown; Empty for none.</summary>
	public Color Color
	{
		get { return _color; }
		set
		{
			_color = value;
			Invalidate();
		}
	}

	/// <summary>Whether no colour is set.</summary>
	public bool IsEmpty
	{
		get { return _color.IsEmpty; }
	}

	protected override void OnClick(EventArgs e)
	{
		using (ColorDialog dialog = new ColorDialog())
		{
			dialog.FullOpen = true;
			if (!_color.IsEmpty)
				dialog.Color = _color;
			if (dialog.ShowDialog(FindForm()) == DialogResult.OK)
				Color = dialog.Color;
		}
		base.OnClick(e);
	}

	/// <summary>
	/// Draws the colour as a 30 px sample ending 23 px from the right edge, as the fill swatch
	/// does; no colour draws no sample.
	/// </summary>
	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint(e);
		if (_color.IsEmpty)
			return;
		Rectangle rc = new Rectangle(ClientRectangle.Right - 53, ClientRectangle.Top + 5, 30, ClientRectangle.Height - 10);
		using (Brush brush = new SolidBrush(_color))
			e.Graphics.FillRectangle(brush, rc);
		e.Graphics.DrawRectangle(SystemPens.ControlText, rc);
	}
}
