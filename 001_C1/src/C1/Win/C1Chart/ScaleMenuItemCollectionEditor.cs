/*
 * Edits a scroll bar's scale menu items. EditValue snapshots the items with SaveItems before the
 * dialog opens, and Cancel puts them back with RestoreItems instead of running the base cancel
 * handling.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
  [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public class ScaleMenuItemCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
	{
		public ScaleMenuItemCollectionEditor () : base(typeof(C1.Win.C1Chart.AxisScrollBar.ScaleMenuItemCollection))
		{
		}

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      SaveItems(value);
      return base.EditValue (context, provider, value);
    }

    override protected void OnCancelButtonClick (object sender, EventArgs e)
    {
      RestoreItems(m_value);
    }
	}
}
