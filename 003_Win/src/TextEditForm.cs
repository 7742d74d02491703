/*
 * Shows a borderless popup holding a multiline text box, for editing a string in a given font
 * through TextContent and TextFont. Plain Enter closes it when CanClose allows. A mouse press
 * outside the form's bounds also closes it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

internal class TextEditForm : PopupForm
{
	private TextBox textBox1;
	/// <summary>
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.Container components = null;

	public Font TextFont { get { return textBox1.Font; } set { textBox1.Font = value; } }
	public string TextContent { get { return textBox1.Text; } set { textBox1.Text = value; } }

	public TextEditForm() : base(null)
	{

		//
		// Required for Windows Form Designer support
		//
		InitializeComponent();
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{			
		if( disposing && components != null )
		{
			components.Dispose();
		}
		base.Dispose( disposing );
	}

	public new DialogResult ApplyToolWindowStyle()
	{
		base.ApplyToolWindowStyle();
		return DialogResult;
	}

	/// <summary>
	/// Only plain Enter closes the form. With Control held, the key goes on to the base handler
	/// instead.
	/// </summary>
	protected override void OnKeyDown(KeyEventArgs e)
	{
		if (e.KeyCode == Keys.Enter && (Keys.Control & e.Modifiers) <= 0 && CanClose)
		{
			Close();
			return;
		}
		base.OnKeyDown (e);
	}

	protected override void OnLoad(EventArgs e)
	{
		base.OnLoad (e);
		// Capturing the mouse sends presses made outside the form to OnMouseDown, which can then
		// close the popup.
		Capture = true;
	}

	protected override void OnMouseDown(MouseEventArgs e)
	{
		// Location and MousePosition are both in screen coordinates, so the form's bounds can be
		// tested directly against the pointer.
		Rectangle r = new Rectangle(Location, Size);
		if (!r.Contains(Control.MousePosition))
		{
			Close();
		}
		base.OnMouseDown (e);
	}


	#region Windows Form Designer generated code
	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
	  this.textBox1 = new TextBox();
	  this.SuspendLayout();
	  this.textBox1.AcceptsReturn = true;
	  this.textBox1.AcceptsTab = true;
	  this.textBox1.BorderStyle = BorderStyle.FixedSingle;
	  this.textBox1.Dock = DockStyle.Fill;
	  this.textBox1.Multiline = true;
	  this.textBox1.Name = "textBox1";
	  this.textBox1.Size = new Size(136, 144);
	  this.textBox1.TabIndex = 0;
	  this.textBox1.Text = "textBox1";
	  this.textBox1.WordWrap = false;
	  this.ControlBox = false;
	  this.Controls.AddRange(new Control[] { this.textBox1 });
	  this.FormBorderStyle = FormBorderStyle.None;
	  this.MaximizeBox = false;
	  this.Name = "TextForm";
	  this.ShowInTaskbar = false;
	  this.ShowIcon = false;
	  this.StartPosition = FormStartPosition.Manual;
	  this.ResumeLayout(false);
	}
	#endregion

}
