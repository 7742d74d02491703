/*
 * Draws designer overlays straight onto a chart: delayed tooltips for toolbar items, a status line
 * and toolbar buttons shown after a timer delay. It also places dialogs beside the chart. Every
 * drawing and coordinate hook resolves through m_mychart, which is the designer's control when a
 * designer is set and m_basechart otherwise. m_isweb switches tooltip bounds to GetSize. Redraws
 * go through InvalidateNotFireChanged, so that repainting an overlay does not count as a chart
 * change.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Threading;
using System.Xml.Serialization;
using System.Xml.Linq;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart3DBase.Designer
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	
	public class BaseDesignerUI : IDisposable
	{
		#region Fields
		
		/// <summary>
		/// An empty string means PaintStatusBar draws nothing.
		/// </summary>
		protected string m_statusText =""; 
		
		#endregion

		#region Fields

		protected const int PopupTime = 1000;
		protected System.Windows.Forms.Design.ControlDesigner m_basedesigner;
		protected baseChart m_basechart;
		internal ToolTipController ToolTip;
		protected bool m_inUI = false;
		protected bool m_dragging = false;
		protected bool m_btn_visible = false;
		protected string StatusText		{			get			{				return m_statusText;			}			set			{				m_statusText = value;			}		}
		
		internal Toolbar SecondaryToolbar;
		internal Toolbar MainToolbar;
		protected System.Windows.Forms.Timer m_timer = new System.Windows.Forms.Timer();
		protected bool m_runtime = false;
		protected bool m_editing_text = false;
		protected baseChartRect m_selection = null;
		protected baseChartRect m_crect = null;
		protected baseChartRect m_rect;
		protected bool m_drawUI = true;
		protected bool m_updateGallery = true;
		protected bool m_isweb = false;
		/// <summary>
		/// Gets the selected part of the chart.
		/// </summary>
		protected baseChartRect Selection
		{
			get
			{
				return m_selection;
			}
		}
		/// <summary>
		/// With a designer set, m_basechart is ignored, and a control that is not a baseChart gives
		/// null.
		/// </summary>
		private baseChart m_mychart
		{
			get
			{
				if (m_basedesigner != null)
				{
					return m_basedesigner.Control as baseChart;
				}
				else
					return (m_basechart);
			}
		}
		#endregion

		#region IDisposable Members

		public virtual void Dispose()
		{
			m_timer.Dispose();
			if (ToolTip != null)
			{
				ToolTip.Dispose();
				ToolTip = null;
			}
		}
		#endregion // IDisposable

		#region internal classes
		/// <summary>
		/// Works in two phases on one timer. After the text changes it waits 500 ms, then paints
		/// the tip straight onto the chart's graphics and waits 5000 ms. The next tick hides the
		/// tip by invalidating the chart. Since the tip is painted and not a window, any repaint
		/// erases it early.
		/// </summary>
		internal class ToolTipController : IDisposable
		 { string m_text = ""; private System.Windows.Forms.Timer animTimer;
		   bool ToolTipDisplayed;
		   baseChart mychart;
		   BaseDesignerUI basedesigner;
		   private const int ANIMATION_INTERVAL = 500;
		   private const int POPUP_INTERVAL = 5000;
		   public ToolTipController(BaseDesignerUI designer)
		   {
			   this.basedesigner = designer;
			   animTimer = new System.Windows.Forms.Timer();
			   animTimer.Interval = ANIMATION_INTERVAL;
			   animTimer.Tick += new EventHandler(timer_Tick);
		   }
		   public string ToolTipText
		   {
			   get
			   {
				   return m_text;
			   }
			   set
			   {
				   // Only a real change restarts the delay, so setting the same text again on
				   // every mouse move does not postpone the tip.
				   if (m_text != value)
				   {
					   animTimer.Stop();
					   m_text = value;
					   if (ToolTipDisplayed)
					   {
						   ToolTipDisplayed = false;
						   basedesigner.InvalidateNotFireChanged();
					   }
					   animTimer.Interval = ANIMATION_INTERVAL;
					   animTimer.Start();
				   }
			   }
		   }
		   private void timer_Tick(object sender, EventArgs e)
		   {
			   // The chart is read anew on each tick, and a null chart stops the timer.
			   mychart = basedesigner.m_mychart;
			   if (mychart == null)
			   {
				   animTimer.Stop();
				   return;
			   }

			   if (ToolTipDisplayed)
			   {
				   // Refresh chart when hide hint
				   basedesigner.InvalidateNotFireChanged();
				   ToolTipDisplayed = false;
				   animTimer.Stop();
			   }
			   else
			   {
				   Point pt = basedesigner.GetCursorPosition();
				   // The tip shows only if the cursor is still over an item with the same text
				   // after the delay; empty text never shows.
				   if (basedesigner.GetToolTipText(pt.X, pt.Y) == m_text && m_text.Length > 0)
				   {
					   // Show tooltip window now
					   ToolTipDisplayed = true;
					   Graphics g = basedesigner.CreateGraphics();
					   Font ft = Control.DefaultFont;
					   StringFormat fmt;
					   Point pos = pt;
					   SizeF sz = g.MeasureString(m_text, ft);
					   // The tip starts below the cursor by 3/4 of the cursor height (24 px for a
					   // 32 px cursor) and is grown by 2 px on each side.
					   RectangleF rct = new RectangleF(pos.X, pos.Y + Cursor.Current.Size.Height * 3 / 4, sz.Width, sz.Height);
					   rct.Inflate(2f, 2f);

					   if (!basedesigner.m_isweb)
					   {

						   if (rct.Right + 1 > mychart.Width)
						   {
							   // Moves the right edge to 3 px inside the width: width 400 and
							   // right 420 give an offset of -23 and a right edge of 397.
							   rct.Offset((mychart.Width - rct.Right) - 3, 0);
						   }
						   if (rct.Top > mychart.Height / 2)
						   {
							   // In the lower half the tip moves up 6/4 of a cursor height (48 px
							   // for 32), which puts it above the cursor.
							   rct.Offset(0, -(6 * Cursor.Current.Size.Height / 4));
						   }
					   }
					   else
					   {
						   Rectangle tmp = new Rectangle(Point.Empty, basedesigner.GetSize());
						   if (rct.Right + 1 > tmp.Width)
						   {
							   rct.Offset((tmp.Width - rct.Right) - 3, 0);
						   }
						   if (rct.Top > tmp.Height / 2)
						   {
							   rct.Offset(0, -(6 * Cursor.Current.Size.Height / 4));
						   }
					   }
					   ChartMath.DrawRoundedRectangle(g, SystemBrushes.Info, SystemPens.InfoText, rct, 3);
					   fmt = new StringFormat();
					   fmt.Alignment = StringAlignment.Center;
					   fmt.LineAlignment = StringAlignment.Center;
					   g.DrawString(m_text, ft, SystemBrushes.InfoText, rct, fmt);
					   fmt.Dispose();
					   g.Dispose();
					   // The longer interval makes the next tick the one that hides the tip.
					   animTimer.Interval = POPUP_INTERVAL;
					   animTimer.Start();
				   }
			   }
		   }
		   public void Dispose() {if (animTimer!=null){animTimer.Dispose();}}
		 }
		#endregion
		/// <summary>
		/// These hooks map coordinates, sizes and graphics onto m_mychart; a subclass can override
		/// them to use another surface.
		/// </summary>
		protected virtual Point GetCursorPosition()
		{
			Point ptScreen = Control.MousePosition;
			return m_mychart.PointToClient(ptScreen);
		}
		protected virtual Rectangle RectangleToScreen(Rectangle r)
		{
			return m_mychart.RectangleToScreen(r);
		}
		protected virtual Point PointToScreen(Point pt)
		{
			return m_mychart.PointToScreen(pt);
		}
		protected virtual Size GetSize()
		{
			return m_mychart.Size;
		}
		protected virtual Graphics CreateGraphics()
		{
			return m_mychart.CreateGraphics();
		}
		
		/// <summary>
		/// Change notification is suppressed only around Invalidate. Exceptions are swallowed, so
		/// the flag is reset either way.
		/// </summary>
		protected virtual void InvalidateNotFireChanged()
		{
			baseChart mychart = m_mychart;
			if (mychart != null)
			{
				mychart.SuppressChangeNotify = true;
				try
				{
					mychart.Invalidate();
				}
				catch
				{

				}
				mychart.SuppressChangeNotify = false;
			}
		}
		/// <summary>
		/// Works as a one-shot: it stops itself, then shows the buttons unless the user is in the
		/// UI, and while dragging only when m_isweb is set.
		/// </summary>
		protected virtual void timer_Tick(object sender, EventArgs e)
		{
			m_timer.Stop();//reset.
			if (!m_inUI)
			{
				if (!m_dragging || m_isweb)
				{
					m_btn_visible = true;
					InvalidateNotFireChanged();
				}
			}
		}

		/// <summary>
		/// The main toolbar wins where the two overlap. A point outside both gives an empty string,
		/// which the tooltip never shows.
		/// </summary>
		protected virtual string GetToolTipText(int x, int y)
		{
			string text = "";
			if (MainToolbar != null)
			{
				if (MainToolbar.Bounds.Contains(x, y))
				{
					return MainToolbar.ToolTipAt(x, y);
				}
			}
			if (SecondaryToolbar != null)
			{
				if (SecondaryToolbar.Bounds.Contains(x, y))
				{
					text = SecondaryToolbar.ToolTipAt(x, y);
				}
			}
			return text;

		}
		/// <summary>
		/// Item 0 always stays visible; MainToolbar must be set.
		/// </summary>
		protected void ShowToolbar(bool show)
		{
			for (int i = 1; i < MainToolbar.Items.Count; i++)
			{
				MainToolbar.Items[i].Visible = show;
			}
			InvalidateNotFireChanged();
		}
		protected void PaintStatusBar(System.Drawing.Graphics g)
		{
			if (m_statusText.Length > 0)
			{
				Font font = Control.DefaultFont;
				StringFormat fmt = new StringFormat();
				fmt.Alignment = StringAlignment.Center;
				fmt.LineAlignment = StringAlignment.Center;
				SizeF size = g.MeasureString(m_statusText, font, PointF.Empty, fmt);
				size.Width += 2;
				size.Height += 2;
				// Bottom-left corner, 2 px in and 3 px above the bottom: with a height of 300 and
				// text 14 px high (16 with padding) the top is 281.
				Rectangle r = new Rectangle(2, GetSize().Height - (int)size.Height - 3, (int)size.Width, (int)size.Height);
				// Alpha 192 keeps the chart partly visible through the status background.
				SolidBrush br = new SolidBrush(Color.FromArgb(192, SystemColors.Window));
				ChartMath.DrawRoundedRectangle(g, br, SystemPens.Highlight, r, 2);
				br.Dispose();
				g.DrawString(m_statusText, font, SystemBrushes.ControlText, r, fmt);
				fmt.Dispose();
			}
		}
		protected void PlaceDialog(Form frm)
		{
			Point pt = m_newChartPosition;
			// Without a stored position the dialog goes to the chart's top right corner in screen
			// coordinates. A point that is still empty leaves the form's own start position.
			if (pt.IsEmpty && m_mychart != null)
			{
				pt = new Point(GetSize().Width, 0);
				pt = PointToScreen(pt);
			}
			if (!pt.IsEmpty)
			{
				frm.StartPosition = FormStartPosition.Manual;
				frm.Location = pt;
				ChartMath.KeepFormOnScreen(m_mychart, frm);
			}

		}
		private Point m_newChartPosition = Point.Empty;
		public virtual bool GetHitTest(Point point)
		{
			return false;
		}
	}
}
