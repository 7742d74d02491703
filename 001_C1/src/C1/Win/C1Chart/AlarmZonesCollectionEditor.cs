/*
 * Design-time editor for a collection of alarm zones. New zones are created through the edited
 * collection, and destroyed zones are taken out of it. When an edit finishes, the collection is
 * told that it changed. EditValue records the owning chart and a snapshot of its images before the
 * dialog opens, so that Cancel can put those images back.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Drawing;

namespace C1.Win.C1Chart
{
  [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
  public class AlarmZonesCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
  {
    private Image[] boxImages;

    public AlarmZonesCollectionEditor(Type type) : base(type)
    {
      m_removeOldItems = true;
    }

    // Overwrite methods of base
    override protected void DestroyInstance(object inst)
    {
      base.DestroyInstance(inst);
      // The cast throws InvalidCastException for an object that is not an AlarmZone; a null passes
      // through and is then skipped by the check below.
      AlarmZone ala = (AlarmZone)inst;
      if (ala != null && m_value != null)
      {
        AlarmZonesCollection alaCol = m_value as AlarmZonesCollection;
        if (alaCol != null)
          alaCol.Remove(ala);
      }
    }

    override protected object CreateInstance(Type type)
    {
      // Adding through AddNewZone places the zone in the live collection at once, so the chart
      // knows it before OK; other types fall back to the base creation.
      if ( type.Equals(typeof(AlarmZone)) && m_value != null )
      {
         AlarmZonesCollection col = m_value as AlarmZonesCollection;
         if ( col != null )
          return col.AddNewZone();
      }
      return base.CreateInstance(type);    
    }

    protected override void OnEditObjectChanged(object value)
    {
      if (value is AlarmZonesCollection)
      {
        ((AlarmZonesCollection)value).NotifyChanges();
      }
    }

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      if (value is AlarmZonesCollection)
      {
        AlarmZonesCollection col = (AlarmZonesCollection)value;
        m_chart = col.ChartOwner.Chart;
        // The images are taken before the dialog runs, because edits made in the dialog can change
        // them and Cancel needs the earlier set.
        boxImages = ChartImageState.SaveImages((C1Chart)m_chart);
      }

      return base.EditValue (context, provider, value);
    }

    protected override void OnCancelButtonClick(object sender, EventArgs e)
    {
      // The base cancel runs first, so the images saved when the dialog opened are applied last.
      base.OnCancelButtonClick (sender, e);

      if (boxImages != null && m_chart != null)
        ChartImageState.RestoreImages((C1Chart)m_chart, boxImages);
    }
  }
}
