/*
 * Fills the property-grid drop-down with the GradientStyleEnum names, converts between names and
 * values, and paints a preview swatch of the gradient. The swatch takes its two colours from the
 * BackColor and BackColor2 properties of the edited instance.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using C1.Win.C1ChartBase;
using C1.Win.C1Chart;

/// <summary>
/// Edits a gradient style in the property grid: a drop-down list of the styles, and a swatch of
/// the gradient between the element's BackColor and BackColor2.
/// </summary>
internal class GradientStyleEditorBase : BaseEnumEditor
{
	protected override void FillListBox(ListBox box, ITypeDescriptorContext context)
	{
		box.Items.AddRange(Enum.GetNames(typeof(GradientStyleEnum)));
	}

	protected override string stringFromObject(object value)
	{
		return value != null ? value.ToString() : null;
	}

	protected override object objectFromString(string value)
	{
		// Enum.Parse is case-sensitive here and throws ArgumentException for a name that is not in
		// GradientStyleEnum.
		return Enum.Parse(typeof(GradientStyleEnum), value);
	}

	public override bool GetPaintValueSupported(ITypeDescriptorContext context)
	{
		return true;
	}

	public override void PaintValue(PaintValueEventArgs e)
	{
		// White and black stay in use when there is no instance, or when it lacks BackColor or
		// BackColor2.
		Color color1 = Color.White;
		Color color2 = Color.Black;
		try
		{
			// A value that is not a GradientStyleEnum, or a colour property of another type,
			// throws InvalidCastException, which is caught below, so nothing is painted.
			GradientStyleEnum style = (GradientStyleEnum)e.Value;
			if (e.Context != null && e.Context.Instance != null)
			{
				PropertyDescriptorCollection props = TypeDescriptor.GetProperties(e.Context.Instance);
				if (props["BackColor"] != null)
					color1 = (Color)props["BackColor"].GetValue(e.Context.Instance);
				if (props["BackColor2"] != null)
					color2 = (Color)props["BackColor2"].GetValue(e.Context.Instance);
			}
			Brush brush = style == GradientStyleEnum.None ? null : FillStyle.CreateGradientBrush(color1, color2, e.Bounds, style);
			// For None, or when no gradient brush comes back, the swatch is filled with the first
			// colour only.
			if (brush == null)
				brush = new SolidBrush(color1);
			e.Graphics.FillRectangle(brush, e.Bounds);
			brush.Dispose();
		}
		catch (InvalidCastException)
		{
		}
	}
}
