/*
 * Extends the framework collection editor for chart collections. While an edit runs, a chart held
 * in m_chart is saved to a string, its design edit level is raised outside web mode, and its
 * background image reference is guarded. A cancel reloads the saved string. Each edit and each
 * item destruction ends with OnEditObjectChanged on the edited value. When m_removeOldItems is
 * set, the form is kept and its remove button is hooked so removed items leave the live collection
 * at once. SaveItems and RestoreItems give subclasses a clone-based copy of a list and a way to
 * put it back.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace C1.Win.C1ChartBase
{
    /// <summary>
    /// The C1CollectionEditor class provides the basic functionality needed to serialize and deserialize non-simple data and collection data.
    /// </summary>
    public class c1CollectionEditor : CollectionEditor
    {
        /// <summary>
        /// Snapshot from SaveChartToString, taken at the start of EditValue; an empty string means
        /// a cancel has nothing to reload.
        /// </summary>
        protected string m_savedChart = string.Empty;
        /// <summary>
        /// The collection passed to the current EditValue call; removals and change notifications
        /// act on it.
        /// </summary>
        protected object m_value;
        /// <summary>
        /// Clones taken by SaveItems, by index; a null slot marks an item that could not be cloned.
        /// </summary>
        protected Object[] m_objs;
        protected baseChart m_chart;
        /// <summary>
        /// Kept only when m_removeOldItems is set, so removeButton_Click can read this form's
        /// removed-item list.
        /// </summary>
        protected CollectionForm m_collectionForm;
        protected bool m_removeOldItems;

        /// <summary>
        /// The constructor for C1CollectionEditor.
        /// </summary>
        /// <param name="type">The type of the collection.</param>
        public c1CollectionEditor(Type type) : base(type)
        {
        }

        /// <summary>
        /// Returning null keeps the caption the base form sets; a subclass returns text to replace
        /// it.
        /// </summary>
        protected virtual string getFormCaption()
        {
            return null;
        }

        /// <summary>
        /// Hook run after each EditValue and each DestroyInstance with the edited collection; it
        /// does nothing here.
        /// </summary>
        protected virtual void OnEditObjectChanged(object value)
        {
        }

        /// <summary>
        /// Creates and returns the control that shows the editing UI.
        /// </summary>
        /// <returns>An instance of a CollectionForm derived class that provides a UI to modify the contents of the collection.</returns>
        protected override CollectionForm CreateCollectionForm()
        {
            CollectionForm form = base.CreateCollectionForm();
            string text = getFormCaption();
            if (text != null)
            {
                form.Text = text;
            }
            if (m_removeOldItems)
            {
                m_collectionForm = form;
            }
            // The standard form's controls are found by their internal names, where the form has
            // them (not on Mono, whose form names none of them).
            Control[] c = form.Controls.Find("cancelButton", true);
            if (c.Length > 0)
            {
                // A cancel also reloads the chart from the snapshot through OnCancelButtonClick.
                c[0].Click += OnCancelButtonClick;
            }
            c = form.Controls.Find("propertyBrowser", true);
            if (c.Length > 0)
            {
                ((PropertyGrid)c[0]).HelpVisible = true;
            }
            if (m_removeOldItems)
            {
                c = form.Controls.Find("removeButton", true);
                if (c.Length > 0)
                {
                    c[0].Click += new EventHandler(removeButton_Click);
                }
            }
            return form;
        }
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            Image backgroundImg = null;
            if (m_chart != null)
            {
                // The snapshot is taken before the base editor opens its form, so a cancel can
                // bring the chart back to this state.
                m_savedChart = m_chart.SaveChartToString();
                backgroundImg = m_chart.BackgroundImage;
                // Outside web mode the design edit level is raised for the whole edit and lowered
                // once the base EditValue returns.
                if (!m_chart.m_isWeb)
                    m_chart.DesignEditLevel++;
            }
            m_value = value;
            Object obj = base.EditValue(context, provider, value);
            OnEditObjectChanged(m_value);
            if (m_chart != null)
            {
                // The image captured before the edit is put back if the chart now holds a
                // different one; the comparison is by reference.
                if (backgroundImg != m_chart.BackgroundImage)
                {
                    m_chart.BackgroundImage = backgroundImg;
                }
                if (!m_chart.m_isWeb)
                    m_chart.DesignEditLevel--;
            }
            return obj;
        }

        protected override void DestroyInstance(object inst)
        {
            // An ArgumentException from the base destruction is swallowed, so the change hook
            // below still runs.
            try
            {
                base.DestroyInstance(inst);
            }
            catch (ArgumentException)
            {
            }
            OnEditObjectChanged(m_value);
        }

        protected virtual void OnCancelButtonClick(object sender, System.EventArgs e)
        {
            // Each snapshot is reloaded at most once: the string is emptied afterwards, so a
            // second cancel without a new EditValue does nothing.
            if ((m_chart != null) && (m_savedChart.Length > 0))
            {
                m_chart.LoadChartFromString(m_savedChart);
                m_savedChart = string.Empty;
            }
        }

        private void removeButton_Click(object sender, EventArgs e)
        {
            if (m_removeOldItems && m_collectionForm != null)
            {
                // The form's removedItems field is read by reflection. Each entry is matched
                // against the live collection by Equals, and only the first match is removed.
                FieldInfo info = m_collectionForm.GetType().GetField("removedItems",
                    BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.GetField);
                var itemsToRemove = (ArrayList)info.GetValue(m_collectionForm);
                if (itemsToRemove != null && itemsToRemove.Count > 0)
                {
                    var list = (CollectionBase)m_value;
                    if (list != null)
                    {
                        foreach (Object obj in itemsToRemove)
                        {
                            // Index ends equal to Count when no element matches, and that entry is
                            // skipped; e.g. removing b from [a, b, c] stops at index 1, and
                            // RemoveAt(1) leaves [a, c].
                            int index = 0;
                            foreach (object o in list)
                            {
                                if (o.Equals(obj))
                                    break;
                                index++;
                            }
                            if (index < list.Count)
                                list.RemoveAt(index);
                        }
                        // Emptying and nulling the form's list keeps these items from being
                        // removed a second time.
                        itemsToRemove.Clear();
                        info.SetValue(m_collectionForm, null);
                    }
                }

            }
        }

        protected virtual void OnOkButtonClick(object sender, System.EventArgs e)
        {
            if (m_chart != null && m_chart.m_isWeb)
            {
                // Save state immediately to prevent lost data if user will refresh page immediately.
                m_savedChart = m_chart.SaveChartToString();
            }
        }

        /// <summary>
        /// A value that is not an IList resets m_objs to null, so RestoreItems then leaves that
        /// value untouched.
        /// </summary>
        protected virtual void SaveItems(object value)
        {
            IList list = value as IList;
            if (list != null)
            {
                int len = list.Count;
                m_objs = new Object[list.Count];
                for (int i = 0; i < len; i++)
                {
                    // An item without ICloneable leaves a null slot in m_objs.
                    ICloneable clonable = list[i] as ICloneable;
                    if (clonable != null)
                    {
                        m_objs[i] = clonable.Clone();
                    }
                }
            }
            else
            {
                m_objs = null;
            }
        }

        protected virtual void RestoreItems(object value)
        {
            if (m_objs != null)
            {
                IList list = value as IList;
                if (list != null)
                {
                    // The list is emptied and refilled with the clones in their order. Items that
                    // had no clone are left out, so three items whose middle one was not cloneable
                    // come back as two.
                    list.Clear();
                    int len = m_objs.Length;
                    for (int i = 0; i < len; i++)
                    {
                        if (m_objs[i] != null)
                        {
                            list.Add(m_objs[i]);
                        }
                    }
                }
                // Cleared so each saved copy is restored at most once.
                m_objs = null;
            }
        }
    }
}
