/*
 * Edits a chart's labels collection. New labels are created through the collection, and destroyed
 * labels are removed from it. While the dialog is open, the collection's suppressDispose flag is
 * set; it is cleared, and changes are announced, when the edited object changes. EditValue also
 * snapshots the chart's images, so that Cancel can put them back.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Drawing;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The LabelsCollectionEditor class is derived from CollectionEditor and is used
	/// to manage the collection of Label objects.
	/// </summary>
  [EditorBrowsable(EditorBrowsableState.Never)]
	public class LabelsCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
	{
    private Image[] boxImages;

		public LabelsCollectionEditor(Type type) : base(type)
		{
			m_removeOldItems = true;
		}

    // Overwrite methods of base
    override protected void DestroyInstance(object inst)
    {
      base.DestroyInstance(inst);
      // The cast throws for an object that is not a Label; null skips the removal.
      Label lab = (Label)inst;
      if (lab != null && m_value != null)
      {
        LabelsCollection labCol = m_value as LabelsCollection;
        if (labCol != null)
        	labCol.Remove(lab);
      }
    }

    override protected object CreateInstance(Type type)
    {
      // AddNewLabel puts the new label straight into the live collection; other types go to the
      // base creation.
      if ( type.Equals(typeof(Label)) && m_value != null )
      {
         LabelsCollection col = m_value as LabelsCollection;
         if (col!= null)
          return col.AddNewLabel();
      }
      return base.CreateInstance(type);    
    }

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      if (value is LabelsCollection)
      {
        LabelsCollection col = (LabelsCollection)value;
        // The flag is set before the dialog opens and is cleared only in OnEditObjectChanged
        // below.
        col.suppressDispose = true;

        m_chart = col.ParentChart;
        // The images are saved before editing starts, so the Cancel handler can reapply the set
        // from before the dialog.
        boxImages = ChartImageState.SaveImages((C1Chart)m_chart);
      }
      return base.EditValue (context, provider, value);
    }

    protected override void OnEditObjectChanged(object value)
    {
      if (value != null && value is LabelsCollection)
      {
        LabelsCollection col = (LabelsCollection)value;
        col.suppressDispose = false;
        col.NotifyChanges();
      }
    }

    override protected void OnCancelButtonClick(object sender, EventArgs e)
    {
      // The base cancel runs first; the saved images are then applied on top.
      base.OnCancelButtonClick (sender, e);

      if (boxImages != null && m_chart != null)
        ChartImageState.RestoreImages((C1Chart)m_chart, boxImages);
    }
  }
}
