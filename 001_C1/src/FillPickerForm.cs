/*
 * Shows a popup editor that picks a fill: a plain color, or a gradient or hatch pattern between
 * two colors, with an opaque switch. The radio buttons choose the mode, and UpdateFillStyles draws
 * a 64x64 preview of every style except None into the image list and the list box. Picking a
 * preview records that style and closes the form. Load selects the radio that matches the incoming
 * styles, color changes are pushed straight to an owning FillSwatch, and ShowPicker clears both
 * styles when the popup ends in simple mode.
 */
using System;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using C1.Win.C1Chart;

internal class FillPickerForm : EditorFormBase
{
	private System.ComponentModel.IContainer components;

	ColorButton btnColor1;
	ColorButton btnColor2;
	ImageList images;
	private GradientStyleEnum _gradientStyle;
	private HatchStyleEnum _hatchStyle;
	internal System.Windows.Forms.RadioButton simpleRadio;
	internal System.Windows.Forms.RadioButton gradientRadio;
	internal System.Windows.Forms.RadioButton patternRadio;
	ImageListBox lbFills;
	private System.Windows.Forms.Button btnSwap;
	internal System.Windows.Forms.CheckBox opaqueCheck;
	private bool updatingFills;
	private Control _owner;

	public Color FirstColor
	{
		get { return btnColor1.Color; }
		set { btnColor1.Color = value; }
	}
	public Color SecondColor
	{
		get { return btnColor2.Color; }
		set { btnColor2.Color = value; }
	}
	public GradientStyleEnum GradientStyle
	{
		get { return _gradientStyle; }
		set { _gradientStyle = value; }
	}

	public HatchStyleEnum HatchStyle
	{
		get { return _hatchStyle; }
		set { _hatchStyle = value; }
	}

	public bool Opaque
	{
		get { return opaqueCheck.Checked; }
		set { opaqueCheck.Checked = value; }
	}

	private void UpdateFillStyles()
	{
		// With no radio checked, as FillSwatch sets up for texture fills, the controls and list
		// are left as they are.
		if (!simpleRadio.Checked && !gradientRadio.Checked && !patternRadio.Checked) return;
		// updatingFills makes lbFills_SelectedIndexChanged ignore the selection changes caused by
		// clearing and refilling the list, which would otherwise close the form.
		updatingFills = true;

		if (simpleRadio.Checked)
		{
			lbFills.Visible = false;
			btnColor2.Visible = false;
			btnSwap.Visible = false;

			updatingFills = false;
			return;
		}
		else
		{
			lbFills.Visible = true;
			btnColor2.Visible = true;
			btnSwap.Visible = true;

			// Images and items are added in the same loop, so each item's index is also its
			// preview's index in the image list.
			images.Images.Clear();
			lbFills.BeginUpdate();
			lbFills.Items.Clear();
			if (gradientRadio.Checked)
			{
				foreach (GradientStyleEnum style in Enum.GetValues(typeof(GradientStyleEnum)))
				{
					if (style != GradientStyleEnum.None)
					{
						Bitmap bmp = new Bitmap(images.ImageSize.Width, images.ImageSize.Height);
						Rectangle rc = new Rectangle(Point.Empty, bmp.Size);
						Brush brush = ChartMath.CreateGradientBrush(FirstColor, SecondColor, rc, (C1.Util.Styles.GradientStyleEnum)style);
						// A null gradient brush falls back to a preview in solid FirstColor.
						if (brush == null) brush = new SolidBrush(FirstColor);
						Graphics g = Graphics.FromImage(bmp);
						g.FillRectangle(brush, rc);
						g.Dispose();
						if (brush != null) brush.Dispose();

						images.Images.Add(bmp);
					
						lbFills.Items.Add(style);
					}
				}

				// The stored style is preselected only when one is set, since None has no preview.
				if (_gradientStyle != GradientStyleEnum.None) lbFills.SelectedItem = _gradientStyle;
			}
			else
			{
				foreach (HatchStyleEnum style in Enum.GetValues(typeof(HatchStyleEnum)))
				{
					if (style != HatchStyleEnum.None)
					{
						Bitmap bmp = new Bitmap(images.ImageSize.Width, images.ImageSize.Height);
						Rectangle rc = new Rectangle(Point.Empty, bmp.Size);
						// The hatch lines use SecondColor on a FirstColor background, the same
						// order FillSwatch.OnPaint uses.
						Brush brush = new HatchBrush((System.Drawing.Drawing2D.HatchStyle)style, SecondColor, FirstColor);
						if (brush == null) brush = new SolidBrush(FirstColor);
						Graphics g = Graphics.FromImage(bmp);
						g.FillRectangle(brush, rc);
						g.Dispose();
						if (brush != null) brush.Dispose();
						
						images.Images.Add(bmp);
					
						lbFills.Items.Add(style);
					}

					if (_hatchStyle != HatchStyleEnum.None) lbFills.SelectedItem = _hatchStyle;
				}
			}

			lbFills.EndUpdate();			
		}

		updatingFills = false;
	}

	internal FillPickerForm(Control owner) : base(owner)
	{
		_hatchStyle = HatchStyleEnum.None;
		// This call is required by the Windows Form Designer.
		InitializeComponent();
		Size = new Size(Size.Width, Size.Height-this.FontHeight);
		// _owner stays null without an owner, so ColorSelectorClick then updates no swatch.
		if (owner != null)
		{
			ChartMath.PositionFormBelowControl(owner, this);
			_owner= owner;
		}
		((CustomTitleBarForm)this).ShowCustomTitleBar();
		LocalizationManager.ApplyLocalization(this, this.components);
		btnSwap.FlatStyle = FlatStyle.System;
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		if (disposing && components != null) 
		{
			components.Dispose();
		}

		base.Dispose( disposing );
	}

	#region Windows Form Designer generated code
	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
        this.Font = new Font("Tahoma", 8);
        this.components = new System.ComponentModel.Container();
        this.simpleRadio = new System.Windows.Forms.RadioButton();
        this.gradientRadio = new System.Windows.Forms.RadioButton();
        this.patternRadio = new System.Windows.Forms.RadioButton();
		this.lbFills = new ImageListBox();
        this.images = new System.Windows.Forms.ImageList(this.components);
        this.btnColor1 = new ColorButton();
        this.btnColor2 = new ColorButton();
		this.btnSwap = new System.Windows.Forms.Button();
		this.opaqueCheck = new System.Windows.Forms.CheckBox();
        SuspendLayout();

        this.simpleRadio.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
        this.simpleRadio.Location = new System.Drawing.Point(72, 4);
        this.simpleRadio.Name = "rbSimple";
        this.simpleRadio.Size = new System.Drawing.Size(64, 20);
        this.simpleRadio.TabIndex = 0;
        this.simpleRadio.Text = "Simple";
        this.simpleRadio.CheckedChanged += new System.EventHandler(this.rbChanged);

        this.gradientRadio.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
        this.gradientRadio.Location = new System.Drawing.Point(136, 4);
        this.gradientRadio.Name = "rbGradient";
        this.gradientRadio.Size = new System.Drawing.Size(90, 20);
        this.gradientRadio.TabIndex = 1;
        this.gradientRadio.Text = "Gradient";
        this.gradientRadio.CheckedChanged += new System.EventHandler(this.rbChanged);

        this.patternRadio.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
        this.patternRadio.Location = new System.Drawing.Point(226, 4);
        this.patternRadio.Name = "rbPattern";
        this.patternRadio.Size = new System.Drawing.Size(64, 20);
        this.patternRadio.TabIndex = 2;
        this.patternRadio.Text = "Pattern";
        this.patternRadio.CheckedChanged += new System.EventHandler(this.rbChanged);

        // lbFills
		this.lbFills.BorderStyle = BorderStyle.FixedSingle;
		this.lbFills.ColumnWidth = 72;
		this.lbFills.DrawMode = DrawMode.OwnerDrawFixed;
		this.lbFills.Images = this.images;
		this.lbFills.IntegralHeight = false;
		this.lbFills.ItemHeight = 72;
		this.lbFills.Location = new System.Drawing.Point(8, 64);
		this.lbFills.MultiColumn = true;
		this.lbFills.Name = "lbFills";
		this.lbFills.Size = new System.Drawing.Size(272, 168);
		this.lbFills.TabIndex = 3;
		this.lbFills.SelectedIndexChanged += new System.EventHandler(this.lbFills_SelectedIndexChanged);

		// images
		this.images.ColorDepth = ColorDepth.Depth24Bit;
		this.images.ImageSize = new System.Drawing.Size(64,64);
		this.images.TransparentColor = System.Drawing.Color.Transparent;
        // btnColor1
        this.btnColor1.Color = System.Drawing.Color.Red;
        this.btnColor1.Location = new System.Drawing.Point(8, 34);
        this.btnColor1.Name = "btnColor1";
        this.btnColor1.Size = new System.Drawing.Size(100, 22);
        this.btnColor1.TabIndex = 4;
        this.btnColor1.Text = "Color1";
        this.btnColor1.TextAlign = ContentAlignment.MiddleLeft;
        this.btnColor1.Click += new EventHandler(this.ColorSelectorClick);
       
        // btnColor2
        this.btnColor2.Color = System.Drawing.Color.Red;
        this.btnColor2.Location = new System.Drawing.Point(180, 34);
        this.btnColor2.Name = "btnColor2";
        this.btnColor2.Size = new System.Drawing.Size(100, 22);
        this.btnColor2.TabIndex = 5;
        this.btnColor2.Text = "Color2";
        this.btnColor2.TextAlign = ContentAlignment.MiddleLeft;
		this.btnColor2.Click += new EventHandler(this.ColorSelectorClick);
        this.btnSwap.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
        this.btnSwap.Location = new System.Drawing.Point(115, 34);
        this.btnSwap.Name = "btnSwap";
        this.btnSwap.Size = new System.Drawing.Size(58, 22);
        this.btnSwap.TabIndex = 6;
        this.btnSwap.Text = "Swap";
        this.btnSwap.Click += new EventHandler(this.btnSwap_Clicked);
        this.opaqueCheck.Location = new System.Drawing.Point(8, 4);
        this.opaqueCheck.Name = "cbOpaque";
        this.opaqueCheck.Size = new System.Drawing.Size(64, 20);
        this.opaqueCheck.TabIndex = 7;
        this.opaqueCheck.Text = "Opaque";
        this.opaqueCheck.CheckedChanged += new System.EventHandler(this.cbOpaque_CheckedChanged);
		// dialogue FillPicker
        AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		ClientSize = new System.Drawing.Size(274, 242);
		ControlBox = false;
		Controls.AddRange(new System.Windows.Forms.Control[] {
					  this.opaqueCheck,
					  this.btnSwap,
					  this.btnColor2,
					  this.btnColor1,
					  this.lbFills,
					  this.patternRadio,
					  this.gradientRadio,
					  this.simpleRadio});
		FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
		MinimumSize = new System.Drawing.Size(300, 248);
		Name = "FillPickerForm";
		ShowInTaskbar = false;
		ShowIcon = false;
		StartPosition = System.Windows.Forms.FormStartPosition.Manual;
		Load += new EventHandler(this.FillPickerForm_Load);
		this.ResumeLayout(false);

	}
	#endregion

	public System.Windows.Forms.DialogResult ShowPicker()
	{
		base.ShowPopup();
		// Simple mode clears both styles, so the caller reads a plain fill.
		if (simpleRadio.Checked)
		{
			_hatchStyle = HatchStyleEnum.None;
			_gradientStyle = GradientStyleEnum.None;
		}
		return this.DialogResult;
	}

	protected override bool AreColorsValid
	{
		get
		{
			return !btnColor1.IsEmpty && !btnColor2.IsEmpty;
		}
	}
        
	/// <summary>
	/// Rebuilds the previews with the current colors and copies every setting to an owning
	/// FillSwatch so it repaints at once.
	/// </summary>
	private void ColorSelectorClick(object sender, EventArgs e)
	{
        UpdateFillStyles();
        FillSwatch picker = _owner as FillSwatch;
        if (picker != null)
        {
            picker.Color1 = FirstColor;
            picker.Color2 = SecondColor;
            picker.Opaque = Opaque;

            picker.GradientStyle = GradientStyle;
            picker.HatchStyle = HatchStyle;


            picker.Invalidate();
        }
	}

	private void lbFills_SelectedIndexChanged(object sender, System.EventArgs e)
	{
		if (updatingFills) return;

		// Only a real selection in a filled list counts. The style for the checked mode is kept,
		// the other is cleared, and the form closes.
		if (lbFills.Items.Count > 0 && lbFills.SelectedIndex >= 0)
		{
			if (gradientRadio.Checked)
				_gradientStyle = (GradientStyleEnum)lbFills.SelectedItem;
			else _gradientStyle = GradientStyleEnum.None;


			if (patternRadio.Checked)
				_hatchStyle = (HatchStyleEnum)lbFills.SelectedItem;
			else _hatchStyle = HatchStyleEnum.None;

			
			this.Close();
		}
	}

	/// <summary>
	/// Opaque state is applied before and after the rebuild so controls end enabled, disabled or
	/// hidden correctly. Gradient wins if both styles are set. The explicit rebuild covers a radio
	/// that was already checked and so raised no CheckedChanged.
	/// </summary>
	private void FillPickerForm_Load(object sender, EventArgs e)
	{
		cbOpaque_CheckedChanged(this, new EventArgs());
		if (_gradientStyle != GradientStyleEnum.None) gradientRadio.Checked = true;
		else if (_hatchStyle != HatchStyleEnum.None) patternRadio.Checked = true;
		else simpleRadio.Checked = true;

		UpdateFillStyles();
		cbOpaque_CheckedChanged(this, new EventArgs());
	}

	private void rbChanged(object sender, System.EventArgs e)
	{
		RadioButton button = sender as RadioButton;
		// CheckedChanged fires for the radio being unchecked as well, so only the newly checked
		// one acts. The name tested is the one set in InitializeComponent.
		if (button != null && button.Checked)
		{
			if (button.Name == "rbSimple")
			{
				_gradientStyle = GradientStyleEnum.None;
				_hatchStyle = HatchStyleEnum.None;
			}
			UpdateFillStyles();
		}
	}

	private void btnSwap_Clicked(object sender, System.EventArgs e)
	{
		// Equal colors would give identical previews, so no rebuild is needed.
		if (btnColor1.Color != btnColor2.Color)
		{
			Color tmp = btnColor1.Color;
			btnColor1.Color = btnColor2.Color;
			btnColor2.Color = tmp;
			UpdateFillStyles();
		}
	}

	/// <summary>
	/// Without opaque every fill control is disabled and the list hidden. With opaque every control
	/// is enabled again, and the list returns only outside simple mode.
	/// </summary>
	private void cbOpaque_CheckedChanged(object sender, System.EventArgs e)
	{
		if (opaqueCheck.Checked)
		{
			simpleRadio.Enabled = true;
			gradientRadio.Enabled = true;
			patternRadio.Enabled = true;
			btnColor1.Enabled = true;
			btnColor2.Enabled = true;
			btnSwap.Enabled = true;

			if (!simpleRadio.Checked)
			{
				lbFills.Visible = true;
			}
		}
		else
		{
			simpleRadio.Enabled = false;
			gradientRadio.Enabled = false;
			patternRadio.Enabled = false;
			btnColor1.Enabled = false;

			lbFills.Visible = false;
			btnColor2.Enabled = false;
			btnSwap.Enabled = false;
		}
	}
}
