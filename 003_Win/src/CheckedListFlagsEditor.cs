/*
 * A design-time drop-down editor for flag enum properties. EditValue fills a CheckedListBox with
 * the nonzero enum values, checking each one whose bits are all set in the current value, and
 * shows the list through the editor service. Unless Escape was pressed, it ORs the checked items
 * together and writes the result with PropertyDescriptor.SetValue. The ItemCheck handler keeps
 * combined values and their single-bit parts consistent while the user clicks.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

internal class CheckedListFlagsEditor : UITypeEditor
{
	IWindowsFormsEditorService editorService;
	CheckedListBox listBox;
	bool cancelled;
	bool updating;

	public CheckedListFlagsEditor()
	{
		listBox = new CheckedListBox();
		listBox.BorderStyle = BorderStyle.None;
		listBox.CheckOnClick = true;
		listBox.ThreeDCheckBoxes = false;
		listBox.KeyPress += (sender, e) =>
		 {
			 char key = e.KeyChar;
			 switch (key)
			 {
				 case '\r':
					 if (editorService != null)
						 editorService.CloseDropDown();
					 break;
				 case (char)27:
					 cancelled = true;
					 if (editorService != null)
						 editorService.CloseDropDown();
					 break;
			 }
		 };
		// ItemCheck fires before the check changes, so the new state comes from e.NewValue and the
		// clicked item is left out of the sum. Each item is then checked exactly when all its bits
		// are in the result. With A=1, B=2 and AB=3, checking AB also checks A and B, and then
		// unchecking A leaves only B checked. The updating flag keeps the SetItemChecked calls
		// from re-entering this handler.
		listBox.ItemCheck += (sender, e) =>
		 {
			 if (!updating)
			 {
				 updating = true;
				 int flags = 0;
				 for (int index = 0; index < listBox.Items.Count; index++)
				 {
					 if (index != e.Index && listBox.GetItemChecked(index))
					 {
						 flags |= (int)listBox.Items[index];
					 }
				 }
				 if (e.NewValue == CheckState.Checked)
				 {
					 flags |= (int)listBox.Items[e.Index];
				 }
				 else
				 {
					 flags &= ~(int)listBox.Items[e.Index];
				 }
				 for (int index = 0; index < listBox.Items.Count; index++)
				 {
					 bool isChecked = (flags & (int)listBox.Items[index]) == (int)listBox.Items[index];
					 listBox.SetItemChecked(index, isChecked);
				 }
				 updating = false;
			 }
		 };
		listBox.Sorted = true;
	}

	public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
	{
		return UITypeEditorEditStyle.DropDown;
	}

	public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
	{
		editorService = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
		if (editorService == null)
			return value;
		listBox.Items.Clear();
		ICollection values = null;
		if (context.PropertyDescriptor.Converter.GetStandardValuesSupported())
		{
			values = context.PropertyDescriptor.Converter.GetStandardValues();
		}
		else
		{
			values = Enum.GetValues(context.PropertyDescriptor.PropertyType);
		}
		foreach (object item in values)
		{
			// Zero is skipped because x & 0 == 0 would always show it as checked. Items are
			// unboxed as int, so the enum must be int-based.
			if ((int)item != 0)
			{
				CheckState state = ((int)value & (int)item) == (int)item ? CheckState.Checked : CheckState.Unchecked;
				listBox.Items.Add(item, state);
			}
		}
		cancelled = false;
		editorService.DropDownControl(listBox);
		if (!cancelled)
		{
			int flags = 0;
			foreach (object item in listBox.CheckedItems)
			{
				flags |= (int)item;
			}
			object newValue = Enum.ToObject(context.PropertyDescriptor.PropertyType, flags);
			context.PropertyDescriptor.SetValue(context.Instance, newValue);
			if ((int)newValue != (int)value && context != null && context.OnComponentChanging())
			{
				context.OnComponentChanged();
			}
		}
		// Returns the original value, because the new one has already been stored through
		// SetValue.
		return value;
	}
}
