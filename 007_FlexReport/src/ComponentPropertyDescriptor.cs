/*
 * Property descriptor that forwards every value operation to a fixed instance and ignores the
 * component argument, so a property of one object can be shown as if it belonged to another.
 * Metadata such as the property type and read-only state comes from the wrapped descriptor.
 */
using System;
using System.ComponentModel;
using C1.Win.FlexReport;

internal class ComponentPropertyDescriptor : PropertyDescriptor
{
	readonly PropertyDescriptor _descriptor;
	readonly object _instance;
	#region Constructors
	public ComponentPropertyDescriptor(object instance, PropertyDescriptor descriptor) : base(descriptor)
	{
		_descriptor = descriptor;
		_instance = instance;
	}

	public ComponentPropertyDescriptor(object instance, PropertyDescriptor descriptor, Attribute[] attrs) : base(descriptor, attrs)
	{
		_descriptor = descriptor;
		_instance = instance;
	}
	#endregion
	#region Override methods
	/// <summary>
	/// The component argument is ignored, so the value always comes from the instance given at
	/// construction.
	/// </summary>
	public override object GetValue(object component)
	{
		return _descriptor.GetValue(_instance);
	}

	public override void SetValue(object component, object value)
	{
		_descriptor.SetValue(_instance, value);
	}

	public override void ResetValue(object component)
	{
		_descriptor.ResetValue(_instance);
	}

	public override bool CanResetValue(object component)
	{
		return _descriptor.CanResetValue(_instance);
	}

	public override bool ShouldSerializeValue(object component)
	{
		return _descriptor.ShouldSerializeValue(_instance);
	}

	/// <summary>
	/// ComponentType reports the wrapped descriptor's owner type, not the type of the object the
	/// property is shown on.
	/// </summary>
	public override Type ComponentType
	{
		get { return _descriptor.ComponentType; }
	}

	public override bool IsReadOnly
	{
		get { return _descriptor.IsReadOnly; }
	}

	public override Type PropertyType
	{
		get
		{
			return _descriptor.PropertyType;
		}
	}

	#endregion
}
