/*
 * Image editor that adds nothing of its own: EditValue passes each call straight to the standard
 * ImageEditor with the same arguments.
 */
using System;
using System.Drawing.Design;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Windows.Forms;


[EditorBrowsable(EditorBrowsableState.Never)]
internal class PassThroughImageEditor :  System.Drawing.Design.ImageEditor
{
	public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
	{
		return base.EditValue (context, provider, value);
	}

}
