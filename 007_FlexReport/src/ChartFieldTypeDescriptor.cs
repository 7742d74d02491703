/*
 * Custom type descriptor that edits the property list of a wrapped descriptor. Subclasses name the
 * properties to hide and the properties to add. Added properties are looked up on the Context
 * object and wrapped so their values are read from and written to that object. Both GetProperties
 * overloads run the same hide-then-add filtering.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using C1.Win.Document;
using System.Linq;
using C1.Win.FlexReport;

internal class ChartFieldTypeDescriptor : CustomTypeDescriptor
{
	private readonly object _valueOwner;
	private readonly ChartField _chartField;

	private readonly object _descriptor;

	public ChartFieldTypeDescriptor(ICustomTypeDescriptor parent, ChartField field, object valueOwner, object descriptor) : base(parent)
	{
		this._chartField = field;
		this._valueOwner = valueOwner;

		_descriptor = descriptor;
	}

	public object Instance
	{
		get { return this._valueOwner; }
	}

	protected ChartField Field
	{
		get { return _chartField; }
	}

	protected object Context
	{
		get { return _descriptor; }
	}

	/// <summary>
	/// Overrides return property names; the empty defaults leave the list unchanged.
	/// </summary>
	protected virtual string[] GetHiddenPropertyNames()
	{
		return new string[] { };
	}

	protected virtual string[] GetAddedPropertyNames()
	{
		return new string[] {};
	}

	private PropertyDescriptorCollection GetProperties(PropertyDescriptor[] properties)
	{
		// The copy is created as writable so items can be removed and added. Hidden names that are
		// not found are ignored.
		var propCollection = new PropertyDescriptorCollection(properties, false);
		var removingNames = this.GetHiddenPropertyNames();
		foreach (string removingName in removingNames)
		{
			var prop = propCollection[removingName];
			if (prop != null)
				propCollection.Remove(prop);
		}

		foreach (var p in GetNewProperties())
		{
			propCollection.Add(p);
		}

		return propCollection;
	}

	/// <summary>
	/// Each added name is looked up on Context, and names that Context lacks are skipped. The
	/// wrapper sends get and set to Context whatever component the caller passes.
	/// </summary>
	private IEnumerable<PropertyDescriptor> GetNewProperties()
	{
		var _props = new List<PropertyDescriptor>();
		var propNames = this.GetAddedPropertyNames();
		foreach (string propName in propNames)
		{
			var prop = TypeDescriptor.GetProperties(Context)[propName];
			if (prop != null)
			{
				_props.Add(new ComponentPropertyDescriptor(Context, prop));
			}
		}

		return _props.ToArray();
	}

	public override PropertyDescriptorCollection GetProperties()
	{
		var cols = base.GetProperties();
		return this.GetProperties(cols.Cast<PropertyDescriptor>().ToArray());
	}

	public override PropertyDescriptorCollection GetProperties(Attribute[] attributes)
	{
		var cols = base.GetProperties(attributes);
		return this.GetProperties(cols.Cast<PropertyDescriptor>().ToArray());
	}
}
