using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The pop-up form of the chart's editors: it has no system caption of its own, but can show a
/// slim title strip with its text, and shows itself as a pop-up that gives OK unless it was
/// cancelled or its values are not valid.
/// </summary>
internal class CustomTitleBarForm : Form
{
	const int TitleHeight = 16;

	bool _titleBar;

	/// <summary>Set when the user cancels the pop-up (Escape).</summary>
	protected bool _isCancel;

	/// <summary>Whether the values of the form may be taken.</summary>
	protected virtual bool IsValid
	{
		get { return true; }
	}

	/// <summary>Whether the colours of the form may be taken.</summary>
	protected virtual bool AreColorsValid
	{
		get { return true; }
	}

	/// <summary>Sets the text of the title strip.</summary>
	protected void SetCaptionText(string text)
	{
		Text = text;
		if (_titleBar)
			Invalidate(new Rectangle(0, 0, ClientSize.Width, TitleHeight));
	}

	/// <summary>
	/// Turns the title strip on: the controls move down below it. Gives the form's current
	/// result.
	/// </summary>
	public DialogResult ShowCustomTitleBar()
	{
		if (!_titleBar)
		{
			_titleBar = true;
			SuspendLayout();
			foreach (Control control in Controls)
				control.Top += TitleHeight;
			ClientSize = new Size(ClientSize.Width, ClientSize.Height + TitleHeight);
			ResumeLayout();
			Invalidate();
		}
		return DialogResult;
	}

	/// <summary>
	/// Shows the form and waits until it closes; gives OK unless it was cancelled or its values
	/// are not valid.
	/// </summary>
	protected DialogResult ShowPopup()
	{
		_isCancel = false;
		ShowDialog();
		DialogResult = (!_isCancel && IsValid && AreColorsValid) ? DialogResult.OK : DialogResult.Cancel;
		return DialogResult;
	}

	protected override void OnKeyDown(KeyEventArgs e)
	{
		if (e.KeyCode == Keys.Escape)
			_isCancel = true;
		base.OnKeyDown(e);
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint(e);
		if (!_titleBar)
			return;
		Rectangle strip = new Rectangle(0, 0, ClientSize.Width, TitleHeight);
		using (Brush brush = new SolidBrush(SystemColors.ActiveCaption))
			e.Graphics.FillRectangle(brush, strip);
		TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(4, 0, strip.Width - 8, TitleHeight),
			SystemColors.ActiveCaptionText, TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
	}
}
