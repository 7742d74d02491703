/*
 * Lays out a row or a column of ToolbarButton items inside a rounded box at Position. It paints
 * each enabled item with a hover highlight, routes a click to the first item under the point and
 * returns that item's tool tip. Measure must run before Paint, because Paint sizes the box and
 * each slot from the sizes Measure produced. Clicks and tool tips rely on the button rectangles
 * recorded by the last paint.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Drawing.Imaging;

#region internal classes
internal class Toolbar
{
	private Point m_Location = Point.Empty;
	private Size m_Size = Size.Empty;
	private ToolbarItemCollection m_List = new ToolbarItemCollection();
	private const int ItemSpacing = 2;
	private const int BorderMargin = 2;
	public event EventHandler BeforePaint2;
	private Control m_parent;

	public Toolbar(Control parent)
	{
		this.m_parent = parent;
	}
	private bool m_isVertical = false;
	public bool Vertical
	{
		get
		{
			return m_isVertical;
		}
		set
		{
			m_isVertical = value;
		}
	}
	public Point Position
	{
		get
		{
			return m_Location;
		}
		set
		{
			m_Location = value;
		}
	}
	private Font ItemFont
	{
		get
		{
			return Control.DefaultFont ;
		}
	}
	public ToolbarItemCollection Items
	{
		get
		{
			return m_List;
		}
	}
	/// <summary>
	/// Disabled items take no space. Each enabled item adds its size plus 2 along the layout
	/// direction, and the box adds 2 and 4: horizontal items 30 and 40 wide and 20 high give 76 ×
	/// 24.
	/// </summary>
	public void Measure(Graphics g)
	{
		int Height = 0, Width = 0;
		for (int i = 0; i < m_List.Count; i++)
		{
			if (m_List[i].Enabled)
			{
				Size sz = m_List[i].Measure(g, ItemFont);
				if (m_isVertical)
				{
					Height += sz.Height + 2;
					if (sz.Width > Width)
					{
						Width = sz.Width;
					}
				}
				else
				{
					Width += sz.Width + 2;
					if (sz.Height > Height)
					{
						Height = sz.Height;
					}
				}
			}
		}
		m_Size = new Size(Width + 2, Height + 4);
	}
	public void PaintAtCursor(Graphics g, Control parent)
	{
		// Converts the screen mouse position to client coordinates and paints nothing while the
		// cursor is outside the parent.
		Point ptCur = Control.MousePosition;
		ptCur = parent.PointToClient(ptCur);
		if (!parent.ClientRectangle.Contains(ptCur))
			return;
		Paint(g, ptCur);
	}
	public void Paint(Graphics g, Point ptCur)
	{
		if (this.BeforePaint2 != null)
		{
			BeforePaint2(this, EventArgs.Empty);
		}
		ChartMath.DrawRoundedRectangle(g, SystemBrushes.Control, SystemPens.ControlText, this.Bounds, 2);
		// All slots share the inner cross size: horizontally each button gets its measured width
		// and the full inner height, with 2 pixels between buttons.
		int cx = m_Size.Width - 4;
		int cy = m_Size.Height - 4;
		int l = m_Location.X + 2;
		int t = m_Location.Y + 2;
		for (int i = 0; i < m_List.Count; i++)
		{
			ToolbarButton button = m_List[i];
			if (button.Enabled)
			{
				Rectangle r = m_isVertical ? new Rectangle(l, t, cx, button.MeasuredSize.Height) : new Rectangle(l, t, button.MeasuredSize.Width, cy);

				ButtonState state = ButtonState.Flat;
				if (r.Contains(ptCur))
				{
					state |= ButtonState.Checked;
				}
				button.Draw(g, ItemFont, r, state);
				if (m_isVertical)
				{
					t = r.Bottom + 2;

				}
				else
					l = r.Right + 2;

			}
		}

	}
	public void HandleClick(Point point)
	{
		for (int i = 0; i < m_List.Count; i++)
		{
			ToolbarButton button = m_List[i];
			// ButtonBounds is the rectangle from the last Draw, so clicks only hit buttons that
			// have been painted; hidden ones return an empty rectangle.
			if (button.ButtonBounds.Contains(point))
			{
				// The parent control is passed as sender so the button can create a Graphics on it
				// and place its drop-down menu.
				button.OnClick(m_parent, EventArgs.Empty);
				return;

			}
		}
	}


	public Rectangle
		  Bounds
	{
		get
		{
			return new Rectangle(m_Location, m_Size);
		}
	}

	public string ToolTipAt(int x, int y)
	{

		// An empty string means no button contains the point.
		string tip = "";
		for (int i = 0; i < m_List.Count; i++)
		{
			ToolbarButton cb = m_List[i];
			if (cb.ButtonBounds.Contains(x, y))
			{
				return cb.ToolTip;
			}
		}
		return tip;
	}

	/// <summary>
	/// Typed wrapper over CollectionBase that casts each stored item back to ToolbarButton.
	/// </summary>
	public class ToolbarItemCollection : CollectionBase
	{
		#region Member functions
		public virtual int Add(ToolbarButton button)
		{
			return this.List.Add(button);
		}
		public virtual int IndexOf(ToolbarButton button)
		{
			return this.List.IndexOf(button);
		}
		#endregion

		[System.Runtime.CompilerServices.IndexerNameAttribute("Item")]
		public virtual ToolbarButton this[int i]
		{
			get
			{
				return ((ToolbarButton)(this.List[i]));
			}
			set
			{
				this.List[i] = value;
			}
		}
	}
}
#endregion
