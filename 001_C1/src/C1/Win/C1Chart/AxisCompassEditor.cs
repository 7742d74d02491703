using System;
using C1.Win.C1Chart;
using C1.Win.C1ChartBase;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Reflection;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;
using PopupElement = System.Windows.Forms.Control;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Provides standard enumeration expansion for axes compass settings
	/// </summary>
	public class AxisCompassEditor : BaseEnumEditor {
		private Type compassType;

		/// <summary>
		/// Converts an enum value back to a string value
		/// </summary>
		protected override string stringFromObject(object o) {
			// A null value is shown as an empty entry.
			if (o == null) return "";
			return Enum.GetName(typeof(CompassEnum), o);

		}

		/// <summary>
		/// Converts a string from the dropdown listbox into an enum value
		/// </summary>
		protected override object objectFromString(string s) {
			// compassType is set only when FillListBox has seen an Axis instance. Otherwise
			// CompassEnum is used.
			return Enum.Parse(compassType == null ? typeof(CompassEnum) : compassType , s, true);
		}

		/// <summary>
		/// Initializes a new instance of the editor.
		/// </summary>
		public AxisCompassEditor()
		{
		}

		/// <summary>
		/// Fills the dropdown listbox with the compass values valid for the axis
		/// </summary>
		protected override void FillListBox(ListBox box, ITypeDescriptorContext context) {
			Type axisType = context.Instance.GetType();
			// The type is matched by its full name, so subclasses of Axis get the full list of
			// four directions.
			if (axisType.ToString().Equals("C1.Win.C1Chart.Axis")) {
				compassType = (axisType.Assembly.CreateInstance("C1.Win.C1Chart.CompassEnum")).GetType();
				MethodInfo methodCompassEditorList = axisType.GetMethod("getAxisCompassEditorInfo");

				object theMe = context.Instance;

				object [] parms = new object[] {false, false};
				// Invoke writes the method's by-reference results back into parms, so the validity
				// flags must be read from the array after the call.
				methodCompassEditorList.Invoke(theMe, parms);
				bool isValidX = (bool)parms[0];
				bool isValidY = (bool)parms[1];

				string [] compassVal = null;
				// When both X and Y are valid, East and West are offered. When only X is valid,
				// North and South are offered. Otherwise all four directions are offered.
				if (isValidX) {
					if (isValidY)
						compassVal = new string[]{"East","West"};
					else
						compassVal = new string[]{"North","South"};
				}
				else {
					compassVal = new string[]{"North","South","East","West"};
				}
				box.Items.AddRange(compassVal);
			}
			else
				box.Items.AddRange(new string[]{"North","South","East","West"});
		}
	}
}
