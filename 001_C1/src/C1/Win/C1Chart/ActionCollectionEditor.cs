using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
  [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public class ActionCollectionEditor : C1.Win.C1ChartBase.c1PreorderedReadOnlyCollectionEditor
	{
		/// <summary>
		/// Kept across calls so Cancel can reach the collection edited last.
		/// </summary>
		ActionCollection actionCollection = null;
    string[] originalData = null;

		public ActionCollectionEditor(Type type) : base (type)
		{
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
      actionCollection = value as ActionCollection;

      if (actionCollection != null)
      {
        // Save originalData state for each action
        originalData = new string[actionCollection.Count];
        // Each action is captured as its string form; Cancel reads it back with LoadState at the
        // same index.
        for (int i = 0; i < originalData.Length; i++)
          originalData[i] = actionCollection[i].ToString();
      }

      Interaction inter = context.Instance as Interaction;
      if (inter != null)
        inter.m_editing = false; // Avoid executing interaction actions while editing them

      object obj = base.EditValue (context, provider, value);

      if (inter != null)
        inter.m_editing = true; // Recover normal state

      return obj;
		}

    protected override void OnCancelButtonClick(object sender, EventArgs e)
    {
      // Assumes the collection still holds at least as many items as were saved, since the indexes
      // are reused.
      if (actionCollection != null && originalData != null)
      {
        // Restore original data states for each action
        for (int i = 0; i < originalData.Length; i++)
          actionCollection[i].LoadState(originalData[i]);
      }
      originalData = null;
    }
	}
}
