/*
 * Supports FillStyle in the property grid: the editor paints a preview swatch with the style's
 * fill brush, and the converter shows only the sub-properties that apply to the current FillType,
 * in a fixed order.
 */
using System;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Design;
using System.Drawing.Drawing2D;

using C1.Win.C1Chart;
using C1.Win.C1ChartBase;

internal class FillStyleEditor : UITypeEditor
{
    /// <summary>
    /// Enables the small preview box beside the property value.
    /// </summary>
    public override bool GetPaintValueSupported(ITypeDescriptorContext context)
    {
        return true;
    }

    public override void PaintValue(PaintValueEventArgs e)
    {
        // Any exception while building the brush or painting is caught and ignored, leaving the
        // swatch unpainted.
        try
        {
            FillStyle o = e.Value as FillStyle;
            if(o != null)
            {
                // The brush is sized to the swatch bounds so gradients and textures fit the
                // preview.
                Brush br = o.GetFillBrush(e.Bounds);
                if(br != null)
                {
                    e.Graphics.FillRectangle(br, e.Bounds);
                }
            }
        }
        catch
        {
        }
    }
}

internal class FillStyleTypeConverter : c1ChartTypeConverter
{
    public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
    {
        // Filtering applies only when a context exists and the requested attributes include
        // Browsable(true); every other request falls through to the base converter.
        if(context != null  && attributes != null)
        {
            bool bContext = false;
            foreach(Attribute attr in attributes)
            {
                if(attr is BrowsableAttribute && ((BrowsableAttribute)attr).Browsable)
                {
                    bContext = true;
                    break;
                }
            }
            if(bContext)
            {
                FillStyle fs = value as FillStyle;
                if (fs != null)
                {
                    PropertyDescriptorCollection rPdc = new PropertyDescriptorCollection(null);
                    foreach (PropertyDescriptor pd in TypeDescriptor.GetProperties(value, attributes))
                    {
                        // A fill type other than the four handled cases adds nothing, so the grid
                        // gets an empty collection.
                        switch (fs.FillType)
                        {
                            case FillTypeEnum.Hatch:
                                // Membership is a substring test on the space-separated list, so a
                                // property name found anywhere in that text is kept.
                                if (hatch.IndexOf(pd.Name) != -1)
                                    rPdc.Add(pd);
                                break;
                            case FillTypeEnum.Gradient:
                                if (gradient.IndexOf(pd.Name) != -1)
                                    rPdc.Add(pd);
                                break;
                            case FillTypeEnum.Texture:
                                if (texture.IndexOf(pd.Name) != -1)
                                    rPdc.Add(pd);
                                break;
                            case FillTypeEnum.SolidColor:
                                if (c_solidcolor.IndexOf(pd.Name) != -1)
                                    rPdc.Add(pd);
                                break;
                        }
                    }
                    // Names listed in strOrder come first in that order; the rest are sorted after
                    // them.
                    return rPdc.Sort(strOrder);
                }
            }
        }
        return base.GetProperties(context, value, attributes);
    }

	/// <summary>
	/// Always reports expandable sub-properties, so GetProperties is asked for the filtered list.
	/// </summary>
	public override bool GetPropertiesSupported(ITypeDescriptorContext context)
	{
		return true;
	}

    static private string[] strOrder = new string[]
		{
			"FillType",
			"Color1",
			"Color2",
			"Alpha",
			"GradientStyle",
			"HatchStyle",
			"Image",
			"OutlineColor",
            " OutlineThickness"
		};

    /// <summary>
    /// Per-fill-type lists of the property names shown for SolidColor, Hatch, Gradient and Texture
    /// fills.
    /// </summary>
    static private string c_solidcolor = "FillType Alpha Color1 OutlineColor OutlineThickness";
    static private string hatch = "FillType Alpha Color1 Color2 HatchStyle OutlineColor OutlineThickness";
    static private string gradient = "FillType Alpha Color1 Color2 GradientStyle OutlineColor OutlineThickness";
    static private string texture = "FillType Image OutlineColor OutlineThickness";

}
