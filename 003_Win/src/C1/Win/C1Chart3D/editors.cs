/*
 * Provides the property-grid editors for the 3D chart's collections and its view. The collection
 * editors derive from c1CollectionEditor or its preordered read-only variant, and most set the
 * inherited m_chart in EditValue by walking owner references to the chart. Several take a snapshot
 * before the base dialog opens so that OnCancelButtonClick, or code after the dialog, can put the
 * old state back. The DestroyInstance overrides call NotifyChanges by reflection on each removed
 * item. Chart3DViewEditor opens the chart wizard on its view page instead.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Reflection;

namespace C1.Win.C1Chart3D
{
    #region GROUPS
    /// <summary>
    /// Collection editor that snapshots the items with SaveItems before the dialog and restores
    /// them with RestoreItems when Cancel is clicked.
    /// </summary>
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class BarColorCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
    {
        public BarColorCollectionEditor(Type type)
            : base(type)
        {
        }
        /// <summary>
        /// After the base removal, the item's parameterless NotifyChanges is found by reflection,
        /// public or not, so the removed item's type must declare that method.
        /// </summary>
        protected override void DestroyInstance(object inst)
        {
            base.DestroyInstance(inst);
            Type t = inst.GetType();
            BindingFlags bf = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
            t.GetMethod("NotifyChanges", bf).Invoke(inst, null);

        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            // The snapshot must be taken before base.EditValue, because the base opens the modal
            // dialog that edits the collection in place.
            SaveItems(value);

            return base.EditValue(context, provider, value);
        }

        protected override void OnCancelButtonClick(object sender, EventArgs e)
        {
            RestoreItems(m_value);
        }
    }




    /// <summary>
    /// Collection Editor for Chart3DDataLabelsCollection
    /// </summary>
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Chart3DDataLabelsCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="type">Type of instance it is called from</param>
        public Chart3DDataLabelsCollectionEditor(Type type)
            : base(type)
        {
        }

        /// <summary>
        /// For data labels whose owner is a Chart3DGroups, the dialog runs inside an increment and
        /// decrement of the chart's m_PreventChartAreaInvalidation counter. A counter rather than a
        /// flag lets nested suppressions add up. Any other owner gets a plain edit without
        /// suppression.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            SaveItems(value);

            Chart3DDataLabelsCollection dlc = value as Chart3DDataLabelsCollection;
            if(dlc!=null)
            {
                Chart3DGroups groups = dlc.m_owner as Chart3DGroups;
                if(groups!=null)
                {
                    C1Chart3D chart = groups.m_c1C3D;
                    // The same m_isWeb test guards both steps, so an increment is always matched
                    // by a decrement.
                    if (!chart.m_isWeb)
                        chart.m_PreventChartAreaInvalidation++;

                    object eValue = base.EditValue(context, provider, value);

                    if (!chart.m_isWeb)
                        chart.m_PreventChartAreaInvalidation--;

                    return eValue;
                }
            }

            return base.EditValue(context, provider, value);
        }

        protected override void OnCancelButtonClick(object sender, EventArgs e)
        {
            RestoreItems(m_value);
        }
    }

    /// <summary>
    /// Collection Editor for Chart3DAxisLabelsCollection
    /// </summary>
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Chart3DAxisLabelsCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="type">Type of instance it is called from</param>
        public Chart3DAxisLabelsCollectionEditor(Type type)
            : base(type)
        {
        }

        /// <summary>
        /// Same reflective NotifyChanges as in BarColorCollectionEditor, for removed axis labels.
        /// </summary>
        protected override void DestroyInstance(object inst)
        {
            base.DestroyInstance(inst);
            Type t = inst.GetType();
            BindingFlags bf = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
            t.GetMethod("NotifyChanges", bf).Invoke(inst, null);
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            SaveItems(value);
            return base.EditValue(context, provider, value);
        }

        protected override void OnCancelButtonClick(object sender, EventArgs e)
        {
            RestoreItems(m_value);
        }
    }

    /// <summary>
    /// Collection Editor for Chart3DGroupsCollection
    /// </summary>
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Chart3DGroupsCollectionEditor : C1.Win.C1ChartBase.c1PreorderedReadOnlyCollectionEditor
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="type">Type of instance it is called from</param>
        public Chart3DGroupsCollectionEditor(Type type)
            : base(type)
        {
        }

        /// <summary>
        /// The owning chart is found through the collection's m_chartGroups; any other value leaves
        /// m_chart unchanged.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (value is Chart3DGroupsCollection)
            {
                Chart3DGroupsCollection c = (Chart3DGroupsCollection)value;
                m_chart = c.m_chartGroups.m_chart;
            }
            return base.EditValue(context, provider, value);
        }
    }
    #endregion GROUPS

    #region ACTION COLLECTION

    /// <summary>
    /// Collection Editor for ActionCollection
    /// </summary>
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class ActionCollectionEditor : C1.Win.C1ChartBase.c1PreorderedReadOnlyCollectionEditor
    {
        /// <summary>
        /// Collection being edited, recorded by EditValue so that cancel knows what to restore.
        /// </summary>
        ActionCollection m_col;
        /// <summary>
        /// XML snapshot of the actions taken before the dialog; it stays null when the value is not
        /// an ActionCollection, so cancel has nothing to restore.
        /// </summary>
        string m_backupActionsXml;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="type">Type of instance it is called from</param>
        public ActionCollectionEditor(Type type)
            : base(type)
        {
        }

        // Overrides the base method to set the editor properties
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            m_col = value as ActionCollection;
            if (m_col != null)
            {
                // Save serializes the whole collection, so the snapshot covers both the items and
                // their settings.
                m_backupActionsXml = m_col.Save();
            }

            return base.EditValue(context, provider, value);
        }

        protected override void OnCancelButtonClick(object sender, EventArgs e)
        {
            if (m_col != null && m_backupActionsXml != null)
            {
                // The collection is emptied first so that the loaded snapshot replaces the edited
                // items instead of being added to them.
                m_col.Clear();
                m_col.Load(m_backupActionsXml);
            }
            // The snapshot is discarded after cancel, and the next EditValue takes a new one.
            m_backupActionsXml = null;
        }
    }
    #endregion ACTION COLLECTION

    #region AXIS

    [System.ComponentModel.EditorBrowsable(EditorBrowsableState.Never)]
    [System.ComponentModel.Browsable(false)]
    public class Chart3DAxisCollectionEditor : C1.Win.C1ChartBase.c1PreorderedReadOnlyCollectionEditor
    {
        public Chart3DAxisCollectionEditor(Type type)
            : base(type)
        {
        }

        /// <summary>
        /// For an axis collection, the chart is reached through the chart area's m_baseChart.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (value is Chart3DAxisCollection)
            {
                Chart3DAxisCollection axes = (Chart3DAxisCollection)value;
                m_chart = axes.ChartArea.m_baseChart;
            }
            return base.EditValue(context, provider, value);
        }
    }

    #endregion AXIS

    #region LABELS
    /// <summary>
    /// Collection Editor for Chart3DLabelsCollection
    /// </summary>
    [System.ComponentModel.EditorBrowsable(EditorBrowsableState.Never)]
    [System.ComponentModel.Browsable(false)]
    public class Chart3DLabelsCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="type">Type of instance it is called from</param>
        public Chart3DLabelsCollectionEditor(Type type)
            : base(type)
        {
        }
        /// <summary>
        /// Besides NotifyChanges, a removed label is disposed through its public Dispose and has
        /// its Name cleared to an empty string by reflection.
        /// </summary>
        protected override void DestroyInstance(object inst)
        {
            base.DestroyInstance(inst);
            Type t = inst.GetType();
            BindingFlags bf = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
            t.GetMethod("NotifyChanges", bf).Invoke(inst, null);
            t.GetMethod("Dispose").Invoke(inst, null);
            t.GetProperty("Name", bf).SetValue(inst, "", null);
        
        }

        /// <summary>
        /// New Chart3DLabel items are created by the edited collection's AddNewLabel, so the
        /// collection builds each new label itself; other types, or no edited value, fall back to
        /// the base.
        /// </summary>
        protected override object CreateInstance(Type type)
        {
            if(type.Equals(typeof(Chart3DLabel)) && m_value != null)
            {
                Chart3DLabelsCollection lc = m_value as Chart3DLabelsCollection;
                if(lc != null)
                {
                    return lc.AddNewLabel();
                }
            }
            return base.CreateInstance(type);
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (value is Chart3DLabelsCollection)
            {
                Chart3DLabelsCollection c = (Chart3DLabelsCollection)value;
                // Set before the dialog opens, and again in OnEditObjectChanged, so the flag holds
                // for whichever labels collection the editor works on.
                c.m_aeIsMasterChart = true;
                m_chart = c.m_chart;
            }
            return base.EditValue(context, provider, value);
        }

        protected override void OnEditObjectChanged(object value)
        {
            if (value != null && value is Chart3DLabelsCollection)
            {
                Chart3DLabelsCollection chl = (Chart3DLabelsCollection)value;
                chl.m_aeIsMasterChart = true;
            }
            base.OnEditObjectChanged(value);
        }	
    }

    #endregion LABELS

    #region WEDGES
    /// <summary>
    /// Collection Editor for Chart3DPointSeriesCollection
    /// </summary>
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Chart3DPointSeriesCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="type">Type of instance it is called from</param>
        public Chart3DPointSeriesCollectionEditor(Type type)
            : base(type)
        {
        }

        /// <summary>
        /// Whenever the edited point-series collection changes, its owner is invalidated and
        /// notified; a collection without an owner is left alone.
        /// </summary>
        protected override void OnEditObjectChanged(object value)
        {
            if (value != null && value is Chart3DPointSeriesCollection)
            {
                Chart3DPointSeriesCollection coll = (Chart3DPointSeriesCollection)value;
                if (coll.owner != null)
                {
                    coll.owner.Invalidate();
                    coll.owner.NotifyChanges();
                }
            }
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (value is Chart3DPointSeriesCollection)
            {
                Chart3DPointSeriesCollection c = (Chart3DPointSeriesCollection)value;
                // Unlike OnEditObjectChanged, this step needs a non-null owner and group to reach
                // the chart.
                m_chart = c.owner.m_group.m_baseChart;
            }
            return base.EditValue(context, provider, value);
        }

        protected override void DestroyInstance(object inst)
        {
            base.DestroyInstance(inst);
            // A removed point series has its label set to an empty string after the base removal.
            if (inst is Chart3DPointSeries)
                ((Chart3DPointSeries)inst).label = "";
        }
    }
    #endregion WEDGES
    #region STYLES

    /// <summary>
    /// Collection Editor for Chart3DStylesCollection
    /// </summary>
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Chart3DStylesCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="type">Type of instance it is called from</param>
        public Chart3DStylesCollectionEditor(Type type)
            : base(type)
        {
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            // The chart is taken from the chart groups when m_chartGroups is a Chart3DGroups,
            // otherwise from m_master; with neither, m_chart keeps its previous value.
            if (value is Chart3DStylesCollection)
            {
                Chart3DStylesCollection c = (Chart3DStylesCollection)value;

                Chart3DGroups groups = c.m_chartGroups as Chart3DGroups;
                if (groups != null)
                {
                    m_chart = groups.m_chart;
                }
                else if (c.m_master != null)
                {
                    m_chart = c.m_master.m_chart;
                }
            }
            return base.EditValue(context, provider, value);
        }
    }
    #endregion STYLES

    #region COLORS
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Chart3DColorsCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
    {
        public Chart3DColorsCollectionEditor(Type type)
            : base(type)
        {
        }

        /// <summary>
        /// The chart is found through the colors' contour styles, their owner contour and its
        /// group. Whenever the returned value is a colors collection, Synchronize runs after the
        /// dialog, on OK and Cancel alike.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object obj)
        {
            if (obj is Chart3DColorsCollection)
            {
                Chart3DColorsCollection cc = (Chart3DColorsCollection)obj;
                m_chart = cc.contourStyles.OwnerContour.Group.m_chartGroups.m_chart;
            }
            object value = base.EditValue(context, provider, obj);
            Chart3DColorsCollection cols = null;
            if (value is Chart3DColorsCollection)
            {
                cols = (Chart3DColorsCollection)value;
            }
            if (cols != null)
                cols.contourStyles.Synchronize();
            return value;
        }
    }
    #endregion COLORS

    #region SURFACEGRID
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Chart3DContourStylesCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
    {
        public Chart3DContourStylesCollectionEditor(Type type)
            : base(type)
        {
        }

        /// <summary>
        /// Same owner chain as the colors editor, from the contour styles to the chart.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object obj)
        {
            if (obj is Chart3DContourStylesCollection)
            {
                Chart3DContourStylesCollection sc = (Chart3DContourStylesCollection)obj;
                m_chart = sc.OwnerContour.Group.m_chartGroups.m_chart;

            }

            return base.EditValue(context, provider, obj);
        }

    }

    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Chart3DContourLevelsCollectionEditor : C1.Win.C1ChartBase.c1PreorderedReadOnlyCollectionEditor
    {
        /// <summary>
        /// Collection being edited, plus snapshots taken before the dialog: a cloned style and the
        /// level value for each item.
        /// </summary>
        private Chart3DContourLevelsCollection m_cl;
        private Chart3DContourStyle[] m_cs;
        private double[] m_dl;
        /// <summary>
        /// Set only by the Cancel button and cleared at the start of each EditValue, so a cancel
        /// from an earlier session cannot trigger a restore.
        /// </summary>
        private bool m_isCanceled;

        public Chart3DContourLevelsCollectionEditor(Type type)
            : base(type)
        {
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object obj)
        {
            m_isCanceled = false;
            if (obj is Chart3DContourLevelsCollection)
            {
                m_cl = (Chart3DContourLevelsCollection)obj;
                int count = m_cl.Count;
                m_cs = new Chart3DContourStyle[count];
                m_dl = new double[count];
                for (int i = 0; i < count; ++i)
                {
                    // The style is cloned so that edits to the live style during the dialog leave
                    // the snapshot intact; the style must implement ICloneable or the cast throws.
                    m_cs[i] = (Chart3DContourStyle)((ICloneable)m_cl[i].Style).Clone();
                    m_dl[i] = m_cl[i].Level;
                }
            }
            object value = base.EditValue(context, provider, obj);
            // After a cancel, only the fill color, the line color, pattern and thickness, and the
            // level are copied back, into the items that still exist.
            if (m_isCanceled && m_cl != null && m_cs != null)
            {
                // For example, with 5 snapshotted levels and 3 left after the dialog, only the
                // first 3 are restored; if the collection grew to 7, only the first 5 are.
                int count = Math.Min(m_cl.Count, m_cs.Length);
                for (int i = 0; i < count; ++i)
                {
                    m_cl[i].Style.FillColor = m_cs[i].FillColor;
                    m_cl[i].Style.LineStyle.Color = m_cs[i].LineStyle.Color;
                    m_cl[i].Style.LineStyle.Pattern = m_cs[i].LineStyle.Pattern;
                    m_cl[i].Style.LineStyle.Thickness = m_cs[i].LineStyle.Thickness;
                    m_cl[i].levelValue = m_dl[i];
                }
            }
            Chart3DContourLevelsCollection cols = null;
            if (value is Chart3DContourLevelsCollection)
            {
                cols = (Chart3DContourLevelsCollection)value;
            }
            // Runs whether the dialog was confirmed or cancelled, so the collection reports the
            // final state either way.
            if (cols != null)
                cols.NotifyChanges();
            return value;
        }

        protected override void OnCancelButtonClick(object sender, EventArgs e)
        {
            // Only records the cancel; the restore happens in EditValue after the base dialog
            // returns.
            m_isCanceled = true;
        }
    }
    #endregion SURFACEGRID

    #region VIEW

    /// <summary>
    /// UITypeEditor for editing Chart3DView
    /// </summary>
    [System.ComponentModel.Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Chart3DViewEditor : UITypeEditor
    {
        private IWindowsFormsEditorService m_service;

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            // Editing needs an instance, a provider and an editor service; if any is missing, the
            // value is returned untouched.
            if (context != null && context.Instance != null && provider != null)
            {
                m_service = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
                if (m_service != null)
                {
                    Chart3DView ia = null;
                    if (value is Chart3DView)
                    {
                        ia = (Chart3DView)value;
                    }
                    if (ia != null && ia.m_chartGroups != null && ia.m_chartGroups.m_c1C3D != null)
                    {
                        // The chart's Repaint setting is saved before the wizard and put back
                        // afterwards, so whatever the wizard does to Repaint does not outlast the
                        // dialog.
                        bool repaint = ia.m_chartGroups.m_c1C3D.Repaint;

                        // The wizard opens on page 2 and edits the view in place, which is why the
                        // same value object is returned.
                        m_service.ShowDialog(Chart3DDesigner.CreateChart3DWizard(ia.m_chartGroups.m_c1C3D, 2));

                        // 001's c1PreorderedReadOnlyCollectionEditor has no RefreshPropertyGrid; the property
                        // grid refreshes when the described object is refreshed.
                        TypeDescriptor.Refresh(context.Instance);
                        ia.m_chartGroups.m_c1C3D.Repaint = repaint;
                    }

                }
            }
            return value;
        }

        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            // The modal "..." button is offered only when there is an instance to edit; otherwise
            // the base style, None for UITypeEditor, applies.
            if (context != null && context.Instance != null)
            {
                return UITypeEditorEditStyle.Modal;
            }
            return base.GetEditStyle(context);
        }

    }
    #endregion VIEW
}
