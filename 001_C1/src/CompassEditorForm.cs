/*
 * Small dialog that picks one of four compass directions from buttons laid out in a cross. The
 * owner sets Direction and ShowDirectionButtons, then calls ShowCustomTitleBar. That call can
 * limit the visible buttons to one axis, then blocks in the base class until the form hides. On
 * load the current direction's button is highlighted. Clicking any button stores its direction and
 * closes the form, which ends the wait so the owner can read Direction.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

internal class CompassEditorForm : EditorFormBase
{
	private Button btnNorth;
	private Button btnWest;
	private Button btnEast;
	private Button btnSouth;
	private Container components = null;

	public CompassEnum Direction
	{
		get
		{
			return _value;
		}
		set
		{
			_value = value;
		}
	}
	private CompassEnum _value = CompassEnum.East;

	public bool ShowDirectionButtons
	{
		get
		{
			return _showStyle;
		}
		set
		{
			_showStyle = value;
		}
	}
	private bool _showStyle = false;

	internal CompassEditorForm(Control owner)
		: base(owner)
	{
		InitializeComponent();

		if (owner != null)
		{
			// Opens directly below the owner control, aligned with its left edge, in screen
			// coordinates.
			Location = owner.PointToScreen(new Point(0, owner.Height));
		}

		Size = new Size(Size.Width, Size.Height - ClientSize.Height - Size.Width + ClientSize.Width);

		((CustomTitleBarForm)this).ShowCustomTitleBar();
	}

	protected override void Dispose( bool disposing )
	{

		if( disposing && components != null)
		{
			components.Dispose();
		}

		base.Dispose( disposing );
	}

	public new DialogResult ShowCustomTitleBar()
	{
		if (_showStyle)
		{
			// North and South keep only the vertical pair visible, and East and West keep only the
			// horizontal pair, so the choice stays within the current axis.
			bool vertical = _value == CompassEnum.North || _value == CompassEnum.South;
			btnEast.Visible = !vertical;
			btnWest.Visible = !vertical;
			btnNorth.Visible = vertical;
			btnSouth.Visible = vertical;
		}

		return base.ShowCustomTitleBar();
	}

	/// <summary>
	/// Lays out four 48x23 buttons in a cross inside a 144x72 client area: North and South in the
	/// middle column, West and East in the middle row.
	/// </summary>
	private void InitializeComponent()
	{
		this.btnNorth = new System.Windows.Forms.Button();
		this.btnWest = new System.Windows.Forms.Button();
		this.btnEast = new System.Windows.Forms.Button();
		this.btnSouth = new System.Windows.Forms.Button();
		this.SuspendLayout();
		// btnNorth
		this.btnNorth.Location = new System.Drawing.Point(48, 0);
		this.btnNorth.Name = "btnNorth";
		this.btnNorth.Size = new System.Drawing.Size(48, 23);
		this.btnNorth.TabIndex = 0;
		this.btnNorth.Text = "North";
		this.btnNorth.Click += new System.EventHandler(this.DirectionButton_Click);
		// btnWest
		this.btnWest.Location = new System.Drawing.Point(0, 24);
		this.btnWest.Name = "btnWest";
		this.btnWest.Size = new System.Drawing.Size(48, 23);
		this.btnWest.TabIndex = 1;
		this.btnWest.Text = "West";
		this.btnWest.Click += new System.EventHandler(this.DirectionButton_Click);
		// btnEast
		this.btnEast.Location = new System.Drawing.Point(96, 24);
		this.btnEast.Name = "btnEast";
		this.btnEast.Size = new System.Drawing.Size(48, 23);
		this.btnEast.TabIndex = 2;
		this.btnEast.Text = "East";
		this.btnEast.Click += new System.EventHandler(this.DirectionButton_Click);
		// btnSouth
		this.btnSouth.Location = new System.Drawing.Point(48, 48);
		this.btnSouth.Name = "btnSouth";
		this.btnSouth.Size = new System.Drawing.Size(48, 23);
		this.btnSouth.TabIndex = 3;
		this.btnSouth.Text = "South";
		this.btnSouth.Click += new System.EventHandler(this.DirectionButton_Click);
		// CompassEditorForm
		this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		this.ClientSize = new System.Drawing.Size(144, 72);
		this.ControlBox = false;
		this.Controls.AddRange(new System.Windows.Forms.Control[] {
																	  this.btnEast,
																	  this.btnWest,
																	  this.btnSouth,
																	  this.btnNorth});
		this.FormBorderStyle = FormBorderStyle.FixedDialog;
		this.MinimumSize = new System.Drawing.Size(150, 78);
		this.Name = "CompassEditorForm";
		this.ShowInTaskbar = false;
		this.ShowIcon = false;
		this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
		this.Load += new System.EventHandler(this.CompassEditorForm_Load);
		this.ResumeLayout(false);

	}

	private void CompassEditorForm_Load(object sender, System.EventArgs e)
	{
		switch (_value)
		{
			// Marks the current direction by giving its button a dark flat look; a value outside
			// these four cases leaves every button unmarked.
			case CompassEnum.East:
				btnEast.BackColor = SystemColors.ControlDark;
				btnEast.FlatStyle = FlatStyle.Flat;
				break;
			case CompassEnum.West:
				btnWest.BackColor = SystemColors.ControlDark;
				btnWest.FlatStyle = FlatStyle.Flat;
				break;
			case CompassEnum.South:
				btnSouth.BackColor = SystemColors.ControlDark;
				btnSouth.FlatStyle = FlatStyle.Flat;
				break;
			case CompassEnum.North:
				btnNorth.BackColor = SystemColors.ControlDark;
				btnNorth.FlatStyle = FlatStyle.Flat;
				break;
		}
	}

	private void DirectionButton_Click(object sender, System.EventArgs e)
	{
		if (sender == btnWest)
			_value = CompassEnum.West;
		else if (sender == btnEast)
			_value = CompassEnum.East;
		else if (sender == btnNorth)
			_value = CompassEnum.North;
		else if (sender == btnSouth)
			_value = CompassEnum.South;

		// Closing hides the form, which ends the wait loop in EditorFormBase.ShowCustomTitleBar.
		Close();
	}
}
