/*
 * Shows a property grid, without its toolbar, in an always-on-top popup for editing whatever
 * object is assigned to EditedObject.
 */
using System.Windows.Forms;

internal class PropertyGridForm : PopupForm
{
	PropertyGrid grid;

	public PropertyGridForm() : base(null)
	{
	  grid = new PropertyGrid 
	  {
		Dock = DockStyle.Fill,
		ToolbarVisible = false
	  };
	  Controls.Add(grid);
	  
	  TopMost = true;
	}
	
	protected override void Dispose( bool disposing )
	{
	  base.Dispose( disposing );
	}

	/// <summary>
	/// Hides the base method so callers get the form's DialogResult after the style is applied.
	/// </summary>
	public new DialogResult ApplyToolWindowStyle()
	{
		base.ApplyToolWindowStyle();
		return DialogResult;
	}

	public object EditedObject { get { return grid.SelectedObject; } set { grid.SelectedObject = value; } }

	/// <summary>
	/// Allows closing only while MouseInside is false, so the popup stays open while the pointer is
	/// over it.
	/// </summary>
	protected override bool CanClose
	{
	  get
	  {
		return !MouseInside;
	  }
	}


}
