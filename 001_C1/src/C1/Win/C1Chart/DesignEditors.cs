using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Edits a combination of flags (an appearance or a set of options) in the property grid: a
	/// drop-down list with a check box for each flag. The flags are the standard values of the
	/// property's converter when it offers some, else the named single-bit values of the enum.
	/// </summary>
	internal class AppearanceEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.DropDown;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if (context == null || provider == null || value == null || !value.GetType().IsEnum)
				return value;
			IWindowsFormsEditorService service = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
			if (service == null)
				return value;
			Type type = value.GetType();
			long current = Convert.ToInt64(value);
			ArrayList flags = GetFlags(context, type);
			CheckedListBox list = new CheckedListBox();
			list.BorderStyle = BorderStyle.None;
			list.CheckOnClick = true;
			foreach (object flag in flags)
			{
				long bits = Convert.ToInt64(flag);
				list.Items.Add(flag, (current & bits) == bits);
			}
			list.Height = Math.Min(list.ItemHeight * (flags.Count + 1), 300);
			service.DropDownControl(list);
			long result = current;
			for (int i = 0; i < flags.Count; i++)
			{
				long bits = Convert.ToInt64(flags[i]);
				if (list.GetItemChecked(i))
					result |= bits;
				else
					result &= ~bits;
			}
			return Enum.ToObject(type, result);
		}

		static ArrayList GetFlags(ITypeDescriptorContext context, Type type)
		{
			ArrayList flags = new ArrayList();
			TypeConverter converter = context.PropertyDescriptor != null ? context.PropertyDescriptor.Converter : null;
			if (converter != null && converter.GetStandardValuesSupported(context))
			{
				foreach (object v in converter.GetStandardValues(context))
					if (IsSingleBit(Convert.ToInt64(v)))
						flags.Add(v);
				return flags;
			}
			foreach (object v in Enum.GetValues(type))
				if (IsSingleBit(Convert.ToInt64(v)) && !flags.Contains(v))
					flags.Add(v);
			return flags;
		}

		static bool IsSingleBit(long v)
		{
			return v > 0 && (v & (v - 1)) == 0;
		}
	}

	/// <summary>
	/// Converts the modifier keys of an action (Shift, Ctrl, Alt and their combinations) to and
	/// from text, and offers them as the standard values.
	/// </summary>
	internal class ModifierKeysConverter : KeysConverter
	{
		public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
		{
			return false;
		}

		public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			return new StandardValuesCollection(new Keys[] { Keys.None, Keys.Shift, Keys.Control, Keys.Alt,
				Keys.Shift | Keys.Control, Keys.Shift | Keys.Alt, Keys.Control | Keys.Alt });
		}
	}

	/// <summary>
	/// Offers the fields of the chart's data source for the data field of a data array.
	/// </summary>
	internal class C1DataMemberFieldEditor : BaseEnumEditor
	{
		protected override void FillListBox(ListBox box, ITypeDescriptorContext context)
		{
			box.Items.Add("");
			ChartDataArray array = context.Instance as ChartDataArray;
			C1Chart chart = array != null && array.dataSeries != null && array.dataSeries.OwnerGroup != null ? array.dataSeries.OwnerGroup.Chart : null;
			if (chart == null || chart.DataSource == null)
				return;
			string[] fields = DataFieldLister.GetBindableColumns(chart, chart.DataSource);
			if (fields != null)
				box.Items.AddRange(fields);
		}

		protected override string stringFromObject(object value)
		{
			return value as string;
		}

		protected override object objectFromString(string value)
		{
			return value;
		}
	}

	/// <summary>
	/// Marks whether a property of an element is one of the chart's own (designer) properties.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	internal class ChartPropertyAttribute : Attribute
	{
		readonly bool _isChartProperty;

		public ChartPropertyAttribute(bool isChartProperty)
		{
			_isChartProperty = isChartProperty;
		}

		public bool IsChartProperty
		{
			get { return _isChartProperty; }
		}
	}
}
