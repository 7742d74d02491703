/*
 * Small WinForms editors, each built from child controls: an owner-drawn list box that shows
 * images from an ImageList, popup forms (on EditorFormBase) for a line style, a point symbol,
 * multiline text and a property grid, and two preview swatches. A swatch draws a small sample of
 * its current values. When clicked, it seeds the matching editor form with those values, calls
 * ShowEditor, then copies the form's values back and repaints. The editor forms keep no state of
 * their own: their properties read and write the child buttons and spinners directly. In each
 * form, clicking the large sample button closes it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;

#region ** internal: ImageListBox control

/// <summary>
/// Each item's index doubles as its image index; with DrawImages false only the item background is
/// painted.
/// </summary>
internal class ImageListBox : ListBox
{
	private ImageList _images;

	public ImageListBox()
	{
		this.DrawMode = DrawMode.OwnerDrawFixed;
		this.DrawItem += new DrawItemEventHandler(PaintItem);
	}

	bool _showImages = true;
	/// <summary>
	/// Gap in pixels left of the image and between the image and the text.
	/// </summary>
	Size _margin = new Size(4, 4);

	internal bool DrawImages
	{
		get
		{
			return _showImages;
		}

		set
		{
			_showImages = value;
		}
	}

	public ImageList Images
	{
		get
		{
			return _images;
		}

		set
		{
			if (_images == value)
			{
				return;
			}

			_images = value;
			// Items are rebuilt as the integers 0..n-1 only when the counts differ, so each item's
			// text is its own index; a list whose count already matches keeps its items. Example:
			// 3 images and an empty list give items 0, 1, 2.
			if (_images != null && _images.Images.Count != Items.Count && !DesignMode)
			{
				BeginUpdate();
				Items.Clear();
				for (int i = 0; i < _images.Images.Count; i++)
				{
					Items.Add(i);
				}
				EndUpdate();
			}
			Invalidate();
		}
	}

	protected virtual void PaintItem(object sender, DrawItemEventArgs e)
	{
		e.DrawBackground();
		if (_showImages)
		{
			// Draw the item image
			Rectangle r = Rectangle.Empty;
			Rectangle r1 = e.Bounds;
			// The text rectangle moves right of the image. Example: bounds X=0, width 100, 16 px
			// image gives image at X=4, text at X=24 with width 100-16-8=76.
			if (_images != null && _images.Images.Count > 0 && e.Index >= 0 && e.Index < _images.Images.Count)
			{
				r = new Rectangle(e.Bounds.X + _margin.Width, e.Bounds.Y + _margin.Height, _images.Images[e.Index].Width, _images.Images[e.Index].Height);
				e.Graphics.DrawImage(_images.Images[e.Index], r);
				r1 = new Rectangle(r.Right + _margin.Width, e.Bounds.Y, e.Bounds.Width - r.Width - _margin.Width * 2, e.Bounds.Height);
			}

			// Draw the text
			if (r1.Width > 0 && e.Index >= 0 && e.Index < this.Items.Count)
			{
				// Text is vertically centred and drawn only when the text area has positive width
				// and the index is valid.
				SolidBrush sb = new SolidBrush(e.ForeColor);
				StringFormat sf = new StringFormat();
				sf.LineAlignment = StringAlignment.Center;
				e.Graphics.DrawString(this.Items[e.Index].ToString(), this.Font, sb, r1, sf);
				sb.Dispose();
			}
			// The test is for equality, so it matches only when Selected is the sole state flag.
			if (e.State == DrawItemState.Selected)
			{
				e.DrawFocusRectangle();
			}
		}
	}

	/// <summary>
	/// The list box owns its ImageList: whatever was assigned to Images is disposed here too.
	/// </summary>
	protected override void Dispose(bool disposing)
	{
		// Clean up any resources being used.
		if (disposing)
		{
			if (_images != null)
			{
				_images.Dispose();
				_images = null;
			}
		}
		base.Dispose(disposing);
	}
}
#endregion

#region ** internal: LinePattern Editor

/// <summary>
/// Line style popup: colour, pattern and width buttons, with a sample line on the top button.
/// </summary>
internal class LineEditorForm : EditorFormBase
{
	/// <summary>
	/// Margin subtracted from client height when capping a pen width.
	/// </summary>
	const int _maxWidth = 6;
	private LinePatternButton btnLinePattern;
	private ColorButton btnLineColor;
	private LineWidthButton btnLineWidth;
	private System.Windows.Forms.Button button1;
	
	private System.ComponentModel.Container components = null;

	internal LineEditorForm(Control control) : base(control)
	{
		//
		// Required for Windows Form Designer support
		//
		InitializeComponent();
		// The height is reduced by one font height after the designer layout is applied.
		Size = new Size(Size.Width, Size.Height - FontHeight );
		if (control != null)
		{
			DataFieldLister.PositionFormBelow(control, this);
		}

		((CustomTitleBarForm)this).ShowCustomTitleBar();
		LocalizationManager.ApplyLocalization(this, components);            
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose(bool disposing)
	{
		if (disposing)
		{
			if (components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose(disposing);
	}
	#region Windows Form Designer generated code

	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
		this.btnLinePattern = new LinePatternButton();
		this.btnLineColor = new ColorButton();
		this.btnLineWidth = new LineWidthButton();
		this.button1 = new System.Windows.Forms.Button();
		this.SuspendLayout();
		// 
		// btnLinePattern
		// 
		this.btnLinePattern.Location = new System.Drawing.Point(8, 88);
		this.btnLinePattern.Name = "btnLinePattern";
		this.btnLinePattern.Size = new System.Drawing.Size(104, 23);
		this.btnLinePattern.TabIndex = 5;
		this.btnLinePattern.Text = "Pattern";
		this.btnLinePattern.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnLinePattern.SelectedValue = null;
		this.btnLinePattern.Click += new System.EventHandler(this.btnLineColor_Click);
		// 
		// btnLineColor
		// 
		this.btnLineColor.Color = System.Drawing.Color.Red;
		this.btnLineColor.Location = new System.Drawing.Point(8, 56);
		this.btnLineColor.Name = "btnLineColor";
		this.btnLineColor.Size = new System.Drawing.Size(104, 23);
		this.btnLineColor.TabIndex = 3;
		this.btnLineColor.Text = "Color";
		this.btnLineColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnLineColor.Click += new System.EventHandler(this.btnLineColor_Click);
		// 
		// btnLineWidth
		// 
		this.btnLineWidth.Location = new System.Drawing.Point(8, 120);
		this.btnLineWidth.Name = "btnLineWidth";
		this.btnLineWidth.Size = new System.Drawing.Size(104, 23);
		this.btnLineWidth.TabIndex = 4;
		this.btnLineWidth.Text = "Width";
		this.btnLineWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnLineWidth.SelectedValue = null;
		this.btnLineWidth.Click += new System.EventHandler(this.btnLineColor_Click);
		// 
		// button1
		// 
		this.button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
		this.button1.Location = new System.Drawing.Point(8, 8);
		this.button1.Name = "button1";
		this.button1.Size = new System.Drawing.Size(104, 40);
		this.button1.TabIndex = 8;
		this.button1.Click += new System.EventHandler(this.button1_Click);
		this.button1.Paint += new System.Windows.Forms.PaintEventHandler(this.button1_Paint);
		// 
		// LineEditorForm
		// 
		this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		this.ClientSize = new System.Drawing.Size(120, 150);
		this.ControlBox = false;
		this.Controls.AddRange(new System.Windows.Forms.Control[] {
					  this.button1,
					  this.btnLinePattern,
					  this.btnLineColor,
					  this.btnLineWidth});
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
		this.MinimumSize = new System.Drawing.Size(122, 152);
		this.Name = "LineEditorForm";
		this.ShowInTaskbar = false;
		this.ShowIcon = false;
		this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
		this.ResumeLayout(false);

	}
	#endregion

	/// <summary>
	/// Caps w at the client height minus 6, with no lower bound. Example: client height 40, w 50
	/// gives 34; w 10 stays 10.
	/// </summary>
	static internal int ClampToClientHeight(Control c, int w)
	{
		if (w > c.ClientSize.Height - _maxWidth)
		{
			w = c.ClientSize.Height - _maxWidth;
		}
		return w;
	}

	/// <summary>
	/// The form is not valid while any of its three buttons has its popup open.
	/// </summary>
	protected override bool IsValid
	{
		get
		{
			return !btnLineColor.IsPoppedUp && !((FillSwatchBase)btnLinePattern).IsPoppedUp && !((FillSwatchBase)btnLineWidth).IsPoppedUp;
		}
	}

	/// <summary>
	/// Shared Click handler for all three buttons; it only repaints the sample so it shows the new
	/// choice.
	/// </summary>
	private void btnLineColor_Click(object sender, EventArgs e)
	{
		this.button1.Invalidate();

	}

	public DialogResult ShowEditor() 
	{
		return base.ShowPopup();
	}

	private void button1_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
	{
		// Nothing is drawn for None. Otherwise the pattern value is cast straight to DashStyle, so
		// the drawn dash is whichever DashStyle shares its numeric value.
		if (LinePattern != LinePatternEnum.None)
		{
			int w = ClampToClientHeight( sender as Control, LineWidth );
			Pen p = new Pen(LineColor, w);
			p.DashStyle = (System.Drawing.Drawing2D.DashStyle)LinePattern;

			int y = button1.ClientRectangle.Y + button1.ClientRectangle.Height / 2;
			// Horizontal line at mid-height, inset 5 px from each side.
			e.Graphics.DrawLine(p, button1.ClientRectangle.Left + 5, y, button1.ClientRectangle.Right - 5, y);
			p.Dispose();
		}
	}

	private void button1_Click(object sender, System.EventArgs e)
	{
		Close();
	}
	
	public Color LineColor
	{
		get
		{
			return btnLineColor.Color;
		}
		set
		{
			btnLineColor.Color = value;
		}
	}

	public int LineWidth
	{
		get
		{
			// Unboxing throws if SelectedValue is still null, so this must be set before it is
			// read.
			return (int)btnLineWidth.SelectedValue;
		}
		set
		{
			btnLineWidth.SelectedValue = value;
		}
	}

	public LinePatternEnum LinePattern
	{
		get
		{
			// An unset pattern reads as None.
			if (btnLinePattern.SelectedValue != null)
			{
				return (LinePatternEnum)btnLinePattern.SelectedValue;
			}
			return LinePatternEnum.None;
		}
		set
		{
			btnLinePattern.SelectedValue = value;
		}
	}
}

/// <summary>
/// Swatch that shows "Line" or "No line" and a short sample, and opens LineEditorForm when clicked.
/// </summary>
internal class LinePreview : FillSwatchBase
{
	private SolidBrush _sb;
	private int _w;
	private LinePatternEnum _p = LinePatternEnum.None;
	/// <summary>
	/// Localized labels shared by all instances, loaded once by the first constructor.
	/// </summary>
	private static string _linestr;
	private static string _nolinestr;

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]        
	public Color LineColor
	{
		get { return _c;  }
		set { _c = value; Invalidate(); }
	}

	/// <summary>
	/// Backing field for both LineColor and PenColor.
	/// </summary>
	private Color _c = Color.Red;
	
	public LinePreview() : base()
	{
		if (_linestr == null)
		{
			_linestr = LocalizationManager.GetString("Line");
			_nolinestr = LocalizationManager.GetString("No line");
		}
		_sb = new SolidBrush(_c);
	}

	/// <summary>
	/// Returns null for None; otherwise the caller must dispose the returned pen.
	/// </summary>
	private Pen GetSamplePen()
	{
		if (_p != LinePatternEnum.None)
		{
			int w = LineEditorForm.ClampToClientHeight( this, _w );
			Pen p = new Pen(_c, w);
			p.DashStyle = (DashStyle)_p;
			return p;
		}
		return null;
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		// The label is chosen from the pattern before base painting runs.
		if (_p == LinePatternEnum.None)
		{
			Text = _nolinestr;
		}
		else
		{
			Text = _linestr;
		}
		base.OnPaint (e);

		Pen p = GetSamplePen();
		if (p != null)
		{
			int y = ClientRectangle.Y + ClientRectangle.Height / 2;
			// The sample spans 53 to 23 px left of the right edge, 30 px long. Example: width 120
			// draws from x 67 to 97.
			e.Graphics.DrawLine(p, ClientRectangle.Right - 53, y, ClientRectangle.Right - 23, y);
			p.Dispose();
		}
	}

	protected override void OnClick(EventArgs e)
	{
		// The values are seeded before ShowEditor and copied back afterwards with no check of the
		// result. Click is raised only after the new values are stored.
		LineEditorForm form = new LineEditorForm(this);
		form.LineColor = _c;
		form.LinePattern = _p;
		form.LineWidth = _w;
		form.ShowEditor();

		_c = form.LineColor;
		_p = form.LinePattern;
		_w = form.LineWidth;

		base.OnClick(e);
		Invalidate();
	}

	protected override void Dispose(bool disposing)
	{
		if (disposing)
		{
			if (_sb != null)
			{
				_sb.Dispose();
				_sb = null;
			}
		}

		base.Dispose (disposing);
	}

	/// <summary>
	/// Same field as LineColor; both setters repaint.
	/// </summary>
	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]        
	public Color PenColor
	{
		get { return _c;  }
		set { _c = value; Invalidate(); }
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]        
	public int LineWidth
	{
		get { return _w; }
		set	{ _w = value; Invalidate(); }
	}
	
	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]        
	public LinePatternEnum LinePattern
	{
		get { return _p; }
		set	{ _p = value; Invalidate(); }
	}
}
#endregion

#region ** internal: Symbol Editor

/// <summary>
/// Symbol popup: fill colour, shape, size, and an optional outline with its own colour and width.
/// </summary>
internal class SymbolEditorForm : EditorFormBase
{
	private ColorButton btnColor;
	private System.Windows.Forms.CheckBox cbOutline;
	private ColorButton btnOutlineColor;
	private System.Windows.Forms.Button btnSample;
	private System.Windows.Forms.NumericUpDown udSize;
	private System.Windows.Forms.Label label1;
	private SymbolShapeButton btnSymbol;
	private System.Windows.Forms.NumericUpDown udOutlineWidth;
	private System.Windows.Forms.Label lblOutlineWidth;
	
	private System.ComponentModel.Container components = null;

	internal SymbolEditorForm(Control control)  : base(control)
	{
		//
		// Required for Windows Form Designer support
		//
		InitializeComponent();
		Size = new Size(Size.Width, Size.Height - FontHeight );
		if (control != null)
		{
			DataFieldLister.PositionFormBelow(control, this);
		}
		((CustomTitleBarForm)this).ShowCustomTitleBar();
		LocalizationManager.ApplyLocalization(this, components);            
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose(bool disposing)
	{
		if (disposing)
		{
			if (components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose(disposing);
	}
	#region Windows Form Designer generated code

	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
		this.btnColor = new ColorButton();
		this.cbOutline = new System.Windows.Forms.CheckBox();
		this.btnOutlineColor = new ColorButton();
		this.btnSample = new System.Windows.Forms.Button();
		this.udSize = new System.Windows.Forms.NumericUpDown();
		this.label1 = new System.Windows.Forms.Label();
		this.btnSymbol = new SymbolShapeButton();
		this.lblOutlineWidth = new System.Windows.Forms.Label();
		this.udOutlineWidth = new System.Windows.Forms.NumericUpDown();
		((System.ComponentModel.ISupportInitialize)(this.udSize)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this.udOutlineWidth)).BeginInit();
		this.SuspendLayout();
		// 
		// btnColor
		// 
		this.btnColor.Color = System.Drawing.Color.Red;
		this.btnColor.Location = new System.Drawing.Point(8, 62);
		this.btnColor.Name = "btnColor";
		this.btnColor.Size = new System.Drawing.Size(96, 22);
		this.btnColor.TabIndex = 4;
		this.btnColor.Text = "Color";
		this.btnColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnColor.Click += new System.EventHandler(this.profileColor_Click);
		// 
		// cbOutline
		// 
		this.cbOutline.Location = new System.Drawing.Point(8, 144);
		this.cbOutline.Name = "cbOutline";
		this.cbOutline.Size = new System.Drawing.Size(80, 20);
		this.cbOutline.TabIndex = 5;
		this.cbOutline.Text = "Outline";
		this.cbOutline.CheckedChanged += new System.EventHandler(this.OutlineUpdate);
		// 
		// btnOutlineColor
		// 
		this.btnOutlineColor.Color = System.Drawing.Color.Red;
		this.btnOutlineColor.Location = new System.Drawing.Point(8, 166);
		this.btnOutlineColor.Name = "btnOutlineColor";
		this.btnOutlineColor.Size = new System.Drawing.Size(96, 22);
		this.btnOutlineColor.TabIndex = 6;
		this.btnOutlineColor.Text = "Color";
		this.btnOutlineColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnOutlineColor.Click += new System.EventHandler(this.profileColor_Click);
		// 
		// btnSample
		// 
		this.btnSample.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
		this.btnSample.Location = new System.Drawing.Point(8, 8);
		this.btnSample.Name = "btnSample";
		this.btnSample.Size = new System.Drawing.Size(96, 48);
		this.btnSample.TabIndex = 7;
		this.btnSample.Click += new System.EventHandler(this.btnSample_Click);
		this.btnSample.Paint += new System.Windows.Forms.PaintEventHandler(this.btnSample_Paint);
		// 
		// udSize
		//
		this.udSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		this.udSize.Location = new System.Drawing.Point(64, 114);
		this.udSize.Name = "udSize";
		this.udSize.Size = new System.Drawing.Size(40, 20);
		this.udSize.TabIndex = 8;
		this.udSize.ValueChanged += new System.EventHandler(this.profileColor_Click);
		// 
		// label1
		// 
		this.label1.Location = new System.Drawing.Point(8, 114);
		this.label1.Name = "label1";
		this.label1.Size = new System.Drawing.Size(48, 20);
		this.label1.TabIndex = 9;
		this.label1.Text = "Size:";
		this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// btnSymbol
		// 
		this.btnSymbol.Location = new System.Drawing.Point(8, 88);
		this.btnSymbol.Name = "btnShape";
		this.btnSymbol.Size = new System.Drawing.Size(96, 22);
		this.btnSymbol.TabIndex = 10;
		this.btnSymbol.Text = "Shape";
		this.btnSymbol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnSymbol.SelectedValue = null;
		this.btnSymbol.Click += new System.EventHandler(this.profileColor_Click);
		//
		// lblOutlineWidth
		//
		this.lblOutlineWidth.Location = new System.Drawing.Point(8, 192);
		this.lblOutlineWidth.Name = "lblOutlineWidth";
		this.lblOutlineWidth.Size = new System.Drawing.Size(48, 20);
		this.lblOutlineWidth.TabIndex = 12;
		this.lblOutlineWidth.Text = "Width:";
		this.lblOutlineWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// udOutlineWidth
		//
		this.udOutlineWidth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		this.udOutlineWidth.Location = new System.Drawing.Point(64, 192);
		this.udOutlineWidth.Name = "udOutlineWidth";
		this.udOutlineWidth.Size = new System.Drawing.Size(40, 20);
		this.udOutlineWidth.TabIndex = 11;
		this.udOutlineWidth.Click += new System.EventHandler(this.profileColor_Click);
		// 
		// SymbolEditorForm
		// 
		this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		this.ClientSize = new System.Drawing.Size(114, 216);
		this.ControlBox = false;
		this.Controls.AddRange(new System.Windows.Forms.Control[] {
						 this.lblOutlineWidth,
						 this.udOutlineWidth,
						 this.btnSymbol,
						 this.label1,
						 this.udSize,
						 this.btnSample,
						 this.btnOutlineColor,
						 this.cbOutline,
						 this.btnColor});
		this.MinimumSize = new System.Drawing.Size(122, 224);
		this.Name = "SymbolEditorForm";
		this.ShowInTaskbar = false;
		this.ShowIcon = false;
		this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
		this.Load += new System.EventHandler(this.SymbolEditorForm_Load);
		((System.ComponentModel.ISupportInitialize)(this.udSize)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this.udOutlineWidth)).EndInit();
		this.ResumeLayout(false);
	}
	#endregion
	protected override bool IsValid
	{
		get
		{
			// The form is not valid while a colour or shape popup is open.
			return !btnColor.IsPoppedUp && !btnOutlineColor.IsPoppedUp && !((FillSwatchBase)btnSymbol).IsPoppedUp;
		}
	}

	private void SymbolEditorForm_Load(object sender, System.EventArgs e)
	{
		// The outline box is checked only when an outline colour exists. OutlineUpdate then syncs
		// the enabled controls and colour even if Checked did not change.
		cbOutline.Checked = !(OutlineColor.IsEmpty);
		OutlineUpdate(this, new EventArgs());
	}

	public DialogResult ShowEditor() 
	{
		return base.ShowPopup();
	}

	private void btnSample_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
	{
		if (SymbolShape != SymbolShapeEnum.None)
		{
			// An outline is applied only for a non-empty colour. Size and outline width are capped
			// at 30 and 5 to fit the 96x48 sample.
			PointMarker s = new PointMarker((SymbolShape)SymbolShape, SymbolColor, SymbolSize);
			if (!OutlineColor.IsEmpty)
			{
				s.OutlineColor = OutlineColor;
				s.OutlineWidth = OutlineWidth;
			}
			if (s.MarkerSize > 30)
			{
				s.MarkerSize = 30;
			}
			if (s.OutlineWidth > 5)
			{
				s.OutlineWidth = 5;
			}
			s.DrawMarker(e.Graphics, new PointF(btnSample.ClientRectangle.Location.X + btnSample.ClientRectangle.Width / 2, btnSample.ClientRectangle.Location.Y + btnSample.ClientRectangle.Height / 2));
			s.ReleaseResources();
		}
	}

	/// <summary>
	/// Repaints the sample. It is wired to Click on the colour, shape and outline-width controls
	/// and to ValueChanged on the size spinner.
	/// </summary>
	private void profileColor_Click(object sender, EventArgs e)
	{
		this.btnSample.Invalidate();
	}

	/// <summary>
	/// Enables the outline controls to match the box. When checked, the outline colour is kept, or
	/// set to black if it is empty. Unchecking stores Color.Empty, which the samples read as no
	/// outline.
	/// </summary>
	private void OutlineUpdate(object sender, EventArgs e)
	{
		this.btnOutlineColor.Enabled = cbOutline.Checked;
		udOutlineWidth.Enabled = cbOutline.Checked;
		lblOutlineWidth.Enabled = cbOutline.Checked;

		if (cbOutline.Checked)
		{
			if (!OutlineColor.IsEmpty)
			{
				btnOutlineColor.Color = OutlineColor;
			}
			else
			{
				btnOutlineColor.Color = Color.Black;
			}
		}
		else
		{
			btnOutlineColor.Color = Color.Empty;
		}
		this.btnSample.Invalidate();
	}

	private void btnSample_Click(object sender, System.EventArgs e)
	{
		Close();
	}

	public Color SymbolColor
	{
		get
		{
			return btnColor.Color;
		}
		set
		{
			btnColor.Color = value;
		}
	}

	public Color OutlineColor
	{
		get
		{
			return btnOutlineColor.Color;
		}
		set
		{
			btnOutlineColor.Color = value;
		}
	}

	public int OutlineWidth
	{
		get
		{
			// Setting a value outside the spinner's Minimum..Maximum throws. No range is set here,
			// so the NumericUpDown defaults apply.
			return (int)udOutlineWidth.Value;
		}
		set
		{
			udOutlineWidth.Value = value;
		}
	}

	public int SymbolSize
	{
		get
		{
			return (int)udSize.Value;
		}
		set
		{
			udSize.Value = value;
		}
	}

	public SymbolShapeEnum SymbolShape
	{
		get
		{
			if (btnSymbol.SelectedValue != null)
			{
				// An unset shape reads as None.
				return (SymbolShapeEnum)btnSymbol.SelectedValue;
			}
			return SymbolShapeEnum.None;
		}
		set
		{
			btnSymbol.SelectedValue = value;
		}
	}
}

/// <summary>
/// Swatch that shows "Symbol" or "No symbol" with a small marker, and opens SymbolEditorForm when
/// clicked.
/// </summary>
internal class SymbolPreview : FillSwatchBase
{
	private System.Drawing.Color _color = Color.Red;
	/// <summary>
	/// Starts as Red, so a new swatch draws an outline; Color.Empty means none.
	/// </summary>
	private System.Drawing.Color _oc = Color.Red;
	private int _size = 0;
	private int _owidth = 0;
	private SymbolShapeEnum _sym;
	static private string _noSymbol;
	static private string _symbol;

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]        
	public Color SymbolColor
	{
		get { return _color;  }
		set { _color = value; Invalidate(); }
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]        
	public Color OutlineColor
	{
		get { return _oc;  }
		set { _oc = value; Invalidate(); }
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]        
	public int SymbolSize
	{
		get { return _size;  }
		set { _size = value; Invalidate(); }
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]        
	public int OutlineWidth
	{
		get { return _owidth;  }
		set { _owidth = value; Invalidate(); }
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]        
	public SymbolShapeEnum SymbolShape
	{
		get { return _sym; }
		set { _sym = value; Invalidate(); }
	}
	
	public SymbolPreview() : base()
	{
		if (_symbol == null)
		{
			_symbol = LocalizationManager.GetString("Symbol");
			_noSymbol = LocalizationManager.GetString("No symbol");
		}
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		if (_sym == SymbolShapeEnum.None)
		{
			Text = _noSymbol;
		}
		else
		{
			Text = _symbol;
		}
		base.OnPaint (e);

		// The marker is centred 36 px left of the right edge at mid-height.
		int x = ClientRectangle.Right - 36;
		int y = ClientRectangle.Y + ClientRectangle.Height / 2;

		if (_sym != SymbolShapeEnum.None)
		{
			PointMarker s = new PointMarker((SymbolShape)_sym, _color, _size);
			if (!_oc.IsEmpty)
			{
				s.OutlineColor = _oc;
				s.OutlineWidth = _owidth;
			}
			// Caps of 12 and 2 keep the marker inside the swatch.
			if (s.MarkerSize > 12)
			{
				s.MarkerSize = 12;
			}
			if (s.OutlineWidth > 2)
			{
				s.OutlineWidth = 2;
			}
			s.DrawMarker(e.Graphics, new Point(x, y));
			s.ReleaseResources();
		}
	}

	protected override void OnClick(EventArgs e)
	{
		// Same round trip as LinePreview: seed, show, then copy every value back before raising
		// Click.
		SymbolEditorForm form = new SymbolEditorForm(this);
		form.SymbolColor = _color;
		form.SymbolShape = _sym;
		form.OutlineColor = _oc;
		form.SymbolSize = _size;
		form.OutlineWidth = _owidth;
		form.ShowEditor();

		_color = form.SymbolColor;
		_sym = form.SymbolShape;
		_oc = form.OutlineColor;
		_size = form.SymbolSize;
		_owidth = form.OutlineWidth;

		base.OnClick (e);
		Invalidate();
	}	
}
#endregion

#region ** internal: Multiline text box editor

/// <summary>
/// Borderless form filled by a multiline text box.
/// </summary>
internal class TextEditorForm : EditorFormBase
{
	private System.Windows.Forms.TextBox tbLabelText;
	
	private System.ComponentModel.Container components = null;

	public Font TextFont
	{
		get 
		{
			return tbLabelText.Font;
		}
		set 
		{
			tbLabelText.Font = value;
		}
	}
	
	public string EditorText
	{
		get
		{
			return tbLabelText.Text;
		}
		set
		{
			tbLabelText.Text = value;
		}
	}

	public TextEditorForm() : base(null)
	{
		//
		// Required for Windows Form Designer support
		//
		InitializeComponent();
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose(bool disposing)
	{
		if (disposing)
		{
			if (components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose(disposing);
	}

	public DialogResult ShowEditor() 
	{
		// Returns the form's DialogResult property after the popup rather than ShowPopup's own
		// result.
		base.ShowPopup();
		return base.DialogResult;
	}

	protected override void OnKeyDown(KeyEventArgs e)
	{
		// Enter without Control closes the form once it is valid; Ctrl+Enter falls through to
		// normal handling.
		if (e.KeyCode == Keys.Enter && (e.Modifiers & Keys.Control) <= 0)
		{
			if (IsValid)
			{
				Close();
				return;
			}
		}
		base.OnKeyDown (e);
	}

	protected override void OnLoad(EventArgs e)
	{
		base.OnLoad (e);
		// Capturing the mouse lets presses outside the form reach OnMouseDown.
		Capture = true;
	}
	protected override void OnMouseDown(MouseEventArgs e)
	{
		Rectangle rect = new Rectangle(Location, Size);
		// Location and Size give the form's screen rectangle, matching the screen coordinates of
		// MousePosition, so a press outside it closes the form.
		if (!rect.Contains(MousePosition))
		{
			Close();
		}
		base.OnMouseDown(e);
	}

	#region Windows Form Designer generated code

	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
		this.tbLabelText = new System.Windows.Forms.TextBox();
		this.SuspendLayout();
		// 
		// tbLabelText
		// 
		this.tbLabelText.AcceptsReturn = true;
		this.tbLabelText.AcceptsTab = true;
		this.tbLabelText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		this.tbLabelText.Dock = System.Windows.Forms.DockStyle.Fill;
		this.tbLabelText.Multiline = true;
		this.tbLabelText.Name = "textBox1";
		this.tbLabelText.Size = new System.Drawing.Size(136, 144);
		this.tbLabelText.TabIndex = 0;
		this.tbLabelText.Text = "textBox1";
		this.tbLabelText.WordWrap = false;
		// 
		// TextEditorForm
		// 
		this.ControlBox = false;
		this.Controls.AddRange(new System.Windows.Forms.Control[] {
					  this.tbLabelText});
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
		this.MaximizeBox = false;
		this.Name = "TextForm";
		this.ShowInTaskbar = false;
		this.ShowIcon = false;
		this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
		this.ResumeLayout(false);

	}
	#endregion
}
#endregion

#region ** internal: Property grid editor form

/// <summary>
/// Topmost form filled by a PropertyGrid with its toolbar hidden, editing SelectedObject.
/// </summary>
internal class PropertyEditorForm : EditorFormBase
{
	private System.Windows.Forms.PropertyGrid propertyGrid1;
	
	public object SelectedObject
	{
		get 
		{
			return propertyGrid1.SelectedObject;
		}
		set 
		{
			propertyGrid1.SelectedObject = value;
		}
	}

	public PropertyEditorForm() : base(null)
	{
		this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
		this.propertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill;
		this.propertyGrid1.ToolbarVisible = false;

		this.Controls.Add(propertyGrid1);
		this.TopMost = true;
	}

	protected override void Dispose(bool disposing)
	{
		base.Dispose(disposing );
	}

	public DialogResult ShowEditor() 
	{
		base.ShowPopup();
		return base.DialogResult;
	}
	protected override bool IsValid
	{
		get
		{
			// The form is valid unless the base class has flagged it as cancelled.
			return ! _isCancel;
		}
	}
}
#endregion
