using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Text;
using System.Globalization;
using System.Reflection;

namespace C1.Win.C1ChartBase
{
	/// <summary>
	/// Generic type converter for C1Charts.
	/// </summary>
	public class c1ChartTypeConverter : ExpandableObjectConverter
	{
		#region Type converter overrides
		/// <summary>
		/// Determines if a type can be converted into an instance of this type.
		/// </summary>
		/// <param name="context">Context under which the test is done.</param>
		/// <param name="sourceType">Type of the source.</param>
		/// <returns><value>true</value> if the type can be converted, otherwise <value>false</value>.</returns>
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			// Disable conversion from String type.
			if (sourceType.Equals(typeof(String))) return false;
			else return base.CanConvertFrom(context, sourceType);
		}

		/// <summary>
		/// Determines if an instance of this type can be converted into a different type.
		/// </summary>
		/// <param name="context">Context under which the test is done.</param>
		/// <param name="type">Type of the destination.</param>
		/// <returns><value>true</value> if the type can be converted, otherwise <value>false</value>.</returns>
		public override bool CanConvertTo(ITypeDescriptorContext context, Type type)
		{
			// String conversion is refused both ways, so the property grid shows no text form for
			// these objects.
			if (type.Equals(typeof(String))) return false;
			else return base.CanConvertTo(context, type);
		}
		#endregion

		/// <summary>
		/// Determines if an object is browsable given its context and attributes.
		/// </summary>
		/// <param name="context">Context under which it is inquired.</param>
		/// <param name="attrs">The attributes that describe the object.</param>
		/// <returns>True only if the context is not null, the attribute array is not null and browsable.</returns>
		protected internal virtual bool isBrowsable(ITypeDescriptorContext context, Attribute[] attrs)
		{
			// Any Browsable(true) attribute is enough; a null context or attribute array always
			// yields false.
			bool browsable = false;
			if ((context != null) && (attrs != null))
			{
				foreach (Attribute attr in attrs)
				{
					if (attr is BrowsableAttribute)
					{
						if (((BrowsableAttribute)attr).Browsable) { browsable = true; break; }
					}
				}
			}
			return browsable;
		}
	}

	/// <summary>
	/// Specific type converter for C1Charts that use the GetHidden method to hide properties.
	/// </summary>
	public class HiddenPropsTypeConverter : c1ChartTypeConverter
	{
		/// <summary>
		/// Get the properties of an object given the object, context and attributes.
		/// </summary>
		/// <param name="context">Context under which to retrieve the props.</param>
		/// <param name="value">The object to be analyzed.</param>
		/// <param name="attrs">The attributes of the object.</param>
		/// <returns>A property collection of the visible properties of the object.</returns>
		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attrs)
		{
			// Filtering happens only in a browsable context; otherwise the full base property set
			// is returned.
			if (isBrowsable(context, attrs) && value != null)
			{
				BindingFlags flags = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;
				// The method is found by name through reflection, including non-public ones, and
				// is called with no arguments.
				MethodInfo meth = value.GetType().GetMethod("GetHiddenProperties", flags);
				// Only a string array return type is accepted; any other signature falls back to
				// the unfiltered list.
				if ((meth != null) && (meth.ReturnType == typeof(String[])))
				{
					String[] hiddenProps = (String[])meth.Invoke(value, null);
					// A null or empty list also falls back, which keeps the base converter's
					// behavior.
					if ((hiddenProps != null) && (hiddenProps.Length > 0))
					{
						PropertyDescriptorCollection pdc = new PropertyDescriptorCollection(null);
						PropertyDescriptorCollection allPDC = TypeDescriptor.GetProperties(value, attrs);
						foreach (PropertyDescriptor pd in allPDC)
							if (Array.IndexOf(hiddenProps, pd.Name) < 0) pdc.Add(pd);
						return pdc;
					}
				}
			}
			return base.GetProperties(context, value, attrs);
		}

		/// <summary>
		/// Determines if the get properties call is supported.
		/// </summary>
		/// <param name="context">Context under which the test takes place.</param>
		/// <returns>Always true.</returns>
		public override bool GetPropertiesSupported(ITypeDescriptorContext context) { return true; }
	}

	/// <summary>
	/// Specialized type converter that enables and handles to and from string conversions.
	/// </summary>
	public abstract class c1ChartToStringTypeConverter : ExpandableObjectConverter
	{
		internal c1ChartToStringTypeConverter() { }

		/// <summary>
		/// Converts from the string representation to the given object.
		/// </summary>
		/// <param name="o">Object to convert.</param>
		/// <param name="str">String to convert from.</param>
		/// <returns>The given object converted to the given string.</returns>
		protected virtual Object ObjFromString(Object o, String str)
		{
			if (o != null)
			{
				PropertyDescriptorCollection pdc = GetProperties(o);
				// Input has the form Name=Value,Name=Value; values may themselves contain commas.
				string[] properties = str.Split(',');
				if (properties != null)
				{
					// Any piece without '=' is joined back onto the last piece that had one; for
					// example "A=1,2,B=3" becomes "A=1,2" and "B=3".
					int splitIdx = -1;
					for (int i = 0; i < properties.Length; i++)
						if (properties[i].IndexOf('=') >= 0) splitIdx = i;
						else if (splitIdx >= 0)
						{
							string joined = properties[splitIdx] + "," + properties[i];
							properties[splitIdx] = joined;
							properties[i] = null;
						}
					foreach (string property in properties)
					{
						if (property != null)
						{
							string[] nameValue = property.Split('=');
							// A piece with more than one '=' is skipped, as are names this object
							// has no property for.
							if ((nameValue != null) && (nameValue.Length == 2))
							{
								PropertyDescriptor propToBeSet = pdc[nameValue[0]];
								if (propToBeSet != null)
								{
									// Invariant culture keeps the format independent of the user's
									// locale, matching StringFromObj.
									Object value = propToBeSet.Converter.ConvertFromString(null, CultureInfo.InvariantCulture, nameValue[1]);
									propToBeSet.SetValue(o, value);
								}
							}
						}
					}
				}
			}
			return o;
		}

		/// <summary>
		/// Gets the sort order.
		/// </summary>
		/// <returns>The sort order.</returns>
		protected virtual String[] GetSortOrder() { return null; }

		/// <summary>
		/// Gets the icomparer.
		/// </summary>
		/// <returns>The icomparer.</returns>
		protected virtual IComparer GetIComparer() { return null; }

		/// <summary>
		/// Writes an object out as a string.
		/// </summary>
		/// <param name="o">Object to be written as a string.</param>
		/// <returns>The given object as a string representation.</returns>
		protected virtual String StringFromObj(Object o)
		{
			PropertyDescriptorCollection pdc = GetProperties(o);
			String result = "";
			IComparer icomp = this.GetIComparer();
			String[] sortOrder = this.GetSortOrder();
			// Sort order and comparer come from overrides; with neither, properties are sorted by
			// name so the output is stable.
			if ((sortOrder != null) && (icomp != null))
				pdc = pdc.Sort(sortOrder, icomp);
			else if (sortOrder != null)
				pdc = pdc.Sort(sortOrder);
			else if (icomp != null)
				pdc = pdc.Sort(icomp);
			else pdc = pdc.Sort();
			foreach (PropertyDescriptor propDesc in pdc)
			{
				// Only writable, browsable properties whose value differs from the default are
				// written, so they can all be read back by ObjFromString.
				if (!propDesc.IsReadOnly && propDesc.IsBrowsable
					&& propDesc.ShouldSerializeValue(o))
				{
					if (result.Length > 0) result += ",";
					result += propDesc.Name + "=" + propDesc.Converter.ConvertToString(null, CultureInfo.InvariantCulture, propDesc.GetValue(o));
				}
			}
			return result;
		}

		#region Type converter overrides
		/// <summary>
		/// Determines if a type can be converted into an instance of this type.
		/// </summary>
		/// <param name="context">Context under which the test is done.</param>
		/// <param name="sourceType">Type of the source.</param>
		/// <returns><value>true</value> if the type can be converted, otherwise <value>false</value>.</returns>
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			if (sourceType.Equals(typeof(String))) return true;
			else return base.CanConvertFrom(context, sourceType);
		}

		/// <summary>
		/// Determines if an instance of this type can be converted into a different type.
		/// </summary>
		/// <param name="context">Context under which the test is done.</param>
		/// <param name="type">Type of the destination.</param>
		/// <returns><value>true</value> if the type can be converted, otherwise <value>false</value>.</returns>
		public override bool CanConvertTo(ITypeDescriptorContext context, Type type)
		{
			if (type.Equals(typeof(String))) return true;
			else return base.CanConvertTo(context, type);
		}

		/// <summary>
		/// Converts an object from a different type into this type.
		/// </summary>
		/// <param name="context">Context under which the conversion is done.</param>
		/// <param name="culture">Culture to be used in the conversion.</param>
		/// <param name="value">Object to convert and return.</param>
		/// <returns>The converted object.</returns>
		public override Object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			// The design context is passed as the target object, so ObjFromString sets properties
			// on the context object itself.
			if (value is String) return ObjFromString(context, (String) value);
			else return base.ConvertFrom(context, culture, value);
		}

		/// <summary>
		/// Converts an instance of this type into a different type.
		/// </summary>
		/// <param name="context">Context under which the conversion is done.</param>
		/// <param name="culture">Culture to be used in the conversion.</param>
		/// <param name="value">Object to convert.</param>
		/// <param name="type">Type to convert to.</param>
		/// <returns>The converted object.</returns>
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type type)
		{
			if (type.Equals(typeof(String))) return StringFromObj(value);
			else return base.ConvertTo(context, culture, value, type);
		}
		#endregion

		/// <summary>
		/// Creates the context object for a given object. If obj is a type descriptor context, it creates a new
		/// context object with this object as its instance and the passed in type as the type for such object.
		/// Otherwise it creates an instance of the specified type and returns it.
		/// </summary>
		/// <param name="obj">Object to create for (if obj is a type descriptor context the type will be assigned the
		/// given object as instance). Otherwise, will instantiate a new object of the given type.</param>
		/// <param name="type">Type of the new context object.</param>
		/// <returns>Returns the newly created instance with the type as its type and the passed in object as an instance of it.</returns>
		public Object CreateContextObject(Object obj, Type type)
		{
			Object instance = null;
			// A context supplies the instance as a service; otherwise a new instance is built
			// through a parameterless constructor, which may be non-public.
			if ((obj != null) && (obj is ITypeDescriptorContext))
			{
				instance = ((ITypeDescriptorContext)obj).GetService(type);
			}
			else
			{
				BindingFlags bf = BindingFlags.CreateInstance | BindingFlags.Instance
					| BindingFlags.NonPublic | BindingFlags.Public;
				instance = Activator.CreateInstance(type, bf, null, null, null, null);
			}
			return instance;
		}

	}

	/// <summary>
	/// Abstract base class for an editor for enumerations.
	/// </summary>
	public abstract class BaseEnumEditor : UITypeEditor
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="BaseEnumEditor"/> class.
		/// </summary>
		protected BaseEnumEditor() { }

		/// <summary>
		/// Gets the edit style.
		/// </summary>
		/// <param name="context">The context.</param>
		/// <returns>The edit style.</returns>
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// A drop-down is offered only when an object is being edited; otherwise the base style
			// applies.
			if (context != null && context.Instance != null)
			{
				return UITypeEditorEditStyle.DropDown;
			}
			return base.GetEditStyle(context);
		}

		System.Windows.Forms.Design.IWindowsFormsEditorService editorService;

		/// <summary>
		/// Edit a value given a context and service provider.
		/// </summary>
		/// <param name="context">Context under which the editing will take place.</param>
		/// <param name="provider">The service provider to be looked up for editing capabilities.  If this service provider is null,
		/// this method returns an untouched value.</param>
		/// <param name="value">Object to return if editing fails (i.e. if the provider is null, return this object).</param>
		/// <returns>An edited object by the user. The object of the same type as the object passed
		/// in, if the user was successful, or the same object otherwise.</returns>
		public override Object EditValue(ITypeDescriptorContext context, IServiceProvider provider, Object value)
		{
			if ((context == null) || (provider == null)) return value;
			// Stored in a field so the list box click handler can close the drop-down.
			editorService = (System.Windows.Forms.Design.IWindowsFormsEditorService)
				provider.GetService(typeof(System.Windows.Forms.Design.IWindowsFormsEditorService));
			if (editorService == null) return value;
			System.Windows.Forms.ListBox lb = new System.Windows.Forms.ListBox();
			lb.IntegralHeight = false;
			lb.Click +=
				new System.EventHandler(lb_Click);
			lb.BorderStyle = System.Windows.Forms.BorderStyle.None;
			FillListBox(lb, context);
			// Shrinks the list to fit its items plus half a row, and never grows it.
			int height = lb.PreferredHeight + lb.ItemHeight / 2;
			if (height < lb.ClientSize.Height)
				lb.ClientSize = new System.Drawing.Size(lb.ClientSize.Width, height);
			int selIndex = -1;
			// Preselects the current value when its string form is one of the list items.
			String key = stringFromObject(value);
			if (key != null)
				selIndex = lb.Items.IndexOf(key);
			if (selIndex > -1) lb.SelectedIndex = selIndex;
			// Blocks until the drop-down closes, through a click or otherwise.
			editorService.DropDownControl(lb);
			editorService = null;
			Object selected = lb.SelectedItem;
			// No selection or an unparsable item returns the original value unchanged.
			if (selected == null) return value;
			selected = objectFromString((String)lb.Items[lb.SelectedIndex]);
			if (selected == null) return value;
			return selected;
		}

		/// <summary>
		/// Fills the given listbox with elements based on the given context object. Each element in
		/// the listbox is a string that this object can then return the value based on the objectFromString method.
		/// </summary>
		/// <param name="box">ListBox to be filled.</param>
		/// <param name="context">Context for the ListBox.</param>
		protected abstract void FillListBox(System.Windows.Forms.ListBox box, ITypeDescriptorContext context);

		/// <summary>
		/// Gets the string representation of the value.
		/// </summary>
		/// <param name="value">The object.</param>
		/// <returns>The string representation of the object.</returns>
		protected abstract String stringFromObject(Object value);

		/// <summary>
		/// Gets the object from the string.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns>The object representing the string.</returns>
		protected abstract Object objectFromString(String value);

		void lb_Click(Object sender, EventArgs e) { this.editorService.CloseDropDown(); }
	}
}
