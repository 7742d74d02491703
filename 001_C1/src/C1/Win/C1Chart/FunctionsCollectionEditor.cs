using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Reflection;

namespace C1.Win.C1Chart
{
  [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
  public class FunctionsCollectionEditor : C1.Win.C1ChartBase.c1CollectionEditor
  {
    // Constructor: It is used from designer!
    // Initialize the new type to be created (default new item wizard)
    public FunctionsCollectionEditor() : base(typeof(FunctionsCollection))
    {
    }

    // Overwrite methods of base
    // returns the Types supported by the new item collection
    protected override Type[] CreateNewItemTypes()
    {
      // The add button offers these two function kinds.
      return new Type[] {typeof(C1.Win.C1Chart.YFunction), typeof(C1.Win.C1Chart.ParametricFunction)};
    }

    // Creates an instance of the specified type (new item wizard)
    protected override object CreateInstance(Type type)
    {
      if ( m_value != null )
      {
        if (m_value is FunctionsCollection)
        {
          FunctionsCollection func = (FunctionsCollection)m_value;
          if ( type.Equals(typeof(YFunction)) )
            return func.AddNewYFunction();
          else if ( type.Equals(typeof(ParametricFunction)) )
            return func.AddNewParametricFunction();
        }
        else
        {
          // When the edited value is not a FunctionsCollection, the matching non-public add method
          // is found by name; any type other than YFunction maps to the parametric one.
          string method = type.Equals(typeof(YFunction))? "AddNewYFunction": "AddNewParametricFunction";
          MethodInfo addNew = m_value.GetType().GetMethod(method, BindingFlags.NonPublic |BindingFlags.Instance);
          // No such method means a plain instance is created by the base editor.
          if (addNew != null)
            return addNew.Invoke(m_value, null);
        }
      }
      return base.CreateInstance(type);    
    }

    // Edit the value associated with the specified component using the property grid (when it is opened)
    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      SaveItems(value);
      return base.EditValue (context, provider, value);
    }

    // Notify changes (recalculate and redraw function) when the collection has finished changed (item added, deleted...)
    protected override void OnEditObjectChanged(object value)
    {
      if (value != null && value is FunctionsCollection)
      {
        ((FunctionsCollection)value).NotifyChanges();
      }
    }

    protected override bool CanRemoveInstance(object inst)
    {
      // Older runtimes need the item removed from the collection here; newer ones remove it
      // elsewhere.
      if (System.Environment.Version.Major < 2 && m_value is FunctionsCollection &&
        inst is FunctionBase)
      {
        ((FunctionsCollection)m_value).Remove((FunctionBase)inst);
      }
      return true;
    }

    override protected void OnCancelButtonClick(object sender, EventArgs e)
    {
      RestoreItems(m_value);
    }

    // Before remove the item:
    //	function definition to empty label (NotifyChanges...)
    override protected void DestroyInstance(object inst)
    {
      base.DestroyInstance(inst);
      if (inst is FunctionBase)
        ((FunctionBase)inst).Label = "";
    }
  }
}
