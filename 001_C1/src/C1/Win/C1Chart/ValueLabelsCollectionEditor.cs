/*
 * Edits the value labels of a chart axis or another owner. The items are saved before the dialog
 * so that Cancel can restore them. Every destroyed label has its NotifyChanges method called.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Reflection;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The ValueLabelsCollectionEditor class is derived from CollectionEditor and is used
	/// to manage the collection of ValueLabel objects.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class ValueLabelsCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
	{
		public ValueLabelsCollectionEditor(Type type) : base(type)
		{
		}

		override protected void DestroyInstance(object inst)
		{
			base.DestroyInstance(inst);
			// NotifyChanges is found by reflection on the item's own type, whether it is public or
			// not.
			Type t = inst.GetType();
			BindingFlags flags = BindingFlags.Instance |BindingFlags.Public | BindingFlags.NonPublic;

			t.GetMethod("NotifyChanges", flags).Invoke(inst, null);
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if (value is ValueLabelsCollection)
			{
				ValueLabelsCollection vlc = (ValueLabelsCollection)value;
				// For an axis whose labels come from Gantt start and end data, the value is
				// returned unchanged and no dialog opens.
				if (vlc.owner is ChartAxis)
				{
					ChartAxis axis = (ChartAxis)vlc.owner;
					// disable editing of labels of Gantt Start and End data collections
					if (axis.AnnotationMethod == AnnotationMethodEnum.Values && axis.ChartControl.ChartGroups[0].ChartType == Chart2DTypeEnum.Gantt &&
						axis.ChartControl.ChartGroups[0].Gantt.AxisLabelsSource == GanttAxisLabelEnum.StartAndEnd)
						return value;

					// The items are saved only after the Gantt check, so a skipped edit takes no
					// snapshot.
					SaveItems(value);

					// DesignEditLevel is raised only for a non-web chart, and lowered by the same
					// test after the dialog.
					C1.Win.C1ChartBase.baseChart chart = axis.ChartControl;
					if (!chart.m_isWeb)
						chart.DesignEditLevel++;
					object obj = base.EditValue(context, provider, value);
					if (!chart.m_isWeb)
						chart.DesignEditLevel--;
					return obj;
				}
			}

			// Collections not owned by an axis are saved and edited without touching the chart.
			SaveItems(value);
			return base.EditValue(context, provider, value);
		}

		override protected void OnCancelButtonClick(object sender, EventArgs e)
		{
			RestoreItems(m_value);
		}
	}
}
