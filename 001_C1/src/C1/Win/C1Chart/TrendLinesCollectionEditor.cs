/*
 * Edits a chart's trend lines. New lines are created through the collection, and the items are
 * saved before the dialog opens. While the dialog is open on a non-web chart, the chart's
 * DesignEditLevel is raised. Cancel restores the saved items instead of running the base cancel.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The TrendLinesCollectionEditor class is derived from CollectionEditor and is used
	/// to manage the collection of TrendLine objects.
	/// </summary>
  [EditorBrowsable(EditorBrowsableState.Never)]
	public class TrendLinesCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
	{
		public TrendLinesCollectionEditor(Type type) : base(type)
		{
		}

    // Overwrite methods of base
    override protected object CreateInstance(Type type)
    {
      // AddNewTrendLine places the new line in the live collection; any other type, or another
      // collection, uses the base creation.
      if ( type.Equals(typeof(TrendLine)) && m_value is TrendLinesCollection )
        return ((TrendLinesCollection)m_value).AddNewTrendLine();
      return base.CreateInstance(type);    
    }

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      SaveItems(value);
      TrendLinesCollection tlc = value as TrendLinesCollection;
      C1Chart chart = null;
      // The level is raised only for a non-web chart and lowered by the same test after the
      // dialog, so the two stay paired.
      if (tlc != null)
      {
        chart = tlc.OwnerData.ChartControl;
        if (!chart.m_isWeb)
          chart.DesignEditLevel++;
      }
      object obj = base.EditValue (context, provider, value);
      if (chart != null && !chart.m_isWeb)
        chart.DesignEditLevel--;
      return obj;
    }

    protected override void OnEditObjectChanged(object value)
    {
      if (value != null && value is TrendLinesCollection)
      {
        ((TrendLinesCollection)value).NotifyChanges();
      }
    }

    protected override bool CanRemoveInstance(object inst)
    {
      // On a runtime whose major version is below 2, the item is removed from the collection here
      // directly. Removal is always allowed.
      if (System.Environment.Version.Major < 2 && m_value is TrendLinesCollection && inst is TrendLine)
      {
        ((TrendLinesCollection)m_value).Remove((TrendLine)inst);
      }
      return true;
    }

    override protected void OnCancelButtonClick(object sender, EventArgs e)
    {
      // Cancel only reloads the items saved in EditValue; the base cancel handling is not run.
      RestoreItems(m_value);
    }
  }
}
