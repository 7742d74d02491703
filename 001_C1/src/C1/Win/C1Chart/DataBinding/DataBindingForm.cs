/*
 * Shows the caller's data sources in a combo box, with a DataBindingEditor for the chart below it.
 * Selecting a source fills the editor's field list. OK assigns that source to the chart, and
 * Cancel restores the chart layout and data source that were saved when the form was built. The
 * constructor must fill the source list before handing the chart to the editor and must take its
 * snapshot last.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace C1.Win.C1Chart.DataBinding
{
	///<summary>
	///Defines methods, properties, and events for the DataBindingForm class.
	///Use this class to provide for UI design time editing of chart
	///object series data binding (in VS .Net sense).
	///</summary>
	public class DataBindingForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ComboBox cbDataSource;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.ComponentModel.Container components;
		private C1Chart ch;
		private string startup;
		private object ds;
		private object[] dss;
		private System.Data.DataTable dt = new System.Data.DataTable();
		private DataBindingEditor deDataBindingEditor;
		private System.Windows.Forms.Panel panel1;

		///<summary>
		///Selected data source object.
		///</summary>
		private object SelectedDataSource
		{
			get
			{
				// Combo items are added one per array element in the same order, so the combo
				// index is also the index into dss; no selection (-1) yields null.
				int i = cbDataSource.SelectedIndex;
				if (i >= 0)
					return dss[i];
				else return null;
			}
		}

		///<summary>
		///Available data sources.
		///</summary>
		private object[] DataSources
		{
			get
			{
				return this.dss;
			}
			set
			{
				if (this.dss != value)
				{
					this.dss = value;
					cbDataSource.Items.Clear();
					if (this.dss != null)
					{
						int ln = dss.Length;
						int s = -1;
						for (int i = 0; i < ln; i++)
						{
							if (this.dss[i] == null)
								cbDataSource.Items.Add("(null)");
							else
								cbDataSource.Items.Add(this.dss[i]);

							// Selects the chart's current source, or leaves nothing selected (-1)
							// if it is not in the list. Changing SelectedIndex raises
							// cbDataSource_SelectedIndexChanged, which fills the editor's field
							// list.
							if ((ch != null) && (ch.DataSource == this.dss[i]))
								s = i;
						}
						cbDataSource.SelectedIndex = s;
					}
				}
			}
		}

		///<summary>
		///Constructor. Sets up the data source list and the binding editor for the chart.
		///</summary>
		///<param name="chart">Host chart object.</param>
		///<param name="dataSources">Designer-supplied data sources collection.</param>
		public DataBindingForm(C1Chart chart, object[] dataSources)
		{
			InitializeComponent();

			if (chart == null)
				throw new System.ArgumentNullException();

			ch = chart;

			// With no sources supplied, a chart that has a source gets the list {null, source}, so
			// "(null)" stays available for unbinding; otherwise the list is a single "(null)"
			// entry.
			if ((dataSources == null) || (dataSources.Length == 0))
				if (ch.DataSource != null)
					dataSources = new object[2] {null, ch.DataSource};
				else
					dataSources = new object[1];
			DataSources = dataSources;

			// The editor builds its series tree only when given a chart. Any field list pushed
			// during the selection change above was stored while the editor's chart was still
			// null.
			deDataBindingEditor.Chart = ch;

			LocalizationManager.ApplyLocalization(this, components);
			
			// Snapshot is taken after all setup so Cancel reloads exactly this state.
			startup = ch.SaveChartToString();
			ds = ch.DataSource;
		}

		///<summary>
		///Dispose impl.
		///</summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.cbDataSource = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.deDataBindingEditor = new DataBindingEditor();
			this.panel1 = new System.Windows.Forms.Panel();
			this.SuspendLayout();
			// 
			// cbDataSource
			// 
			this.cbDataSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbDataSource.Location = new System.Drawing.Point(120, 8);
			this.cbDataSource.Name = "cbDataSource";
			this.cbDataSource.Size = new System.Drawing.Size(184, 21);
			this.cbDataSource.TabIndex = 0;
			this.cbDataSource.SelectedIndexChanged += new System.EventHandler(this.cbDataSource_SelectedIndexChanged);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(104, 21);
			this.label1.TabIndex = 2;
			this.label1.Text = "Select data source:";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnOK
			// 
			this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOK.Location = new System.Drawing.Point(328, 344);
			this.btnOK.Name = "btnOK";			
			this.btnOK.TabIndex = 5;
			this.btnOK.Text = "Ok";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(432, 344);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 6;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// deDataBindingEditor
			// 
			this.deDataBindingEditor.Chart = null;
			this.deDataBindingEditor.Location = new System.Drawing.Point(0, 32);
			this.deDataBindingEditor.Name = "dataBindingEditor1";
			this.deDataBindingEditor.Size = new System.Drawing.Size(512, 296);
			this.deDataBindingEditor.TabIndex = 9;
			// 
			// panel1
			//									  
			this.panel1.BackColor = System.Drawing.SystemColors.ControlDark;
			this.panel1.Location = new System.Drawing.Point(8, 328);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(496, 4);
			this.panel1.TabIndex = 10;	
			// 
			// DataBindingForm
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(514, 376);
			this.ControlBox = false;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																																	this.panel1,
																																	this.deDataBindingEditor,
																																	this.btnCancel,
																																	this.btnOK,
																																	this.label1,
																																	this.cbDataSource});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Name = "DataBindingForm";
			this.ShowInTaskbar = false;
			this.ShowIcon = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.Text = "C1Chart Data Binding";
			this.Load += new System.EventHandler(this.DataBindingForm_Load);
			this.ResumeLayout(false);
		}
		#endregion
		
		private bool GetDataFieldsFromController(Control control, ref string[] fields)
		{
			// A chart implementing the provider interface supplies its own field names, taking
			// precedence over DataFieldLister.
			C1.Win.C1Chart.Designer.IDataFieldProvider p = control as C1.Win.C1Chart.Designer.IDataFieldProvider;
			if (p != null)
			{
				fields = p.GetFieldNames(null);
				return true;
			}
			return false;
		}

		///<summary>
		///Update the available data members when another data source is selected.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void cbDataSource_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			object o = SelectedDataSource;
			string[] names = null;
			// Fields are looked up only for a non-null source; selecting "(null)" passes null
			// names, which empties the editor's list.
			if ((o != null) && (!GetDataFieldsFromController(ch, ref names)))
			{
				names = DataFieldLister.GetBindableColumns(ch, o);
			}
			deDataBindingEditor.SetDataMembers(names);
			return;
		}

		///<summary>
		///DataBinding window Load handling.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void DataBindingForm_Load(object sender, System.EventArgs e)
		{
		}

		///<summary>
		///Apply the selected data source to the chart.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// The flag is raised only for the duration of the assignment.
			ch.IsApplyingDataSource = true;
			ch.DataSource = SelectedDataSource;
			ch.IsApplyingDataSource = false;		
			DialogResult = DialogResult.OK;
			Close();
		}

		/// <summary>
		/// Return chart back to new state, if canceling.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// The background image and chart images are captured before LoadChartFromString and
			// put back afterwards, so the reload does not drop them; bg is reassigned only when
			// non-null.
			System.Drawing.Image bg = ch.BackgroundImage;
			System.Drawing.Image[] chimg = ChartImageState.SaveImages(ch);
			ch.DataSource = ds;
			ch.LoadChartFromString(startup);
			if (bg != null)
				ch.BackgroundImage = bg;
			ChartImageState.RestoreImages(ch, chimg);
		}

	}
}
