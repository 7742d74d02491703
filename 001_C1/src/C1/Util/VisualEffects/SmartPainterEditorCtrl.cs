/*
 * Edits a SmartPainterCore through a WinForms control. A checked list picks either the default
 * settings or a named preset element. Three track bars set hue shift, saturation and brightness, a
 * property grid shows the wrapping SmartPainter, a gallery applies stock parameter arrays from
 * ChartItem.Presets, and a preview panel draws the result. Setting Document (or calling Reload)
 * builds the list and syncs every control from the document. tempValParams holds the selected
 * element's own parameter array, which the preview swaps into the document only while painting.
 * Edits flow back through Document.NotifyChanges and the ValuesChanged and InfoChanged events.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Data;

namespace C1.Util.VisualEffects
{
	/// <summary>
	/// UI editor for <see cref="SmartPainter"/>. 
	/// </summary>
	internal class SmartPainterEditorCtrl : System.Windows.Forms.UserControl
	{
        /// <summary>
        /// Created and placed in the constructor rather than in InitializeComponent, so it exists
        /// only after InitializeComponent has run.
        /// </summary>
        private PaintablePanel pnlPreview;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// What a mouse drag on the preview is doing; the handlers in this class set only None and
		/// SetAngle.
		/// </summary>
		private enum DragState
		{
			None,
			SetAngle,
			Color
		}

        private DragState mouseAction = DragState.None;
		private TabControl tabControl1;
		private TabPage tabPage2;
		private Label lblSaturation;
		private Label lblHueShift;
		private Label lblBrightness;
		private TabPage tabPage3;
        /// <summary>
        /// Wrapper around _info, created in the Document setter; it stays null until a document is
        /// assigned, which is why the scroll handlers test it.
        /// </summary>
        private SmartPainter smartPainter;
        /// <summary>
        /// Parameter array of the selected preset element, or null for the default row or an
        /// element without custom values. PreviewPanel_Paint loads it into the document for the
        /// duration of one paint.
        /// </summary>
        private float[] tempValParams;
        /// <summary>
        /// Set while clbPresets_SelectedIndexChanged changes cbCustom.Checked itself, so
        /// cbCustom_CheckedChanged ignores that change and does not rewrite the element's
        /// parameters.
        /// </summary>
        private bool isColLock;
        private PropertyGrid propertyGrid1;
        /// <summary>
        /// Reads the painter back from the property grid; after Document is set this is the same
        /// object as smartPainter.
        /// </summary>
        internal SmartPainter SelectedPainter
        {
            get { return propertyGrid1.SelectedObject as SmartPainter; }
        }

        /// <summary>
        /// Raised by DrawDataElementPreview with a TextStyleEventArgs whose Text is the selected
        /// list item; a handler fills in TextFont and TextColor, and a null TextFont makes the
        /// preview draw a rectangle instead of text.
        /// </summary>
        internal event StyleQueryHandler ValuesChanged;
        internal void OnValuesChanged(object sender, TextStyleEventArgs e)
        {
            if (ValuesChanged != null)
                ValuesChanged(sender, e);
        }

        /// <summary>
        /// Raised at the end of clbPresets_SelectedIndexChanged, with the selected item text passed
        /// as sender.
        /// </summary>
        internal event EventHandler InfoChanged;
        internal void OnInfoChanged(object sender, EventArgs e)
        {
            if (InfoChanged != null)
                InfoChanged(sender, e);
        }

        #region DesignerSerializationVisibility
        private SmartPainterCore _info = null;
        [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal SmartPainterCore Document
        {
            get { return _info; }
            // The same instance is ignored, and null only clears _info while the controls keep
            // their old contents. A new document gets a fresh SmartPainter and a rebuilt element
            // list.
            set
            {
                if (_info != value)
                {
                    _info = null;

                    if (value != null)
                    {
                        _info = value;
                        this.smartPainter = new C1.Util.VisualEffects.SmartPainter(_info);
                        smartPainter.PropertyChanged += new System.EventHandler(this.SmartPainter_PropertyChanged);

                        propertyGrid1.SelectedObject = smartPainter;

                        // Hue must lie in 0..359 and the other two in -100..100, the track bar
                        // ranges, or assigning Value throws. Setting Value in code does not raise
                        // Scroll, so nothing is written back to the painter here.
                        tbHueShift.Value = smartPainter.HueShift; 
                        tbLightness.Value = smartPainter.Brightness;
                        tbSaturation.Value = smartPainter.Saturation;

                        // Row 0 is always "Default" and stands for the document's PathOutliner
                        // flag. Named presets follow in GetPresetNames order, and since Sorted is
                        // false, name s[i] lands at row i + 1.
                        clbPresets.Items.Clear();
                        clbPresets.Items.Add("Default");
                        // SetItemChecked raises ItemCheck, so clbPresets_ItemCheck runs for every
                        // row added here. It writes the same state back: PathOutliner for row 0,
                        // and Enabled plus NotifyChanges for the others.
                        clbPresets.SetItemChecked(0, this.Document.PathOutliner);
                        
                        string[] s = _info.GetPresetNames();
                        if (s != null)
                        {
                            for (int i = 0; i < s.Length; i++ )
                            {
                                int index = clbPresets.Items.Add(s[i]);
                                ChartItem cs = _info.GetPreset(s[i]);
                                clbPresets.SetItemChecked(index, cs.Enabled);                               
                            }
                        }
                                                                        
                        // The list was just cleared, so its index was -1 and this raises
                        // SelectedIndexChanged. clbPresets_SelectedIndexChanged then resets
                        // tempValParams and cbCustom and rereads the track bars.
                        clbPresets.SelectedIndex = 0;   
                      
                        // Points the gallery at the preset that matches the current values.
                        PathHelper();                        
                        UpdateControl();
                    }
                }
            }
        }

        /// <summary>
        /// Labels show the localized name and the current value, e.g. "Saturation: -20".
        /// </summary>
        private void UpdateControl()
        {
            lblHueShift.Text = string.Format(LocalizationManager.GetString("HueShift") + ": {0}", tbHueShift.Value);
            lblSaturation.Text = string.Format(LocalizationManager.GetString("Saturation") + ": {0}", tbSaturation.Value);
            lblBrightness.Text = string.Format(LocalizationManager.GetString("Brightness") + ": {0}", tbLightness.Value);
        }

        /// <summary>
        /// Every property change on the painter, from the grid, the track bars or the angle knob,
        /// repaints the preview and notifies the document.
        /// </summary>
        private void SmartPainter_PropertyChanged(object sender, System.EventArgs e)
        {
            pnlPreview.Invalidate();
            Document.NotifyChanges();            
        }
        #endregion
		/// <summary>
		/// Recomputed by each DrawDataElementPreview. Before the first such draw it is an empty
		/// rectangle, whose Contains is false, so no angle drag can start.
		/// </summary>
		private RectangleF knobPos;
		private PointF knobCenter;
		
		/// <summary>
		/// The gallery items are just the integers 0..Presets.Length-1; lbPresets_DrawItem and
		/// lbPresets_SelectedIndexChanged use the item index to pick ChartItem.Presets[index].
		/// </summary>
		public SmartPainterEditorCtrl()
		{
			InitializeComponent();
            for (int i = 0; i < ChartItem.Presets.Length; i++)
                lbPresets.Items.Add(i);
                        
            // Placed under panel1 (144 px high) and left of the tab control at x 192, as a 190 x
            // 190 square; DrawDataElementPreview relies on it being square.
            pnlPreview = new PaintablePanel();
            pnlPreview.Paint += new PaintEventHandler(PreviewPanel_Paint);
            pnlPreview.BackColor = SystemColors.Window;
            pnlPreview.BorderStyle = BorderStyle.FixedSingle;

            pnlPreview.Location = new Point(0, 148);
            pnlPreview.Name = "pnlPreview";
            pnlPreview.Size = new Size(190, 190);
            pnlPreview.TabIndex = 0;

            pnlPreview.MouseUp += new MouseEventHandler(Panel_MouseUp);
            pnlPreview.DoubleClick += new System.EventHandler(pnlPreview_DoubleClick);
            pnlPreview.MouseMove += new MouseEventHandler(Panel_MouseMove);
            pnlPreview.MouseDown += new MouseEventHandler(Panel_MouseDown);
            
            this.Controls.Add(pnlPreview);
            // Runs after InitializeComponent, so this overrides the designer's HelpVisible =
            // false.
            propertyGrid1.HelpVisible = true;

            // Overwrites the designer texts with localized ones. tabControl1_SelectedIndexChanged
            // compares the selected tab's text with the localized "Presets", so the two must stay
            // in step.
            tabPage2.Text = LocalizationManager.GetString("Colors");
            tabPage5.Text = LocalizationManager.GetString("Presets");
            tabPage3.Text = LocalizationManager.GetString("Parameters");
            lblHueShift.Text = LocalizationManager.GetString("HueShift");
            lblSaturation.Text = LocalizationManager.GetString("Saturation");
            lblBrightness.Text = LocalizationManager.GetString("Brightness");
            cbCustom.Text = LocalizationManager.GetString("Custom settings");
            label2.Text = LocalizationManager.GetString("Available elements:");
            label1.Text = LocalizationManager.GetString("Default settings is used for data elements.");
        }

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}	

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private System.Windows.Forms.ImageList imageList1;
        private Panel panel1;
        private Panel panel4;
        private Panel panel3;
        private Panel panel2;
        private TrackBar tbHueShift;
        private TrackBar tbSaturation;
        private TrackBar tbLightness;
        private TabPage tabPage5;
        private ListBox lbPresets;
        private CheckBox cbCustom;
        private Label label1;
        private Label label2;
        private CheckedListBox clbPresets;

		/// <summary>
		/// Designer layout. The tab order is tabPage5 (presets), tabPage2 (colors), tabPage3
		/// (parameters), giving SelectedIndex 0, 1 and 2. PreviewPanel_Paint and
		/// tabControl1_DrawItem branch on those indices.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SmartPainterEditorCtrl));
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage5 = new System.Windows.Forms.TabPage();
            this.lbPresets = new System.Windows.Forms.ListBox();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.panel4 = new System.Windows.Forms.Panel();
            this.tbHueShift = new System.Windows.Forms.TrackBar();
            this.lblHueShift = new System.Windows.Forms.Label();
            this.panel3 = new System.Windows.Forms.Panel();
            this.tbSaturation = new System.Windows.Forms.TrackBar();
            this.lblSaturation = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.tbLightness = new System.Windows.Forms.TrackBar();
            this.lblBrightness = new System.Windows.Forms.Label();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.panel1 = new System.Windows.Forms.Panel();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.cbCustom = new System.Windows.Forms.CheckBox();
            this.clbPresets = new System.Windows.Forms.CheckedListBox();
            this.tabControl1.SuspendLayout();
            this.tabPage5.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.panel4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tbHueShift)).BeginInit();
            this.panel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tbSaturation)).BeginInit();
            this.panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tbLightness)).BeginInit();
            this.tabPage3.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.tabPage5,
            this.tabPage2,
            this.tabPage3});
            this.tabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed;
            this.tabControl1.ImageList = this.imageList1;
            this.tabControl1.Location = new System.Drawing.Point(192, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(240, 338);
            this.tabControl1.TabIndex = 2;
            this.tabControl1.DrawItem += new DrawItemEventHandler(tabControl1_DrawItem);
            this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
            // 
            // tabPage5
            // 
            this.tabPage5.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.lbPresets});
            this.tabPage5.ImageIndex = 0;
            this.tabPage5.Location = new System.Drawing.Point(4, 23);
            this.tabPage5.Name = "tabPage5";
            this.tabPage5.Size = new System.Drawing.Size(216, 311);
            this.tabPage5.TabIndex = 4;
            this.tabPage5.Text = "Presets";
            // 
            // lbPresets
            // 
            this.lbPresets.BackColor = System.Drawing.Color.FloralWhite;
            this.lbPresets.BorderStyle = BorderStyle.FixedSingle;
            this.lbPresets.ColumnWidth = 42;
            this.lbPresets.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lbPresets.DrawMode = DrawMode.OwnerDrawFixed;
            this.lbPresets.HorizontalScrollbar = true;
            this.lbPresets.IntegralHeight = false;
            this.lbPresets.ItemHeight = 42;
            this.lbPresets.MultiColumn = true;
            this.lbPresets.Name = "lbPresets";
            this.lbPresets.ScrollAlwaysVisible = true;
            this.lbPresets.Size = new System.Drawing.Size(216, 311);
            this.lbPresets.TabIndex = 0;
            this.lbPresets.DrawItem += new DrawItemEventHandler(lbPresets_DrawItem);
            this.lbPresets.SelectedIndexChanged += new EventHandler(lbPresets_SelectedIndexChanged);
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.panel4,
            this.panel3,
            this.panel2});
            this.tabPage2.ImageIndex = 1;
            this.tabPage2.Location = new System.Drawing.Point(4, 23);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Size = new System.Drawing.Size(216, 317);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Colors";
            // 
            // panel4
            // 
            this.panel4.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.tbHueShift,
            this.lblHueShift});
            this.panel4.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel4.DockPadding.All = 5;
            this.panel4.Location = new System.Drawing.Point(0, 120);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(216, 60);
            this.panel4.TabIndex = 9;
            this.panel4.Paint += new PaintEventHandler(Panel_Paint);
            // 
            // tbHueShift
            // 
            this.tbHueShift.AutoSize = false;
            this.tbHueShift.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tbHueShift.Location = new System.Drawing.Point(5, 25);
            this.tbHueShift.Maximum = 359;
            this.tbHueShift.Name = "tbHueShift";
            this.tbHueShift.Size = new System.Drawing.Size(206, 30);
            this.tbHueShift.TabIndex = 7;
            this.tbHueShift.TickFrequency = 30;
            this.tbHueShift.TickStyle = System.Windows.Forms.TickStyle.TopLeft;
            this.tbHueShift.Scroll += new System.EventHandler(this.tbHueShift_Scroll);
            // 
            // lblHueShift
            // 
            this.lblHueShift.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblHueShift.Location = new System.Drawing.Point(5, 5);
            this.lblHueShift.Name = "lblHueShift";
            this.lblHueShift.Size = new System.Drawing.Size(206, 20);
            this.lblHueShift.TabIndex = 6;
            this.lblHueShift.Text = "HueShift";
            this.lblHueShift.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblHueShift.Paint += new PaintEventHandler(lblHueShift_Paint);
            // 
            // panel3
            // 
            this.panel3.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.tbSaturation,
            this.lblSaturation});
            this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel3.DockPadding.All = 5;
            this.panel3.Location = new System.Drawing.Point(0, 60);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(216, 60);
            this.panel3.TabIndex = 8;
            this.panel3.Paint += new PaintEventHandler(Panel_Paint);
            // 
            // tbSaturation
            // 
            this.tbSaturation.AutoSize = false;
            this.tbSaturation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tbSaturation.Location = new System.Drawing.Point(5, 25);
            this.tbSaturation.Maximum = 100;
            this.tbSaturation.Minimum = -100;
            this.tbSaturation.Name = "tbSaturation";
            this.tbSaturation.Size = new System.Drawing.Size(206, 30);
            this.tbSaturation.TabIndex = 5;
            this.tbSaturation.TickFrequency = 20;
            this.tbSaturation.TickStyle = System.Windows.Forms.TickStyle.TopLeft;
            this.tbSaturation.Scroll += new System.EventHandler(this.tbSaturation_Scroll);
            // 
            // lblSaturation
            // 
            this.lblSaturation.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblSaturation.Location = new System.Drawing.Point(5, 5);
            this.lblSaturation.Name = "lblSaturation";
            this.lblSaturation.Size = new System.Drawing.Size(206, 20);
            this.lblSaturation.TabIndex = 4;
            this.lblSaturation.Text = "Saturation";
            this.lblSaturation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblSaturation.Paint += new PaintEventHandler(lblSaturation_Paint);
            // 
            // panel2
            // 
            this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.tbLightness,
            this.lblBrightness});
            this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel2.DockPadding.All = 5;
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(216, 60);
            this.panel2.TabIndex = 7;
            this.panel2.Paint += new PaintEventHandler(Panel_Paint); 
            // 
            // tbLightness
            // 
            this.tbLightness.AutoSize = false;
            this.tbLightness.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tbLightness.Location = new System.Drawing.Point(5, 25);
            this.tbLightness.Maximum = 100;
            this.tbLightness.Minimum = -100;
            this.tbLightness.Name = "tbLightness";
            this.tbLightness.Size = new System.Drawing.Size(206, 30);
            this.tbLightness.TabIndex = 3;
            this.tbLightness.TickFrequency = 20;
            this.tbLightness.TickStyle = System.Windows.Forms.TickStyle.TopLeft;
            this.tbLightness.Scroll += new System.EventHandler(this.tbLightness_Scroll);
            // 
            // lblBrightness
            // 
            this.lblBrightness.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblBrightness.Location = new System.Drawing.Point(5, 5);
            this.lblBrightness.Name = "lblBrightness";
            this.lblBrightness.Size = new System.Drawing.Size(206, 20);
            this.lblBrightness.TabIndex = 2;
            this.lblBrightness.Text = "Brightness";
            this.lblBrightness.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblBrightness.Paint += new PaintEventHandler(lblBrightness_Paint);
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.propertyGrid1});
            this.tabPage3.ImageIndex = 2;
            this.tabPage3.Location = new System.Drawing.Point(4, 23);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Size = new System.Drawing.Size(216, 317);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "Parameters";
            // 
            // propertyGrid1
            // 
            this.propertyGrid1.CommandsVisibleIfAvailable = true;
            this.propertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.propertyGrid1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            this.propertyGrid1.HelpVisible = false;
            this.propertyGrid1.LargeButtons = false;
            this.propertyGrid1.LineColor = System.Drawing.Color.Bisque;
            this.propertyGrid1.Name = "propertyGrid1";
            this.propertyGrid1.Size = new System.Drawing.Size(216, 317);
            this.propertyGrid1.TabIndex = 4;
            this.propertyGrid1.Text = "propertyGrid1";
            this.propertyGrid1.ToolbarVisible = false;
            this.propertyGrid1.ViewBackColor = System.Drawing.Color.FloralWhite;
            this.propertyGrid1.ViewForeColor = System.Drawing.Color.Navy;
            this.propertyGrid1.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.propertyGrid1_PropertyValueChanged);
            // 
            // imageList1
            // 
            this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // panel1
            // 
            this.panel1.BorderStyle = BorderStyle.FixedSingle;
            this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.label2,
            this.label1,
            this.cbCustom,
            this.clbPresets});
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(190, 144);
            this.panel1.TabIndex = 5;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(8, 8);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(160, 16);
            this.label2.TabIndex = 8;
            this.label2.Text = "Available elements:";
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.FloralWhite;
            this.label1.BorderStyle = BorderStyle.Fixed3D;
            this.label1.Location = new System.Drawing.Point(8, 104);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(172, 32);
            this.label1.TabIndex = 7;
            this.label1.Text = "Default settings is used for data elements.";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbCustom
            // 
            this.cbCustom.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cbCustom.Location = new System.Drawing.Point(12, 88);
            this.cbCustom.Name = "cbCustom";
            this.cbCustom.Size = new System.Drawing.Size(176, 16);
            this.cbCustom.TabIndex = 6;
            this.cbCustom.Text = "Custom settings";
            this.cbCustom.CheckedChanged += new System.EventHandler(this.cbCustom_CheckedChanged);
            // 
            // clbPresets
            // 
            this.clbPresets.Location = new System.Drawing.Point(8, 24);
            this.clbPresets.Name = "clbPresets";
            this.clbPresets.Size = new System.Drawing.Size(172, 64);
            this.clbPresets.Sorted = false;
            this.clbPresets.TabIndex = 5;
            this.clbPresets.SelectedIndexChanged += new System.EventHandler(this.clbPresets_SelectedIndexChanged);
            this.clbPresets.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.clbPresets_ItemCheck);
            // 
            // SmartPainterEditorCtrl
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.panel1,
            this.tabControl1});
            this.Name = "SmartPainterEditorCtrl";
            this.Size = new System.Drawing.Size(432, 338);
            this.tabControl1.ResumeLayout(false);
            this.tabPage5.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tbHueShift)).EndInit();
            this.panel3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tbSaturation)).EndInit();
            this.panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tbLightness)).EndInit();
            this.tabPage3.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion
           
             
        /// <summary>
        /// Swatch colors for DrawColorTestPreview. With four entries it fills a 2 x 2 grid.
        /// </summary>
        Color[] palette = new Color[]
	        {
		        Color.Red, 
		        Color.Green, 
		        Color.Blue,
		        Color.Gray
	        };

		/// <summary>
		/// Hands out and replaces the array itself. A null or empty array makes
		/// DrawColorTestPreview draw nothing, and assigning it does not repaint the preview.
		/// </summary>
		public Color[] Colors
		{
			get
			{
				return palette;
			}
			set
			{
				palette = value;
			}
		}

        /// <summary>
        /// True only when a named element (row 1 or later) is selected and the document still
        /// returns a preset for its name; the default row and no selection give false.
        /// </summary>
        private bool IsCustom
        {
            get
            {
                return clbPresets.SelectedIndex > 0 && _info.GetPreset((string)clbPresets.SelectedItem) != null;
            }
        }

		/// <summary>
		/// Draws the preview with the selected element's values, if any, active in the document,
		/// then puts the document's own values back.
		/// </summary>
		private void PreviewPanel_Paint(object sender, PaintEventArgs e)
        {
			if (Document == null)
				return;

            // Holds the document's values while tempValParams is loaded in; it stays null when
            // there is nothing to swap.
            float[] customPalete = null;
            if (tempValParams != null)
            {
                customPalete = Document.GetAllValues();
                Document.SetAllValues(tempValParams);
            }

			// A selected named element always shows the data-element preview; otherwise the tab
			// decides.
			if (IsCustom)
				DrawDataElementPreview(e.Graphics);
			else
			{
				// The presets and colors tabs show color swatches; the parameters tab shows the
				// data element with its angle knob.
				switch (tabControl1.SelectedIndex)
				{
					case 0:
					case 1:
						DrawColorTestPreview(e.Graphics);
						break;
					default:
						DrawDataElementPreview(e.Graphics);
						break;
				}
				
			}

            // Restores the values saved above so the temporary element values do not remain in the
            // document after painting.
            if (customPalete != null)
            {
                Document.SetAllValues(customPalete);
            }
		}

		/// <summary>
		/// Draws a circle inset 5 px from the panel, a yellow angle knob on that circle, a sample
		/// element in the middle, and an arrow showing the light angle.
		/// </summary>
		private void DrawDataElementPreview(Graphics g)
		{
            g.SmoothingMode = SmoothingMode.HighQuality;
            Rectangle panelRect = pnlPreview.ClientRectangle;
            panelRect.Inflate(-5, -5);
            g.DrawEllipse(SystemPens.ControlText, panelRect);

            // The radius comes from the width alone, which yields a circle because the panel is
            // square.
            float radius = panelRect.Width * 0.5f;
            float cx = panelRect.X + radius;
            float cy = panelRect.Y + radius;

            knobCenter = new PointF(cx, cy);
            double rad = smartPainter.Angle * Math.PI / 180;
            // The knob sits opposite the angle's direction: Angle 0 puts it at the left edge (cx -
            // radius), and Angle 90 puts it at the top, because screen y grows downward.
            float hx = (float)(cx - radius * Math.Cos(rad));
            float hy = (float)(cy - radius * Math.Sin(rad));

            // A 10 x 10 hit area centered on the knob point; Panel_MouseDown tests against it.
            knobPos = new RectangleF(hx - 5, hy - 5, 10, 10);
            g.FillEllipse(Brushes.Yellow, knobPos); // удержная ручка яркой желтой окружностью
            g.DrawEllipse(SystemPens.ControlText, knobPos); // обведенной черным

            // The sample element is inset another 30 px on each side inside the circle's
            // rectangle.
            RectangleF elementRect = panelRect;
            // уменьшаем площадь рисовки    
            elementRect.Inflate(-30, -30);
            // Asks the host how the selected element's text looks, so the preview can draw either
            // text or a shape.
            TextStyleEventArgs si = new TextStyleEventArgs();
            si.Text = (string)clbPresets.SelectedItem;
            OnValuesChanged(this, si);
            if (si.TextFont != null)
            {
                // Font height is 20% of the inset panel height, e.g. 36 for a 180 px high
                // rectangle.
                using (Font curFont = new Font(si.TextFont.FontFamily, (float)0.2 * (float)panelRect.Height, si.TextFont.Style))
                    Document.DrawStringSimple(g, "text", curFont, si.TextColor, panelRect);
            }
            else
            {
                Document.DrawRectangle(g, si.TextColor, elementRect);
            }
                        
            // The arrow runs 70% of the element width from the knob's side to the center. For
            // Angle 0 it goes from (cx - mD, cy) to the center, pointing right.
            float mD = elementRect.Width * 0.7f;
            float dx = (float)(mD * Math.Cos(rad)); 
            float dy = (float)(mD * Math.Sin(rad)); 
            float x1 = cx - dx; 
            float x2 = cx; 
            float y1 = cy - dy; 
            float y2 = cy; 
            using (Pen blackPen = new Pen(Color.Black, 2))
            {
                using (AdjustableArrowCap cap = new AdjustableArrowCap(5, 5, false))
                {
                    blackPen.CustomEndCap = cap;
                    g.DrawLine(blackPen, x1, y1, x2, y2);
                }
            }
		}

		/// <summary>
		/// Lays the palette out in a square grid: 1-4 colors use 2 x 2, 5-9 use 3 x 3, and 10 or
		/// more use 4 x 4. Entries beyond 16 are not drawn.
		/// </summary>
		private void DrawColorTestPreview(Graphics g)
		{
			if (palette == null || palette.Length == 0)
				return;
			int ncol = 2, nrow = 2;
			if (palette.Length >= 5 && palette.Length <= 9)
			{
				ncol = nrow = 3;
			}
			else if (palette.Length >= 10)
			{
				ncol = nrow = 4;
			}

			RectangleF rc = pnlPreview.ClientRectangle;

			float pr = 0.1f;
			// pr is a 10% margin per side. For a 190 px width and 2 columns, pcw = 190 / 2.2 ≈
			// 86.4. Each swatch is 86.4 * 0.8 ≈ 69.1 wide and starts at 17.3 + i * 86.4, which
			// leaves about 17 px on both outer edges.
			float pcw = rc.Width / (ncol + 2 * pr);
			float pch = rc.Height / (nrow + 2 * pr);
			for (int j = 0; j < nrow; ++j)
				for (int i = 0; i < ncol; ++i)
				{
					int index = j * ncol + i;
					if (index < palette.Length)
					{
						float x = rc.X + i * pcw + 2 * pcw * pr;
						float y = rc.Y + j * pch + 2 * pch * pr;
						RectangleF r = new RectangleF(x, y, pcw * (1.0f - 2 * pr), pch * (1.0f - 2 * pr));
						Document.DrawRectangleCore(g, palette[index], r, 
											3, 
											1, 
											false);
					}
				}
		}

		/// <summary>
		/// A drag starts only when the press lands inside the knob and no drag is already in
		/// progress.
		/// </summary>
		private void Panel_MouseDown(object sender, MouseEventArgs e)
		{
			if (mouseAction != DragState.None)
				return;
			if (knobPos.Contains(e.X, e.Y))
			{
				mouseAction = DragState.SetAngle;
				return;
			}
		}

		private void Panel_MouseMove(object sender, MouseEventArgs e)
		{
			if(mouseAction == DragState.SetAngle)
			{
				// Measures the angle from the mouse toward the center, the same convention
				// DrawDataElementPreview uses, so a mouse left of the center gives 0. Atan2 yields
				// -180..180 degrees.
				double ang = Math.Atan2(knobCenter.Y - e.Y, knobCenter.X - e.X) * 180 / Math.PI;					
				// Moves under one degree are ignored, so Angle changes, and the repaint and notify
				// that follow, happen only in whole-degree steps.
				if (Math.Abs(ang - smartPainter.Angle) >= 1)
				{
                    smartPainter.Angle = (float)ang;
				}
			}
		}

		/// <summary>
		/// Any button release on the panel ends the drag and re-matches the gallery selection, even
		/// when no drag took place.
		/// </summary>
		private void Panel_MouseUp(object sender, MouseEventArgs e)
		{
			mouseAction = DragState.None;
            PathHelper();
		}

		/// <summary>
		/// Whenever this control is invalidated, the preview is repainted too.
		/// </summary>
		protected override void OnInvalidated(InvalidateEventArgs e)
		{
			base.OnInvalidated (e);
            pnlPreview.Invalidate();
		}

		/// <summary>
		/// Before a document is assigned only the label changes; the other two scroll handlers
		/// follow the same pattern.
		/// </summary>
		private void tbLightness_Scroll(object sender, System.EventArgs e)
		{
            if (smartPainter != null)
            {
                smartPainter.Brightness = tbLightness.Value;
                pnlPreview.Invalidate();
            }

            lblBrightness.Text = string.Format(LocalizationManager.GetString("Brightness") + ": {0}", tbLightness.Value);
		}

		/// <summary>
		/// The preview content depends on the selected tab, so it is repainted on every switch.
		/// Entering the presets tab re-matches the gallery selection.
		/// </summary>
		private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (pnlPreview != null)
				pnlPreview.Invalidate();
            if (((TabControl)sender).SelectedTab.Text == LocalizationManager.GetString("Presets"))
            {
                PathHelper();
            }
		}

		private void tbSaturation_Scroll(object sender, System.EventArgs e)
		{
            if (smartPainter != null)
            {
                smartPainter.Saturation = tbSaturation.Value;
                pnlPreview.Invalidate();
            }
            lblSaturation.Text = string.Format(LocalizationManager.GetString("Saturation") + ": {0}", tbSaturation.Value);
		}

		private void tbHueShift_Scroll(object sender, System.EventArgs e)
		{
            if (smartPainter != null)
            {
                smartPainter.HueShift = tbHueShift.Value;
                pnlPreview.Invalidate();
            }
            lblHueShift.Text = string.Format(LocalizationManager.GetString("HueShift") + ": {0}", tbHueShift.Value);
		}

		/// <summary>
		/// Owner-draw handler that previews each LightShape: the item index is cast to LightShape,
		/// briefly set on the document for the draw, and the saved shape is then restored.
		/// </summary>
		private void DrawItem1(object sender, DrawItemEventArgs e)
		{
			if (Document == null || e.Index == -1)
				return;
			Graphics g = e.Graphics;
			LightShape savedShape = Document.Shape;
			Document.Shape = (LightShape)e.Index;
			RectangleF r = e.Bounds;
			e.DrawBackground();
			r.Inflate(-3, -3);
            Document.DrawRectangleCore(g, Color.Red, r, 3, 2, false);
			Document.Shape = savedShape;
		}

		/// <summary>
		/// Same pattern as DrawItem1, but for LightGradient values taken from the item index.
		/// </summary>
		private void DrawItem2(object sender, DrawItemEventArgs e)
		{
			if (Document == null || e.Index == -1)
				return;
			Graphics g = e.Graphics;
			LightGradient savedGradient = Document.Gradient;
			Document.Gradient = (LightGradient)e.Index;
			RectangleF r = e.Bounds;
			e.DrawBackground();
			r.Inflate(-3, -3);
            Document.DrawRectangleCore(g, Color.Red, r, 3, 2, false);
			Document.Gradient = savedGradient;
		}

		private void propertyGrid1_PropertyValueChanged(object s, PropertyValueChangedEventArgs e)
		{
			pnlPreview.Invalidate();
		}

		private void pnlPreview_DoubleClick(object sender, System.EventArgs e)
		{
			// Copies the document's base string to the clipboard; the second argument keeps it
			// there after the application exits.
			Clipboard.SetDataObject(Document.GetBaseString(), true);
		}

		/// <summary>
		/// Draws each gallery cell by loading that preset's base values into the document, drawing
		/// a sample, and restoring the document.
		/// </summary>
		private void lbPresets_DrawItem(object sender, DrawItemEventArgs e)
		{
			Graphics g = e.Graphics;
			SmoothingMode savedSmoothing = g.SmoothingMode;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			RectangleF r = e.Bounds;
		

			r.Inflate(-3, -3);
            
			// A selected cell gets a rounded outline in the selection back color instead of a
			// filled background.
			if ((e.State & DrawItemState.Selected) > 0)
			{
                GraphicsPath path = PathFactory.GetRoundedPath(r, 3);
				Pen p = new Pen(e.BackColor, 3);
				g.DrawPath(p, path);
				p.Dispose();
				path.Dispose();
			}
			else
				e.DrawBackground();

			r.Inflate(-3, -3);

			if (e.Index >= 0)
			{
				// Notifications are turned off so these temporary value changes do not reach
				// listeners; they must be turned back on before returning.
				Document.notifyEnabled = false;
				float[] sv = Document.GetAllValues();
				Document.SetBaseValues(ChartItem.Presets[e.Index].Params);
				// Shadow off and absolute sizing make the sample fit the cell: 42 px items shrunk
				// twice by 3 px per side leave 30 x 30.
				Document.ShadowDistance = 0f;
				Document.UseRelativeSize = false;
				Document.DrawRectangleEdge(e.Graphics, Color.Red, r,  3);
				Document.SetAllValues(sv);
				Document.notifyEnabled = true;
			}

			g.SmoothingMode = savedSmoothing;
		}

		/// <summary>
		/// Applies a gallery preset. When the selected element has its own parameters, the preset
		/// is merged into them and stored on the element; otherwise the preset goes straight to the
		/// document's base values. PainterDocument sets lbPresets.SelectedIndex, which also runs
		/// this handler whenever the index changes.
		/// </summary>
		private void lbPresets_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lbPresets.SelectedIndex < 0)
				return;

            ChartItem uRecolor = Document.GetPreset((string)clbPresets.SelectedItem);
            // An element whose alias has the form "Name.Text" and no parameters of its own edits
            // the parameters of the preset "Name" instead.
            if (uRecolor != null && uRecolor.Params == null && uRecolor.Alias.IndexOf(".Text") > 0)
            {
                string basePropName = uRecolor.Alias.Substring(0, uRecolor.Alias.IndexOf(".Text"));
                uRecolor = Document.GetPreset(basePropName);
            }

            if (uRecolor != null && uRecolor.Params != null)
            {
                // The document's values are saved, the element's values are loaded, the preset's
                // base values are applied over them, and the result is captured before the saved
                // values are restored.
                float[] basePaletteVal = Document.GetAllValues();
                Document.SetAllValues(uRecolor.Params);
                
                float[] colorScheme = ChartItem.Presets[lbPresets.SelectedIndex].Params;
                Document.SetBaseValues(colorScheme);
                float[] newColorScheme = Document.GetAllValues();
                // Slot 9 of a parameter array carries the element's enabled flag, as 1 or 0;
                // cbCustom_CheckedChanged writes it the same way.
                newColorScheme[9] = uRecolor.Enabled ? 1 : 0;
                tempValParams = uRecolor.Params = newColorScheme;
                
                Document.SetAllValues(basePaletteVal);
            }
            else
                Document.SetBaseValues(ChartItem.Presets[lbPresets.SelectedIndex].Params);

            pnlPreview.Invalidate();
            Document.NotifyChanges();
		}

		/// <summary>
		/// Draws a gray swatch at the label's left end and a white one at its right end, matching
		/// the two ends of the brightness slider. Each swatch is twice the label height wide, less
		/// 2 px per side; a 20 px label gives 36 x 16.
		/// </summary>
		private void lblBrightness_Paint(object sender, PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			SmoothingMode savedSmoothing = g.SmoothingMode;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			Rectangle panelRect = lblBrightness.ClientRectangle;
			Rectangle previewRect = new Rectangle(panelRect.Location, new Size(panelRect.Height * 2, panelRect.Height));
			previewRect.Inflate(-2, -2);

			GraphicsPath path = PathFactory.GetRoundedPath(previewRect, 3);
			e.Graphics.FillPath(Brushes.Gray, path);
			e.Graphics.DrawPath(Pens.Black, path);
			path.Dispose();

			previewRect.X = panelRect.Right - 2 - previewRect.Width;
			path = PathFactory.GetRoundedPath(previewRect, 3);
			e.Graphics.FillPath(Brushes.White, path);
			e.Graphics.DrawPath(Pens.Black, path);
			path.Dispose();

			g.SmoothingMode = savedSmoothing;
		}

		/// <summary>
		/// Shared by the three slider panels: draws a rounded border 2 px inside each one.
		/// </summary>
		private void Panel_Paint(object sender, PaintEventArgs e)
		{
			Panel p = sender as Panel;
			if (p == null)
				return;

			Rectangle r = p.ClientRectangle;
			r.Inflate(-2, -2);
			GraphicsPath path = PathFactory.GetRoundedPath(r, 3);
			e.Graphics.DrawPath(SystemPens.ControlDark, path);
			path.Dispose();
		}

		/// <summary>
		/// Draws two three-band swatches at the label ends. The left one's colors go through
		/// SmartPainterCore.AdjustColor, and the right one keeps the plain colors.
		/// </summary>
		private void lblSaturation_Paint(object sender, PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			SmoothingMode savedSmoothing = g.SmoothingMode;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			Rectangle panelRect = lblSaturation.ClientRectangle;
			Rectangle previewRect = new Rectangle(panelRect.Location, new Size(panelRect.Height * 2, panelRect.Height));
			previewRect.Inflate(-2, -2);

			LinearGradientBrush brush = new LinearGradientBrush(
				previewRect, 
				Color.Red,
				Color.Blue,
				0.0f);

			ColorBlend cb = new ColorBlend(6);
			cb.Colors = new Color[] 
			{ 
				Color.Red,  
				Color.Red, 
				Color.LimeGreen, 
				Color.LimeGreen, 
				Color.Blue, 
				Color.Blue 				 
			};

			for (int i = 0; i < cb.Colors.Length; ++i)
				cb.Colors[i] = SmartPainterCore.AdjustColor(cb.Colors[i], 0, -75, 0);
			
			// Repeated positions (0.333 twice, 0.667 twice) give hard edges between the bands
			// instead of smooth blends.
			cb.Positions = new float[] {0.0f, 0.333f, 0.333f, 0.667f, 0.667f, 1.0f};
			brush.InterpolationColors = cb;
			brush.GammaCorrection = true;
			GraphicsPath path = PathFactory.GetRoundedPath(previewRect, 3);
			e.Graphics.FillPath(brush, path);
			e.Graphics.DrawPath(Pens.White, path);
			path.Dispose();
			brush.Dispose();

			previewRect.X = panelRect.Right - 2 - previewRect.Width;

			brush = new LinearGradientBrush(
				previewRect, 
				Color.Red, 
				Color.Blue,
				0.0f);

			cb = new ColorBlend(6);
			cb.Colors = new Color[] { 
				Color.Red, 
				Color.Red, 
				Color.LimeGreen, 
				Color.LimeGreen, 
				Color.Blue, 
				Color.Blue 				 
			};
			
			cb.Positions = new float[] {0.0f, 0.333f, 0.333f, 0.667f, 0.667f, 1.0f};
			brush.InterpolationColors = cb;
			brush.GammaCorrection = true;
			path = PathFactory.GetRoundedPath(previewRect, 3);
			e.Graphics.FillPath(brush, path);
			e.Graphics.DrawPath(Pens.White, path);
			path.Dispose();
			brush.Dispose();

			g.SmoothingMode = savedSmoothing;
		}

		/// <summary>
		/// Draws one rainbow swatch at the label's left end, with seven colors spaced at sixths of
		/// its width.
		/// </summary>
		private void lblHueShift_Paint(object sender, PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			SmoothingMode savedSmoothing = g.SmoothingMode;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			Rectangle panelRect = lblHueShift.ClientRectangle;
			Rectangle previewRect = new Rectangle(panelRect.Location, new Size(panelRect.Height * 2, panelRect.Height));
			previewRect.Inflate(-2, -2);

			LinearGradientBrush brush = new LinearGradientBrush(
				previewRect, 
				Color.Violet, 
				Color.Red,
				0.0f);

			ColorBlend cb = new ColorBlend(7);
			cb.Colors = new Color[] { 
				Color.Violet, 
				Color.Blue, 
				Color.LightBlue, 
				Color.Green, 
				Color.Yellow, 
				Color.Orange, 
				Color.Red				 
			};
			
			cb.Positions = new float[] {0.0f, 0.1667f, 0.3333f, 0.5f, 0.6667f, 0.8333f, 1.0f};
			brush.InterpolationColors = cb;
			brush.GammaCorrection = true;
			GraphicsPath path = PathFactory.GetRoundedPath(previewRect, 3);
			g.FillPath(brush, path);
			g.DrawPath(Pens.White, path);
			path.Dispose();
			brush.Dispose();

			g.SmoothingMode = savedSmoothing;
		}

		/// <summary>
		/// Owner-draws each tab: a square icon on the left, as wide as the tab is high, and the
		/// caption centered in the rest.
		/// </summary>
		private void tabControl1_DrawItem(object sender, DrawItemEventArgs e)
		{
			Graphics g = e.Graphics;
			SmoothingMode savedSmoothing = g.SmoothingMode;
			g.SmoothingMode = SmoothingMode.AntiAlias;
            RectangleF rect = e.Bounds;
			rect.Inflate(-3, -3);
            
			RectangleF textRect = rect;
			rect.Width = rect.Height;
			textRect.X = rect.Right;
			textRect.Width -= rect.Width;

			StringFormat fmt = new StringFormat();
			fmt.Alignment = StringAlignment.Center;
			fmt.LineAlignment = StringAlignment.Center;
			using (Font txtFont = new Font(e.Font, (e.State == DrawItemState.Selected) ? FontStyle.Bold : FontStyle.Regular))
				g.DrawString(tabControl1.TabPages[e.Index].Text, txtFont, SystemBrushes.ControlText, textRect, fmt);
			
			// Tab 2 (parameters) gets a card icon with three lines at quarter heights. Tabs 0 and
			// 1 get four corner squares, each 40% of the icon width, in their own color sets.
			if (e.Index == 2)
			{
				rect.Inflate(-1, 0);
                GraphicsPath path = PathFactory.GetRoundedPath(rect, 3);
				e.Graphics.FillPath(Brushes.FloralWhite, path);
				e.Graphics.DrawPath(Pens.Black, path);
				e.Graphics.DrawLine(Pens.DarkBlue, rect.X + 2, rect.Y + 1 * 0.25f * rect.Height, rect.Right - 2, rect.Y + 1 * 0.25f * rect.Height);
				e.Graphics.DrawLine(Pens.DarkBlue, rect.X + 2, rect.Y + 2 * 0.25f * rect.Height, rect.Right - 2, rect.Y + 2 * 0.25f * rect.Height);
				e.Graphics.DrawLine(Pens.DarkBlue, rect.X + 2, rect.Y + 3 * 0.25f * rect.Height, rect.Right - 2, rect.Y + 3 * 0.25f * rect.Height);
				path.Dispose();
			}
			else
			{
				float radius = rect.Width * 0.4f;
				Brush[] brushlst = new Brush[] { Brushes.Red, Brushes.Maroon, Brushes.MistyRose, Brushes.DarkRed };
				if (e.Index == 1)
					brushlst = new Brush[] { Brushes.Red, Brushes.Green, Brushes.Blue, Brushes.LightGray };
				GraphicsPath pth = PathFactory.GetRoundedPath(new RectangleF(rect.X, rect.Y, radius, radius), 2);
				e.Graphics.FillPath(brushlst[0], pth);
				e.Graphics.DrawPath(Pens.Black, pth);
				pth.Dispose();
				pth = PathFactory.GetRoundedPath(new RectangleF(rect.Right - radius, rect.Y, radius, radius), 2);
				e.Graphics.FillPath(brushlst[1], pth);
				e.Graphics.DrawPath(Pens.Black, pth);
				pth.Dispose();
				pth = PathFactory.GetRoundedPath(new RectangleF(rect.Left, rect.Bottom - radius, radius, radius), 2);
				e.Graphics.FillPath(brushlst[2], pth);
				e.Graphics.DrawPath(Pens.Black, pth);
				pth.Dispose();
				pth = PathFactory.GetRoundedPath(new RectangleF(rect.Right - radius, rect.Bottom - radius, radius, radius), 2);
				e.Graphics.FillPath(brushlst[3], pth);
				e.Graphics.DrawPath(Pens.Black, pth);
				pth.Dispose();
			}

			g.SmoothingMode = savedSmoothing;
		}

		/// <summary>
		/// ItemCheck fires before the check state changes, so e.NewValue is used. Row 0 sets
		/// PathOutliner, and other rows set Enabled on the preset of the same name.
		/// </summary>
		private void clbPresets_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
            if (e.Index > 0)
            {
                ChartItem cs = Document.GetPreset((string)clbPresets.Items[e.Index]);
                if (cs != null)
                {
                    cs.Enabled = e.NewValue == CheckState.Checked;
                    Document.NotifyChanges();
                }
            }
            else if (e.Index == 0)
            {
                this.Document.PathOutliner = e.NewValue == CheckState.Checked;
            }
		}

        /// <summary>
        /// Resyncs everything after a row change. It sets tempValParams, the grid's selected
        /// property and the custom checkbox, matches the gallery, rereads the track bars, repaints
        /// and raises InfoChanged.
        /// </summary>
        private void clbPresets_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            tempValParams = null;
            this.SelectedPainter.SelectedProperty = null;
            if (clbPresets.SelectedIndex > 0)
            {
                ChartItem cs = Document.GetPreset((string)clbPresets.SelectedItem);
                if (cs != null)
                {
                    tempValParams = cs.Params;
                    this.SelectedPainter.SelectedProperty = cs.Alias;
                    // Guards the programmatic Checked change; otherwise cbCustom_CheckedChanged
                    // would create or drop the element's parameters.
                    isColLock = true;
                    cbCustom.Checked = (cs.Params != null);
                    isColLock = false;
                    cbCustom.Enabled = true;
                    label1.Text = cs.Name;

                    // A "Name.Text" element without its own parameters previews and edits the base
                    // element "Name" when that element has parameters, and FromBaseElement records
                    // this on the painter.
                    if (cs.Params == null && cs.Alias.IndexOf(".Text") > 0)
                    {
                        string basePropName = cs.Alias.Substring(0, cs.Alias.IndexOf(".Text"));
                        cs = Document.GetPreset(basePropName);
                        if (cs.Params != null)
                        {
                            tempValParams = cs.Params;
                            this.SelectedPainter.SelectedProperty = cs.Alias;
                            SelectedPainter.FromBaseElement = true;
                        }
                    }
                }
            }
            else if (clbPresets.SelectedIndex == 0)
            {
                // The default row always counts as custom and the box is locked. isColLock is not
                // set, but cbCustom_CheckedChanged does nothing while row 0 is selected.
                cbCustom.Checked = true;
                cbCustom.Enabled = false;
                label1.Text = LocalizationManager.GetString("Default settings are used for data elements.");
            }
            // Matching the gallery may change its index and so run lbPresets_SelectedIndexChanged
            // before the track bars are reread.
            PainterDocument(tempValParams);
            tbHueShift.Value = smartPainter.HueShift;
            tbLightness.Value = smartPainter.Brightness; 
            tbSaturation.Value = smartPainter.Saturation;                                    
            UpdateControl(); 
            pnlPreview.Invalidate();
            propertyGrid1.Refresh();

            this.OnInfoChanged((string)clbPresets.SelectedItem, System.EventArgs.Empty);
        }

        /// <summary>
        /// Checking the box gives a named element a copy of the document's current values, with
        /// slot 9 set from Enabled, if it had none. Unchecking drops the element's values, and a
        /// "Name.Text" element then shows its base element's values when those exist.
        /// </summary>
        private void cbCustom_CheckedChanged(object sender, System.EventArgs e)
        {
            if (isColLock) return;

            if (clbPresets.SelectedIndex > 0)
            {
                ChartItem cs = Document.GetPreset((string)clbPresets.SelectedItem);
                if (cs != null)
                {
                    if (cbCustom.Checked)
                    {
                        if (cs.Params == null)
                        {
                            float[] pr = Document.GetAllValues();
                            pr[9] = cs.Enabled ? 1 : 0;
                            cs.Params = pr;
                        }
                    }
                    else
                    {
                        cs.Params = null;
                        if (cs.Alias.IndexOf(".Text") > 0)
                        {
                            string basePropName = cs.Alias.Substring(0, cs.Alias.IndexOf(".Text"));
                            ChartItem temp = Document.GetPreset(basePropName);
                            if (temp != null)
                                if (temp.Params != null)
                                    cs = temp;
                        }
                    }
                    this.SelectedPainter.SelectedProperty = cs.Alias;
                    tempValParams = cs.Params;
                    PainterDocument(tempValParams);
                    pnlPreview.Invalidate();
                    Document.NotifyChanges();
                }
            }
        }
        
        /// <summary>
        /// A null val is resolved to the selected element's parameters or, failing that, the
        /// document's base values. PaletteToIndex then maps the array to the gallery index that
        /// gets selected.
        /// </summary>
        internal void PainterDocument(float[] val)
        {
            if (val == null)
            {
                ChartItem cs = Document.GetPreset((string)clbPresets.SelectedItem);

                val = (cs == null || cs.Params == null) ? Document.GetBaseValues() : cs.Params;
            }

            lbPresets.SelectedIndex = ChartItem.PaletteToIndex(val);
        }
      
        /// <summary>
        /// Matches the gallery against whatever values are currently in effect.
        /// </summary>
        internal void PathHelper()
        {
            PainterDocument(null);
        }

        /// <summary>
        /// Repeats the Document setter's control sync for the current document without creating a
        /// new painter, so it needs Document to have been set before.
        /// </summary>
        internal void Reload()
        {
            tbHueShift.Value = smartPainter.HueShift;
            tbLightness.Value = smartPainter.Brightness;
            tbSaturation.Value = smartPainter.Saturation;
            UpdateControl();
                                    
            clbPresets.Items.Clear();
            clbPresets.Items.Add("Default");
            clbPresets.SetItemChecked(0, Document.PathOutliner);

            string[] s = Document.GetPresetNames();
            if (s != null)
            {
                for (int i = 0; i < s.Length; i++)
                {
                    int index = clbPresets.Items.Add(s[i]);
                    ChartItem cs = Document.GetPreset(s[i]);
                    clbPresets.SetItemChecked(index, cs.Enabled);
                }
            }

            // As in the Document setter, the list was just cleared, so this raises
            // clbPresets_SelectedIndexChanged.
            clbPresets.SelectedIndex = 0;

            PathHelper();
            propertyGrid1.Refresh();
            pnlPreview.Invalidate();
        }
	}
}
