/*
 * Lets a designer choose which data field feeds each of the X, Y, Y1, Y2 and Y3 arrays of a chart
 * series. Setting Chart fills every field button's list with the "(none)" entry followed by column
 * names, taken from FieldProvider if one is set or else from DataFieldLister, so FieldProvider has
 * to be set before Chart to take effect. Setting Series preselects each button from the array's
 * current DataField, and setting Group relabels the rows and hides those the chart type does not
 * use. Clicking a button writes the chosen field into the matching array and, unless
 * suppressBindingEvents is set, notifies the array and raises DataBindingChanged2.
 */
namespace C1.Win.C1Chart.Designer
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Data;
	using System.Drawing.Design;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Resources;

	internal class BindingEditor : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Replaced in the constructor by its localized text; it is always item 0 of each button's
		/// list, and a button whose FieldName equals it counts as unbound.
		/// </summary>
		private string none = "(none)";
		private System.Windows.Forms.Label label2;

		/// <summary>
		/// Sent when the underlying binding changes.
		/// </summary>
		public event EventHandler DataBindingChanged2;
		private C1Chart m_ctl;
		private ChartDataSeries m_series;
		private ChartGroup m_grp;
		private Label[] m_labels;
		private FieldButton[] m_controls;
		/// <summary>
		/// When true, a click still writes DataField but skips BindingListChanged and
		/// DataBindingChanged2.
		/// </summary>
		internal bool suppressBindingEvents = false;

		private System.Windows.Forms.ImageList imageList1;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lblX;
		private System.Windows.Forms.Label lblY;
		private System.Windows.Forms.Label lblY1;
		private System.Windows.Forms.Label lblY2;
		private System.Windows.Forms.Label lblY3;
		private FieldButton btnX;
		private FieldButton btnY;
		private FieldButton btnY1;
		private FieldButton btnY2;
		private FieldButton btnY3;

		private IDataFieldProvider dataProvider = null;
		/// <summary>
		/// Only the Chart setter reads this, at the moment Chart is assigned.
		/// </summary>
		internal IDataFieldProvider FieldProvider
		{
			get
			{
				return dataProvider;
			}
			set
			{
				dataProvider = value;
			}
		}
		/// <summary>
		/// A reference to the control this editor will use.
		/// </summary>
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable(false)]
		public C1Chart Chart
		{
			get
			{
				return m_ctl;
			}
			set
			{
				m_ctl = value;
				// A null chart leaves the buttons' existing lists in place.
				if( m_ctl != null )
				{
					string[] fields = null;
					// With a provider but no DataSource, fields stays null and the list holds only
					// the "(none)" entry; without a provider, DataFieldLister is called even when
					// DataSource is null.
					if (dataProvider != null)
					{
						if (m_ctl.DataSource != null)
						{
							fields = dataProvider.GetFieldNames(m_ctl.DataSource);
						}
					}
					else
					{
						fields = DataFieldLister.GetBindableColumns(m_ctl, m_ctl.DataSource);
					}
					string[] items = null;
					if( fields != null )
					{
						// Shifting by one keeps slot 0 for "(none)", e.g. fields {"A","B"} becomes
						// {"(none)","A","B"}.
						items = new string[ fields.Length + 1 ];
						fields.CopyTo( items, 1 );
					}
					else
						items = new string[1];
					items[0] = none;
					// All five buttons share this one array instance.
					btnX.DataSource = items;
					btnY.DataSource = items;
					btnY1.DataSource = items;
					btnY2.DataSource = items;
					btnY3.DataSource = items;
				}
			}
		}

		/// <summary>
		/// A reference to the array we'll be changing.
		/// </summary>
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable(false)]
		public ChartDataSeries Series
		{
			get
			{
				return m_series;
			}
			set
			{
				m_series = value;
				if (m_series != null)
				{
					// An empty DataField is shown as "(none)" rather than as a blank entry.
					if (m_series.X.DataField.Length > 0)
						btnX.SelectedValue = m_series.X.DataField;
					else
						btnX.SelectedValue = none;
					if (m_series.Y.DataField.Length > 0)
						btnY.SelectedValue = m_series.Y.DataField;
					else
						btnY.SelectedValue = none;
					if (m_series.Y1.DataField.Length > 0)
						btnY1.SelectedValue = m_series.Y1.DataField;
					else
						btnY1.SelectedValue = none;
					if (m_series.Y2.DataField.Length > 0)
						btnY2.SelectedValue = m_series.Y2.DataField;
					else
						btnY2.SelectedValue = none;
					if (m_series.Y3.DataField.Length > 0)
						btnY3.SelectedValue = m_series.Y3.DataField;
					else
						btnY3.SelectedValue = none;
					UpdateImages();
				}
			}
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ChartGroup Group
		{
			get
			{
				return m_grp;
			}
			set
			{
				m_grp = value;
				if (m_grp != null)
				{
					// Rows are matched to names by position: with two names, X and Y are relabeled
					// and shown while Y1 to Y3 are hidden; names beyond the five rows are ignored.
					string[] names = ChartImageState.GetValueNames(m_grp.ChartType);
					for (int i = 0; i < m_labels.Length; i++)
					{
						if (i < names.Length)
						{
							m_labels[i].Text = names[i];
							m_labels[i].Visible = true;
							m_controls[i].Visible = true;
						}
						else
						{
							m_labels[i].Visible = false;
							m_controls[i].Visible = false;
						}
					}
				}
			}
		}
		public BindingEditor()
		{
			none = LocalizationManager.GetString("(none)");

			this.InitializeComponent();

			// Both arrays must keep the same order, because the Group setter and UpdateImages pair
			// label i with button i.
			m_labels = new Label[] {
									   lblX,	
									   lblY,	
									   lblY1,	
									   lblY2,	
									   lblY3};

			m_controls = new FieldButton[] {
											  btnX,	
											  btnY,	
											  btnY1,	
											  btnY2,	
											  btnY3};

		}
		
		
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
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
			this.components = new System.ComponentModel.Container();
			ResourceManager resources = new ResourceManager(typeof(BindingEditor));
			this.lblX = new System.Windows.Forms.Label();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.label2 = new System.Windows.Forms.Label();
			this.lblY = new System.Windows.Forms.Label();
			this.lblY1 = new System.Windows.Forms.Label();
			this.lblY2 = new System.Windows.Forms.Label();
			this.lblY3 = new System.Windows.Forms.Label();
			this.btnX = new FieldButton();
			this.btnY = new FieldButton();
			this.btnY1 = new FieldButton();
			this.btnY2 = new FieldButton();
			this.btnY3 = new FieldButton();
			this.SuspendLayout();
			// 
			// lblX
			// 
			this.lblX.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblX.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.lblX.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lblX.ImageList = this.imageList1;
			this.lblX.Location = new System.Drawing.Point(0, 21);
			this.lblX.Name = "lblX";
			this.lblX.Size = new System.Drawing.Size(74, 23);
			this.lblX.TabIndex = 12;
			this.lblX.Text = "X";
			this.lblX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// imageList1
			// 
			this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.White;
			// 
			// label2
			// 
			this.label2.BackColor = System.Drawing.SystemColors.ControlDark;
			this.label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label2.Dock = System.Windows.Forms.DockStyle.Top;
			this.label2.ForeColor = System.Drawing.SystemColors.ControlLightLight;
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(200, 20);
			this.label2.TabIndex = 13;
			this.label2.Text = "Data binding";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblY
			// 
			this.lblY.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblY.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.lblY.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lblY.ImageList = this.imageList1;
			this.lblY.Location = new System.Drawing.Point(0, 43);
			this.lblY.Name = "lblY";
			this.lblY.Size = new System.Drawing.Size(74, 23);
			this.lblY.TabIndex = 15;
			this.lblY.Text = "Y";
			this.lblY.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblY1
			// 
			this.lblY1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblY1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.lblY1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lblY1.ImageList = this.imageList1;
			this.lblY1.Location = new System.Drawing.Point(0, 65);
			this.lblY1.Name = "lblY1";
			this.lblY1.Size = new System.Drawing.Size(74, 23);
			this.lblY1.TabIndex = 17;
			this.lblY1.Text = "Y1";
			this.lblY1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblY2
			// 
			this.lblY2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblY2.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.lblY2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lblY2.ImageList = this.imageList1;
			this.lblY2.Location = new System.Drawing.Point(0, 87);
			this.lblY2.Name = "lblY2";
			this.lblY2.Size = new System.Drawing.Size(74, 23);
			this.lblY2.TabIndex = 19;
			this.lblY2.Text = "Y2";
			this.lblY2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblY3
			// 
			this.lblY3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblY3.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.lblY3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lblY3.ImageList = this.imageList1;
			this.lblY3.Location = new System.Drawing.Point(0, 109);
			this.lblY3.Name = "lblY3";
			this.lblY3.Size = new System.Drawing.Size(74, 23);
			this.lblY3.TabIndex = 21;
			this.lblY3.Text = "Y3";
			this.lblY3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnX
			// 
			this.btnX.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.btnX.Location = new System.Drawing.Point(74, 21);
			this.btnX.Name = "btnX";
			this.btnX.Size = new System.Drawing.Size(126, 23);
			this.btnX.TabIndex = 22;
			this.btnX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnX.SelectedValue = null;
			this.btnX.Click += new System.EventHandler(this.Item_SelectedIndexChanged);
			// 
			// btnY
			// 
			this.btnY.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.btnY.Location = new System.Drawing.Point(74, 43);
			this.btnY.Name = "btnY";
			this.btnY.Size = new System.Drawing.Size(126, 23);
			this.btnY.TabIndex = 23;
			this.btnY.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnY.SelectedValue = null;
			this.btnY.Click += new System.EventHandler(this.Item_SelectedIndexChanged);
			// 
			// btnY1
			// 
			this.btnY1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.btnY1.Location = new System.Drawing.Point(74, 65);
			this.btnY1.Name = "btnY1";
			this.btnY1.Size = new System.Drawing.Size(126, 23);
			this.btnY1.TabIndex = 24;
			this.btnY1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnY1.SelectedValue = null;
			this.btnY1.Click += new System.EventHandler(this.Item_SelectedIndexChanged);
			// 
			// btnY2
			// 
			this.btnY2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.btnY2.Location = new System.Drawing.Point(74, 87);
			this.btnY2.Name = "btnY2";
			this.btnY2.Size = new System.Drawing.Size(126, 23);
			this.btnY2.TabIndex = 25;
			this.btnY2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnY2.SelectedValue = null;
			this.btnY2.Click += new System.EventHandler(this.Item_SelectedIndexChanged);
			// 
			// btnY3
			// 
			this.btnY3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.btnY3.Location = new System.Drawing.Point(74, 109);
			this.btnY3.Name = "btnY3";
			this.btnY3.Size = new System.Drawing.Size(126, 23);
			this.btnY3.TabIndex = 26;
			this.btnY3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnY3.SelectedValue = null;
			this.btnY3.Click += new System.EventHandler(this.Item_SelectedIndexChanged);
			// 
			// BindingEditor
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.btnY3,
																		  this.btnY2,
																		  this.btnY1,
																		  this.btnY,
																		  this.btnX,
																		  this.lblY3,
																		  this.lblY2,
																		  this.lblY1,
																		  this.lblY,
																		  this.label2,
																		  this.lblX});
			this.Name = "BindingEditor";
			this.Size = new System.Drawing.Size(200, 128);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Handles a curve's datafield changes. This methos will search the destination
		/// and establish the initial data field assignment.
		/// </summary>
		/// <param name="o"></param>
		/// <param name="e"></param>
		private void Item_SelectedIndexChanged(object o, System.EventArgs e)
		{
			//Make sure we actually have a curve to change
			if( m_series != null )
			{
				ChartDataArray array = null;
				//Retrieve the FieldButton
				FieldButton fixedBox	= o as FieldButton;
				// The sender's identity, not its name, selects which series array to change.
				if( o == btnX )
					array = m_series.X;
				else if( o == btnY )
					array = m_series.Y;
				else if( o == btnY1 )
					array = m_series.Y1;
				else if( o == btnY2 )
					array = m_series.Y2;
				else if( o == btnY3 )
					array = m_series.Y3;
				// A sender that is not one of the five buttons changes nothing, though the images
				// are still refreshed below.
				if( array != null && fixedBox != null )
				{
					// Choosing "(none)" clears the binding to an empty string instead of storing
					// the sentinel text.
					if (fixedBox.FieldName != none)
					{
						array.DataField = fixedBox.FieldName;
					}
					else
					{
						array.DataField = String.Empty;
					}
					if (!suppressBindingEvents)
					{
						// The array is notified before the event is raised, and is passed null
						// event args.
						array.BindingListChanged(this, null);
						RaiseDataBindingChanged();
					}
				}
				//Re-draw the buttons accordingly
				UpdateImages();
			}
		}

		private void RaiseDataBindingChanged()
		{
			if( DataBindingChanged2 != null )
				DataBindingChanged2( this, EventArgs.Empty );
		}

		/// <summary>
		/// Indicates whether or not a field has been assigned by changing
		/// the label's image.
		/// </summary>
		private void UpdateImages()
		{
			// Image 0 marks a bound row; -1 removes the image for an unbound one.
			for( int i = 0; i < m_labels.Length; i++ )
			{
				if( m_controls[i].FieldName != none )
					m_labels[i].ImageIndex = 0;
				else
					m_labels[i].ImageIndex = -1;
			}
		}
	}
}
