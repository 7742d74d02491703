/*
 * Edits a chart's groups collection. The Up and Down buttons change the selected group's
 * DrawingOrder rather than its position in the list, and every click reports a component change.
 * EditValue snapshots the chart's images before the dialog opens, so that Cancel can restore them.
 * After the dialog closes, EditValue asks the context's parent to refresh.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Drawing;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The ChartGroupsCollectionEditor class is derived from CollectionEditor and is used
	/// to manage the collection of ChartGroup objects.
	/// </summary>
  [EditorBrowsable(EditorBrowsableState.Never)]
	public class ChartGroupsCollectionEditor : C1.Win.C1ChartBase.c1ReadOnlyCollectionEditor
	{
    private Image[] boxImages;

    public ChartGroupsCollectionEditor(Type type) : base(type)
		{
		}

    private void Refresh()
    {
      if (Context != null)
        Context.OnComponentChanged();
    }

		protected override void OnUpButtonClick(object sender, EventArgs e)
		{
			// The cast throws if the current item is not a ChartGroup; a null selection skips to
			// the refresh.
			ChartGroup gp = (ChartGroup)GetCurrentObject();
			if (gp != null)
			{
				int drawIndex = gp.DrawingOrder;
				// The order never goes below 0: for example, 1 becomes 0, while 0 stays 0.
				if ( drawIndex > 0 )
					gp.DrawingOrder = drawIndex-1;
			}	
      Refresh();
		}

		protected override void OnDownButtonClick(object sender, EventArgs e)
		{
			ChartGroup gp = (ChartGroup)GetCurrentObject();
			if (gp != null)
			{
				int drawIndex = gp.DrawingOrder;
				// The order is raised only from values below 1: for example, 0 becomes 1, while 1
				// stays 1.
				if ( drawIndex < 1 )
					gp.DrawingOrder = drawIndex+1;
			}
      Refresh();
		}

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      if (value is ChartGroupsCollection)
      {
        ChartGroupsCollection col = (ChartGroupsCollection)value;
        m_chart = col.m_owner.Chart;
        boxImages = ChartImageState.SaveImages((C1Chart)m_chart);
      }
      // The refresh below is looked up by reflection on whatever object the context's Parent
      // property returns. Any failure is swallowed, including a null parent or a missing method.
      object obj = base.EditValue (context, provider, value);
      // refresh parent designer
      try
      {
        System.Reflection.PropertyInfo pi = context.GetType().GetProperty("Parent");
        if (pi != null)
        {
          object p = pi.GetValue(context, null);
          System.Reflection.MethodInfo RefreshMethod = p.GetType().GetMethod("Refresh");
          if (RefreshMethod != null)
            RefreshMethod.Invoke(p, null);
        }
      } catch {}
      return obj;
    }

    override protected void OnCancelButtonClick(object sender, EventArgs e)
    {
      base.OnCancelButtonClick (sender, e);

      if (boxImages != null && m_chart != null)
        ChartImageState.RestoreImages((C1Chart)m_chart, boxImages);
    }
  }
}
