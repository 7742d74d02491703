/*
 * Supplies a drop-down list of the numeric and date types in SupportedTypes, shown by their short
 * Type.Name, and maps a chosen name back to a Type. FillListBox fills the list from
 * convertTypeArray, while stringFromObject and objectFromString convert between a Type and its
 * list entry. GetEditStyle turns the drop-down off for point data and point-kind coordinate
 * arrays.
 */
using System;
using System.Drawing.Design;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1ChartBase;
using System.Drawing;

namespace C1.Win.C1Chart
{
	// a list of supported datatypes
	/// <include file='Doc/DataTypeEditor.xml' path='doc/type[@name="DataTypeEditor"]/*' />
	public class DataTypeEditor : C1.Win.C1ChartBase.BaseEnumEditor
	{
		//Declarations
		internal static Type[] SupportedTypes = new Type[]
		{
			typeof(float)
			, typeof(double)
			, typeof(DateTime)
			, typeof(short)
			, typeof(int)
			, typeof(long)
			, typeof(decimal)
		};

		private string[] convertTypeArray() //friend
		{
			string[] types = new string[SupportedTypes.Length];
			for(int runner = 0; runner < SupportedTypes.Length; ++runner)
				types[runner] = SupportedTypes[runner].Name;
			return types;
		}

		protected override string stringFromObject(
			object o)
		{
			Type t = (Type)o;
			return t.Name;
		}

		protected override object objectFromString(
			string s)
		{
            // List entries are short names, so "Double" becomes "System.Double" before
            // Type.GetType; a name that already has the prefix is left as is.
            if (!s.StartsWith("System."))
            {
                s = "System." + s;
            }
			Type t = Type.GetType(s);
			return t;
		}

        public DataTypeEditor()
        {

        }

		protected override void FillListBox(
			ListBox box,
			ITypeDescriptorContext context)
		{
			string[] a = convertTypeArray();
			box.Items.AddRange(a);
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// With no context or instance, the base class decides the style.
			if (context != null && context.Instance != null)
			{
				if (context.Instance is ChartDataArray)
				{
					if(((ChartDataArray)context.Instance).arrayIndex == ChartSeriesData._arrayIndexEnum.PointData)
						return UITypeEditorEditStyle.None;
				}
				else if (context.Instance is ChartCoordArray && ((ChartCoordArray)context.Instance).Kind == CoordStore.CoordKind.Point)
					return UITypeEditorEditStyle.None;
				return UITypeEditorEditStyle.DropDown;
			}
			return base.GetEditStyle(context);
		}

	}
}
