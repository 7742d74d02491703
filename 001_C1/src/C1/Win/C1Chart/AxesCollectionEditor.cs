/*
 * Edits a chart's axes collection. EditValue records the chart and snapshots its images before the
 * dialog opens, and Cancel restores those images after the base cancel handling.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// The AxesCollectionEditor class is derived from CollectionEditor and is used
	/// to manage the collection of Axis objects.
	/// </summary>
	public class AxesCollectionEditor : C1.Win.C1ChartBase.c1PreorderedReadOnlyCollectionEditor
	{
    private Image[] boxImages;

    public AxesCollectionEditor(Type type) : base(type)
		{
		}

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      if (value is AxesCollection)
      {
        AxesCollection col = (AxesCollection)value;
        // The chart is reached through the collection's owner, and is kept in m_chart for use by
        // the Cancel handler.
        m_chart = col.chart.Chart;
        boxImages = ChartImageState.SaveImages((C1Chart)m_chart);
      }
      return base.EditValue (context, provider, value);
    }

    override protected void OnCancelButtonClick(object sender, EventArgs e)
    {
      // The base cancel runs first, so the saved images are what remain afterwards.
      base.OnCancelButtonClick (sender, e);

      if (boxImages != null && m_chart != null)
        ChartImageState.RestoreImages((C1Chart)m_chart, boxImages);
    }
  }
}
