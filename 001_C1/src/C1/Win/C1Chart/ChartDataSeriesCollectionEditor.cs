using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
  [EditorBrowsable(EditorBrowsableState.Never)]
  public class ChartDataSeriesCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
  {
    private ChartDataSeriesCollection m_cds;	// Collection
    private string[] originalData = null;			// State original
    /// <summary>
    /// Style names held in this list are candidates for deletion once the dialog closes.
    /// </summary>
    private System.Collections.Generic.List<string> newStyles = null;	// New SeriesStyles created

    public ChartDataSeriesCollectionEditor(Type type) : base(type)
    {
    }

    // Overwrite methods of base
    protected override void OnEditObjectChanged(object value)
    {
      if (value != null && value is ChartDataSeriesCollection)
      {
        ((ChartDataSeriesCollection)value).NotifyChanges();
      }
    }

    protected override object CreateInstance(Type type)
    {
      if ( type.Equals(typeof(ChartDataSeries)) && m_value != null )
      {
        // A direct cast, so an m_value that is not a ChartDataSeriesCollection throws here.
        ChartDataSeries ds = ((ChartDataSeriesCollection)m_value).AddNewSeries();
        // Only remove styles created with Add/Remove series wizard
        if (newStyles != null)
          newStyles.Add(ds.DataLabelValue.StyleName);
                
        // Not only is v2 but ">= v2" because .NET 3.5 behaves like v2!!!!
        if (System.Environment.Version.Major >= 2)
          ds.Label = "";
        return ds;
      }
      return base.CreateInstance(type);    
    }

    // Edit the value associated with the specified component using the property grid (when it is opened)
    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      // Cleared first so that Cancel after editing a non-series value does not restore a stale
      // snapshot.
      originalData = null;

      if (value is ChartDataSeriesCollection)
      {
        newStyles = new System.Collections.Generic.List<string>();	// Created with this instance of the editor
        m_cds = (ChartDataSeriesCollection)value;
        StyleRenderer styles = m_cds.ParentChartData.ChartControl.m_ctrlStyle.GetChartStyle().Context;
        if (m_cds != null)
        {
          originalData = new string[m_cds.Count];
          for (int i = 0; i < m_cds.Count; i++)
          {
            originalData[i] = m_cds[i].SerializeToXml();
            // Existing styles are listed too; any style whose series is gone at close gets
            // removed.
            newStyles.Add(m_cds[i].DataLabelValue.StyleName); // Update number of SeriesStyles with those that have been created with the designer
          }
        }
        C1.Win.C1ChartBase.baseChart chart = m_cds.ParentChartData.ChartControl;
        if (!chart.m_isWeb)
          chart.DesignEditLevel++;

        // ignore collection changes when editing collection here
        m_cds.IgnoreChanges = true;

        object obj = base.EditValue (context, provider, value);

        m_cds.IgnoreChanges = false;

        if (!chart.m_isWeb)
          chart.DesignEditLevel--;

        if (newStyles != null)
        {
          System.Collections.Generic.List<string> addedStyles = newStyles;
          // Nulled before the scan so CreateInstance stops recording styles.
          newStyles = null;
          for (int i = 0; i < m_cds.Count; i++)
          {
            string styleName = m_cds[i].DataLabelValue.StyleName;
            // Styles still in use by a series are dropped from the removal list; each use removes
            // one entry.
            if (addedStyles.Contains(styleName))
              addedStyles.Remove(styleName);

          }

          // Remove the styles that do not have an associated series
          foreach (string styleName in addedStyles)
            styles.RemoveStyle(styleName);
        }

        return obj;
      }
      return base.EditValue(context, provider, value);
    }

    protected override void OnCancelButtonClick(object sender, EventArgs e)
    {
      if (m_value is ChartDataSeriesCollection)
      {
        ChartDataSeriesCollection col = (ChartDataSeriesCollection)m_value;
        if (originalData != null)
        {
          // Cancel rebuilds the collection from the XML snapshot instead of undoing edits one by
          // one.
          col.Clear();
          for (int i = 0; i < originalData.Length; i++)
          {
            ChartDataSeries ds = new ChartDataSeries();
            ds.DeserializeFromXml(originalData[i]);
            col.Add(ds);
          }
          originalData = null;
        }
      }
    }

    protected override bool CanRemoveInstance(object inst)
    {
      if (System.Environment.Version.Major < 2 && m_cds != null && inst is ChartDataSeries)
      {
        m_cds.Remove((ChartDataSeries)inst);
      }
      return true;
    }

    protected override void DestroyInstance(object inst)
    {
      base.DestroyInstance (inst);
    }
  }
}
