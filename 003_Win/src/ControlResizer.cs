/*
 * Rescales the direct children of a control in proportion to how far its client area has grown or
 * shrunk since the layout was captured. CaptureLayout stores the client rectangle and each child's
 * bounds and subscribes to resize events. ApplyScale, run from those events, recomputes each
 * recorded child from its stored bounds, so repeated resizes never compound rounding. In recursive
 * mode each child that contains controls gets its own resizer in children, and the FixedLeft,
 * FixedTop and KeepButtonSize setters pass their values down to those resizers. ReleaseLayout
 * unsubscribes and drops the stored state.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

internal class ControlResizer
{
	private Control control;
	/// <summary>
	/// Holds the root under its ClientRectangle and each child under its Location and Size at
	/// capture time. Controls added later have no entry and are never moved.
	/// </summary>
	private Dictionary<Control, Rectangle> bounds;
	private List<ControlResizer> children;
	private Control[] excluded;
	private bool recursive;
	private bool suspended;
	private bool fixedLeft;
	private bool fixedTop;
	private bool keepButtonSize;
	private FormWindowState lastWindowState;

	public ControlResizer()
	{
	}

	public ControlResizer(Control control)
	{
		this.control = control;
	}

	public static ControlResizer CreateWithExclusions(Control control, bool recursive, Control[] excluded)
	{
		ControlResizer resizer = new ControlResizer(control) { recursive = recursive, excluded = excluded };
		resizer.CaptureLayout();
		return resizer;
	}

	public static ControlResizer Create(Control control, bool recursive)
	{
		ControlResizer resizer = new ControlResizer(control) { recursive = recursive, excluded = null };
		resizer.CaptureLayout();
		return resizer;
	}

	public static ControlResizer CreateExcluding(Control control, Control[] excluded)
	{
		return CreateWithExclusions(control, false, excluded);
	}

	public static ControlResizer CreateDefault(Control control)
	{
		return CreateWithExclusions(control, false, null);
	}

	public Control RootControl
	{
		get
		{
			return control;
		}
		set
		{
			// Switching to another control first releases the old control's handlers, child
			// resizers and captured bounds, and only then captures the new one.
			if (control != null && control != value)
			{
				ReleaseLayout();
				control = null;
			}
			control = value;
			CaptureLayout();
		}
	}

	public Control[] ExcludedControls
	{
		get
		{
			return excluded;
		}
		set
		{
			excluded = value;
		}
	}

	public bool Recursive
	{
		get
		{
			return recursive;
		}
		set
		{
			if (value != recursive)
			{
				if (recursive && children != null && children.Count > 0)
				{
					foreach (ControlResizer child in children)
					{
						child.ReleaseLayout();
					}
					recursive = value;
				}
				else
				{
					recursive = value;
					foreach (Control child in control.Controls)
					{
						AttachChild(child);
					}
				}
			}
		}
	}

	public bool ScalingSuspended
	{
		get
		{
			return suspended;
		}
		set
		{
			if (suspended != value)
			{
				// Turning suspension off rescales at once to the current size; turning it on makes
				// ApplyScale return immediately.
				suspended = !suspended;
				ApplyScale();
			}
		}
	}

	public bool FixedLeft
	{
		get
		{
			return fixedLeft;
		}
		set
		{
			if (fixedLeft != value)
			{
				fixedLeft = value;
				if (recursive && children != null)
				{
					foreach (ControlResizer child in children)
					{
						child.FixedLeft = value;
					}
				}
			}
		}
	}

	public bool FixedTop
	{
		get
		{
			return fixedTop;
		}
		set
		{
			if (fixedTop != value)
			{
				fixedTop = value;
				if (recursive && children != null)
				{
					foreach (ControlResizer child in children)
					{
						child.FixedTop = value;
					}
				}
			}
		}
	}

	public bool KeepButtonSize
	{
		get
		{
			return keepButtonSize;
		}
		set
		{
			if (keepButtonSize != value)
			{
				keepButtonSize = value;
				if (recursive && children != null)
				{
					foreach (ControlResizer child in children)
					{
						child.KeepButtonSize = value;
					}
				}
			}
		}
	}

	private void OnResize(object sender, EventArgs e)
	{
		// Both subscriptions lead here, and the sender check limits this resizer to its own root
		// control.
		if (sender == control)
		{
			ApplyScale();
		}
	}

	private void OnFormResize(object sender, EventArgs e)
	{
		Form form = sender as Form;
		if (form != null && form.WindowState != lastWindowState)
		{
			lastWindowState = form.WindowState;
			OnResize(sender, e);
		}
	}

	private void AttachChild(Control child)
	{
		// Property grids and excluded controls get no resizer, and only controls that contain
		// other controls get one.
		if (child is PropertyGrid)
		{
			return;
		}
		if (excluded != null && excluded.Length != 0)
		{
			foreach (Control item in excluded)
			{
				if (child == item)
					return;
			}
		}
		if (child.Controls != null && child.Controls.Count > 0)
		{
			AddChildResizer(CreateWithExclusions(child, recursive, excluded));
			foreach (Control grandChild in child.Controls)
			{
				AttachChild(grandChild);
			}
		}
	}

	public void CaptureLayout()
	{
		if (bounds != null)
		{
			bounds.Clear();
			bounds = null;
		}
		if (control != null)
		{
			// A non-recursive Form rescales once the user finishes resizing (ResizeEnd), not
			// on every Resize step, and also when its window state changes (maximize/restore).
			if (control is Form && !recursive)
			{
				(control as Form).ResizeEnd += OnResize;
				lastWindowState = (control as Form).WindowState;
				control.Resize += OnFormResize;
			}
			else
			{
				control.Resize += OnResize;
			}
			bounds = new Dictionary<Control, Rectangle>();
			bounds.Add(control, control.ClientRectangle);
			foreach (Control child in control.Controls)
			{
				bounds.Add(child, new Rectangle(child.Location, child.Size));
				if (recursive)
				{
					AttachChild(child);
				}
			}
		}
	}

	public void ReleaseLayout()
	{
		if (children != null)
		{
			List<ControlResizer> list = children;
			children = null;
			foreach (ControlResizer child in list)
			{
				child.ReleaseLayout();
			}
			list.Clear();
		}
		if (control != null)
		{
			Control released = control;
			control = null;
			if (released is Form && !recursive)
			{
				(released as Form).ResizeEnd -= OnResize;
				released.Resize -= OnFormResize;
			}
			else
			{
				released.Resize -= OnResize;
			}
		}
		if (bounds != null)
		{
			bounds.Clear();
			bounds = null;
		}
	}

	public void AddChildResizer(ControlResizer resizer)
	{
		if (children == null)
		{
			children = new List<ControlResizer>();
		}
		children.Add(resizer);
	}

	public void ApplyScale()
	{
		if (suspended)
		{
			return;
		}
		if (control != null && bounds != null && bounds.ContainsKey(control))
		{
			bool layoutSuspended = false;
			try
			{
				Size newSize = control.ClientSize;
				Size oldSize = bounds[control].Size;
				// The scale factors are relative to the captured size, not to the previous size.
				double scaleX = (double)newSize.Width / (double)oldSize.Width;
				double scaleY = (double)newSize.Height / (double)oldSize.Height;
				control.SuspendLayout();
				layoutSuspended = true;
				foreach (Control child in control.Controls)
				{
					if (bounds.ContainsKey(child))
					{
						child.SuspendLayout();
						Rectangle original = bounds[child];
						Rectangle target = original;
						int x = original.X;
						int y = original.Y;
						int width = original.Width;
						int height = original.Height;
						// With fixedLeft or fixedTop the captured coordinate stays, while the size
						// still scales toward the scaled far edge.
						x = fixedLeft ? original.X : (int)System.Math.Round(original.X * scaleX);
						y = fixedTop ? original.Y : (int)System.Math.Round(original.Y * scaleY);
						target.Location = new Point(x, y);
						// The width is the scaled right edge minus the scaled left edge, so
						// neighbouring edges stay lined up after rounding. Example: captured at
						// 400 by 300 and now 800 by 600, a child at (10,20) sized 100 by 30
						// becomes (20,40) sized 200 by 60.
						width = (int)System.Math.Round(((original.X + original.Width) * scaleX) - x);
						height = (int)System.Math.Round(((original.Y + original.Height) * scaleY) - y);
						target.Size = new Size(width, height);
						// These controls keep their original height and are centred vertically in
						// the scaled slot, while a vertical TrackBar keeps its width and is
						// centred horizontally instead. Example: a single-line TextBox 20 high in
						// a slot scaled to 40 moves down 10 and stays 20 high.
						if (child is TrackBar || child is NumericUpDown || child is CheckBox || (child is Button && keepButtonSize) || (child is TextBox && !((child as TextBox).Multiline)) || child is ComboBox)
						{
							TrackBar trackBar = child as TrackBar;
							if (trackBar != null && trackBar.Orientation == Orientation.Vertical)
							{
								target.Location = new Point(x + (width - original.Width) / 2, y);
								target.Width = original.Width;
							}
							else
							{
								target.Location = new Point(x, y + (height - original.Height) / 2);
								target.Height = original.Height;
								// Buttons reach this branch only when keepButtonSize is true, and
								// they also keep their original width here.
								if (child is Button)
								{
									target.Width = original.Width;
								}
							}
						}
						child.Location = target.Location;
						child.Size = target.Size;
						child.ResumeLayout(false);
					}
				}
				control.ResumeLayout(false);
				layoutSuspended = false;
			}
			catch
			{
			}
			finally
			{
				// Errors are swallowed, and if one left layout suspended, resuming here also runs
				// a layout pass.
				if (layoutSuspended)
				{
					control.ResumeLayout();
					layoutSuspended = false;
				}
			}
		}
	}
}
