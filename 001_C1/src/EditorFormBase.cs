/*
 * Base for small editor popups that are shown modeless but block their caller like dialogs.
 * ShowCustomTitleBar shows the form and, while WaitForClose is set (the default), pumps messages
 * until the form is no longer visible. It then returns focus to the owner and reports
 * DialogResult. The form closes itself on Escape or when it loses activation, as long as
 * CloseOnDeactivate stays true.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

internal class EditorFormBase : CustomTitleBarForm
{
	private Control _owner;

	public bool WaitForClose
	{
		get
		{
			return _showProcessing;
		}
		set
		{
			_showProcessing = value;
		}
	}
	private bool _showProcessing = true;

	internal EditorFormBase(Control owner)
	{
		_owner = owner;
		KeyPreview = true;
		ControlBox = false;
		FormBorderStyle = FormBorderStyle.FixedDialog;
		ShowInTaskbar = false;
		StartPosition = FormStartPosition.Manual;

		if (owner != null)
		{
			SetCaptionText(owner.Text);
		}
	}

	protected override void OnKeyDown(KeyEventArgs e)
	{
		base.OnKeyDown (e);

		// Escape also depends on CloseOnDeactivate, so a subclass returning false there turns off
		// both ways of closing.
		if (e.KeyCode == Keys.Escape && CloseOnDeactivate)
			Close();
	}

	protected override void OnDeactivate(EventArgs e)
	{
		base.OnDeactivate (e);

		if (CloseOnDeactivate)
			Close();
	}

	protected new DialogResult ShowCustomTitleBar()
	{
		Show();

		if (WaitForClose)
		{
			while (Visible)
				Application.DoEvents();
		}

		if (_owner != null)
			_owner.Focus();

		return this.DialogResult;
	}

	protected virtual bool CloseOnDeactivate
	{
		get 
		{ 
			return true;
		}
	}

	protected bool MouseInside
	{
		get
		{
			// Compares the screen mouse position with the form's outer bounds, title bar and
			// border included.
			System.Drawing.Rectangle r = new System.Drawing.Rectangle(this.Location, this.Size);

			return r.Contains(System.Windows.Forms.Control.MousePosition);
		}
	}
}
