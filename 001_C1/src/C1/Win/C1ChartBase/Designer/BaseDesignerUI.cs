/*
 * Provides the shared plumbing for design-time overlays drawn on a chart. The chart is found
 * through the ControlDesigner's control when a designer is set, else through m_basechart, and the
 * coordinate, size and graphics helpers all forward to it. Overlay repaints go through
 * InvalidateNotFireChanged, which wraps Invalidate in SuppressChangeNotify. A one-shot timer
 * reveals buttons once the cursor has settled outside the UI, and PaintStatusBar draws the status
 * text in a translucent box at the bottom left. ToolTipHelper polls GetToolTipText, which asks the
 * main toolbar and then the secondary one, and paints tips straight onto the chart;
 * RectangleSelector draws selection handles.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Windows.Forms.Design;

namespace C1.Win.C1ChartBase.Designer
{
	#region UI画面基底クラス
	/// <summary>
	/// UI画面基底クラス
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public class BaseDesignerUI : IDisposable
	{
		#region メンバー
		protected const int PopupTime = 1000;

		#region ToolTip
		/// <summary>
		/// Null until assigned; Dispose releases it and sets it back to null, so any use must allow
		/// for null.
		/// </summary>
		internal ToolTipHelper toolTip;
		#endregion ToolTip

        # region ControlDesigner
        protected ControlDesigner m_basedesigner = null;
        protected baseChart m_basechart = null;
        /// <summary>
        /// The designer's control takes precedence over m_basechart whenever m_basedesigner is set;
        /// if that control is not a baseChart the as-cast yields null. Most helpers below
        /// dereference this result without a check, so they need a reachable chart.
        /// </summary>
        private baseChart basechart
        {
            get
            {
                if (m_basedesigner != null) return (m_basedesigner.Control) as baseChart;
                return m_basechart;
            }
        }
        #endregion

        # region Toolbar
        internal ToolbarPanel MainToolbar;
        internal ToolbarPanel SecondaryToolbar;
        #endregion

        # region Status
        protected string m_statusText = "";
        protected string StatusText
        {
            get { return m_statusText; }
            set { m_statusText = value; }
        }
        #endregion

        # region ユーザーインターフェイス固有状態
        protected bool m_inUI = false;
		protected bool m_dragging = false;
		protected Timer m_timer = new System.Windows.Forms.Timer();
		protected bool m_btn_visible = false;
		protected bool m_drawUI = true;
		protected bool m_updateGallery = true;
        #endregion

		# region public
		protected bool m_runtime = false;
		#endregion

		# region 編集状態
		protected baseChartRect m_selection = null;
		protected baseChartRect Selection { get { return m_selection; } }
		protected bool m_editing_text = false;
        #endregion

        # region 外部から与えられた状態
        protected baseChartRect m_crect = null;
        protected baseChartRect m_rect = null;
        #endregion

        #region Web
        protected bool m_isweb = false;
        #endregion Web

        #endregion

        /// <summary>
        /// The timer is always disposed, but the tooltip helper only when present; clearing the
        /// field means a second call skips it.
        /// </summary>
        public virtual void Dispose()
        {
            m_timer.Dispose();
            if (toolTip != null)
            {
                toolTip.Dispose();
                toolTip = null;
            }
        }

		/// <summary>
		/// Converts the screen-space mouse position into the chart's client coordinates, the space
		/// in which GetToolTipText tests the toolbar bounds and ToolTipHelper places the tip.
		/// </summary>
		protected virtual Point GetCursorPosition()
		{
			Point pt = System.Windows.Forms.Control.MousePosition;
			return basechart.PointToClient(pt);
		}
		protected virtual Rectangle RectangleToScreen(Rectangle r)
		{
			return basechart.RectangleToScreen(r);
		}
		protected virtual Point PointToScreen(Point pt)
		{
			return basechart.PointToScreen(pt);
		}
		protected virtual Size GetSize()
		{
			return basechart.Size;
		}
		protected virtual Graphics CreateGraphics()
		{
			return basechart.CreateGraphics();
		}
        protected virtual void InvalidateNotFireChanged()
		{
            // With no chart this does nothing. The flag is raised before Invalidate and lowered
            // after the try/catch, so a throwing Invalidate does not leave change notification
            // switched off; the exception itself is swallowed.
            baseChart bc = basechart;
			if (bc != null)
			{
                bc.SuppressChangeNotify = true;
				// this.Invalidate();でエラーになる場合がある。
				try
				{
					bc.Invalidate();
				}
				catch
				{
					// 例外が発生してもあきらめる
				}
                bc.SuppressChangeNotify = false;
			}
		}

		/// <summary>
		/// タイマーイベントハンドラ
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected virtual void timer_Tick(object sender, EventArgs e)
		{
			// Stopping first means each Start yields a single tick. Buttons are revealed only when
			// the cursor is outside the UI and, on the desktop, no drag is in progress; in the web
			// case dragging does not block it.
			m_timer.Stop();
			if (!m_inUI)
			{
				if (!m_dragging || m_isweb)
				{
					m_btn_visible = true;
					InvalidateNotFireChanged();
				}
			}
		}

        protected void ShowToolbar(bool show)
        {
            // Index 0 is skipped, so the first main-toolbar button keeps its state whatever show
            // is. Since ToolbarButton keeps Enabled and Visible on one flag and reports empty
            // ButtonBounds when disabled, this also clears the others' Visible and hit bounds.
            for (int i = 1; i < MainToolbar.Buttons.Count; i++)
            {
                MainToolbar.Buttons[i].Enabled = show;
            }
            InvalidateNotFireChanged();
        }

		/// <summary>
		/// ステータスバーの描画
		/// </summary>
		/// <param name="g"></param>
		protected void PaintStatusBar(System.Drawing.Graphics g)
		{
			// An empty status text draws nothing.
			if (m_statusText.Length > 0)
			{
				Font font = System.Windows.Forms.Control.DefaultFont;
				StringFormat sf = new StringFormat();
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;
				SizeF sizeFont = g.MeasureString(m_statusText, font, PointF.Empty, sf);
				// The box is the measured text plus 2 px each way, set 2 px from the left and 3 px
				// above the bottom edge. Text measuring 60 by 13 on a chart 300 high gives a 62 by
				// 15 box at (2, 282).
				sizeFont.Width += 2;
				sizeFont.Height += 2;
				Rectangle rectStatusText = new Rectangle(2, GetSize().Height - (int)sizeFont.Height - 3, (int)sizeFont.Width, (int)sizeFont.Height);

                // Alpha 192 keeps the window-coloured background partly see-through over the
                // chart. The brush and format are created per call and disposed here.
                SolidBrush brush = new SolidBrush(Color.FromArgb(192, SystemColors.Window));
                ChartMath.DrawRoundedRectangle(g, brush, SystemPens.Highlight, rectStatusText, 2);
                brush.Dispose();

                g.DrawString(m_statusText, font, System.Drawing.SystemBrushes.ControlText, rectStatusText, sf);
                sf.Dispose();
            }
		}

		/// <summary>
		/// ツールチップテキストの取得
		/// </summary>
		/// <param name="x"></param>
		/// <param name="y"></param>
		/// <returns></returns>
		protected virtual string GetToolTipText(int x,int y)
		{
			string strToolTip = "";
			// The main toolbar is asked first, so where both toolbars cover the point its text
			// wins. A point outside both yields an empty string, which ToolTipHelper treats as no
			// tip.
			if (MainToolbar != null && MainToolbar.Bounds.Contains(x,y))
			{
				strToolTip = MainToolbar.GetToolTipText(x,y);
			}
			else if (SecondaryToolbar != null && SecondaryToolbar.Bounds.Contains(x,y))
			{
				strToolTip = SecondaryToolbar.GetToolTipText(x,y);
			}
            return strToolTip;
		}
		#region Dialog
		/// <summary>
		/// Read by PlaceDialog as a preferred screen position; when empty, the chart's top-right
		/// corner is used instead.
		/// </summary>
		Point point = Point.Empty;
		protected void PlaceDialog(Form frm)
		{
            Point pt = point;
			// The default anchor is the chart's top-right corner in screen coordinates, so the
			// dialog opens just right of the chart and KeepFormOnScreen then pulls it back onto
			// the screen. If no position results the form keeps its own StartPosition. This covers
			// both no chart and a point landing exactly on (0, 0), which reads as empty.
			if (pt.IsEmpty && basechart != null)
			{
				pt = new Point(GetSize().Width, 0);
				pt = PointToScreen(pt);
			}
            if (!pt.IsEmpty)
			{
				frm.StartPosition = FormStartPosition.Manual;
				frm.Location = pt;
                ChartMath.KeepFormOnScreen(basechart, frm);
			}
		}
		#endregion Dialog
		/// <summary>
		/// トグルボタンのヒットテスト
		/// </summary>
		/// <param name="point">テストする座標</param>
		/// <returns>ヒットした場合はtrue/そうでない場合はfalse</returns>
		public virtual bool GetHitTest(Point point) {
			// The base class has no toggle button, so nothing is ever hit.
			return false;
		}

        #region class ToolTipHelper
        /// <summary>
        /// Draws tooltips by hand in two timer phases. After the text changes it waits 500 ms;
        /// then, if the cursor still points at that text, it paints the tip straight onto the
        /// chart's Graphics. The tip is held for 5000 ms before an invalidate wipes it.
        /// </summary>
        internal class ToolTipHelper : IDisposable
        {
            System.Windows.Forms.Timer timer;
            bool m_drawing = false;
            baseChart m_chart = null;
            BaseDesignerUI m_base = null;

            const int POPINTERVAL = 500;
            const int HOLDINDERVAL = 5000;

            #region Constructor
            public ToolTipHelper(BaseDesignerUI bd)
            {
                m_base = bd;
                timer = new System.Windows.Forms.Timer();
                timer.Interval = POPINTERVAL;
                timer.Tick += new EventHandler(timer_Tick);
            }
            #endregion

            string m_TipText = "";
            /// <summary>
            /// m_TipText
            /// </summary>
            public string ToolTipText
            {
                get{return m_TipText;}
                set
                {
                    // Only a real change restarts the cycle. A tip already on screen is wiped at
                    // once and the timer returns to the short pop-up interval, so setting the same
                    // text repeatedly while the mouse moves does not delay the tip.
                    if (m_TipText != value)
                    {
                        timer.Stop();
                        m_TipText = value;
                        if (m_drawing)
                        {
                            m_drawing = false;
                            m_base.InvalidateNotFireChanged();
                        }
                        timer.Interval = POPINTERVAL;
                        timer.Start();
                    }
                }
            }

            private void timer_Tick(object sender, EventArgs e)
            {
                m_chart = m_base.basechart;
                // Without a chart the cycle ends and nothing is drawn.
                if (m_chart == null) {timer.Stop();return;}
                // In the drawing state this tick marks the end of the hold interval: the tip is
                // erased and the timer stays stopped until the text changes again.
                if (m_drawing)
                {
                    m_base.InvalidateNotFireChanged();
                    m_drawing = false;
                    timer.Stop();
                }
                else
                {
                    Point pt = m_base.GetCursorPosition();
                    // The tip is drawn only if the text under the cursor now matches the pending
                    // text. Otherwise the timer keeps ticking every 500 ms until it matches or the
                    // text changes. An empty text never draws.
                    if (m_base.GetToolTipText(pt.X,pt.Y) == m_TipText)
                    {
                        if (m_TipText.Length > 0)
                        {
                            m_drawing = true;
                            Graphics g = m_base.CreateGraphics();
                            Font font = System.Windows.Forms.Control.DefaultFont;
                            Point ptText = pt;
                            SizeF sizeFont = g.MeasureString(m_TipText,font);
                            // The box starts three quarters of a cursor height below the hot spot
                            // and grows 2 px on each side. With a 32 px cursor at (100, 50) and
                            // text measuring 40 by 13, it spans (98, 72) to (142, 89).
                            RectangleF rectBase = new RectangleF(ptText.X,
                                ptText.Y + 3 * Cursor.Current.Size.Height / 4,
                                sizeFont.Width,sizeFont.Height);

                            rectBase.Inflate(2, 2);
                            if(!m_base.m_isweb)
                            {
                                // A box running past the right edge is shifted left until its
                                // right side sits 3 px inside. In the lower half of the chart it
                                // moves up by one and a half cursor heights (48 px for a 32 px
                                // cursor), so it sits above the cursor.
                                if (rectBase.Right + 1 > m_chart.Width)
                                {
                                    rectBase.Offset(m_chart.Width - rectBase.Right - 3, 0);
                                }
                                if (rectBase.Top > m_chart.Height / 2)
                                {
                                    rectBase.Offset(0, -6 * Cursor.Current.Size.Height / 4);
                                }
                            }
                            else
                            {
                                // In the web case the size comes from GetSize rather than the
                                // chart control's Width and Height; the same two corrections
                                // apply.
                                Rectangle boundrect = new Rectangle(Point.Empty, m_base.GetSize());
                                if (rectBase.Right + 1 > boundrect.Width)
                                {
                                    rectBase.Offset(boundrect.Width - rectBase.Right - 3, 0);
                                }
                                if (rectBase.Top > boundrect.Height / 2)
                                {
                                    rectBase.Offset(0, -6 * Cursor.Current.Size.Height / 4);
                                }
                            }

                            ChartMath.DrawRoundedRectangle(g,
                                SystemBrushes.Info,
                                SystemPens.InfoText,
                                rectBase,3);
                            StringFormat sf = new StringFormat();
                            sf.Alignment = StringAlignment.Center;
                            sf.LineAlignment = StringAlignment.Center;
                            g.DrawString(m_TipText,font,SystemBrushes.InfoText,rectBase,sf);
                            sf.Dispose();
                            g.Dispose();

                            // Switches to the hold interval after drawing, so the next tick takes
                            // the m_drawing branch and erases the tip.
                            timer.Interval = HOLDINDERVAL;
                            timer.Start();
                        }
                    }
                }
            }

            #region IDisposable メンバ

            public void Dispose()
            {
                if (timer != null)
                {
                    timer.Dispose();
                }
            }

            #endregion
        }
        #endregion
	}
	#endregion
}

#region RectangleSelector
/// <summary>
/// Holds a selection rectangle and draws it with grab handles. Hit testing uses HitRect, which is a
/// rectangle separate from SelectionRect.
/// </summary>
internal class RectangleSelector
{
    Rectangle m_SelectRect = System.Drawing.Rectangle.Empty;
    Rectangle m_BoundRect = System.Drawing.Rectangle.Empty;
	public Rectangle HitRect
	{
		get
		{
            return m_BoundRect;
		}
	}
	public Rectangle SelectionRect
	{
		get
		{
			return m_SelectRect;
		}
		set
		{
			m_SelectRect = value;
		}
	}
	public bool HitTest(Point pt)
	{
		return m_BoundRect.Contains(pt);
	}
	/// <summary>
	/// Outlines r and puts a 4 by 4 white square with a dark border on each corner and each edge
	/// midpoint, eight handles in all. Each square spans 2 px either side of its point. An empty
	/// rectangle draws nothing.
	/// </summary>
	public static void DrawHandles(Graphics g, Rectangle r)
	{
		if(!r.IsEmpty )
		{
			Pen pen = SystemPens.ControlText;
			g.DrawRectangle(pen,r);
            g.FillRectangle(System.Drawing.Brushes.White, r.Left - 2, r.Top - 2, 4, 4);
			g.DrawRectangle(pen,r.Left-2,r.Top-2,4,4);
			g.FillRectangle(System.Drawing.Brushes.White,r.Left-2,r.Bottom-2,4,4);
			g.DrawRectangle(pen,r.Left-2,r.Bottom-2,4,4);
			g.FillRectangle(System.Drawing.Brushes.White,r.Right-2,r.Bottom-2,4,4);
			g.DrawRectangle(pen,r.Right-2,r.Bottom-2,4,4);
			g.FillRectangle(System.Drawing.Brushes.White,r.Right-2,r.Top-2,4,4);
			g.DrawRectangle(pen,r.Right-2,r.Top-2,4,4);

			// Midpoints use integer division, so for odd sizes the middle handles sit half a pixel
			// before the true centre.
			int middleX = r.X + r.Width / 2;
			int middleY = r.Y + r.Height / 2;
			g.FillRectangle(System.Drawing.Brushes.White,r.Left-2,middleY-2,4,4);
			g.DrawRectangle(pen,r.Left-2,middleY-2,4,4);
            g.FillRectangle(System.Drawing.Brushes.White, middleX - 2, r.Top - 2, 4, 4);
			g.DrawRectangle(pen,middleX-2,r.Top-2,4,4);
			g.FillRectangle(System.Drawing.Brushes.White,r.Right-2,middleY-2,4,4);
			g.DrawRectangle(pen,r.Right-2,middleY-2,4,4);
            g.FillRectangle(System.Drawing.Brushes.White, middleX - 2, r.Bottom - 2, 4, 4);
			g.DrawRectangle(pen,middleX-2,r.Bottom-2,4,4);
		}
	}
	public void Draw(Graphics g, string s)
	{
		RectangleSelector.DrawHandles(g,m_SelectRect);
	}
}
#endregion
