using System;
using System.Data;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.ComponentModel;

namespace C1.Win.C1Chart.DataBinding
{
	///<summary>
	///Defines methods, properties, and events for the DataBindingEditor class.
	///Use this class to provide for singular UI design time editing of chart
	///object series data binding (in VS .Net sense).
	///</summary>
	internal class DataBindingEditor : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.TreeView tvSeries;
		private System.Windows.Forms.Label label1;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ListBox lbDataMembers;
		private System.Windows.Forms.Button btnBind;
		private System.Windows.Forms.Button btnUnbind;
		private System.Windows.Forms.LinkLabel llDataMembersFilter;
		private System.Windows.Forms.LinkLabel llDataSeriesFilter;
		private C1Chart ch;
		private string[] dm;
		private System.Windows.Forms.Button btnAddSeries;
		private System.Windows.Forms.Button btnRemoveSeries;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.ImageList imageList1;

		///<summary>
		///Data Member filtering mode when only unbound data members are shown/hidden.
		///</summary>
		private bool m_filterDataMembersUnbound = true;
		/// <summary>
		/// Relabels the link and refilters the list only when the value changes. False hides
		/// members already bound to a visible array.
		/// </summary>
		private bool filterDataMembersUnbound
		{
			get { return m_filterDataMembersUnbound; }
			set
			{
				if (m_filterDataMembersUnbound != value)
				{
					m_filterDataMembersUnbound = value;
					if (m_filterDataMembersUnbound == false)
						llDataMembersFilter.Text = LocalizationManager.GetString("Show All");
					else
						llDataMembersFilter.Text = LocalizationManager.GetString("Show Unbound");
					UpdateDataMembers();
				}
			}
		}

		///<summary>
		///Associated C1Chart.
		///</summary>
		public C1Chart Chart
		{
			get { return ch; }
			set
			{
				if (ch != value)
				{
					ch = value;
					UpdateChart();
				}
			}
		}

		///<summary>
		///Public method for setting available data members. 
		///</summary>
		///<param name="aDataMembers">String array with Data Members.</param>
		public void SetDataMembers(string[] aDataMembers)
		{
			// The full list is kept so UpdateDataMembers can restore members it has hidden.
			dm = aDataMembers;
			lbDataMembers.Items.Clear();
			if ((aDataMembers != null) && (aDataMembers.Length > 0))
			{
				for (int i = 0; i < aDataMembers.Length; i++)
					lbDataMembers.Items.Add(aDataMembers[i]);
			}
			if (ch != null)
			{
				ch.InvalidateColumnNames();
				UpdateChart();
			}
		}

		///<summary>
		///Changes node text and images: bound node is a node with text bound to Data Member.
		///New image indexes are added so the nodes look bound.
		///</summary>
		///<param name="n">Node to update.</param>
		private void CheckBoundNode(TreeNode n)
		{
			if (n.Tag is ChartDataArray)
			{
				string nn = "";
				// Y1, Y2 and Y3 are tested before Y because a bound label such as "Y2: Price" also
				// starts with "Y". The prefix is read back from the current text, so a bound label
				// is reduced to its letter before the field is appended again.
				if (n.Text.StartsWith("X")) nn = "X";
				else if (n.Text.StartsWith("Y1")) nn = "Y1";
				else if (n.Text.StartsWith("Y2")) nn = "Y2";
				else if (n.Text.StartsWith("Y3")) nn = "Y3";
				else if (n.Text.StartsWith("Y")) nn = "Y";

				// An empty DataField means unbound.
				if (((ChartDataArray)n.Tag).DataField.Length > 0)
				{
					n.Text = String.Format("{0}: {1}", nn, ((ChartDataArray)n.Tag).DataField);
					// Images come in pairs, odd for normal and even for selected: 7/6 bound array,
					// 5/4 unbound array, 3/2 series, 1/0 group.
					n.ImageIndex = 7;
					n.SelectedImageIndex = 6;
				}
				else
				{
					n.Text = nn;
					n.ImageIndex = 5;
					n.SelectedImageIndex = 4;
				}
			}
		}

		///<summary>
		///Initial editor population.
		///</summary>
		private void UpdateChart()
		{
			// The tree is cleared before the null check, so a null chart leaves it empty. Every
			// rebuild discards the selection; callers reselect by node text.
			tvSeries.Nodes.Clear();
			if (ch == null) 
				return;

			tvSeries.BeginUpdate();
			foreach (ChartGroup cg in ch.ChartGroups.ChartGroupsCollection)
			{
				TreeNode cgn = tvSeries.Nodes.Add(cg.Name);
				cgn.Tag = cg;
				cgn.ImageIndex = 1;
				cgn.SelectedImageIndex = 0;

				// True when the filter link offers "Show Basic Data", meaning Y1, Y2 and Y3 are
				// currently shown and must be rebuilt with the rest of the tree. The test compares
				// localized text, so the link label and this string must come from the same key.
				bool basicData = LocalizationManager.GetString("Show Extended Data") != llDataSeriesFilter.Text;
				foreach (ChartDataSeries cds in cg.ChartData.SeriesList)
				{
					TreeNode sn = cgn.Nodes.Add(cds.Label);
					sn.Tag = cds;
					sn.ImageIndex = 3;
					sn.SelectedImageIndex = 2;

					TreeNode tn = sn.Nodes.Add("X");
					tn.Tag = cds.X;
					CheckBoundNode(tn);

					tn = sn.Nodes.Add("Y");
					tn.Tag = cds.Y;
					CheckBoundNode(tn);

					if (basicData)
					{
						tn = sn.Nodes.Add("Y1");
						tn.Tag = cds.Y1;
						CheckBoundNode(tn);
						tn = sn.Nodes.Add("Y2");
						tn.Tag = cds.Y2;
						CheckBoundNode(tn);
						tn = sn.Nodes.Add("Y3");
						tn.Tag = cds.Y3;
						CheckBoundNode(tn);
					}
				}
			}
			tvSeries.ExpandAll();
			tvSeries.EndUpdate();
		}

		/// <summary>
		///Update editor buttons state.
		/// </summary>
		private void UpdateState()
		{
			TreeNode n = tvSeries.SelectedNode;
			// With no selection, every button keeps its previous state.
			if (n != null)
			{
				if (n.Tag is ChartDataArray)
				{
					ChartDataArray ca = (ChartDataArray)n.Tag;
					// Bind needs an unbound array and a selected member, so a bound array must be
					// unbound first here, while a drop replaces the field directly.
					btnBind.Enabled = ((ca.DataField.Length == 0) && (lbDataMembers.SelectedIndex >= 0));
					btnUnbind.Enabled = (ca.DataField.Length > 0);
					btnAddSeries.Enabled = false;
					btnRemoveSeries.Enabled = false;
				}
				else
				{
					btnAddSeries.Enabled = (n.Tag is ChartGroup) || (n.Tag is ChartDataSeries);
					btnRemoveSeries.Enabled = (n.Tag is ChartDataSeries);
				}
			}
		}

		///<summary>
		///Collects the nodes of desired type in Chart Data Series editor.
		///</summary>
		///<param name="n">Node type to collect.</param>
		///<returns>Array of nodes.</returns>
		private TreeNode[] GetNodes(Type n)
		{
			ArrayList al = new ArrayList();
			CollectNodes(n, al, this.tvSeries.Nodes);
			return (TreeNode[])al.ToArray(typeof(TreeNode));
		}

		///<summary>
		///Editor constructor.
		///</summary>
		public DataBindingEditor()
		{
			InitializeComponent();
			// The node image indexes used in this class refer to this list.
			tvSeries.ImageList = imageList1;
			LocalizationManager.ApplyLocalization(this, components);
		}

		///<summary>
		///Dispose impl.
		///</summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DataBindingEditor));
			this.tvSeries = new System.Windows.Forms.TreeView();
			this.label1 = new System.Windows.Forms.Label();
			this.lbDataMembers = new System.Windows.Forms.ListBox();
			this.label2 = new System.Windows.Forms.Label();
			this.btnBind = new System.Windows.Forms.Button();
			this.btnUnbind = new System.Windows.Forms.Button();
			this.llDataMembersFilter = new System.Windows.Forms.LinkLabel();
			this.llDataSeriesFilter = new System.Windows.Forms.LinkLabel();
			this.btnAddSeries = new System.Windows.Forms.Button();
			this.btnRemoveSeries = new System.Windows.Forms.Button();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.SuspendLayout();
			// 
			// tvSeries
			// 
			this.tvSeries.AllowDrop = true;
			this.tvSeries.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Bottom);
			this.tvSeries.HideSelection = false;
			this.tvSeries.ImageIndex = -1;
			this.tvSeries.Location = new System.Drawing.Point(8, 28);
			this.tvSeries.Name = "tvSeries";
			this.tvSeries.SelectedImageIndex = -1;
			this.tvSeries.Size = new System.Drawing.Size(248, 224);
			this.tvSeries.TabIndex = 0;
			this.tvSeries.DragOver += new System.Windows.Forms.DragEventHandler(tvSeries_DragOver);
			this.tvSeries.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(tvSeries_AfterSelect);
			this.tvSeries.DragEnter += new System.Windows.Forms.DragEventHandler(tvSeries_DragEnter);
			this.tvSeries.DragDrop += new System.Windows.Forms.DragEventHandler(tvSeries_DragDrop);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(100, 20);
			this.label1.TabIndex = 1;
			this.label1.Text = "Data Series:";
			// 
			// lbDataMembers
			// 
			this.lbDataMembers.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Bottom);
			this.lbDataMembers.HorizontalScrollbar = true;
			this.lbDataMembers.IntegralHeight = false;
			this.lbDataMembers.Location = new System.Drawing.Point(328, 28);
			this.lbDataMembers.Name = "lbDataMembers";
			this.lbDataMembers.Size = new System.Drawing.Size(144, 224);
			this.lbDataMembers.TabIndex = 2;
			this.lbDataMembers.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lbDataMembers_MouseDown);
			this.lbDataMembers.SelectedIndexChanged += new System.EventHandler(this.lbDataMembers_SelectedIndexChanged);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(328, 8);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(160, 20);
			this.label2.TabIndex = 3;
			this.label2.Text = "Available Data Members:";
			// 
			// btnBind
			// 
			this.btnBind.Enabled = false;
			this.btnBind.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnBind.Location = new System.Drawing.Point(264, 48);
			this.btnBind.Name = "btnBind";
			this.btnBind.Size = new System.Drawing.Size(56, 23);
			this.btnBind.TabIndex = 4;
			this.btnBind.Text = "Bind";
			this.btnBind.Click += new System.EventHandler(this.btnBind_Click);
			// 
			// btnUnbind
			// 
			this.btnUnbind.Enabled = false;
			this.btnUnbind.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnUnbind.Location = new System.Drawing.Point(264, 80);
			this.btnUnbind.Name = "btnUnbind";
			this.btnUnbind.Size = new System.Drawing.Size(56, 23);
			this.btnUnbind.TabIndex = 5;
			this.btnUnbind.Text = "Unbind";
			this.btnUnbind.Click += new System.EventHandler(this.btnUnbind_Click);
			// 
			// llDataMembersFilter
			// 
			this.llDataMembersFilter.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | AnchorStyles.Left);
			this.llDataMembersFilter.Location = new System.Drawing.Point(328, 256);
			this.llDataMembersFilter.Name = "llDataMembersFilter";
			this.llDataMembersFilter.Size = new System.Drawing.Size(150, 20);
			this.llDataMembersFilter.TabIndex = 7;
			this.llDataMembersFilter.TabStop = true;
			this.llDataMembersFilter.Text = "Show Unbound";
			this.llDataMembersFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.llDataMembersFilter.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.llDataMembersFilter_LinkClicked);
			// 
			// llDataSeriesFilter
			// 
			this.llDataSeriesFilter.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | AnchorStyles.Left);
			this.llDataSeriesFilter.Location = new System.Drawing.Point(8, 256);
			this.llDataSeriesFilter.Name = "llDataSeriesFilter";
			this.llDataSeriesFilter.Size = new System.Drawing.Size(150, 20);
			this.llDataSeriesFilter.TabIndex = 8;
			this.llDataSeriesFilter.TabStop = true;
			this.llDataSeriesFilter.Text = "Show Extended Data";
			this.llDataSeriesFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.llDataSeriesFilter.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.llDataSeriesFilter_LinkClicked);
			// 
			// btnAddSeries
			// 
			this.btnAddSeries.Location = new System.Drawing.Point(264, 144);
			this.btnAddSeries.Name = "btnAddSeries";
			this.btnAddSeries.Size = new System.Drawing.Size(56, 23);
			this.btnAddSeries.TabIndex = 9;
			this.btnAddSeries.Text = "Add";
			this.btnAddSeries.Click += new System.EventHandler(this.btnAddSeries_Click);
			// 
			// btnRemoveSeries
			// 
			this.btnRemoveSeries.Location = new System.Drawing.Point(264, 176);
			this.btnRemoveSeries.Name = "btnRemoveSeries";
			this.btnRemoveSeries.Size = new System.Drawing.Size(56, 23);
			this.btnRemoveSeries.TabIndex = 10;
			this.btnRemoveSeries.Text = "Remove";
			this.btnRemoveSeries.Click += new System.EventHandler(this.btnRemoveSeries_Click);
			// 
			// label3
			// 
			this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label3.Location = new System.Drawing.Point(262, 32);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(60, 16);
			this.label3.TabIndex = 11;
			this.label3.Text = "Fields";
			this.label3.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// label4
			// 
			this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label4.Location = new System.Drawing.Point(262, 128);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(60, 16);
			this.label4.TabIndex = 12;
			this.label4.Text = "Series";
			this.label4.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			//
			// imageList1
			//			
			this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.White;			
			// 
			// DataBindingEditor
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																																	this.label4,
																																	this.label3,
																																	this.btnRemoveSeries,
																																	this.btnAddSeries,
																																	this.llDataSeriesFilter,
																																	this.llDataMembersFilter,
																																	this.btnUnbind,
																																	this.btnBind,
																																	this.label2,
																																	this.lbDataMembers,
																																	this.label1,
																																	this.tvSeries});
			this.Name = "DataBindingEditor";
			this.Size = new System.Drawing.Size(480, 288);
			this.ResumeLayout(false);

		}
		#endregion

		///<summary>
		///Bind data to selected node. Call Bind if btnBind is clicked.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void btnBind_Click(object sender, System.EventArgs e)
		{
			TreeNode n = tvSeries.SelectedNode;
			if (n != null)
			{
				if (n.Tag is ChartDataArray)
				{
					ChartDataArray ca = (ChartDataArray)n.Tag;
					if (lbDataMembers.SelectedIndex >= 0)
					{
						ca.DataField = (string)lbDataMembers.Items[lbDataMembers.SelectedIndex];
						CheckBoundNode(n);
						UpdateState();
						// When the filter hides bound members, the list must be refiltered after
						// every binding change.
						if (!filterDataMembersUnbound)
							UpdateDataMembers();
					}
				}
			}
			
		}

		///<summary>
		///Update total state of editor (like enable buttons, update list
		///member lists and so) when tree node is selected.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void tvSeries_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			UpdateState();
		}

		private void lbDataMembers_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			UpdateState();
		}

		///<summary>
		///Handle DragDrop event.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void tvSeries_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// Drag coordinates are in screen space and must be converted before hit-testing the
			// tree.
			Point p = new Point(e.X, e.Y);
			p = tvSeries.PointToClient(p);
			TreeNode n = tvSeries.GetNodeAt(p.X,p.Y);
			if (n != null)
			{
				// Only array nodes accept a drop, and the dropped text replaces any existing field
				// without an unbind step.
				if (n.Tag is ChartDataArray)
				{
					((ChartDataArray)n.Tag).DataField = e.Data.GetData(DataFormats.Text).ToString();
					CheckBoundNode(n);
					UpdateState();
				}
			}
		}

		///<summary>
		///DragOver implementation - call Tree, handling DragOver.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void tvSeries_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// DragEnter always allows Move; this narrows it to text held over an array node, so
			// drops anywhere else are refused.
			if (e.Data.GetDataPresent(DataFormats.Text) == true)
			{
				Point p = new Point(e.X, e.Y);
				p = tvSeries.PointToClient(p);
				TreeNode n = tvSeries.GetNodeAt(p.X,p.Y);
				if ((n != null) && (n.Tag is ChartDataArray))
				{
					e.Effect = DragDropEffects.Move;
					return;
				}
			}
			e.Effect = DragDropEffects.None;
		}

		///<summary>
		///DragEnter impl.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void tvSeries_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			e.Effect = DragDropEffects.Move;
		}

		///<summary>
		///Allow column drag from databinding listbox.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void lbDataMembers_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			UpdateState();
			if (lbDataMembers.SelectedIndex >= 0)
			{
				string s = lbDataMembers.Items[lbDataMembers.SelectedIndex].ToString();
				// DoDragDrop blocks until the drag ends; the payload is the member's display text.
				lbDataMembers.DoDragDrop(s,DragDropEffects.Move);
			}
		}


		private void llDataSeriesFilter_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			string extendedDataText = LocalizationManager.GetString("Show Extended Data");
			if (llDataSeriesFilter.Text == extendedDataText)
			{
				llDataSeriesFilter.Text = LocalizationManager.GetString("Show Basic Data");
				ShowComplexDataSeries(true);
			}
			else
			{
				llDataSeriesFilter.Text = extendedDataText;
				ShowComplexDataSeries(false);
			}
			// Refiltering is needed because only arrays with visible nodes count as bound, so
			// hiding Y1 to Y3 returns their fields to the list.
			UpdateDataMembers();
		}

		///<summary>
		///Switch data members list mode: hide or show bound data members.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void llDataMembersFilter_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			filterDataMembersUnbound = !filterDataMembersUnbound;
		}

		///<summary>
		///Unbind data member.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void btnUnbind_Click(object sender, System.EventArgs e)
		{
			TreeNode n = tvSeries.SelectedNode;
			if (n == null)
				return;
			if (n.Tag is ChartDataArray)
			{
				ChartDataArray ca = (ChartDataArray)n.Tag;
				if (ca.DataField.Length > 0)
				{
					ca.DataField = "";
					CheckBoundNode(n);
					UpdateState();
					if (!filterDataMembersUnbound)
						UpdateDataMembers();
				}
			}
		}

		///<summary>
		///Show/hide (when required) extended data of chart series.
		///</summary>
		///<param name="show"></param>
		private void ShowComplexDataSeries(bool show)
		{
			TreeNode[] tsn = GetNodes(typeof(ChartDataSeries));
			tvSeries.BeginUpdate();
			foreach(TreeNode tn in tsn)
			{
				ChartDataSeries cds = (ChartDataSeries)tn.Tag;
				if (show)
				{
					// Two children means only X and Y are present; this guard keeps Y1 to Y3 from
					// being added twice.
					if (tn.Nodes.Count == 2)
					{
						TreeNode ntn = tn.Nodes.Add("Y1");
						ntn.Tag = cds.Y1;
						CheckBoundNode(ntn);
						ntn = tn.Nodes.Add("Y2");
						ntn.Tag = cds.Y2;
						CheckBoundNode(ntn);
						ntn = tn.Nodes.Add("Y3");
						ntn.Tag = cds.Y3;
						CheckBoundNode(ntn);
					}
				}
				else
				{
					// Removes from the highest index down so the lower indexes stay valid: five
					// children lose 4, then 3, then 2, leaving X and Y.
					if (tn.Nodes.Count >= 5)
						tn.Nodes.RemoveAt(4);
					if (tn.Nodes.Count >= 4)
						tn.Nodes.RemoveAt(3);
					if (tn.Nodes.Count >= 3)
						tn.Nodes.RemoveAt(2);
				}
			}
			tvSeries.EndUpdate();
		}

		///<summary>
		///Filter static Data Members listbox.
		///</summary>
		private void UpdateDataMembers()
		{
			lbDataMembers.BeginUpdate();
			// If the list differs from the data members - reset it
			if ((dm != null) && (dm.Length != lbDataMembers.Items.Count))
			{
				lbDataMembers.Items.Clear();
				lbDataMembers.Items.AddRange(dm);
			}

			// Get tree nodes with arrays
			if (!filterDataMembersUnbound)
			{
				// Each bound field removes at most one matching entry.
				foreach (TreeNode tn in GetNodes(typeof(ChartDataArray)))
				{
					ChartDataArray ca = (ChartDataArray)tn.Tag;
					// and look if the data member exists in the list box
					for (int i = 0; i < lbDataMembers.Items.Count; i++)
					{
						if ((string)lbDataMembers.Items[i] == ca.DataField)
						{
							// and remove it, since its already bound.
							lbDataMembers.Items.RemoveAt(i);
							break;
						}
					}
				}
			}
			lbDataMembers.EndUpdate();
		}

		/// <summary>
		/// Collects the nodes of desired type in Chart Data Series editor.
		/// </summary>
		/// <param name="t">Node type to collect.</param>
		/// <param name="a">Output array for collected nodes.</param>
		/// <param name="tn">input tree nodes for looking</param>
		private void CollectNodes(Type t, ArrayList a, TreeNodeCollection tn)
		{
			foreach(TreeNode n in tn)
			{
				// Exact type match; instances of derived types are not collected.
				if (n.Tag != null)
					if (n.Tag.GetType() == t)
						a.Add(n);
				if (n.Nodes.Count > 0)
					CollectNodes(t, a, n.Nodes);
			}
		}

		/// <summary>
		/// Locates the top level node with the given text.
		/// </summary>
		/// <param name="text"> text of the top level node. </param>
		/// <returns> The found node or null. </returns>
		private TreeNode GetTopLevelNode(string text)
		{
			TreeNode tn = null;
			if (text != null && text.Length > 0)
			{
				foreach (TreeNode cn in tvSeries.Nodes)
				{
					if (cn.Text == text)					
					{
						tn = cn;
						break;
					}
				}
			}
			return tn;
		}

		/// <summary>
		/// Locates the second level node with the given text in the given parent node.
		/// </summary>
		/// <param name="parent"> text of the parent node. </param>
		/// <param name="child"> text of the child node. </param>
		/// <returns> The found node or null. </returns>
		private TreeNode GetSecondLevelNode(string parent, string child)
		{
			TreeNode tn = null;
			TreeNode pn = GetTopLevelNode(parent);
			if ((pn != null) && (pn.Nodes != null))
			{
				foreach (TreeNode cn in pn.Nodes)
				{
					if (cn.Text == child)
					{
						tn = cn;
						break;
					}
				}
			}
			return tn;
		}
		
		///<summary>
		///Add new Data Series to the standard Series Collection,
		///select new series.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void btnAddSeries_Click(object sender, System.EventArgs e)
		{
			TreeNode tn = tvSeries.SelectedNode;
			// Walks up from a series or array node to its group, so Add works from anywhere below
			// a group.
			while ((tn != null) && !(tn.Tag is ChartGroup))
				tn = tn.Parent;
			if ((tn != null) && (tn.Tag is ChartGroup))
			{
				// The group name is kept because UpdateChart replaces every node; the new series
				// is found again by text, and the first match wins.
				string groupName = tn.Text;
				ChartDataSeries cds = ((ChartGroup)tn.Tag).ChartData.SeriesList.AddNewSeries();
				UpdateChart();
				tn = GetSecondLevelNode(groupName, cds.Label);
				if (tn != null)
				{
					tvSeries.Select();
					tvSeries.SelectedNode = tn;
				}
			}
		}

		///<summary>
		///Remove selected Data Series. Select previous series node.
		///</summary>
		///<param name="sender"></param>
		///<param name="e"></param>
		private void btnRemoveSeries_Click(object sender, System.EventArgs e)
		{
			TreeNode tn = tvSeries.SelectedNode;
			if ((tn != null) && (tn.Tag is ChartDataSeries))
			{
				string groupName = null;
				if ((tn.Parent != null) && (tn.Parent.Tag is ChartGroup))
					groupName = tn.Parent.Text;
				string seriesName = null;
				// The previous sibling is reselected after removal; removing the first series
				// leaves seriesName null and nothing selected.
				if ((tn.PrevNode != null) && (tn.PrevNode.Text != null))
					seriesName = tn.PrevNode.Text;
				ChartDataSeries cds = (ChartDataSeries)tn.Tag;
				cds.ParentData.SeriesList.Remove(cds);
				UpdateChart();
				if ((groupName != null) && (groupName.Length > 0))
				{
					tn = null;
					foreach (TreeNode tnn in tvSeries.Nodes)
					{
						if (tnn.Text == groupName)
						{
							tn = tnn;
							break;
						}
					}
					if (tn != null)
					{
						foreach (TreeNode tnn in tn.Nodes)
						{
							if (tnn.Text == seriesName)
							{
								tvSeries.Select();
								tvSeries.SelectedNode = tnn;
								break;
							}
						}
					}
				}
			}
		
		}

	}
}
