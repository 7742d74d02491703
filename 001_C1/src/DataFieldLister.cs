using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// Design-time helpers that list bindable fields and place drop-down editor forms.
/// </summary>
internal class DataFieldLister
{
	/// <summary>
	/// Returns the display names of numeric, date and string fields, plus one level of
	/// "member.child" names. It returns null rather than an empty array when nothing qualifies.
	/// </summary>
	public static string[] GetBindableColumns(Control control, object dataSource)
	{
		ArrayList list = new ArrayList();

		if(control == null)
			return null;

		// Get render engine's DataSource property 
		PropertyDescriptor pd = TypeDescriptor.GetProperties(control)["DataSource"];
		
		// Don't know what would cause this not to be non-null at this point
		// but just to be safe
		if(pd != null)
		{
			// If the parameter passed in replaced the DataSource property of the render
			// engine with valid data, use that, else get the current data source.
			object ds = (dataSource != null)?
				dataSource :
				pd.GetValue(control);

			// No DataSource exists, therefore we return null.
			if(ds == null)
				return null;

			CurrencyManager cm = (CurrencyManager)control.BindingContext[ds];

			if(cm != null)
			{
				try 
				{
					// If we have one (or more) property descriptors, go through each one, 
					// adding it to the list 
					foreach(PropertyDescriptor dc in cm.GetItemProperties())
					{ 
						try
						{
							// Only these scalar types count as chart fields. Any other member is
							// tried as a nested list.
							if(dc.PropertyType == typeof(Single) || 
								dc.PropertyType == typeof(Double) ||
								dc.PropertyType == typeof(DateTime) || 
								dc.PropertyType == typeof(Int16) || 
								dc.PropertyType == typeof(Int32) || 
								dc.PropertyType == typeof(Int64) || 
								dc.PropertyType == typeof(String)||
								dc.PropertyType == typeof(Decimal))
							{
								list.Add(dc.DisplayName);
								continue;
							}

							// try one level deep
							CurrencyManager theSource = (CurrencyManager)control.BindingContext[ds, dc.DisplayName];
							PropertyDescriptorCollection dpc = theSource.GetItemProperties();

							foreach(PropertyDescriptor dcChild in dpc)
							{
								if(dcChild.PropertyType == typeof(Single) || 
									dcChild.PropertyType == typeof(Double) ||
									dcChild.PropertyType == typeof(DateTime) || 
									dcChild.PropertyType == typeof(Int16) || 
									dcChild.PropertyType == typeof(Int32) || 
									dcChild.PropertyType == typeof(Int64) || 
									dcChild.PropertyType == typeof(String) ||
									dcChild.PropertyType == typeof(Decimal))
								{
									list.Add(dc.DisplayName + "." + dcChild.DisplayName);
								}
							}
						}
						catch
						{
							if(dc.PropertyType == typeof(Single) || 
								dc.PropertyType == typeof(Double) ||
								dc.PropertyType == typeof(DateTime) || 
								dc.PropertyType == typeof(Int16) || 
								dc.PropertyType == typeof(Int32) || 
								dc.PropertyType == typeof(Int64) || 
								dc.PropertyType == typeof(String) ||
								dc.PropertyType == typeof(Decimal))
							{
								list.Add(dc.DisplayName);
							}
						}
					}
				}
				catch
				{
					// On any exception, delete all contents
					list.Clear();
				}
			}
		}


		return (list.Count > 0)?
			(string[])list.ToArray(typeof(string)) :
			null;
	}

	/// <summary>
	/// Candidate data sources come from the DataSource property's type converter. The result is
	/// null when there are none.
	/// </summary>
	public static object[] GetDataSourceValues(Control theControl, ITypeDescriptorContext context)
	{
		ArrayList list = new ArrayList();

		if(theControl == null)
			return null;

		// Get render engine's DataSource property 
		PropertyDescriptor pd = TypeDescriptor.GetProperties(theControl)["DataSource"];
		
		// Don't know what would cause this not to be non-null at this point
		// but just to be safe
		if(pd != null)
		{
			// Grab the standard data sources from the property's converter
			ICollection dataSources = pd.Converter.GetStandardValues(context);

			if(dataSources != null)
			{
				list.AddRange(dataSources);
			}
		}
		return (list.Count > 0)?
			(object[])list.ToArray(typeof(object)) :
			null;
	}

	/// <summary>
	/// Places the form just below the control in screen coordinates and keeps it inside that
	/// screen's working area. With a null parent, the form is left unmoved.
	/// </summary>
	public static void PositionFormBelow(Control ctrlParent, Form frmEditor)
	{
		if(ctrlParent != null)
		{
			// Under C#, the location of the upper left corner of the control is (0, 0).
			frmEditor.Location = ctrlParent.PointToScreen(new System.Drawing.Point(0, ctrlParent.Height));

			// Ensure the editor pops up within the current working area.
			Rectangle working_area = System.Windows.Forms.Screen.GetWorkingArea(ctrlParent);

			// The location of the working area is in its upper left corner, i.e., (workingArea.Left, workingArea.Top).
			// Similarly, The location of the working form is in its upper left corner, i.e., (frmEditor.Location.X, frmEditor.Location.Y).
			// And the working area spans till (workingArea.Right, workingArea.Bottom).
			if(frmEditor.Location.X < working_area.Left)
			{
				frmEditor.Location = new System.Drawing.Point(working_area.Left, frmEditor.Location.Y);
			}

			// The right edge is checked after the left, so the right edge wins when the form is
			// wider than the area.
			if(frmEditor.Location.X + frmEditor.Size.Width > working_area.Right)
			{
				frmEditor.Location = new System.Drawing.Point(working_area.Right - frmEditor.Size.Width, frmEditor.Location.Y);
			}

			// If the form would overflow the bottom, it flips above the control. For example, a
			// form 200 high over a control whose top is at y 900 lands at y 700.
			if(frmEditor.Location.Y + frmEditor.Size.Height > working_area.Bottom)
			{
				System.Drawing.Point upper_left = ctrlParent.PointToScreen(new System.Drawing.Point(0, 0));
				frmEditor.Location = new System.Drawing.Point(frmEditor.Location.X, upper_left.Y - frmEditor.Size.Height);
			}
		}
	}
}
