/*
 * Customizes the designer's collection dialog so a chart's items can be edited but not added or
 * removed. Both editor classes build the standard form, find its child controls by name, hide the
 * add and remove buttons and hook the OK and Cancel buttons. EditValue wraps the dialog: it saves
 * the chart as a string and keeps its background image before showing the dialog. Afterward it
 * restores the image and, for a web chart, reloads whatever string the OK or Cancel handler left
 * in m_savedChart. The first class keeps the reorder buttons and routes their clicks to
 * overridable hooks, while the second hides them.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.Reflection;

namespace C1.Win.C1ChartBase
{
	public class c1ReadOnlyCollectionEditor :CollectionEditor
	{
		protected internal Control m_upButton;
		protected internal Control m_downButton;
		protected internal PropertyGrid m_propGrid;
		protected internal Form	m_form;
		protected   baseChart	m_chart;
		/// <summary>
		/// Holds the chart as it was serialized when the dialog opened. Cancel reloads it and
		/// empties it, and OK overwrites it with the edited state for a web chart. An empty string
		/// means there is nothing left to reload.
		/// </summary>
		protected	string		m_savedChart = string.Empty;

		public c1ReadOnlyCollectionEditor(System.Type type) : base(type)
		{
		}

		/// <summary>
		/// Returns the dialog caption; null keeps the caption the base form set.
		/// </summary>
		protected virtual string getFormCaption()
		{
			return null;
		}

		protected virtual void OnUpButtonClick(object sender, EventArgs e)
		{}
		protected virtual void OnDownButtonClick(object sender, EventArgs e)
		{}

		/// <summary>
		/// While the grid shows an object, any change that disables either reorder button is
		/// undone. Setting Enabled to true raises this handler again, but the checks then find both
		/// buttons enabled and stop.
		/// </summary>
		protected virtual void OnEnabledChanged(object sender, EventArgs e)
		{
			if(null == GetCurrentObject())
				return;
			if(!m_upButton.Enabled)
				m_upButton.Enabled = true;
			if(!m_downButton.Enabled)
				m_downButton.Enabled = true;	
		}

		/// <summary>
		/// Returns the object shown in the property grid, or null before the form is built or when
		/// nothing is selected.
		/// </summary>
		protected object GetCurrentObject()
		{
			object ret = null;
			if(null != m_propGrid)
				ret = m_propGrid.SelectedObject;
			return ret;
		}

		// create and customize CollectionForm
		protected override CollectionForm CreateCollectionForm()
		{
			CollectionForm cf = base.CreateCollectionForm();
			string frmCaption = getFormCaption();
			if(null != frmCaption)
				cf.Text = frmCaption;

			// Each control is located by name anywhere among the form's nested children, and a
			// step whose name is not found is skipped.
			Control[] ctrls = cf.Controls.Find("addButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Visible = false;

			ctrls = cf.Controls.Find("removeButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Visible = false;

			// The reorder buttons are stored so the selection and enabled handlers can switch them
			// on and off.
			ctrls = cf.Controls.Find("upButton", true);
			if(ctrls.Length > 0)
			{
				m_upButton = ctrls[0];
				ctrls[0].EnabledChanged += new EventHandler(OnEnabledChanged);
				ctrls[0].Click += new EventHandler(OnUpButtonClick);
			}

			ctrls = cf.Controls.Find("downButton", true);
			if(ctrls.Length > 0)
			{
				m_downButton = ctrls[0];
				ctrls[0].EnabledChanged += new EventHandler(OnEnabledChanged);
				ctrls[0].Click += new EventHandler(OnDownButtonClick);
			}

			ctrls = cf.Controls.Find("propertyBrowser", true);
			if(ctrls.Length > 0)
			{
				m_propGrid = (PropertyGrid)ctrls[0];
				m_propGrid.HelpVisible = true;
				m_propGrid.SelectedObjectsChanged += new EventHandler(OnSelectedObjectsChanged);
			}
			
			ctrls = cf.Controls.Find("cancelButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Click += new EventHandler(OnCancelButtonClick);

			ctrls = cf.Controls.Find("okButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Click += new EventHandler(OnOkButtonClick);

			return cf;
		}

		/// <summary>
		/// Cancel reloads the snapshot taken in EditValue and then clears it, so EditValue's web
		/// branch finds an empty string and does not reload a second time.
		/// </summary>
		protected virtual void OnCancelButtonClick(object sender, EventArgs e)
		{
			if(null != m_chart)
			{
				if(0 < m_savedChart.Length)
				{
					m_chart.LoadChartFromString(m_savedChart);
					m_savedChart = string.Empty;
				}
			}
		}

		/// <summary>
		/// For a web chart, OK replaces the snapshot with the edited state, and EditValue reloads
		/// that state after the dialog closes.
		/// </summary>
		protected virtual void OnOkButtonClick(object sender, EventArgs e)
		{
			if(null != m_chart)
			{
				if(m_chart.m_isWeb)
					m_savedChart = m_chart.SaveChartToString();
			}
		}

		/// <summary>
		/// For a desktop chart, DesignEditLevel goes from 0 to 1 while the dialog is open and back
		/// to 0 afterward. A web chart's level is left unchanged, and the chart is instead reloaded
		/// from m_savedChart.
		/// </summary>
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			System.Drawing.Image bkImg = null;

			if(null != m_chart)
			{
				m_savedChart = m_chart.SaveChartToString();
				bkImg = m_chart.BackgroundImage;
				if(!m_chart.m_isWeb)
					m_chart.DesignEditLevel++;
			}

			object ret = base.EditValue(context, provider, value);

			if(null != m_chart)
			{
				// If editing replaced the background image, the one captured before the dialog is
				// put back.
				if(bkImg != m_chart.BackgroundImage)
					m_chart.BackgroundImage = bkImg;

				if(m_chart.m_isWeb)
				{
					if(0 < m_savedChart.Length)
					{
						m_chart.LoadChartFromString(m_savedChart);
						m_savedChart = string.Empty;
						return ret;
					}
				} else
					m_chart.DesignEditLevel--;
			}

			return ret;
		}

		/// <summary>
		/// Together with the hidden add and remove buttons, returning false here and null from
		/// CreateInstance keeps the collection's item count fixed.
		/// </summary>
		protected override bool CanRemoveInstance(object obj)
		{
			return false;
		}

		/// <summary>
		/// The reorder buttons are enabled exactly when the grid has a selected object.
		/// </summary>
		protected virtual void OnSelectedObjectsChanged(object sender, EventArgs e)
		{
			object o = GetCurrentObject();
			bool enabled = o != null;
			if(null != m_upButton)
				m_upButton.Enabled = enabled;
			if(null != m_downButton )
				m_downButton.Enabled = enabled;
		}

		protected override object CreateInstance(Type type)
		{
			return null;
		}
	}

	/// <summary>
	/// Follows the same snapshot and restore flow as the class above, but hides the reorder buttons
	/// so the items keep the order the collection gives them.
	/// </summary>
	public class c1PreorderedReadOnlyCollectionEditor :CollectionEditor
	{
		protected internal PropertyGrid m_propGrid;
		protected   baseChart	m_chart;
		protected	string		m_savedChart = string.Empty;

		public c1PreorderedReadOnlyCollectionEditor(System.Type type) : base(type)
		{
		}

		protected virtual string getFormCaption()
		{
			return null;
		}


		// create and customize CollectionForm
		protected override CollectionForm CreateCollectionForm()
		{
			CollectionForm cf = base.CreateCollectionForm();
			string frmCaption = getFormCaption();
			if(null != frmCaption)
				cf.Text = frmCaption;

			Control[] ctrls = cf.Controls.Find("addButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Visible = false;

			ctrls = cf.Controls.Find("removeButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Visible = false;

			ctrls = cf.Controls.Find("upButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Visible = false;

			ctrls = cf.Controls.Find("downButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Visible = false;

			ctrls = cf.Controls.Find("propertyBrowser", true);
			if(ctrls.Length > 0)
				((PropertyGrid)ctrls[0]).HelpVisible = true;

			ctrls = cf.Controls.Find("cancelButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Click += new EventHandler(OnCancelButtonClick);
			
			ctrls = cf.Controls.Find("okButton", true);
			if(ctrls.Length > 0)
				ctrls[0].Click += new EventHandler(OnOkButtonClick);

			return cf;
		}

		protected virtual void OnCancelButtonClick(object sender, EventArgs e)
		{
			if(null != m_chart)
			{
				if(0 < m_savedChart.Length)
				{
					m_chart.LoadChartFromString(m_savedChart);
					m_savedChart = string.Empty;
				}
			}
		}

		protected virtual void OnOkButtonClick(object sender, EventArgs e)
		{
			if(null != m_chart)
			{
				if(m_chart.m_isWeb)
					m_savedChart = m_chart.SaveChartToString();
			}
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			System.Drawing.Image bkImg = null;

			if(null != m_chart)
			{
				m_savedChart = m_chart.SaveChartToString();
				bkImg = m_chart.BackgroundImage;
				if(!m_chart.m_isWeb)
					m_chart.DesignEditLevel++;
			}

			object ret = base.EditValue(context, provider, value);

			if(null != m_chart)
			{
				if(bkImg != m_chart.BackgroundImage)
					m_chart.BackgroundImage = bkImg;

				if(m_chart.m_isWeb)
				{
					if(0 < m_savedChart.Length)
					{
						m_chart.LoadChartFromString(m_savedChart);
						m_savedChart = string.Empty;
						return ret;
					}
				} else
					m_chart.DesignEditLevel--;
			}

			return ret;
		}

		/// <summary>
		/// Sets a public Expanded property to false through reflection when the item's type has
		/// one. Any exception from the lookup or the set is swallowed, so an item that cannot be
		/// collapsed stays as it is.
		/// </summary>
		internal static void CollapseItem(object item)
		{
			try
			{
				PropertyInfo property = item.GetType().GetProperty("Expanded");
				if (property != null)
				{
					property.SetValue(item, false, null);
				}
			}
			catch
			{
			}
		}
	
		protected override bool CanRemoveInstance(object obj)
		{
			return false;
		}

		protected override object CreateInstance(Type type)
		{
			return null;
		}
	}
}
