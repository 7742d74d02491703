/*
 * Lets the user pick a chart layout from a list and edit a chart's first chart group, its view and
 * its three axes in property grids, through the ChartTypeApplier in m_baseChartHandler. OnLoad
 * fills the list from Layouts and preselects the chart's current layout. Picking an item only
 * stores that layout in the applier, and OnClosed applies it to the chart when the dialog ends
 * with OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The chart wizard of the designer: a gallery of chart layouts, and property pages for the
	/// chart group, the view and the axes.
	/// </summary>
	public class Chart3DWizard : Form
	{
		/// <summary>
		/// Must be set before the form loads; while it is null, OnLoad fills nothing and neither
		/// picking nor closing touches a chart.
		/// </summary>
		internal ChartTypeApplier m_baseChartHandler;
		/// <summary>
		/// Index of the tab opened first; values outside the tab range keep the tab control's own
		/// selection.
		/// </summary>
		internal int m_iStart;
		private TabControl _tabs;
		private ListBox _gallery;
		private PropertyGrid _group;
		private PropertyGrid _view;
		private PropertyGrid _axes;
		/// <summary>
		/// Each entry is a set of ChartTypeApplier flags, and list item i stands for Layouts[i], so
		/// the order here is the display order. For example 12 is Meshed | Shaded (4 | 8), shown as
		/// a meshed, shaded surface.
		/// </summary>
		private static readonly int[] Layouts = new int[] { 4, 8, 12, 24, 40, 56, 152, 168, 184, 6, 10, 14, 30, 46, 62, 13, 77, 45, 173 };

		/// <summary>
		/// Creates the wizard.
		/// </summary>
		public Chart3DWizard()
		{
			Text = LocalizationManager.GetString("Chart3D Wizard");
			Size = new Size(480, 420);
			StartPosition = FormStartPosition.CenterParent;
			_tabs = new TabControl();
			_tabs.Dock = DockStyle.Fill;
			_gallery = new ListBox();
			_gallery.Dock = DockStyle.Fill;
			_group = new PropertyGrid();
			_group.Dock = DockStyle.Fill;
			_view = new PropertyGrid();
			_view.Dock = DockStyle.Fill;
			_axes = new PropertyGrid();
			_axes.Dock = DockStyle.Fill;
			AddPage(LocalizationManager.GetString("Chart type"), _gallery);
			AddPage(LocalizationManager.GetString("Chart group"), _group);
			AddPage(LocalizationManager.GetString("View"), _view);
			AddPage(LocalizationManager.GetString("Axes"), _axes);

			Button ok = new Button();
			ok.Text = LocalizationManager.GetString("OK");
			ok.DialogResult = DialogResult.OK;
			Button cancel = new Button();
			cancel.Text = LocalizationManager.GetString("Cancel");
			cancel.DialogResult = DialogResult.Cancel;
			FlowLayoutPanel buttons = new FlowLayoutPanel();
			buttons.Dock = DockStyle.Bottom;
			buttons.FlowDirection = FlowDirection.RightToLeft;
			buttons.Height = 36;
			buttons.Controls.Add(cancel);
			buttons.Controls.Add(ok);
			// The button panel is added last so it docks to the bottom first, and the tab control
			// fills the rest.
			Controls.Add(_tabs);
			Controls.Add(buttons);
			AcceptButton = ok;
			CancelButton = cancel;
			_gallery.SelectedIndexChanged += new EventHandler(OnGallerySelected);
		}

		private void AddPage(string text, Control c)
		{
			TabPage page = new TabPage(text);
			page.Controls.Add(c);
			_tabs.TabPages.Add(page);
		}

		private C1Chart3D Chart
		{
			get { return m_baseChartHandler != null ? m_baseChartHandler.Chart : null; }
		}

		/// <exclude/>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			if (m_baseChartHandler == null)
				return;
			// GetLayoutIndex clears the flags that do not fit the chart type so that the value can
			// equal an entry. With no chart, GetChartType gives 12, so that entry is preselected;
			// a layout missing from the list leaves nothing selected.
			int current = ChartTypeApplier.GetLayoutIndex(ChartTypeApplier.GetChartType(Chart));
			foreach (int layout in Layouts)
			{
				_gallery.Items.Add(m_baseChartHandler.GetString(layout));
				if (layout == current)
					_gallery.SelectedIndex = _gallery.Items.Count - 1;
			}
			if (Chart != null)
			{
				_group.SelectedObject = Chart.ChartGroups.Group0;
				_view.SelectedObject = Chart.ChartArea.View;
				_axes.SelectedObjects = new object[] { Chart.ChartArea.AxisX, Chart.ChartArea.AxisY, Chart.ChartArea.AxisZ };
			}
			if (m_iStart >= 0 && m_iStart < _tabs.TabCount)
				_tabs.SelectedIndex = m_iStart;
		}

		private void OnGallerySelected(object sender, EventArgs e)
		{
			if (_gallery.SelectedIndex >= 0 && m_baseChartHandler != null)
				m_baseChartHandler.SelectType(Layouts[_gallery.SelectedIndex]);
		}

		/// <exclude/>
		protected override void OnClosed(EventArgs e)
		{
			// The property grids change the chart objects as they are edited; only the gallery
			// layout waits for OK.
			if (DialogResult == DialogResult.OK && m_baseChartHandler != null && _gallery.SelectedIndex >= 0)
				m_baseChartHandler.Update(Chart);
			base.OnClosed(e);
		}

		internal DialogResult ShowDialogResult(IUIService service)
		{
			return service != null ? service.ShowDialog(this) : ShowDialog();
		}

		internal DialogResult ShowDialogGallery(IUIService service)
		{
			m_iStart = 1;
			return ShowDialogResult(service);
		}
	}
}
