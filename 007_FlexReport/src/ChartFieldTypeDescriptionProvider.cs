/*
 * Abstract type description provider that wraps the provider already registered for a value owner
 * of a ChartField. For a non-null instance, it lets a subclass build a replacement descriptor from
 * the default one. The field, owner and descriptor objects are kept so subclasses can read them.
 */
using System.ComponentModel;
using C1.Win.FlexReport;
using System;
using C1.Win.Document;

internal abstract class ChartFieldTypeDescriptionProvider :  TypeDescriptionProvider
{
	private readonly ChartField _field;
	private readonly object _valueOwner;
	private readonly object _descriptor;

	protected abstract ICustomTypeDescriptor GetTypeDescriptor(ICustomTypeDescriptor destriptor, object valueOwner);

	protected ChartFieldTypeDescriptionProvider(ChartField field, object valueOwner, object descriptor)
		: base(TypeDescriptor.GetProvider(valueOwner))
	{
		_field = field;
		_valueOwner = valueOwner;
		_descriptor = descriptor;
	}

	protected ChartField Field
	{
		get { return _field; }
	}

	protected object Instance
	{
		get { return _valueOwner; }
	}

	protected object Context
	{
		get { return _descriptor; }
	}

	/// <summary>
	/// For a null instance, as in type-level queries, the base descriptor is returned unchanged.
	/// </summary>
	public override ICustomTypeDescriptor GetTypeDescriptor(Type objectType, object instance)
	{
		var descriptor = base.GetTypeDescriptor(objectType, instance);
		if (instance != null)
			return GetTypeDescriptor(descriptor, instance);
		return descriptor;
	}
}
