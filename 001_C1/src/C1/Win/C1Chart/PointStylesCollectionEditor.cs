using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
  /// <summary>
  /// Collection Editor for PointStyles Collection.
  /// </summary>
  [EditorBrowsable(EditorBrowsableState.Never)]
  public class PointStylesCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
  {
    // Constructor: It is used from designer!
    // Initialize the new type to be created (default new item wizard)
    public PointStylesCollectionEditor() : base(typeof(PointStylesCollection))
    {
    }

    /// <summary>
    /// Older runtimes need the item removed from the collection here; removal is always allowed.
    /// </summary>
    protected override bool CanRemoveInstance(object inst)
    {
      if (System.Environment.Version.Major < 2 && m_value  is PointStylesCollection && inst is PointStyle)
      {
        ((PointStylesCollection)m_value).Remove((PointStyle)inst);
      }
      return true;
    }

    // Overwrite methods of base!
    // Creates an instance of the specified type (new item wizard)
    protected override object CreateInstance(Type type)
    {
      if ( m_value != null )
      {
        // A direct cast, so an m_value of another type throws before the type check.
        PointStylesCollection col = (PointStylesCollection)m_value;
        if ( type.Equals(typeof(PointStyle)) )
        {
          PointStyle ps = new PointStyle();
          // Added at once so the new style is in the collection while it is being edited.
          col.Add( ps );
          return ps;
        }
      }
      return base.CreateInstance(type);    
    }

    // Edit the value associated with the specified component using the
    // property grid (when it is opened)
    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      C1Chart chart = null;
      // Only editing reached through ChartData changes the chart's design edit level; other
      // contexts edit the items without it.
      if (context != null)
      {
        ChartData cd = context.Instance as ChartData;
        if (cd != null)
        {
          chart = cd.ChartControl;
          if (!chart.m_isWeb)
            chart.DesignEditLevel++;
        }
      }
      // Saved on every path so Cancel can call RestoreItems.
      SaveItems(value);
      object obj = base.EditValue (context, provider, value);
      // Lowered only when it was raised above, keeping the level balanced.
      if (chart != null && !chart.m_isWeb)
        chart.DesignEditLevel--;
      return obj;
    }

    // Notify changes (recalculate and redraw style) when the collection has finished changed (item added, deleted...)
    protected override void OnEditObjectChanged(object value)
    {
      if (value != null && value is PointStylesCollection)
      {
        ((PointStylesCollection)value).NotifyChanges();
      }
    }

    override protected void OnCancelButtonClick(object sender, EventArgs e)
    {
      RestoreItems(m_value);
    }
  }
}
