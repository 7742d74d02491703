/*
 * Design-time type editor for chart data properties that asks for a drop-down edit style whenever
 * the property grid supplies a component instance. Two static helpers package a ChartDataArray
 * into a DataEditorParameters object: its copied-out values, its hole value, and its IsHole method
 * as the hole-test callback. When nothing is copied out, they substitute an empty array. A
 * reflection-based helper refreshes a control and, if it was expanded, collapses and re-expands
 * it.
 */
using System;
using System.Drawing.Design;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Reflection;

using C1.Win.C1Chart.DataEditor;

namespace C1.Win.C1Chart.DataEditor
{
	public class Chart2dDataTypeEditor : UITypeEditor
	{
		public Chart2dDataTypeEditor()
		{
		}

		#region UITypeEditor implementation

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// Without a component instance there is nothing to edit, so the base class decides the
			// style.
			if(context != null && context.Instance != null)
				return UITypeEditorEditStyle.DropDown;
			
			return base.GetEditStyle(context);
		}

		#endregion
		
		#region private static helper functions

		private static DataEditorParameters CreateDataEditorParmsFromDataArray(string name, Type type, ChartDataArray dataArray)
		{
			DataEditorParameters.HoleCheck callbackIsHole = null;
			callbackIsHole = new DataEditorParameters.HoleCheck(dataArray.IsHole);
			DataEditorParameters tpParms = new DataEditorParameters(name, type, dataArray.Hole, callbackIsHole);
			// The typed constructor has already stored an empty array. This copy, converted to the
			// requested element type, replaces it below.
			object theData = dataArray.CopyDataOut(type);
			// If previous operation did not create an array (e.g. no data or non-double[t])...
			if(((object)theData) == null)
			{
				theData = Array.CreateInstance(type, 0);
			}
			tpParms.Data = (Array)theData;
			return tpParms;
		}
		private static DataEditorParameters CreateDataEditorParmsFromDataArray(string name, ChartDataArray dataArray)
		{
			DataEditorParameters.HoleCheck callbackIsHole = null;
			callbackIsHole = new DataEditorParameters.HoleCheck(dataArray.IsHole);
			object theData =  dataArray.CopyDataOut();
			// If previous operation did not create an array (e.g. no data or non-double[t])...
			if(((object)theData) == null)
			{
				// A non-null array is needed here because the DataEditorParameters constructor
				// calls GetType on the data and throws unless it is an array.
				theData = Array.CreateInstance(dataArray.DataType, 0);
			}
			return new DataEditorParameters(name, theData, dataArray.Hole, callbackIsHole);
		}
		private void PropertyGridRefresh(object oControl)
		{
			try
			{
				Type oType = oControl.GetType();
				// The control is handled only by reflection, so any object with an Expanded
				// property and a Refresh method works.
				PropertyInfo pExpandProperty = oType.GetProperty("Expanded");
				if(pExpandProperty != null)
				{
					bool bIsExpanded = (bool)pExpandProperty.GetValue(oControl, null);
					MethodInfo mRefreshMethod = oType.GetMethod("Refresh");
					if(mRefreshMethod != null)
						mRefreshMethod.Invoke(oControl, null);

					// A collapsed control is refreshed once. An expanded one is refreshed,
					// collapsed, refreshed again and re-expanded. Any reflection error, such as an
					// Expanded property that is not bool, is swallowed by the empty catch.
					if(bIsExpanded)
					{
						pExpandProperty.SetValue(oControl, false, null);
						if(mRefreshMethod != null)
							mRefreshMethod.Invoke(oControl, null);
						pExpandProperty.SetValue(oControl, true, null);
					}
				}
			}
			catch{}
		}
		#endregion
	}
}
