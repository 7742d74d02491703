using System.ComponentModel;

/// <summary>
/// Offers the valid index values of a property as a drop-down list, counted by a matching "Count" property of the instance.
/// </summary>
internal class IndexTypeConverter : Int32Converter
{
    /// <summary>
    /// Returning true makes the property grid show a drop-down list of values for this property.
    /// </summary>
    public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
	{
		return true;
	}

    /// <summary>
    /// Exclusive means the user can only pick from the list, not type another number.
    /// </summary>
    public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
	{
		return true;
	}

	// The list holds -1 and every index from 0 up to the count.
    public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
	{
		int count = GetCount(context);
		if ( count > 0 )
		{
			// The list has one more entry than the count, so it also holds -1. For example, a
			// count of 3 gives -1, 0, 1, 2.
			int[] items = new int[count + 1];
			for (int i = 0; i < items.Length; i++ )
			{
				items[i] = i - 1;
			}
			return new TypeConverter.StandardValuesCollection(items);
		}
		// With no count, no list is offered.
		return null;	
	}

	private int GetCount(ITypeDescriptorContext context)
	{
		if (context.Instance != null)
		{
			// The count property's name is the edited property's name with "Count" appended. Only
			// non-public instance properties are searched.
			string propName = context.PropertyDescriptor.Name + "Count";
			System.Reflection.PropertyInfo pi = context.Instance.GetType().GetProperty(propName, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
			if (pi != null)
				return (int)pi.GetValue(context.Instance, null);
		}
		return 0;
	}
}
