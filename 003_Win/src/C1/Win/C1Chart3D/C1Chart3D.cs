using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using C1.Win.C1ChartBase;

namespace C1.Win.C1Chart3D
{
	/// <summary>
	/// The 3D chart control: surface, bar and scatter charts of grid or point data, with
	/// contours and zones, axes, legend, titles and labels.
	/// </summary>
	[ToolboxItem(true)]
	[Designer(typeof(Chart3DDesigner))]
	[LocalizedDescription("Represents a charting control that renders 3D surface, bar and scatter charts.")]
	public class C1Chart3D : baseChart
	{
		#region fields
		private Chart3DGroups _groups;
		internal Chart3DArea _area;
		internal Chart3DLegend fLegend;
		private Chart3DTitle _header;
		private Chart3DTitle _footer;
		private Chart3DLabels _labels;
		private bool _repaint = true;
		// Set by the interaction when a drag ends; the chart draws everything anew on each paint,
		// so nothing reads it.
		internal bool fullRedraw = true;
		// Suspends the mouse and key interaction.
		internal bool interactionSuspended;
		internal int _deserializing;
		// While above zero (a collection editor is open), the chart area does not invalidate.
		internal int m_PreventChartAreaInvalidation;
		internal bool isLoaded;
		#endregion

		/// <summary>
		/// Occurs when the chart changes.
		/// </summary>
		public event EventHandler ChartChanged;

		/// <summary>
		/// Creates a chart showing the default surface.
		/// </summary>
		public C1Chart3D()
		{
			init();
			SetDefaultChart(false);
			_area.View.Interaction.AttachHandlers(true);
			isLoaded = true;
		}

		private void init()
		{
			_deserializing++;
			_groups = new Chart3DGroups(this);
			_area = new Chart3DArea(m_areaStyle, this);
			m_chartarea = _area;
			fLegend = new Chart3DLegend(m_legendStyle, this);
			m_legend = fLegend;
			_header = new Chart3DTitle(m_header);
			_footer = new Chart3DTitle(m_footer);
			_labels = new Chart3DLabels(this);
			_groups.Initialize();
			_deserializing--;
		}

		#region properties
		/// <summary>
		/// Gets the chart area: the plot cube with the view and the axes.
		/// </summary>
		[LocalizedDescription("Gets the chart area.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Chart3DArea ChartArea
		{
			get { return _area; }
		}

		/// <summary>
		/// Gets the chart groups.
		/// </summary>
		[LocalizedDescription("Gets the chart groups.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Chart3DGroups ChartGroups
		{
			get { return _groups; }
		}

		/// <summary>
		/// Gets the labels.
		/// </summary>
		[LocalizedDescription("Gets the chart labels.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Chart3DLabels ChartLabels
		{
			get { return _labels; }
		}

		/// <summary>
		/// Gets the legend.
		/// </summary>
		[LocalizedDescription("Gets the legend.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Chart3DLegend Legend
		{
			get { return fLegend; }
		}

		/// <summary>
		/// Gets the header.
		/// </summary>
		[LocalizedDescription("Gets the header.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Chart3DTitle Header
		{
			get { return _header; }
		}

		/// <summary>
		/// Gets the footer.
		/// </summary>
		[LocalizedDescription("Gets the footer.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Chart3DTitle Footer
		{
			get { return _footer; }
		}

		/// <summary>
		/// Gets the contour styles shared by the chart groups.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Chart3DContourStyles ContourStyles
		{
			get { return _groups.ContourStyles; }
		}

		/// <summary>
		/// Gets or sets the mouse and key bindings as text.
		/// </summary>
		[Browsable(false)]
		[DefaultValue("")]
		public string InteractionData
		{
			get { return _area.View.Actions.Save(); }
			set
			{
				if (value == null || value.Length == 0)
					return;
				_area.View.Actions.Clear();
				_area.View.Actions.Load(value);
			}
		}

		/// <summary>
		/// Gets or sets whether changes repaint the chart.
		/// </summary>
		[Browsable(false)]
		[DefaultValue(true)]
		public bool Repaint
		{
			get { return _repaint; }
			set
			{
				_repaint = value;
				if (value)
					Invalidate();
			}
		}

		internal bool IsDesignerHosted
		{
			get { return Site != null && Site.DesignMode; }
		}
		#endregion

		#region hit test
		/// <summary>
		/// The parts of the chart.
		/// </summary>
		public enum HitTestSection
		{
			/// <summary>Outside every part.</summary>
			None,
			/// <summary>The chart area.</summary>
			ChartArea,
			/// <summary>The legend.</summary>
			Legend,
			/// <summary>The header.</summary>
			Header,
			/// <summary>The footer.</summary>
			Footer
		}

		/// <summary>
		/// Returns the part of the chart at a point of the control.
		/// </summary>
		public HitTestSection PtInRect(int x, int y)
		{
			if (_header.Visible && _header.Label.Bounds.Contains(x, y))
				return HitTestSection.Header;
			if (_footer.Visible && _footer.Label.Bounds.Contains(x, y))
				return HitTestSection.Footer;
			if (fLegend.Visible && fLegend.Bounds.Contains(x, y))
				return HitTestSection.Legend;
			if (_area.PlotContains(x, y))
				return HitTestSection.ChartArea;
			return HitTestSection.None;
		}
		#endregion

		#region change notification
		internal void OnChartChanged(ChangeArgs args)
		{
			if (_deserializing > 0)
				return;
			if (_repaint)
				Invalidate();
			if (ChartChanged != null)
				ChartChanged(this, args);
		}

		// Tells the designer that the chart is about to change.
		internal void m_dispChanges()
		{
			OnChartChanged(new ChangeArgs());
		}

		/// <summary>
		/// Draws the whole chart again.
		/// </summary>
		public void ForceInvalidate()
		{
			Invalidate();
		}
		#endregion

		#region init and reset
		/// <summary>
		/// Starts a batch of changes: nothing is drawn or reported until EndInit.
		/// </summary>
		public override void BeginInit()
		{
			base.BeginInit();
			_deserializing++;
		}

		/// <summary>
		/// Ends a batch of changes.
		/// </summary>
		public override void EndInit()
		{
			if (_deserializing > 0)
				_deserializing--;
			base.EndInit();
			if (_deserializing == 0)
				OnChartChanged(new ChangeArgs());
		}

		/// <summary>
		/// Clears the chart: one empty surface group and default view, axes, legend and titles.
		/// </summary>
		public override void Reset()
		{
			_area.View.Interaction.AttachHandlers(false);
			base.Reset();
			init();
			_area.View.Interaction.AttachHandlers(true);
			ForceInvalidate();
		}

		/// <summary>
		/// Fills the chart with the default surface.
		/// </summary>
		/// <param name="notify">Whether ChartChanged is raised.</param>
		public void SetDefaultChart(bool notify)
		{
			_deserializing++;
			_groups.Initialize();
			_groups[0].ChartData.CreateDefaultGrid();
			_deserializing--;
			if (notify)
				OnChartChanged(new ChangeArgs());
			else
				ForceInvalidate();
		}

		internal string BaseVersionSR()
		{
			return typeof(C1Chart3D).Assembly.GetName().Version.ToString();
		}
		#endregion

		#region save and load
		/// <summary>
		/// Returns the chart as XML.
		/// </summary>
		public override string SaveChartToString()
		{
			return new ChartSerializer(this).ToXml(true);
		}

		/// <summary>
		/// Loads the chart from XML made by SaveChartToString.
		/// </summary>
		public override void LoadChartFromString(string s)
		{
			new ChartSerializer(this).LoadFromXml(s);
		}

		/// <summary>
		/// Saves the chart to an XML file.
		/// </summary>
		public void SaveChartToFile(string fileName)
		{
			new ChartSerializer(this).SaveToFile(fileName);
		}

		/// <summary>
		/// Loads the chart from an XML file made by SaveChartToFile.
		/// </summary>
		public void LoadChartFromFile(string fileName)
		{
			new ChartSerializer(this).LoadFromFile(fileName);
		}

		/// <summary>
		/// Saves the chart without its data to an XML file.
		/// </summary>
		public void SaveChartTemplateToFile(string fileName)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(SaveChartToString());
			RemoveData(doc);
			doc.Save(fileName);
		}

		/// <summary>
		/// Loads the chart settings from an XML file, keeping the data of the chart.
		/// </summary>
		public void LoadChartTemplateFromFile(string fileName)
		{
			XmlDocument doc = new XmlDocument();
			doc.Load(fileName);
			RemoveData(doc);
			Chart3DData data = _groups.Group0 != null ? _groups.Group0.ChartData : null;
			LoadChartFromString(doc.OuterXml);
			if (data != null && _groups.Group0 != null)
				_groups.Group0.ChartData = data;
		}

		private static void RemoveData(XmlDocument doc)
		{
			foreach (XmlNode n in doc.SelectNodes("//ChartData"))
				n.ParentNode.RemoveChild(n);
		}
		#endregion

		/// <exclude/>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			Focus();
			base.OnMouseDown(e);
		}
	}
}
