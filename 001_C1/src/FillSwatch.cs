/*
 * Shows a design-time swatch that paints the current fill in a small box and, when clicked, edits
 * it with FillPickerForm. The Style setter loads colors, styles and opacity from a chart Style,
 * and ApplyToStyle writes them back. OnClick copies the same values into the picker and reads them
 * back after it closes.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using C1.Win.C1Chart;

#region ** StylePicker
// design-time fill picker
internal class FillSwatch : FillSwatchBase
{
	private GradientStyleEnum _gradientStyle;

	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	public Color Color1
	{
		get	{ return _color1; }
		set	{ _color1 = value; }
	}
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	public Color Color2
	{
		get { return _color2; }
		set { _color2 = value; }
	}
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	
	public GradientStyleEnum GradientStyle
	{
		get { return _gradientStyle; }
		set { _gradientStyle = value; }
	}
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	public HatchStyleEnum HatchStyle
	{
		get { return _hatchStyle; }
		set { _hatchStyle = value; }
	}
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[Browsable(false)]
	public bool Opaque
	{
		get { return _opaque;}
		set { 
			_opaque = value; 
			// Going through this setter keeps the text, a localized "Fill" or "No fill", in step
			// with the flag.
			if(_opaque)
				this.Text = LocalizationManager.GetString("Fill");
			else
				this.Text = LocalizationManager.GetString("No fill");
		}
	}
	public FillStyle Fill
	{
		get { return _fillStyle; }
		set { _fillStyle = value; }
	}
	
	public C1.Win.C1Chart.Style Style
	{
		set
		{
			_color1 = value.BackColor;
			_color2 = value.BackColor2;
			_hatchStyle = value.HatchStyle;
			_gradientStyle = value.GradientStyle;
			Opaque = value.Opaque;
			Invalidate();		
		}
	}

	public void ApplyToStyle(C1.Win.C1Chart.Style style)
	{
		// Each property is assigned only when it differs, so unchanged values are not written.
		if (style.BackColor != _color1) style.BackColor = _color1;
		if (style.BackColor2 != _color2) style.BackColor2 = _color2;
		if (style.HatchStyle != _hatchStyle) style.HatchStyle = _hatchStyle;
		if (style.GradientStyle != _gradientStyle) style.GradientStyle = _gradientStyle;
		if (style.Opaque != _opaque) style.Opaque = _opaque;
	}

	private Color _color1 = Color.Red;
	private Color _color2 = Color.Red;
	private HatchStyleEnum _hatchStyle = HatchStyleEnum.None;
	private bool _opaque = true;
	private FillStyle _fillStyle;
	public FillSwatch()
	{
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint (e);

		//draw the color
		if (_opaque)
		{
			// The box is 30 pixels wide, ends 23 pixels before the right edge and is inset 5
			// pixels at top and bottom.
			Rectangle rc = new Rectangle(ClientRectangle.Right-53, 
				ClientRectangle.Top+5,30,ClientRectangle.Height-10);

			Brush brush = null;
			// Gradient takes precedence over hatch. With neither, or with a null gradient brush, a
			// solid Color1 fill is drawn.
			if(_gradientStyle != GradientStyleEnum.None)
			{
				brush = ChartMath.CreateGradientBrush(_color1, _color2, rc, (C1.Util.Styles.GradientStyleEnum)_gradientStyle);
			}
			else if(_hatchStyle != HatchStyleEnum.None)
			{
				brush = new HatchBrush((System.Drawing.Drawing2D.HatchStyle)_hatchStyle, _color2, _color1);
			}

			if (brush == null) brush = new SolidBrush(_color1);

			e.Graphics.FillRectangle(brush, rc);

			if (brush != null) brush.Dispose();
		}
	}

	protected override void OnClick(EventArgs e)
	{
		// Globals.DisplayingCSS stays true for the whole time the picker is open.
		Globals.DisplayingCSS = true;

		FillPickerForm dialog = new FillPickerForm(this);
		dialog.FirstColor = _color1;
		dialog.SecondColor = _color2;
		dialog.HatchStyle = _hatchStyle;
		dialog.GradientStyle = _gradientStyle;
		dialog.Opaque = _opaque;

		// With a FillStyle attached the opaque checkbox is hidden, and for texture fills every
		// radio is unchecked before the picker is shown.
		if (_fillStyle != null)
		{
			dialog.opaqueCheck.Visible = false;

			//update radio buttons based on the fill type only if it is texture
			if (_fillStyle.FillType == FillTypeEnum.Texture)
			{
				dialog.gradientRadio.Checked = false;
				dialog.patternRadio.Checked = false;
				dialog.simpleRadio.Checked = false;
			}
		}

		dialog.ShowPicker();
		// Values are read back whatever the dialog result. Opaque goes through the property so the
		// text updates.
		this._color1 = dialog.FirstColor;
		this._color2 = dialog.SecondColor;
		this._hatchStyle = dialog.HatchStyle; 
		this._gradientStyle = dialog.GradientStyle;
		this.Opaque = dialog.Opaque;

		base.OnClick(e);
		Invalidate();
		Globals.DisplayingCSS = false;
	}
}
#endregion
