using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1Chart3D;

/// <summary>
/// The <see cref="FillSwatch"/> is a UI demonstrating the <see cref="Style"/> colors and fill.
/// </summary>
internal class FillSwatch : SwatchBase
{
	#region Fields
	Color _from=Color.Red;
	Color _to=Color.Red;
	C1.Win.C1Chart3D.GradientStyleEnum _mode = GradientStyleEnum.None;
	C1.Win.C1Chart3D.HatchStyleEnum _pattern = HatchStyleEnum.None;
	bool _opaque = true;
	#endregion

	#region Public properties

	/// <summary>
	/// Gets or sets the left fill color.
	/// </summary>
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	public Color PrimaryColor
	{
		get{ return _from; }
		set{ _from = value; }
	}

	/// <summary>
	/// Gets or sets the right fill color.
	/// </summary>
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	public Color SecondaryColor
	{
		get{ return _to; }
		set{ _to = value; }
	}

	/// <summary>
	/// Gets or sets the gradient mode.
	/// </summary>
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	public GradientStyleEnum GradientStyle
	{
		get{ return _mode; }
		set{ _mode = value; }
	}

	/// <summary>
	/// Gets or sets the <see cref="HatchStyle"/>.
	/// </summary>
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	public HatchStyleEnum HatchStyle
	{
		get{ return _pattern; }
		set{ _pattern = value; }
	}

	/// <summary>
	/// Gets or sets whether the control should draw its content.
	/// </summary>
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	public bool Opaque
	{
		get{ return _opaque; }
		// The shown text follows the opaque state, so setting it also relabels the swatch.
		set{ _opaque = value;
			if (_opaque)
				this.Text = LocalizationManager.GetString("Fill");
			else this.Text = LocalizationManager.GetString("No fill");
		}
	}

	/// <summary>
	/// Sets the style with the control's colors.
	/// </summary>
	public Style Style
	{
		set
		{
			// Requires a non-null style; reading value throws otherwise.
			this.PrimaryColor = value.BackColor;
			this.SecondaryColor = value.BackColor2;
			this.HatchStyle = value.HatchStyle;
			this.GradientStyle = value.GradientStyle;
			this.Opaque = value.Opaque;
			Invalidate();
		}
	}

	/// <summary>
	/// Applies the control's colors to the style object.
	/// </summary>
	/// <param name="s">The style object to change.</param>
	public void CopyToStyle(Style s)
	{
		// Each property is written only when it differs, so unchanged values are not reassigned on
		// the style.
		if(s.BackColor!= PrimaryColor)
			s.BackColor = PrimaryColor;
		if(s.BackColor2!= SecondaryColor)
			s.BackColor2 = SecondaryColor;
		if(s.HatchStyle != HatchStyle)
			s.HatchStyle = HatchStyle;
		if (s.GradientStyle != GradientStyle)
			s.GradientStyle = GradientStyle;
		if(s.Opaque!= Opaque)
			s.Opaque = Opaque;
	}

	#endregion

	#region Ctor
	public FillSwatch()
	{}
	#endregion

	#region Protected methods

	protected override void OnPaint( System.Windows.Forms.PaintEventArgs e)
	{
		base.OnPaint (e);
		if(_opaque)
		{
			// The fill patch is 30 pixels wide, ending 23 pixels from the right edge, and inset 5
			// pixels top and bottom; a control under 10 pixels high gives a non-positive height.
			Rectangle rect = new Rectangle( this.ClientRectangle.Right - 53, this.ClientRectangle.Top + 5,
				30, this.ClientRectangle.Height - 10);

			Brush brush=null;
			// A gradient takes precedence over a hatch; with neither, or when no gradient brush is
			// returned, a solid PrimaryColor fill is used.
			if (this.GradientStyle != GradientStyleEnum.None)
			{
				brush = ChartMath.CreateGradientBrush(this.PrimaryColor, this.SecondaryColor, rect, (C1.Util.Styles.GradientStyleEnum)this.GradientStyle);
			}
			else if (this.HatchStyle != HatchStyleEnum.None)
			{
				brush = new System.Drawing.Drawing2D.HatchBrush((System.Drawing.Drawing2D.HatchStyle)this.HatchStyle, this.SecondaryColor, this.PrimaryColor);
			}
			if(brush==null)
				brush = new SolidBrush(PrimaryColor);

			e.Graphics.FillRectangle(brush, rect);

			if(brush!=null)
				brush.Dispose();
		}
	}

	protected override void OnClick(EventArgs e)
	{
		// The flag is held for the whole pick so code reading it can tell the values are being
		// edited.
		_UpdatingPickers = true;
		FillPickerForm picker = new FillPickerForm(this);
		picker.Color1 = this.PrimaryColor;
		picker.Color2 = this.SecondaryColor;
		picker.HatchStyle = this.HatchStyle;
		picker.GradientStyle = this.GradientStyle;
		picker.Opaque = this.Opaque;
		// Blocks until the popup closes, so the picker values read back below are final.
		picker.ShowPickerDialog();

		this.PrimaryColor = picker.Color1;
		this.SecondaryColor = picker.Color2;
		this.HatchStyle = picker.HatchStyle;
		this.GradientStyle = picker.GradientStyle;
		this.Opaque = picker.Opaque;
		
		base.OnClick (e);
		this.Invalidate();
		_UpdatingPickers = false;
	}
	#endregion
}
