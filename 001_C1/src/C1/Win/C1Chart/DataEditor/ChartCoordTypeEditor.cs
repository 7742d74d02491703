/*
 * Design-time drop-down editor for chart coordinate properties that hands the actual editing to
 * the edited object through reflection. EditValue fetches the Windows Forms editor service and
 * asks the value for the form returned by its non-public CreateEditorForm method. It shows that
 * form as a modal dialog and, on OK, passes the form back to the value's non-public EditorModify
 * before signalling a component change. The value is edited in place and the same reference is
 * returned. Static helpers wrap a ChartCoordArray into DataEditorParameters, with an empty-array
 * fallback.
 */
using System;
using System.Drawing.Design;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Reflection;

namespace C1.Win.C1Chart.DataEditor
{
	public class ChartCoordTypeEditor : UITypeEditor
	{
		/// <summary>
		/// Holds the editor service from the most recent EditValue call; each call overwrites it.
		/// </summary>
		private IWindowsFormsEditorService theSvc;

		public ChartCoordTypeEditor()
		{
		}
		#region UITypeEditor implementation

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			if(context != null && context.Instance != null)
				return UITypeEditorEditStyle.DropDown;
			
			return base.GetEditStyle(context);
		}
		#endregion

		#region private static helper functions

		private static DataEditorParameters CreateDataEditorParmsFromCoordArray(string name, Type type, ChartCoordArray dataArray)
		{
			DataEditorParameters.HoleCheck callbackIsHole = null;
			callbackIsHole = new DataEditorParameters.HoleCheck(dataArray.IsHole);
			DataEditorParameters tpParms = new DataEditorParameters(name, type, dataArray.Hole, callbackIsHole);
			// The typed constructor already made an empty array of the element type; this
			// converted copy replaces it.
			object theData = dataArray.CopyDataOut(type);
			// If previous operation did not create an array (e.g. no data or non-double[t])...
			if(((object)theData) == null)
			{
				theData = Array.CreateInstance(type, 0);
			}
			tpParms.Data = (Array)theData;
			return tpParms;
		}
		private static DataEditorParameters CreateDataEditorParmsFromCoordArray(string name, ChartCoordArray dataArray)
		{
			DataEditorParameters.HoleCheck callbackIsHole = null;
			callbackIsHole = new DataEditorParameters.HoleCheck(dataArray.IsHole);
			object theData =  dataArray.CopyDataOut();
			// If previous operation did not create an array (e.g. no data or non-double[t])...
			if(((object)theData) == null)
			{
				// Falls back to an empty array of the array's own DataType so the untyped
				// constructor, which throws on non-array data, still succeeds.
				theData = Array.CreateInstance(dataArray.DataType, 0);
			}
			return new DataEditorParameters(name, theData, dataArray.Hole, callbackIsHole);
		}

		#endregion

		#region EditValue Method

		/// <summary>Override the EditValue so that we can open our custom Data Type editor.</summary>
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if(context != null && context.Instance != null && provider != null)
			{
				theSvc = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
				// ChartCoordArray and ChartCoordHolder values pass through unchanged, so only
				// other value types get the reflected form editor.
				if(theSvc != null && value != null && (!(value is ChartCoordArray)) && (!(value is ChartCoordHolder)))
				{
					MethodInfo mi = value.GetType().GetMethod("CreateEditorForm",BindingFlags.Instance | BindingFlags.NonPublic);
					if(mi != null)
					{
						Form editorForm = (Form) mi.Invoke(value,null);
						// returned form for editor is usually not null; but let's take care of it.
						if((editorForm != null) && (theSvc.ShowDialog(editorForm) == DialogResult.OK))
						{
							mi = value.GetType().GetMethod("EditorModify",BindingFlags.NonPublic | BindingFlags.Instance);
							if(mi != null)
							{
								// EditorModify receives the closed form so the value can read the
								// edited results back from it.
								mi.Invoke(value,new object[]{editorForm});
							}
							// Raised only after an OK result, so the designer records the change
							// even though the property still refers to the same object.
							context.OnComponentChanged();
						}
					}
				}
			}
			return value;
		}
		#endregion
	}
}
