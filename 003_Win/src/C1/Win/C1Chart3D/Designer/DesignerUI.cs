/*
 * Draws and drives an on-chart editing layer for a C1Chart3D, used either inside a designer
 * (Chart3DDesigner) or at runtime on a bare chart. Hit testing maps the cursor to the header,
 * footer, legend or chart area. It records that element in m_where and its bounds in
 * m_backup_where. The paint handler then frames that element, shows a secondary toolbar beside it,
 * and shows a main toolbar with chart-type, sub-type and layout drop-downs. Toolbar buttons open
 * font, fill, border and text-edit dialogs whose results are written back to the selected
 * element's style, followed by a repaint and, in the designer, a change notification. The m_inUI
 * flag marks a menu or dialog in progress: GetHitTest then claims every point, the secondary
 * toolbar is not re-placed beside the element, and Chart_Click swallows one click to clear it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Chart3DBase;
using C1.Win.C1ChartBase;
using C1.Win.C1Chart3DBase.Designer;
using System.ComponentModel.Design;
using System.ComponentModel;

namespace C1.Win.C1Chart3D.Designer
{
	public class DesignerUI: BaseDesignerUI
	{
 
	#region ** fields and defs

		/// <summary>
		/// Element under the cursor as found by Get_where; it decides which secondary buttons show,
		/// the status text, and which element the click and dialogs act on.
		/// </summary>
		enum ChartElement
		{
			None = 0,
			Header = 1,
			Footer = 2,
			Legend = 3,
			ChartArea = 4
		}
		/// <summary>
		/// Labels for the type menu, matched by position with ChartImages.ChartTypeImages and with
		/// the rows of chartTab (0 bar, 1 scatter, 2 surface).
		/// </summary>
		static string[] types = new string[]{LocalizationManager.GetString("Bar"), LocalizationManager.GetString("Scatter"), LocalizationManager.GetString("Surface")};
		Chart3DDesigner m_designer;
		C1Chart3D m_chart = null;
		/// <summary>
		/// Set by GetHitTest and reset to None when the mouse leaves the chart at runtime.
		/// </summary>
		ChartElement m_where = ChartElement.None;
		/// <summary>
		/// Changed only by the runtime mouse enter and leave handlers; while true, PaintAdornments
		/// draws a dotted outline around the chart.
		/// </summary>
		bool m_mouseInside;
		/// <summary>
		/// Frame drawn around the hovered element; its Bounds are set on every paint from
		/// m_backup_where.
		/// </summary>
		SelectionHandles m_handles = new SelectionHandles();
		/// <summary>
		/// Bounds of the hovered element; Empty means nothing is framed. GetHitTest compares fresh
		/// bounds against it to notice a change of element.
		/// </summary>
		Rectangle m_backup_where = Rectangle.Empty;
		/// <summary>
		/// Row is the chart type, column the sub-type, and each value a layout index passed to
		/// ChartTypeApplier.SelectType and searched for by ChangeToolImageIndex. Example: scatter
		/// sub-type 2 is layout 45.
		/// </summary>
		int[][] chartTab = 
			new[]{
				 /* bar */			new[]{6, 10, 14, 30, 46, 62}, //layout indexs
				 /* scatter */	   new[]{13, 77, 45, 173},
				 /* surface */	 new[]{4, 8, 12, 24, 40, 56, 152, 168, 184}
			 };
		#endregion

		#region ** Attributes
		/// <summary>
		/// Designer mode reads the designer's control on each access; runtime mode returns the
		/// chart given to the constructor, which Dispose clears.
		/// </summary>
		private C1Chart3D control
		{
			get
			{
				if(m_designer != null)
					return m_designer.Control as C1Chart3D;
				return m_chart;
			}
		}

		/// <summary>
		/// Outside the designer, or when the selection service can't be had, the adornments count
		/// as selected.
		/// </summary>
		private bool isSelected
		{
			get
			{
				if (m_designer != null)
				{
					ISelectionService s = (ISelectionService)m_designer.GetDesignService(typeof(ISelectionService));
					if (s != null)
						return s.GetComponentSelected(m_designer.Component);
				}
				return true;
			}
		}
		#endregion

		/// <summary>
		/// Needs control to be set already: both constructors assign the designer or the chart
		/// before calling this, because Create_Gallery and the event hooks use control.
		/// </summary>
		private void Initialize()
		{
			ToolTip = new ToolTipController(this);
			m_timer.Tick += new EventHandler(timer_Tick);
			m_timer.Interval = PopupTime;
			Create_Gallery();
			control.Paint += new PaintEventHandler(paint);
			control.ChartChanged += new EventHandler(Chart_Update);
		}
		/// <summary>
		/// Designer mode: only Click is hooked here; mouse enter and leave are hooked just in the
		/// runtime constructor.
		/// </summary>
		internal DesignerUI(Chart3DDesigner designer) : base()
		{
			m_basedesigner = designer;
			m_designer = designer;
			m_designer.Control.Click += new EventHandler(Chart_Click);
			Initialize(); 
		}

		/// <summary>
		/// In the designer this acts only when IsCommonDesigner returns true, unless in web mode. A
		/// click that arrives while m_inUI is set is used up to clear the flag, e.g. after a layout
		/// or docking menu set it and closed without a choice. Otherwise the main toolbar gets the
		/// click first, then the secondary toolbar if it is shown, and a click on the header,
		/// footer or legend opens the in-place text editor.
		/// </summary>
		protected void Chart_Click(object sender, EventArgs e)
		{
			if (!m_isweb && m_designer != null && !m_designer.IsCommonDesigner())
				return;
			ToolTip.ToolTipText = "";
			if (m_inUI)
			{
				m_inUI = false;
				return;
			}
			Point pt = GetCursorPosition();
			Rectangle r;
			if (MainToolbar != null)
			{
				r = MainToolbar.Bounds;
				if (r.Contains(pt))
				{
					MainToolbar.HandleClick(pt);
					return;
				}
			}
			if (SecondaryToolbar != null)
			{
				r = SecondaryToolbar.Bounds;
				if (r.Contains(pt))
				{
					if (m_btn_visible)
					{
						SecondaryToolbar.HandleClick(pt);
						return;
					}
				}
			}
			// Chart area clicks do nothing here; only the three text elements can be edited in
			// place.
			baseChartRect chartrect = Selection;
			if (chartrect != null)
				switch (m_where)
				{
					case ChartElement.Header:
					case ChartElement.Footer:
					case ChartElement.Legend:
                        showEditTextForm(chartrect, pt);
						break;
				}
		}
		public void Mouse_Enter(object sender, EventArgs e) 
		{
			m_mouseInside = true;
			InvalidateNotFireChanged();
		}
		/// <summary>
		/// Runtime only; forgetting m_where stops the status text and secondary buttons from
		/// referring to an element the cursor has left.
		/// </summary>
		public void Mouse_Leave(object sender, EventArgs e) 
		{
			m_mouseInside = false;
			InvalidateNotFireChanged();
			m_where = ChartElement.None;
		}
		/// <summary>
		/// Runtime mode: the chart itself raises Click, MouseEnter and MouseLeave, and m_runtime
		/// tells Dispose which handlers to unhook.
		/// </summary>
		public DesignerUI(C1Chart3D chart) : base()
		{
			m_runtime = true;
			m_basechart = chart;
			m_chart = chart;
			m_chart.Click += new EventHandler(Chart_Click);
			m_chart.MouseEnter += new EventHandler(Mouse_Enter);
			m_chart.MouseLeave += new EventHandler(Mouse_Leave);
			Initialize();
		}
		/// <summary>
		/// Only flags the gallery; ChangeToolImageIndex does the work the next time the main
		/// toolbar paints.
		/// </summary>
		private void Chart_Update(object sender, EventArgs e)
		{
			m_updateGallery = true;
		}
		/// <summary>
		/// Reads control before the fields are cleared, so the Paint handler comes off the same
		/// control it was added to. Runtime and designer mode each unhook the handlers their own
		/// constructor added.
		/// </summary>
		public override void Dispose()
		{
			if (control != null)
				control.Paint -= new PaintEventHandler(paint);
			if (m_runtime)                  
			{
				if (m_chart != null)
				{
					m_chart.Click -= new EventHandler(Chart_Click);
					m_chart.MouseEnter -= new EventHandler(Mouse_Enter);
					m_chart.MouseLeave -= new EventHandler(Mouse_Leave);
					m_chart = null;
				}
			}
			else
			{
				if (m_designer != null)
				{
					if (m_designer.Control != null)
						m_designer.Control.Click -= new EventHandler(Chart_Click);
					m_designer = null;
				}
			}
			base.Dispose();
		}
		/// <summary>
		/// Nothing is drawn when the designer has the UI switched off, in web mode, or while
		/// m_drawUI is false.
		/// </summary>
		private void paint(object sender, PaintEventArgs pe)
		{
			if (m_designer != null && !m_designer.EnableUI)
				return;
			if (m_isweb)
			{
				return;
			}
			if (m_drawUI)
				PaintAdornments(pe);
		}
		/// <summary>
		/// Button positions are fixed and used by index elsewhere: main toolbar 0 pull-back, 1
		/// chart type, 2 sub-type, 3 layout; secondary toolbar 0 font, 1 background, 2 border, 3
		/// docking.
		/// </summary>
		private void Create_Gallery()
		{
			MainToolbar = new Toolbar(control);	
			MainToolbar.Position = new Point(8, 8);
			ToolbarButton wnd = new ToolbarButton(">");
			wnd.ToolTip = LocalizationManager.GetString("Open toolbar");
			wnd.Images = ChartImages.ToolbarButtonImages;
			wnd.ImageIndex = 0;
			wnd.Clicked += new EventHandler(pullback_btn);
			MainToolbar.Items.Add(wnd);

			// The type, sub-type and layout buttons start hidden; the pull-back button calls
			// ShowToolbar(true) to open the toolbar.
			wnd = new ToolbarButton(ChartImages.ChartType32x32Images, true);
			wnd.ToolTip = LocalizationManager.GetString("Chart type");
			wnd.DropDownMenu = TypeMenu; 
			wnd.ImageSize = new Size(32, 32);
			wnd.Visible = false;

			MainToolbar.Items.Add(wnd);
			// Reading SubTypeMenu builds that menu from MainToolbar.Items[1], so the type button
			// must already be added above.
			wnd = new ToolbarButton(ChartImages.Bar32x32Images, true);
			wnd.ToolTip = LocalizationManager.GetString("Chart sub-type");
			wnd.DropDownMenu = SubTypeMenu; 
			wnd.ImageSize = new Size(32, 32);
			wnd.Visible = false;
			MainToolbar.Items.Add(wnd);
			wnd = new ToolbarButton(ChartImages.ToolbarImages, true);
			wnd.ImageIndex = 5;
			wnd.ImageSize = new Size(24, 24);
			wnd.ToolTip = LocalizationManager.GetString("Layout");
			wnd.Visible = false;
			wnd.DropDownMenu = LayoutMenu;
			MainToolbar.Items.Add(wnd);
			// Lets the type and sub-type images catch up with chart changes just before the main
			// toolbar paints.
			MainToolbar.BeforePaint2 += new EventHandler(ChangeToolImageIndex);

			SecondaryToolbar = new Toolbar(control);	
			wnd = new ToolbarButton(ChartImages.ToolbarImages, false);
			wnd.ToolTip = LocalizationManager.GetString("Font");
			wnd.ImageIndex = 2;
			wnd.Clicked += new EventHandler(update);
			SecondaryToolbar.Items.Add(wnd);
			wnd = new ToolbarButton(ChartImages.ToolbarImages, false);
			wnd.ToolTip = LocalizationManager.GetString("Background");
			wnd.ImageIndex = 3;
			wnd.Clicked += new EventHandler(update);
			SecondaryToolbar.Items.Add(wnd);
			wnd = new ToolbarButton(ChartImages.ToolbarImages, false);
			wnd.ToolTip = LocalizationManager.GetString("Border");
			wnd.ImageIndex = 4;
			wnd.Clicked += new EventHandler(update);
			SecondaryToolbar.Items.Add(wnd);
			wnd = new ToolbarButton("", true);
			wnd.DropDownMenu = DockingMenu;
			SecondaryToolbar.Items.Add(wnd);

			// Every drop-down button gets the web-mode positioning handler; plain buttons keep
			// only their own Clicked handler.
			foreach(ToolbarButton dk in MainToolbar.Items)
			{
				if(dk.DropDownMenu != null)
					dk.Clicked += new EventHandler(btn_ButtonClick_toolstrip);
			}
			foreach(ToolbarButton dk in SecondaryToolbar.Items)
			{
				if(dk.DropDownMenu != null)
					dk.Clicked += new EventHandler(btn_ButtonClick_toolstrip);
			}
		}

		/// <summary>
		/// Web mode only: sets the button's Location to its bottom-left corner in screen
		/// coordinates, raised by one caption height.
		/// </summary>
		private void btn_ButtonClick_toolstrip(object sender, EventArgs e)
		{
			if (m_isweb)
			{
				ToolbarButton button = sender as ToolbarButton;
				if (button != null)
					button.Location = PointToScreen(new Point(button.ButtonBounds.Left, button.ButtonBounds.Bottom - SystemInformation.CaptionHeight));
			}
		}

		/// <summary>
		/// Maps the chart's current layout index back to a place in chartTab: the row becomes the
		/// type button's image and the column the sub-type button's image. Example: layout 45 is
		/// found in row 1, column 2, so the type shows scatter and the sub-type shows image 2 of
		/// the scatter set. An index missing from chartTab leaves both buttons as they were. The
		/// flag is cleared first, so the work runs once per ChartChanged.
		/// </summary>
		private void ChangeToolImageIndex(object sender, EventArgs e)
		{
			if(m_updateGallery)
			{
				m_updateGallery = false;
				int first_btn_idx = -1;
				int second_btn_idx = -1;
				int index = ChartTypeApplier.GetLayoutIndex(ChartTypeApplier.GetChartType(control));

				bool bFind = false;
				for(int i = 0; i < chartTab.Length; i++)
				{
					int[] scr = chartTab[i];
					for(int ii = 0; ii < scr.Length; ii++)
					{
						if(scr[ii] == index)
						{
							first_btn_idx = i;
							second_btn_idx = ii;
							bFind = true;
							// break only leaves the inner loop; bFind then stops the outer one, so
							// the first match wins.
							break;
						}
					}
					if(bFind)
						break;
				}
				if(bFind)
				{
					MainToolbar.Items[1].ImageIndex = first_btn_idx;
					Image[] imgs = getMenuResource(first_btn_idx, false);
					MainToolbar.Items[2].Images = imgs;
					MainToolbar.Items[2].ImageIndex = second_btn_idx;
					// Rebuilds the sub-type menu only once it exists; before that the SubTypeMenu
					// getter builds it from the current type.
					if (subTypeMenu != null)
					{
						subTypeMenu.Items.Clear();
						for (int i = 0; i < imgs.Length; i++)
						{
							// Each label comes from the layout index in the same row and column as
							// its image.
							subTypeMenu.Items.Add(TypeApplier.GetString(chartTab[MainToolbar.Items[1].ImageIndex][i]), imgs[i], new EventHandler(ChangeSubType));
						}
					}
				}
			}
		}

		/// <summary>
		/// Toggles on the button's text: '&gt;' opens the toolbar and shows image 1, '&lt;' closes
		/// it and shows image 0; any other text is ignored.
		/// </summary>
		private void pullback_btn(object sender, EventArgs e)
		{
			ToolbarButton btn = sender as ToolbarButton;
			if (btn != null)
			{
				string key = btn.Text;
				switch(key)
				{
					case "<":
						btn.Text = ">";
						btn.ImageIndex = 0;
						ShowToolbar(false);
						btn.ToolTip = LocalizationManager.GetString("Open toolbar");
						break;
					case ">":
						btn.Text = "<";
						btn.ImageIndex = 1;
						btn.ToolTip = LocalizationManager.GetString("Close toolbar");
						ShowToolbar(true);
						break;
				}
			}
		}

		/// <summary>
		/// Dispatches on the button's position in the secondary toolbar. Each case works on
		/// Selection and does nothing when no element is selected.
		/// </summary>
		private void update(object sender, EventArgs e)
		{
			ToolbarButton button = sender as ToolbarButton;
			if(button != null)
			{
				int index = SecondaryToolbar.Items.IndexOf(button);
				switch(index)
				{
					case 0:
						baseChartRect rect = Selection;
						if(rect == null)
							return;
						m_inUI = true;
						// The font dialog is modal, so m_inUI is set only while it is open; on OK
						// the font and colour go to the element's style, then the chart repaints
						// and the designer is told.
						FontDialog fontDialog = new FontDialog();
						fontDialog.Font = rect.ChartStyle.Font;
						fontDialog.Color = rect.ChartStyle.ForeColor;
						fontDialog.ShowColor = true;
						if(fontDialog.ShowDialog() == DialogResult.OK)
						{
							control.m_dispChanges();
							rect.ChartStyle.Font = fontDialog.Font;
							rect.ChartStyle.ForeColor = fontDialog.Color;
							control.ForceInvalidate();
							NotifyChanges();
						}
						m_inUI = false;
						break;
					case 1:
						rect = Selection;
						if(rect == null)
							return;
						m_inUI = true;
						// The fill picker does not block (WaitForClose false), so the target is
						// kept in m_crect and m_inUI stays set until BackColorDlgClose runs.
						FillPickerForm fillPicker = new FillPickerForm(null);
						fillPicker.FirstColor = rect.ChartStyle.BackColor;
						fillPicker.SecondColor = rect.ChartStyle.BackColor2;
						// The two GradientStyle and HatchStyle enum types are converted by cast,
						// that is by numeric value, here and back in BackColorDlgClose.
						fillPicker.GradientStyle = (C1.Win.C1Chart.GradientStyleEnum)rect.ChartStyle.GradientStyle;
						fillPicker.HatchStyle = (C1.Win.C1Chart.HatchStyleEnum)rect.ChartStyle.HatchStyle;
						fillPicker.Opaque = rect.ChartStyle.Opaque;
						m_crect = rect;

						// Opens just below the button: the button bounds are turned into screen
						// coordinates and the picker's top-left is set to their bottom-left.
						Rectangle r = button.ButtonBounds;
						r = RectangleToScreen(r);
						fillPicker.Location = new Point(r.Left, r.Bottom);
						fillPicker.WaitForClose = false;
						fillPicker.Closing += new System.ComponentModel.CancelEventHandler(this.BackColorDlgClose);
						PlaceDialog(fillPicker);
						fillPicker.ShowPicker();
						break;
					case 2:
						rect = Selection;
						if(rect != null)
						{
							m_inUI = true;
							// Same non-blocking pattern as the fill picker, finished by
							// BorderDlgClose; the thickness and radius limits come from the
							// element's own border.
							BorderDialog borderDialog = new BorderDialog(null);
							borderDialog.SetBorderThicknesses(rect.ChartStyle.Border.ThicknessLimit, rect.ChartStyle.Border.RadiusLimit);
							borderDialog.Height += 8;
							borderDialog.BorderStyle = (BorderStyleEnum)rect.ChartStyle.Border.BorderStyle;
							borderDialog.LineColor = rect.ChartStyle.Border.Color;
							borderDialog.Thickness = rect.ChartStyle.Border.Thickness;
							borderDialog.TopLeftRadius = rect.ChartStyle.Border.TopLeftRadius;
							borderDialog.TopRightRadius = rect.ChartStyle.Border.TopRightRadius;
							borderDialog.BottomRightRadius = rect.ChartStyle.Border.BottomRightRadius;
							borderDialog.BottomLeftRadius = rect.ChartStyle.Border.BottomLeftRadius;
							m_crect = rect;

							Rectangle r1 = button.ButtonBounds;
							r1 = RectangleToScreen(r1);
							borderDialog.Location = new Point(r1.Left, r1.Bottom);
							borderDialog.WaitForClose = false;
							borderDialog.Closing += new System.ComponentModel.CancelEventHandler(this.BorderDlgClose);
							PlaceDialog(borderDialog);
							borderDialog.ShowBorderDialog();
						}
						break;
					default:
						break;
				}
			}
		}
		/// <summary>
		/// Copies the picker's colours, opacity, gradient and hatch back into the remembered
		/// element's style whenever the picker closes; nothing here reads a dialog result.
		/// </summary>
		private void BackColorDlgClose(object sender, CancelEventArgs e)
		{
			FillPickerForm dlg = sender as FillPickerForm;
			if(dlg != null && m_crect != null)
			{
				control.m_dispChanges();
				m_crect.ChartStyle.BackColor = dlg.FirstColor;
				m_crect.ChartStyle.BackColor2 = dlg.SecondColor;
				m_crect.ChartStyle.Opaque = dlg.Opaque;
				m_crect.ChartStyle.GradientStyle = (C1.Util.Styles.GradientStyleEnum)dlg.GradientStyle;
				m_crect.ChartStyle.HatchStyle = (C1.Util.Styles.HatchStyleEnum)dlg.HatchStyle;
				m_inUI = false;
				control.ForceInvalidate();
				NotifyChanges();
			}
		}
		/// <summary>
		/// Counterpart for the border dialog: writes border style, colour, thickness and the four
		/// corner radii, repaints, clears m_inUI and notifies the designer.
		/// </summary>
		private void BorderDlgClose(object sender, CancelEventArgs e)
		{
			BorderDialog dlg = sender as BorderDialog;
			if(dlg != null && m_crect != null)
			{
				control.m_dispChanges();
				m_crect.ChartStyle.Border.BorderStyle  = (C1.Win.C1ChartBase.BorderStyleEnum)dlg.BorderStyle;
				m_crect.ChartStyle.Border.Color = dlg.LineColor;
				m_crect.ChartStyle.Border.Thickness = dlg.Thickness;
				m_crect.ChartStyle.Border.TopLeftRadius = dlg.TopLeftRadius;
				m_crect.ChartStyle.Border.TopRightRadius = dlg.TopRightRadius;
				m_crect.ChartStyle.Border.BottomRightRadius = dlg.BottomRightRadius;
				m_crect.ChartStyle.Border.BottomLeftRadius = dlg.BottomLeftRadius;
				control.ForceInvalidate();
				m_inUI = false;
				NotifyChanges();
			}
		}
		private ChartTypeApplier typeApplier;
		/// <summary>
		/// Created on first use for the current control and then kept; ChangeType and ChangeSubType
		/// share it.
		/// </summary>
		private ChartTypeApplier TypeApplier
		{
			get
			{
				if(typeApplier == null)
					typeApplier = new ChartTypeApplier(control);
				return typeApplier;
			}
		}
		private ContextMenuStrip typeMenu;
		/// <summary>
		/// One item per chart-type image, labelled from types at the same index; every item routes
		/// to ChangeType.
		/// </summary>
		private ContextMenuStrip TypeMenu
		{
			get
			{
				if(typeMenu == null)
				{
					typeMenu = new ContextMenuStrip();
					for(int i = 0; i < ChartImages.ChartTypeImages.Length; i++)
				        typeMenu.Items.Add(types[i], ChartImages.ChartTypeImages[i], new EventHandler(ChangeType));
					typeMenu.ImageScalingSize = new Size(64, 64);
				}
				return typeMenu;
			}
		}
		/// <summary>
		/// A new type always starts at sub-type 0, the first layout in its chartTab row. Example:
		/// picking the third item (surface) sets type image 2, loads the surface 32x32 sub-type
		/// images and selects layout 4.
		/// </summary>
		private void ChangeType(object sender, EventArgs e)
		{
			ToolStripMenuItem item = sender as ToolStripMenuItem;
			if(item != null)
			{
				int typeIndex = TypeMenu.Items.IndexOf(item);
				if(typeIndex >= 0)
				{
					Image[] imgs = getMenuResource(typeIndex, true);
					MainToolbar.Items[1].ImageIndex = typeIndex;
					MainToolbar.Items[2].Images = imgs;
					MainToolbar.Items[2].ImageIndex = 0;
					ChartTypeApplier o = TypeApplier;
					o.SelectType(chartTab[typeIndex][0]);
					o.Update(control);
					NotifyChanges();
				}
			}
		}

		/// <summary>
		/// Draws on a Graphics made from the control and disposes it afterwards, for use outside a
		/// paint event.
		/// </summary>
		protected virtual void PaintChartTypeTip(Rectangle r, string s)
		{
			Graphics g = control.CreateGraphics();
			PaintChartTypeTip(g, r, s);
			g.Dispose();
		}

		/// <summary>
		/// Rounded box with radius 3 in window colours, with the text centred both ways.
		/// </summary>
		protected void PaintChartTypeTip(Graphics g, Rectangle r, string text)
		{
			ChartMath.DrawRoundedRectangle(g, SystemBrushes.Window, SystemPens.Highlight, r, 3);
			StringFormat sf = new StringFormat();
			sf.Alignment = StringAlignment.Center;
			sf.LineAlignment = StringAlignment.Center;
			g.DrawString(text, Control.DefaultFont, SystemBrushes.ControlText, r, sf);
			sf.Dispose();
		}
		
		private ContextMenuStrip subTypeMenu;
		/// <summary>
		/// Built on first use from the current type's images and labels. Later type changes refill
		/// it in ChangeToolImageIndex.
		/// </summary>
		private ContextMenuStrip SubTypeMenu
		{
			get
			{
				if(subTypeMenu == null)
				{
					subTypeMenu = new ContextMenuStrip();
					Image[] def_imgs = getMenuResource(MainToolbar.Items[1].ImageIndex, false);
					for (int i = 0; i < def_imgs.Length; i++)
						subTypeMenu.Items.Add(TypeApplier.GetString(chartTab[MainToolbar.Items[1].ImageIndex][i]), def_imgs[i], new EventHandler(ChangeSubType));
					subTypeMenu.ImageScalingSize = new Size(64, 64);
				}
				return subTypeMenu;
			}
		}
		/// <summary>
		/// The index is the column in the current type's chartTab row. Example: with bar as the
		/// type, the fourth item selects layout 30.
		/// </summary>
		private void ChangeSubType(object sender, EventArgs e)
		{
			ToolStripMenuItem item = sender as ToolStripMenuItem;
			if(item != null)
			{
				int index = SubTypeMenu.Items.IndexOf(item);
				if(index >= 0)
				{
					MainToolbar.Items[2].ImageIndex = index;
					ChartTypeApplier o = TypeApplier;
					o.SelectType(chartTab[MainToolbar.Items[1].ImageIndex][index]);
					o.Update(control);
					NotifyChanges();
				}
			}
		}
		#region ** Create Context Menu
		private ContextMenuStrip layoutMenu;
		/// <summary>
		/// Header, Footer and Legend toggles; ChangeChartTip tells them apart by comparing item
		/// text with the same localized strings.
		/// </summary>
		private ContextMenuStrip LayoutMenu
		{
			get
			{
				if(layoutMenu == null)
				{
					layoutMenu = new ContextMenuStrip();
					
					layoutMenu.Items.Add(LocalizationManager.GetString("Header"), null, new EventHandler(ChangeChartTip));
					layoutMenu.Items.Add(LocalizationManager.GetString("Footer"), null, new EventHandler(ChangeChartTip));
					layoutMenu.Items.Add(LocalizationManager.GetString("Legend"), null, new EventHandler(ChangeChartTip));
					layoutMenu.Opening += new CancelEventHandler(LayoutMenu_Opening);
				}
				return layoutMenu;
			}
		}
		/// <summary>
		/// Checks mirror the chart: a header or footer counts as shown only when visible and
		/// non-empty. Setting m_inUI makes GetHitTest claim the mouse while the menu is open.
		/// </summary>
		private void LayoutMenu_Opening(object sender, CancelEventArgs e)
		{
			if(control != null)
			{
				((ToolStripMenuItem)layoutMenu.Items[0]).Checked = (control.Header.Visible && control.Header.Text.Length > 0);
				((ToolStripMenuItem)layoutMenu.Items[1]).Checked = (control.Footer.Visible && control.Footer.Text.Length > 0);
				((ToolStripMenuItem)layoutMenu.Items[2]).Checked = control.Legend.Visible;
				m_inUI = true;
			}
		}

		// change to setup the control's settings
		private void ChangeChartTip(object sender, EventArgs e)
		{
			// Serves both the layout and docking menus. For layout items the checked state set in
			// LayoutMenu_Opening is read before toggling, so an unchecked item means show.
			// Example: a hidden header gives b false, so Visible becomes true, and an empty header
			// text is filled with the localized word so it has something to draw. Docking items
			// move the element picked in DockingMenu_Opening and hide the secondary toolbar.
			string s = null;      
			bool b = false;
			ToolStripMenuItem item = sender as ToolStripMenuItem;
			if(item != null)
			{
				s = item.Text;
				b = item.Checked;
			}

			if(s != null && control != null)
			{
				if(s == LocalizationManager.GetString("Header"))
				{
					control.Header.Visible = !b;
					if(control.Header.Visible && control.Header.Text.Length == 0)
						control.Header.Text = LocalizationManager.GetString("Header");
				}
				else if(s == LocalizationManager.GetString("Footer"))
				{
					control.Footer.Visible = !b;
					if(control.Footer.Visible && control.Footer.Text.Length == 0)
						control.Footer.Text = LocalizationManager.GetString("Footer");
				}
				else if(s == LocalizationManager.GetString("Legend"))
				{
					control.Legend.Visible = !b;
				}
				else if(s == LocalizationManager.GetString("North"))
				{
					// m_rect comes from DockingMenu_Opening; if nothing was selected then, the
					// docking choice has no effect.
					if(m_rect != null)
					{
						m_rect.Compass = CompassEnum.North;
						m_btn_visible = false;
					}
				}
				else if(s == LocalizationManager.GetString("South"))
				{
					if(m_rect != null)
					{
						m_rect.Compass = CompassEnum.South;
						m_btn_visible = false;
					}
				}
				else if(s == LocalizationManager.GetString("West"))
				{
					if(m_rect != null)
					{
						m_rect.Compass = CompassEnum.West;
						m_btn_visible = false;
					}
				}
				else if(s == LocalizationManager.GetString("East"))
				{
					if(m_rect != null)
					{
						m_rect.Compass = CompassEnum.East;
						m_btn_visible = false;
					}
				}
				NotifyChanges();
			}
			// Cleared even when the sender was not a menu item, ending the state begun when a menu
			// opened.
			m_inUI = false;
		}
		
		private ContextMenuStrip dockingMenu;
		/// <summary>
		/// North, South, West, East in that order; DockingMenu_Opening checks items by these same
		/// positions.
		/// </summary>
		private ContextMenuStrip DockingMenu
		{
			get
			{
				if(dockingMenu == null)
				{
					dockingMenu = new ContextMenuStrip();
					dockingMenu.Items.Add(LocalizationManager.GetString("North"), null, new EventHandler(ChangeChartTip));
					dockingMenu.Items.Add(LocalizationManager.GetString("South"), null, new EventHandler(ChangeChartTip));
					dockingMenu.Items.Add(LocalizationManager.GetString("West"), null, new EventHandler(ChangeChartTip));
					dockingMenu.Items.Add(LocalizationManager.GetString("East"), null, new EventHandler(ChangeChartTip));
					foreach(ToolStripMenuItem item in dockingMenu.Items)
						item.CheckOnClick = true;
					dockingMenu.Opening += new CancelEventHandler(DockingMenu_Opening);
				}
				return dockingMenu;
			}
		}
		#endregion
		/// <summary>
		/// Takes the current selection as the element to move. With nothing selected, the items
		/// keep their old state and m_inUI is not set.
		/// </summary>
		private void DockingMenu_Opening(object sender, CancelEventArgs e)
		{
			m_rect = Selection;
			if(m_rect != null)
			{
				foreach(ToolStripMenuItem item in dockingMenu.Items)
				{
					item.Checked = false;
					item.Enabled = true;
					item.Visible = true;
				}
				switch(m_rect.Compass)
				{
					case CompassEnum.North:
						((ToolStripMenuItem)DockingMenu.Items[0]).Checked = true;
						break;
					case CompassEnum.South:
						((ToolStripMenuItem)DockingMenu.Items[1]).Checked = true;
						break;
					case CompassEnum.West:
						((ToolStripMenuItem)DockingMenu.Items[2]).Checked = true;
						break;
					case CompassEnum.East:
						((ToolStripMenuItem)DockingMenu.Items[3]).Checked = true;
						break;
				}
				m_inUI = true;
			}
		}

		/// <summary>
		/// Images for a chart-type row: 0 bar, 1 scatter, 2 surface; true gives the 32x32 set and
		/// false the 64x64 set. Any other index yields null.
		/// </summary>
		private Image[] getMenuResource(int index, bool type)
		{
			switch(index)
			{
				case 0:
					if(type)
						return ChartImages.Bar32x32Images;
					return ChartImages.Bar64x64Images;
				case 1:
					if(type)
						return ChartImages.Scatter32x32Images;
					return ChartImages.Scatter64x64Images;
				case 2:
					if(type)
						return ChartImages.Surface32x32Images;
					return ChartImages.Surface64x64Images;
			}
			return null;
		}
		// paint adornments
		public void PaintAdornments(PaintEventArgs pe)
		{
			// Skipped while unselected or dragging. The main toolbar is measured before the frame
			// is drawn because placing the secondary toolbar tests against MainToolbar.Bounds. The
			// frame bounds are re-read from Selection on each paint so they follow layout changes,
			// and the main toolbar is hidden while text is being edited.
			if (!isSelected || control == null)
				return;
			if (m_dragging)
				return;
			Graphics g = pe.Graphics;
			if (m_mouseInside || m_inUI)
			{
				// The dotted outline appears only at runtime, never in the designer or in web
				// mode.
				if(m_designer == null && !m_isweb)
				{
                    ControlPaint.DrawBorder(g, control.ClientRectangle, System.Drawing.SystemColors.ControlText, ButtonBorderStyle.Dotted);
				}
			}
			MainToolbar.Measure(g);
			if (!m_backup_where.IsEmpty)
			{
				baseChartRect chartrect = Selection;
				if(chartrect != null)
					m_backup_where = chartrect.Bounds;
				Pen pen = System.Drawing.SystemPens.ControlText;
				PaintInternalToolStripRect(g, pen, m_backup_where);
			}
			if (!m_editing_text)
			{
				if (m_isweb)
				{
					MainToolbar.Paint(g, Point.Empty);
				}
				else MainToolbar.PaintAtCursor(g, control);
			}
			PaintStatusBar(g);
		}

		/// <summary>
		/// Chooses the secondary buttons for the element: all four for header, footer and legend,
		/// only background and border for the chart area. With None the previous visibility stays.
		/// </summary>
		private void PaintInternalToolStripRect(Graphics g, Pen pen, Rectangle r)
		{
			m_handles.Bounds = r;
			string text = "";
			switch(m_where)
			{
				case ChartElement.Header:
				case ChartElement.Footer:
				case ChartElement.Legend:
					SecondaryToolbar.Items[0].Visible = true;
					SecondaryToolbar.Items[1].Visible = true;
					SecondaryToolbar.Items[2].Visible = true;
					SecondaryToolbar.Items[3].Visible = true;
					break;
				case ChartElement.ChartArea:
					SecondaryToolbar.Items[0].Visible = false;
					SecondaryToolbar.Items[1].Visible = true;
					SecondaryToolbar.Items[2].Visible = true;
					SecondaryToolbar.Items[3].Visible = false;
					break;
			}
			m_handles.Paint(g, text);
			// Sets m_selection to the hovered element before the buttons are placed.
			UpdateInternalToolStripLayoutBounds();
			if (SecondaryToolbar != null && m_btn_visible && !m_editing_text)
			{
				Point p = GetCursorPosition();
				// While a dialog or menu is open, the toolbar is not moved back beside the
				// element.
				if (!m_inUI)
					adjust_internaltoolstrip_position(g, r);
				// If the toolbar overlaps the main toolbar, it tries the element's top-right, then
				// bottom-left, then bottom-right corner inside the frame, and is hidden when all
				// four spots overlap.
				if (SecondaryToolbar.Bounds.IntersectsWith(MainToolbar.Bounds))
				{
					SecondaryToolbar.Position = new Point(r.Right - SecondaryToolbar.Bounds.Width, r.Location.Y);
					if (SecondaryToolbar.Bounds.IntersectsWith(MainToolbar.Bounds))
					{
						SecondaryToolbar.Position = new Point(r.Left, r.Bottom - SecondaryToolbar.Bounds.Height);
						if (SecondaryToolbar.Bounds.IntersectsWith(MainToolbar.Bounds))
						{
							SecondaryToolbar.Position = new Point(r.Right - SecondaryToolbar.Bounds.Width, r.Bottom - SecondaryToolbar.Bounds.Height);
							if (SecondaryToolbar.Bounds.IntersectsWith(MainToolbar.Bounds))
							{
								m_btn_visible = false;
							}
						}
					}
				}
				if (m_btn_visible)
				{
					if (m_isweb)
					{
						SecondaryToolbar.Paint(g, Point.Empty);
					}
					else SecondaryToolbar.PaintAtCursor(g, control);
				}
			}
		}

		/// <summary>
		/// Starts at the element's top-left and is measured there to learn its size. If it is
		/// taller than half the element, or the element is the legend, it moves outside: above when
		/// there is more room above than below, otherwise below. Example: an element from y 20 to
		/// 60 in a control 300 high leaves 20 above and 240 below, so the toolbar goes to y 60.
		/// Last, it is right-aligned with the element if it would pass the control's right edge.
		/// </summary>
		private void adjust_internaltoolstrip_position(Graphics g, Rectangle r)
		{
			SecondaryToolbar.Position = r.Location;
			SecondaryToolbar.Measure(g);
			Rectangle cr = SecondaryToolbar.Bounds;

			Size sz = control.Size;
			if(cr.Height > (r.Height / 2) || m_where == ChartElement.Legend)
			{
				int h1 = r.Top;
				int h2 = sz.Height - r.Bottom;
				if(h1 > h2)
					SecondaryToolbar.Position = new Point(cr.X, r.Top - cr.Height);
				else
					SecondaryToolbar.Position = new Point(cr.X, r.Bottom);
			}
			if(SecondaryToolbar.Position.X + cr.Width > sz.Width)
			{
				SecondaryToolbar.Position = new Point(r.Right - cr.Width, SecondaryToolbar.Position.Y);
			}
		}

		/// <summary>
		/// Unselected: clears the status text and claims nothing. While m_inUI is set every point
		/// is claimed. Points over the frame handles or a shown toolbar are claimed and only
		/// refresh the tooltip and status text; over the main toolbar the frame is dropped. Other
		/// points are mapped to an element, and the result is true only for header, footer and
		/// legend, so the chart area is framed but not claimed.
		/// </summary>
		public override bool GetHitTest(Point point)
		{
			if (!isSelected || control == null)
			{
				StatusText = "";
				return false;
			}
			if (m_inUI)
				return true;
			Point test = GetCursorPosition();
			if (m_handles.HitTest(test) || 
				(MainToolbar.Bounds.Contains(test) || m_btn_visible && SecondaryToolbar != null && SecondaryToolbar.Bounds.Contains(test)))
			{
				ToolTip.ToolTipText = GetToolTipText(test.X, test.Y);
				if (MainToolbar.Bounds.Contains(test))
				{
					m_backup_where = Rectangle.Empty;
				}
				if (Set_mouseover(test.X, test.Y))
					InvalidateNotFireChanged();
				return true;
			}

			m_where = Get_where(test.X, test.Y);
			Rectangle backup_where = Rectangle.Empty;
			bool mouseover = false;
			switch (m_where)
			{
				case ChartElement.Header:
					backup_where = control.Header.Label.Bounds;
					mouseover = true;
					break;
				case ChartElement.Footer:
					backup_where = control.Footer.Label.Bounds;
					mouseover = true;
					break;
				case ChartElement.Legend:
					backup_where = control.Legend.Bounds;
					mouseover = true;
					break;
				case ChartElement.ChartArea:
					backup_where = control.ChartArea.Bounds;
					break;
				case ChartElement.None:
				default:
					backup_where = Rectangle.Empty;
					break;
			}
			bool invalid = false;
			// A change of element hides the secondary toolbar and restarts the timer, whose
			// interval is PopupTime from Initialize; the frame is then repainted at the new
			// bounds.
			if (backup_where != this.m_backup_where)
			{
				m_timer.Stop();
				m_btn_visible = false;
				m_timer.Start();
				m_backup_where = backup_where;
				invalid = true;
			}
			ToolTip.ToolTipText = GetToolTipText(test.X, test.Y);
			if (Set_mouseover(test.X, test.Y))
				invalid = true;
			if (invalid)
				InvalidateNotFireChanged();
			return mouseover;
		}

		/// <summary>
		/// Returns true only when the status text changes, so callers repaint only then. Over the
		/// secondary toolbar the text is just the element name; elsewhere the text elements add the
		/// click-to-edit hint. None gives an empty string.
		/// </summary>
		private bool Set_mouseover(int x, int y)
		{
			string text = "";
			if (SecondaryToolbar.Bounds.Contains(x, y))
			{
				switch (m_where)
				{
					case ChartElement.Header:
						text = LocalizationManager.GetString("Header");
						break;
					case ChartElement.Footer:
						text = LocalizationManager.GetString("Footer");
						break;
					case ChartElement.Legend:
						text = LocalizationManager.GetString("Legend");
						break;
					case ChartElement.ChartArea:
						text = LocalizationManager.GetString("ChartArea");
						break;
				}
			}
			else
			{
				switch (m_where)
				{
					case ChartElement.Header:
						text = LocalizationManager.GetString("Header") + ": " + LocalizationManager.GetString("Click to edit text");
						break;
					case ChartElement.Footer:
						text = LocalizationManager.GetString("Footer") + ": " + LocalizationManager.GetString("Click to edit text");
						break;
					case ChartElement.Legend:
						text = LocalizationManager.GetString("Legend") + ": " + LocalizationManager.GetString("Click to edit text");
						break;
					case ChartElement.ChartArea:
						text = LocalizationManager.GetString("ChartArea");
						break;
				}
			} 
			if (text != m_statusText)
			{
				m_statusText = text;
				return true;
			}
			return false;
		}

		// return where cursor hits
		private ChartElement Get_where(int x, int y)
		{
			// Tested in a fixed order and the first visible hit wins, so a header, footer or
			// legend lying over the chart area takes precedence.
			C1Chart3D c = control;
			if (c.Header.Label.Bounds.Contains(x, y) && c.Header.Visible)
				return ChartElement.Header;
			if (c.Footer.Label.Bounds.Contains(x, y) && c.Footer.Visible)
				return ChartElement.Footer;
			if (c.Legend.Bounds.Contains(x, y) && c.Legend.Visible)
				return ChartElement.Legend;
			if (c.ChartArea.Bounds.Contains(x, y) && c.ChartArea.Visible)
				return ChartElement.ChartArea;
			return ChartElement.None;
		}
		// notify controls changed
		private void NotifyChanges()
		{
			// Only the designer is told; at runtime an edit just repaints the chart.
			if (m_designer != null)
				m_designer.NotifyChanges();
		}
		// Get Which Control be Clicked
		private void UpdateInternalToolStripLayoutBounds()
		{
			// With None, m_selection stays null.
			m_selection = null;
			C1.Win.C1ChartBase.baseChart f;
			switch (m_where)
			{
				case ChartElement.Header:
					f = control;
					m_selection = f.Header;
					break;
				case ChartElement.Footer:
					f = control;
					m_selection = f.Footer;
					break;
				case ChartElement.Legend:
					f = control;
					m_selection = f.Legend;
					break;
				case ChartElement.ChartArea:
					m_selection = control.ChartArea;
					break;
			}
		}

		/// <summary>
		/// Opens the text editor over the element's screen bounds with its current text and font.
		/// m_editing_text keeps both toolbars from being drawn until EditTextDlgClose runs, and the
		/// invalidate repaints the chart without them.
		/// </summary>
		private void showEditTextForm(baseChartRect r, System.Drawing.Point p)
		{
			m_btn_visible = false;
			m_inUI = true;
			TextEditForm dlg = new TextEditForm();
			dlg.TextContent = r.Text;
			dlg.TextFont = r.ChartStyle.Font;
			m_crect = r;
			Rectangle rc = r.Bounds;
			rc = RectangleToScreen(rc);
			dlg.Location = rc.Location;
			dlg.Size = rc.Size;
			dlg.Closing += new System.ComponentModel.CancelEventHandler(this.EditTextDlgClose);
			m_editing_text = true;
			InvalidateNotFireChanged();
			dlg.ApplyToolWindowStyle();
		}
		/// <summary>
		/// Writes the text back and notifies the designer only when it differs; once the form and
		/// the target are known, the editing state is cleared either way.
		/// </summary>
		private void EditTextDlgClose(object sender, CancelEventArgs e)
		{
			TextEditForm dlg = sender as TextEditForm;
			if (dlg != null && m_crect != null)
			{
				bool change = false;
				if (m_crect.Text != dlg.TextContent)
				{
					m_crect.Text = dlg.TextContent;
					change = true;
				}
				m_crect = null;
				m_inUI = false;
				m_editing_text = false;
				if (change)
					NotifyChanges();
			}
		}
	}
}
