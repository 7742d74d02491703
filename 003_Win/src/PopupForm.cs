using System;
using System.Windows.Forms;
using System.Drawing;

/// <summary>
/// The <see cref="PopupForm"/> class serves as a base class for many popups used by the designer.
/// </summary>
internal class PopupForm : CaptionedForm
{
	#region Ctor
	private Control _source;

	/// <summary>
	/// Initializes a new instance of the <see cref="PopupForm"/> class.
	/// </summary>
	internal PopupForm(Control source)
	{
		_source = source;
		this.KeyPreview = true;
		this.ControlBox = false;
		this.FormBorderStyle = FormBorderStyle.FixedDialog;
		this.ShowInTaskbar = false;
		this.StartPosition = FormStartPosition.Manual;

		if(source!=null)
		{ 
			// set dialog's caption from the source
			SetCaption(source.Text);
		}
	}
	#endregion

	#region Public properties

	/// <summary>
	/// Gets or sets whether the Popup form is in blocking mode
	/// </summary>
	public bool WaitForClose
	{
		get { return _blocking; }
		set 
		{
			_blocking = value;
		}
	}
	private bool _blocking = true;
	#endregion

	#region Protected methods

	protected override void OnKeyDown( KeyEventArgs e)
	{
		base.OnKeyDown(e);

		if (e.KeyCode == Keys.Escape)
		{
			if (this.CanClose)
				this.Close();
		}
	}

	protected override void OnDeactivate( EventArgs e)
	{
		base.OnDeactivate(e);

		if (this.CanClose)
			this.Close();
	}

	/// <summary>
	/// Shows the popup modelessly and, in blocking mode, pumps messages until it hides, so the
	/// caller gets the result only after closing; focus then returns to the source control.
	/// </summary>
	protected new DialogResult ApplyToolWindowStyle()
	{
		this.Show();
		// if in blocking mode, wait for all events to hide the editor
		if(WaitForClose)
		{
			// Spins on DoEvents, so re-entrant events of other windows can run while the popup is
			// open.
			while (this.Visible == true)
				Application.DoEvents();
		}
		if (_source != null)
		{
			_source.Focus();
		}
		return this.DialogResult;
	}

	/// <summary>
	/// Determines whether the popup can be closed when it is deactivated or Escape is pressed.
	/// </summary>
	protected virtual bool CanClose
	{
		get
		{
			return true;
		}
	}

	/// <summary>
	/// Gets whether mouse is positioned over the control
	/// </summary>
	protected bool MouseInside
	{
		get
		{
			Rectangle r = new Rectangle(this.Location, this.Size);
			// Compares screen coordinates: the form's Location and the mouse position are both on
			// screen.
			return r.Contains(Control.MousePosition);
		}
	}

	#endregion
}
