using System;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.Windows.Forms;

/// <summary>
/// Drop-down editor that lets a float or double property be edited with a ScaledTrackBar; the range
/// and mode come from attributes on the property.
/// </summary>
internal class ControlValueEditor : UITypeEditor
{
	private IWindowsFormsEditorService _editorService = null;
	private ITypeDescriptorContext _context;

	// Indicates whether the UITypeEditor provides a form-based (modal) dialog, 
	// drop down dialog, or no UI outside of the properties window.
	public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
	{
		// The drop-down is offered only when there is an object instance to write into; otherwise
		// the default style applies.
		if (context != null && context.Instance != null)
		{
			return UITypeEditorEditStyle.DropDown;
		}
		return base.GetEditStyle(context);
	}


	// Displays the UI for value selection.
	public override object EditValue(ITypeDescriptorContext context,
		IServiceProvider provider, object value)
	{
		if (context != null && context.Instance != null && provider != null)
		{
			// Uses the IWindowsFormsEditorService to display a 
			// drop-down UI in the Properties window.
			_editorService = provider.GetService(typeof(IWindowsFormsEditorService))
				as IWindowsFormsEditorService;

			if (_editorService != null)
			{
				_context = context;
				ScaledTrackBar trackBar = new ScaledTrackBar();

				// Without ScaleRangeAttribute the track bar keeps its own default range of 0 to 1.
				ScaleRangeAttribute minMaxAttr = (ScaleRangeAttribute)
					context.PropertyDescriptor.Attributes[typeof(ScaleRangeAttribute)];
				if (minMaxAttr != null)
				{
					trackBar.RangeMinimum = (float)minMaxAttr.Minimum;
					trackBar.RangeMaximum = (float)minMaxAttr.Maximum;
				}

				PercentageAttribute dblAttr = (PercentageAttribute)
					context.PropertyDescriptor.Attributes[typeof(PercentageAttribute)];
				if (dblAttr != null)
				{
					// PercentMode is set after the range because its setter copies the current
					// range into the track bar when it is false.
					trackBar.PercentMode = dblAttr.IsPercentage;
				}
				// Value is assigned last, once range and mode are final, so clamping and scaling
				// use the right bounds.
				trackBar.Value = Convert.ToSingle(value);

				// Each move writes the value straight into the property, so the designer updates
				// live while the drop-down is open.
				trackBar.ValueChanged += new EventHandler(Value_Changed);
				_editorService.DropDownControl(trackBar);
				// DropDownControl blocks until the drop-down closes; the final value is converted
				// back to the property's own type, for example float to double.
				value = Convert.ChangeType(trackBar.Value, _context.PropertyDescriptor.PropertyType);
			}
		}
		return value;
	}

	// Event handler for the Value_Changed event of the underlying
	//   UserControl, which allows us to get the chosen value from the 
	//   Dropdown control.
	private void Value_Changed(Object sender, EventArgs e)
	{
		// _context is set in EditValue before the handler is attached, so this check only matters
		// if the event fires outside an edit.
		if (_context != null)
		{
			ScaledTrackBar control = (ScaledTrackBar)sender;
			_context.PropertyDescriptor.SetValue(_context.Instance,
				Convert.ChangeType(control.Value, _context.PropertyDescriptor.PropertyType));
		}
	}
}


// Methods of the PercentageAttribute class.
internal class PercentageAttribute : Attribute
{
	/// <summary>
	/// True means the property is edited as a fraction of its range in 1%
	/// steps, not in whole units.
	/// </summary>
	private bool isPercentage = true;

	public PercentageAttribute(bool isPercentage)
	{
		this.isPercentage = isPercentage;
	}

	public bool IsPercentage
	{
		get { return isPercentage; }
		set { isPercentage = value; }
	}
}


// Methods of the ScaleRangeAttribute class.
internal class ScaleRangeAttribute : Attribute
{
	private double min;
	public double Minimum
	{
		get { return min; }
		set { min = value; }
	}

	/// <summary>
	/// The default maximum of 1 matches the default range of ScaledTrackBar.
	/// </summary>
	private double max = 1;
	public double Maximum
	{
		get { return max; }
		set { max = value; }
	}

	public ScaleRangeAttribute(double min, double max)
	{
		this.min = min;
		this.max = max;
	}
}
