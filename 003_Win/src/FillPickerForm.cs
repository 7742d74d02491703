/*
 * Lets the user pick a fill (simple color, gradient or hatch pattern, two colors, and an opaque
 * flag) in a popup below a source control. Radio, color, swap and opaque handlers keep the
 * controls in step and call UpdateList, which rebuilds one thumbnail per style, painted with the
 * current colors. ShowPickerDialog shows the form and blocks until it hides. Picking a thumbnail
 * stores the style and closes the form, and the caller then reads the properties back.
 * _initializing stops list rebuilds from being taken as user picks.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Chart3D;


/// <summary>
/// Defines the popup form used to edit fills of the 3D chart.
/// </summary>
internal class FillPickerForm : PopupForm
{
	#region Data
	ColorButton _btnFrom;
	ColorButton _btnTo;
	ImageListBox _lbFills;
	internal RadioButton simpleRadio;
	internal RadioButton gradientRadio;
	internal RadioButton patternRadio;
	ImageList _images;
	System.ComponentModel.IContainer components;
	C1.Win.C1Chart3D.GradientStyleEnum _mode;
	C1.Win.C1Chart3D.HatchStyleEnum _pattern = HatchStyleEnum.None;
	private Button _btnSwap;
	internal CheckBox opaqueCheck;

	/// <summary>
	/// True while UpdateList fills or empties the list, so OnListIndexChanged ignores the selection
	/// changes this causes.
	/// </summary>
	bool _initializing;
	private Control _source;

	#endregion

	#region Public Properties

	public Color Color1
	{
		get{ return _btnFrom.Color; }
		set{ _btnFrom.Color = value; }
	}

	public Color Color2
	{
		get{ return _btnTo.Color; }
		set{ _btnTo.Color = value; }
	}

	public GradientStyleEnum GradientStyle
	{
		get{ return _mode; }
		set{ _mode = value; }
	}

	public HatchStyleEnum HatchStyle
	{
		get{ return _pattern; }
		set{ _pattern = value; }
	}

	public bool Opaque
	{
		get{ return opaqueCheck.Checked; }
		set{ opaqueCheck.Checked = value; }
	}

	#endregion

	#region Private methods

	private void UpdateList()
	{
		// do nothing if no fill type is selected
		if (!simpleRadio.Checked && !gradientRadio.Checked && !patternRadio.Checked)
			return;

		// Without this flag, clearing the items or setting SelectedItem would run
		// OnListIndexChanged, which records a style and closes the form.
		_initializing = true;

		if (simpleRadio.Checked)
		{
			_lbFills.Visible = false;
			_btnTo.Visible = false;
			_btnSwap.Visible = false;
			_initializing = false;
			return;
		}

		// show items
		_lbFills.Visible = true;
		_btnTo.Visible = true;
		_btnSwap.Visible = true;

		_images.Images.Clear();
		// populate list with images
		_lbFills.BeginUpdate();
		_lbFills.Items.Clear();

		// Image i and item i are added together, so ImageListBox draws each style's thumbnail at
		// the matching row index. None is skipped because the Simple radio stands for it.
		if (gradientRadio.Checked)
		{
			foreach (C1.Win.C1Chart3D.GradientStyleEnum mode in Enum.GetValues(typeof(C1.Win.C1Chart3D.GradientStyleEnum)))
			{
				if (mode == GradientStyleEnum.None)
					continue;

				Bitmap bm = new Bitmap(_images.ImageSize.Width, _images.ImageSize.Height);
				Rectangle rectangle = new Rectangle(Point.Empty, bm.Size);
				Brush brush = ChartMath.CreateGradientBrush(Color1, Color2, rectangle, (C1.Util.Styles.GradientStyleEnum)mode);

				// Falls back to a plain Color1 fill when no gradient brush is returned for this
				// style.
				if (brush == null)
					brush = new SolidBrush(Color1);

				Graphics g = Graphics.FromImage(bm);
				g.FillRectangle(brush, rectangle);

				g.Dispose();

				if (brush != null)
					brush.Dispose();

				_images.Images.Add(bm);
				_lbFills.Items.Add( mode );	
			}
			if(_mode!=GradientStyleEnum.None)
				_lbFills.SelectedItem = _mode;
		}
		else if (patternRadio.Checked)
		{
			foreach (HatchStyleEnum hatch in Enum.GetValues(typeof(HatchStyleEnum)))
			{
				if (hatch == HatchStyleEnum.None)
					continue;
			
				Bitmap bm = new Bitmap(_images.ImageSize.Width, _images.ImageSize.Height);
				Rectangle rectangle = new Rectangle(Point.Empty, bm.Size);
				// Color2 is the hatch foreground and Color1 the background, the same order
				// FillSwatch paints with.
				Brush brush = new System.Drawing.Drawing2D.HatchBrush((System.Drawing.Drawing2D.HatchStyle)hatch, Color2, Color1);

				if (brush == null)
					brush = new SolidBrush(Color1);

				Graphics g = Graphics.FromImage(bm);
				g.FillRectangle(brush, rectangle);

				g.Dispose();

				if (brush != null)
					brush.Dispose();

				_images.Images.Add(bm);
			
				_lbFills.Items.Add( hatch );	
				
				if (_pattern != HatchStyleEnum.None)
					_lbFills.SelectedItem = _pattern;
			}
		}

		_lbFills.EndUpdate();
		_initializing = false;
	}
	#endregion

	#region Ctor
	internal FillPickerForm(Control source) : base (source)
	{
		InitializeComponent();

		// The height is reduced by one font height before the CaptionedForm style below adds
		// caption space of ImageSpace + 2.
		this.Size = new Size(this.Size.Width, this.Size.Height-this.FontHeight);

		if(source!=null)
		{
			ChartMath.PositionFormBelowControl(source, this);
			_source = source;
		}

		((CaptionedForm)this).ApplyToolWindowStyle();

		LocalizationManager.ApplyLocalization(this, this.components);
		_btnSwap.FlatStyle = FlatStyle.System;
	}
	#endregion

	#region Dispose
	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if(components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	}
	#endregion

	#region Code

	private void InitializeComponent()
	{
		this.Font = new System.Drawing.Font("Tahoma", 8F);
		this.components = new System.ComponentModel.Container();
		this.simpleRadio = new System.Windows.Forms.RadioButton();
		this.gradientRadio = new System.Windows.Forms.RadioButton();
		this.patternRadio = new System.Windows.Forms.RadioButton();
		this._lbFills = new ImageListBox();
		this._images = new System.Windows.Forms.ImageList(this.components);
		this._btnFrom = new ColorButton();
		this._btnTo = new ColorButton();
		this._btnSwap = new System.Windows.Forms.Button();
		this.opaqueCheck = new System.Windows.Forms.CheckBox();
		this.SuspendLayout();
		// 
		// simpleRadio
		// 
		this.simpleRadio.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
		this.simpleRadio.Location = new System.Drawing.Point(72, 4);
		this.simpleRadio.Name = "rbSimple";
		this.simpleRadio.Size = new System.Drawing.Size(64, 20);
		this.simpleRadio.TabIndex = 0;
		this.simpleRadio.Text = "Simple";
		this.simpleRadio.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
		// 
		// gradientRadio
		// 
		this.gradientRadio.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
		this.gradientRadio.Location = new System.Drawing.Point(136, 4);
		this.gradientRadio.Name = "rbGradient";
		this.gradientRadio.Size = new System.Drawing.Size(90, 20);
		this.gradientRadio.TabIndex = 1;
		this.gradientRadio.Text = "Gradient";
		this.gradientRadio.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
		// 
		// patternRadio
		// 
		this.patternRadio.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
		this.patternRadio.Location = new System.Drawing.Point(226, 4);
		this.patternRadio.Name = "rbPattern";
		this.patternRadio.Size = new System.Drawing.Size(64, 20);
		this.patternRadio.TabIndex = 2;
		this.patternRadio.Text = "Pattern";
		this.patternRadio.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
		// 
		// _lbFills
		// 
		this._lbFills.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		this._lbFills.ColumnWidth = 72;
		this._lbFills.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
		this._lbFills.Images = this._images;
		this._lbFills.IntegralHeight = false;
		this._lbFills.ItemHeight = 72;
		this._lbFills.Location = new System.Drawing.Point(8, 64);
		this._lbFills.MultiColumn = true;
		this._lbFills.Name = "lbFills";
		this._lbFills.Size = new System.Drawing.Size(272, 168);
		this._lbFills.TabIndex = 3;
		this._lbFills.SelectedIndexChanged += new System.EventHandler(this.OnListIndexChanged);
		// 
		// _images
		// 
		this._images.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit;
		this._images.ImageSize = new System.Drawing.Size(64, 64);
		this._images.TransparentColor = System.Drawing.Color.Transparent;
		// 
		// _btnFrom
		// 
		this._btnFrom.Color = System.Drawing.Color.Red;
		this._btnFrom.Location = new System.Drawing.Point(8, 34);
		this._btnFrom.Name = "btnColor1";
		this._btnFrom.Size = new System.Drawing.Size(100, 22);
		this._btnFrom.TabIndex = 4;
		this._btnFrom.Text = "Color1";
		this._btnFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this._btnFrom.Click += new System.EventHandler(this.ColorClickHandler);
		// 
		// _btnTo
		// 
		this._btnTo.Color = System.Drawing.Color.Red;
		this._btnTo.Location = new System.Drawing.Point(180, 34);
		this._btnTo.Name = "btnColor2";
		this._btnTo.Size = new System.Drawing.Size(100, 22);
		this._btnTo.TabIndex = 5;
		this._btnTo.Text = "Color2";
		this._btnTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this._btnTo.Click += new System.EventHandler(this.ColorClickHandler);
		// 
		// _btnSwap
		// 
		this._btnSwap.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
		this._btnSwap.Location = new System.Drawing.Point(115, 34);
		this._btnSwap.Name = "btnSwap";
		this._btnSwap.Size = new System.Drawing.Size(58, 22);
		this._btnSwap.TabIndex = 6;
		this._btnSwap.Text = "Swap";
		this._btnSwap.Click += new System.EventHandler(this.OnBtnSwapClicked);
		// 
		// opaqueCheck
		// 
		this.opaqueCheck.Location = new System.Drawing.Point(8, 4);
		this.opaqueCheck.Name = "cbOpaque";
		this.opaqueCheck.Size = new System.Drawing.Size(64, 20);
		this.opaqueCheck.TabIndex = 7;
		this.opaqueCheck.Text = "Opaque";
		this.opaqueCheck.CheckedChanged += new System.EventHandler(this.OnCbOpaqueCheckedChanged);
		// 
		// FillPickerForm
		// 
		this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		this.ClientSize = new System.Drawing.Size(274, 242);
		this.ControlBox = false;
		this.Controls.Add(this.opaqueCheck);
		this.Controls.Add(this._btnSwap);
		this.Controls.Add(this._btnTo);
		this.Controls.Add(this._btnFrom);
		this.Controls.Add(this._lbFills);
		this.Controls.Add(this.patternRadio);
		this.Controls.Add(this.gradientRadio);
		this.Controls.Add(this.simpleRadio);
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
		this.MinimumSize = new System.Drawing.Size(300, 248);
		this.Name = "FillPickerForm";
		this.ShowInTaskbar = false;
		this.ShowIcon = false;
		this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
		this.Load += new System.EventHandler(this.OnLoad);
		this.ResumeLayout(false);

	}
	#endregion

	#region Public methods

	/// <summary>
	/// Calls PopupForm's ApplyToolWindowStyle, which shows the form and, with WaitForClose left
	/// true, pumps messages until the form is hidden. Only then is Simple mode turned into cleared
	/// gradient and hatch styles.
	/// </summary>
	public System.Windows.Forms.DialogResult ShowPickerDialog()
	{
		base.ApplyToolWindowStyle();
		if(this.simpleRadio.Checked)
		{
			this._mode = GradientStyleEnum.None;
			this._pattern = HatchStyleEnum.None;
		}
		return this.DialogResult;
	}

	#endregion

	#region Protected methods

	/// <summary>
	/// Deactivation or Escape does not close the popup while the pointer is over either color
	/// button.
	/// </summary>
	protected override bool CanClose
	{
		get{ return !_btnFrom.MouseInButton && !_btnTo.MouseInButton; }
	}

	#endregion

	#region Event Handlers

	/// <summary>
	/// Rebuilds the thumbnails with the current colors. When the source is a FillSwatch, it also
	/// copies the whole fill state into it and repaints it as a live preview.
	/// </summary>
	private void ColorClickHandler(object sender, EventArgs e)
	{
		this.UpdateList();

		FillSwatch preview = _source as FillSwatch;
		if ( preview != null )
		{
			preview.PrimaryColor = Color1;
			preview.SecondaryColor = Color2;
			preview.Opaque = Opaque;

			preview.GradientStyle = this._mode;
			preview.HatchStyle = this._pattern;
		
			preview.Invalidate();
		}
	}

	/// <summary>
	/// A real pick sets the style for the checked radio and resets the other to None, then closes
	/// the form, which ends the wait in ShowPickerDialog.
	/// </summary>
	private void OnListIndexChanged(object sender, EventArgs e)
	{
		if(_initializing) 
			return;

		// set mode or pattern
		if(_lbFills.Items.Count>0 &&
			_lbFills.SelectedIndex>=0)
		{
			if(gradientRadio.Checked)
			{
				_mode = (GradientStyleEnum)_lbFills.SelectedItem;
			}
			else _mode = GradientStyleEnum.None;

			if(patternRadio.Checked)
			{
				_pattern = (HatchStyleEnum)_lbFills.SelectedItem;
			}
			else _pattern = HatchStyleEnum.None;
	
			this.Close();
		}
	}

	private void OnLoad(object sender, EventArgs e)
	{
		// Applies the enabled state for the initial Opaque value before and after the list is built.
		OnCbOpaqueCheckedChanged(this, new EventArgs());

		// Gradient takes precedence when both styles are set. Checking a radio raises
		// OnCheckedChanged, which already builds the list.
		if(_mode!=GradientStyleEnum.None)
			gradientRadio.Checked = true;
		else if(_pattern!=HatchStyleEnum.None)
			patternRadio.Checked = true;
		else simpleRadio.Checked = true;

		UpdateList();
		OnCbOpaqueCheckedChanged(this, new EventArgs());
	}

	/// <summary>
	/// CheckedChanged fires on both the radio being unchecked and the one being checked, so only
	/// the checked one acts.
	/// </summary>
	private void OnCheckedChanged(object sender, EventArgs e)
	{
		RadioButton radio = sender as RadioButton;
		if( radio!=null && radio.Checked )
		{
			if (radio.Name=="rbSimple")
			{
				_mode = GradientStyleEnum.None;
				_pattern = HatchStyleEnum.None;
			}
			this.UpdateList();
		}
	}

	private void OnBtnSwapClicked(object sender, EventArgs e)
	{
		// Equal colors would give identical thumbnails, so the rebuild is skipped.
		if(Color1 != Color2)
		{
			Color old = Color1;
			Color1 = Color2;
			Color2 = old;
			this.UpdateList();
		}
	}

	private void OnCbOpaqueCheckedChanged(object sender, EventArgs e)
	{
		if(opaqueCheck.Checked)
		{
			simpleRadio.Enabled = true;
			gradientRadio.Enabled = true;
			patternRadio.Enabled = true;
			_btnFrom.Enabled = true;
			_btnTo.Enabled = true;
			_btnSwap.Enabled = true;

			// only if gradient or pattern are checked
			if(!simpleRadio.Checked)
				_lbFills.Visible = true;
		}
		else
		{
			// With no fill, everything except the Opaque box is disabled and the list is hidden.
			simpleRadio.Enabled = false;
			gradientRadio.Enabled = false;
			patternRadio.Enabled = false;
			_btnFrom.Enabled = false;

			_lbFills.Visible = false;
			_btnTo.Enabled = false;
			_btnSwap.Enabled = false;
		}
	}

	#endregion
}
