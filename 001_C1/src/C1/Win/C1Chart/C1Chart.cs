using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using C1.Win.C1ChartBase;
namespace C1.Win.C1Chart
{
	/// <summary>
	/// The C1Chart is the main charting control used to render charts
	/// </summary>
	[ToolboxItem(true), ToolboxBitmap(typeof(C1Chart), "C1Chart.png")]
	[LocalizedDescription("Represents a charting control that can render various types of 2D charts (Legacy, use FlexChart instead).")]
	public class C1Chart : baseChart , IC1ChartBase
	{
		#region Fields

		private const int WM_THEMECHANGED = 0x031A;

		private System.ComponentModel.Container components;
		private ChartLabels cs_Labels;
		private ChartGroups cs_Groups;
		private int groupnumber;
		private Style cs_Style;
		private Title cs_Header;
		private Title cs_Footer;
		private Area cs_ChartArea;
		private Legend cs_Legend;
		internal LicenseHolder m_UpgradeChecker;
		internal Interaction myInteraction;
		internal object dataSource;
		internal ChartWizard _legacyLink;
		protected internal object m_webChart;
		internal bool auxFlag1;
		internal bool SetDefaultOnLoadChart;
		internal bool template;
		internal ChartToolTip toolTip;
		internal Image[] m_images;
		internal string[] m_imageNames;
		protected internal bool m_webDesign;
		internal bool auxFlag2;
		private C1ChartCanvasRenderer viewManager;
		private ColorGeneration colorGeneration;
		private SmartPainterCore smartPainter;
		private VisualEffects visualEffects;
		private Font themeFont;

		#endregion

		#region Constructor

		private void init()
		{
			cs_Style = null;
			cs_Header = null;
			cs_Footer = null;
			cs_ChartArea = null;
			cs_Legend = null;
			// loading a template keeps the groups, whose data the template does not carry
			if (cs_Groups == null || !template)
				cs_Groups = new ChartGroups(this);
			// On a repeated init the trackers of the old area's three axes are cleared before that
			// area is replaced, so the discarded area does not keep tracked state.
			if (m_chartarea != null)
			{
				ChartAreaCore oldArea = m_chartarea as ChartAreaCore;
				oldArea.AxisX.Tracker.Clear();
				oldArea.AxisY.Tracker.Clear();
				oldArea.AxisY2.Tracker.Clear();
			}
			m_chartarea = new ChartAreaCore(m_areaStyle, this);
			// Interaction is created only for a non-web chart. On later inits the same Interaction
			// object is kept and pointed at the new area, so its subscribers and settings survive
			// a Reset.
			if (!m_isWeb)
			{
				if (myInteraction == null)
					myInteraction = new Interaction((ChartAreaCore)m_chartarea);
				else
					myInteraction.ChartContext = (ChartAreaCore)m_chartarea;
			}
			m_legend = new SeriesLegend(m_legendStyle, this);
			cs_Labels = new ChartLabels(this);
			chart2DPropBag = new Chart2DPropBag(this);
			// toolTip must already exist, which is why both constructors create it before calling
			// init.
			toolTip.Chart = this;
		}

		/// <summary>
		/// Resets the chart to its default state.
		/// </summary>
		public override void Reset()
		{
			InvalidateCanvas();
			// The load methods set SetDefaultOnLoadChart around Reset, so loading keeps the bound
			// DataSource. A plain Reset unbinds it.
			if (!SetDefaultOnLoadChart)
				DataSource = null;
			base.Reset();
			this.init();
			// Group numbering restarts together with the rebuilt groups.
			groupnumber = 0;
			this.SmartPainter.ResetPresets();
			RevalidateCanvas();
		}

		/// <summary>
		/// Simple chart Constructor
		/// </summary>
		public C1Chart()
		{			
			toolTip = new ChartToolTip();
			this.colorGeneration = ColorGeneration.Custom;
			// The license is validated only when the control is created from outside this
			// assembly. Internal creation uses an unvalidated holder.
			if (!System.Reflection.Assembly.GetCallingAssembly().Equals(System.Reflection.Assembly.GetExecutingAssembly()))
			{
				m_UpgradeChecker = new LicenseHolder();
				m_UpgradeChecker.ValidateType(typeof (C1Chart), this);
			}
			else
			{
				m_UpgradeChecker = new LicenseHolder (false);
			}

			this.init();

			// The handler is attached only in the public constructor. A chart built with the info
			// constructor does not repaint on visual-effect changes through this path.
			this.SmartPainter.Changed2 += new EventHandler(this.OnSmartPainterChanged);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		protected C1Chart( string info ) :  base( info )
		{
			toolTip = new ChartToolTip();
			this.colorGeneration = ColorGeneration.Custom;

			m_UpgradeChecker = new LicenseHolder( info );
			m_UpgradeChecker.ValidateTypeInAssembly( typeof( C1Chart ), this,
				System.Reflection.Assembly.GetCallingAssembly() );
			
			this.init();
		}

		internal int GroupNumber()
		{
			// Numbering restarts at 0 only when both groups have no series. Otherwise every call
			// hands out the next number, even after series are removed.
			if(ChartGroups.Group0.ChartData.SeriesList.Count+ChartGroups.Group1.ChartData.SeriesList.Count == 0 )
				groupnumber = 0;
			int temp = groupnumber;
			groupnumber++;
			return temp;
		}

		#endregion
		internal ChartAreaCore ChartObject
		{
			get
			{
				return (ChartAreaCore)base.ChartArea;
			}
		}
		internal virtual StyleSheet CurrentTheme
		{
			get
			{
				return m_theme;
			}
			set
			{
				m_theme = value;
				// The handler is detached while the theme's control style is copied in, so the
				// copy does not raise Style_Changed. After it is reattached, each element applies
				// the new style explicitly.
				m_ctrlStyle.StyleChanged -= new ChartStyleChangedHandler(this.Style_Changed);
				m_ctrlStyle.CopyFrom(m_theme.GetStyle("Control"));
				m_ctrlStyle.StyleChanged += new ChartStyleChangedHandler(this.Style_Changed);
				m_chartarea.ApplyStyleChange(m_ctrlStyle);
				m_footer.ApplyStyleChange(m_ctrlStyle);
				m_header.ApplyStyleChange(m_ctrlStyle);
				m_legend.ApplyStyleChange(m_ctrlStyle);
				cs_Labels.ApplyDefaultStyle(m_ctrlStyle);
			}
		}
		/// <summary>
		/// Occurs after control was created.
		/// </summary>
		protected override void OnCreateControl()
		{
			base.OnCreateControl();
			// Default groups are created only at design time.
			if(this.DesignMode)
			{
				ChartGroups.Init();
			}
		}

		/// <summary>
		/// Sets the Chart DataSource to some default values
		/// </summary>
		protected void SetDefaultData(  )
		{
			ChartGroups.Init();					
		}
		/// <summary>
		/// Removes all series in the Chart DataSource
		/// </summary>
		protected void AddSampleData()
		{
			ClearSeries();
		}
		/// <summary>
		/// Removes all series in the Chart DataSource
		/// </summary>
		internal void ClearSeries()
		{

			// Only group 0 is cleared. HoldUpdate is turned off first, so OnUpdate takes effect
			// right away.
			ChartData data = ChartGroups.Group0.ChartData;
			data.HoldUpdate = false;
			data.SeriesList.Clear();
			data.OnUpdate();
		}
		#region public methods
		/// <summary>
		/// Draws chart content in the passed location
		/// </summary>
		/// <param name="g">Graphics object where chart will be drawn</param>
		/// <param name="r">Rectangle for drawing area</param>
		public override  void Draw(System.Drawing.Graphics g, System.Drawing.Rectangle r)
		{
			// When a legacy surface image is present, it is stretched into r and none of the chart
			// layout below runs.
			if(_legacyLink != null && _legacyLink.Surface != null)
			{
				g.DrawImage(_legacyLink.Surface, r);
				return;
			}

			// When the target rectangle is offset, drawing is shifted with a transform and the
			// rectangle is moved to 0,0, so the layout code always works from the origin. The same
			// shift is undone at the end.
			bool translateOrigin = r.X != 0 || r.Y != 0;
			Point modelOrigin = Point.Empty;
			if (translateOrigin)
			{
				modelOrigin = r.Location;
				g.TranslateTransform(r.X, r.Y);
				r.X = 0;
				r.Y = 0;
			}
			// Notification is turned off while Bounds is set, so resizing for a draw does not
			// raise Changed2. That event would set effectsChanged and invalidate the control,
			// which would cause another paint.
			SmartPainter.notifyEnabled = false;
			SmartPainter.Bounds = r;
			SmartPainter.notifyEnabled = true;
			ChartLabels cl = ChartLabels;
			// The extra label items and rectangles are cleared on each draw, so items from an
			// earlier layout do not build up.
			if (cl != null)
			{
				cl.extraItems.Clear();
				cl.extraRects.Clear();
			}
			cs_Groups.UpdateSeriesStyles();
			base.Draw(g, r);
			this.OnPaintAfterPlotArea(g);			
			// Labels are laid out after base.Draw, because their auto positions depend on the plot
			// just computed. In this path the LayoutLabels event runs between auto-positioning and
			// final layout, so handlers can adjust the positions.
			if (isDream)
			{
				cs_Labels.AutoPositionLabels(g, r);
				this.OnLayoutLabels(EventArgs.Empty);
				cs_Labels.LayoutLabels(g, r);
			}
			else
			{
				cs_Labels.Draw(g, r);
			}
			string nagText = null;
			if (m_UpgradeChecker.IsLicensed && m_UpgradeChecker.IsEnabled)
			{
				nagText = LocalizationManager.GetString("This image was generated\nby an evaluation version\nof VelteNor C1Chart");
			}

			// m_nagText is used only when no localized text was chosen above.
			if (nagText == null && m_nagText!=null)
				nagText = m_nagText;

			if (nagText != null)
			{
				this.drawNagText(g, nagText, r.Size);
			}
			// This reverses the translation made above. An early return or exception between the
			// two calls would leave the caller's Graphics shifted.
			if (translateOrigin && modelOrigin != Point.Empty)
				g.TranslateTransform(-modelOrigin.X, -modelOrigin.Y);
		}

		/// <summary>
		/// Gets the chart element based on XCoord and YCoord
		/// </summary>
		/// <param name="XCoord">X location</param>
		/// <param name="YCoord">Y location</param>
		/// <returns>ChartRegionEnum</returns>
		public ChartRegionEnum ChartRegionFromCoord(int XCoord, int YCoord)
		{
			int i = cs_Labels.HitTestIndex(XCoord, YCoord);
			if (i == 0)
				i = this.getChartRegion(XCoord, YCoord);
			return (ChartRegionEnum)i;
		}
		/// <summary>
		/// Releases the resources used by the chart.
		/// </summary>
		public new void Dispose()
		{
			// The license is released before the renderer, tooltip and components are disposed.
			m_UpgradeChecker.ReleaseLicense();
			if(viewManager != null) 
			{
				viewManager.Dispose();
			}
			if(toolTip != null)
			{
				toolTip.Dispose();
			}

			if(this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose();
		}

		#endregion

		#region additional properties

		/// <summary>
		/// Gets or sets a value indicating whether to allow the chart to redraw itself.
		/// </summary>
		[LocalizedCategory("Behavior"), DefaultValue(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		LocalizedDescription("Gets or sets permission to allow the chart to redraw itself"),
		RefreshProperties(RefreshProperties.Repaint)]
		public bool Repaint
		{
			get
			{
				return repaint;
			}
			set
			{
				repaint = value;
				// Setting Repaint to true also clears any pending repaint count and invalidates.
				// Setting it to false only stops redraws.
				if(value)
				{
					needRepaint = 0;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets the Chart wide Style
		/// </summary>
		[LocalizedCategory("Appearance"),
		LocalizedDescription("Gets the chart style"),
		RefreshProperties(RefreshProperties.Repaint)]
		public Style Style
		{
			get
			{
				// The wrapper objects are created lazily on first access. init sets them to null,
				// so after a Reset they wrap the new core objects.
				if(this.cs_Style == null)
				{
					this.cs_Style = Style.FromBaseStyle(m_ctrlStyle);
				}
				return this.cs_Style;
			}
		}

		/// <summary>
		/// Gets the chart Header
		/// </summary>
		[LocalizedCategory("Titles"),
		LocalizedDescription("Gets the chart header"),
		RefreshProperties(RefreshProperties.Repaint)]
		public Title Header
		{
			get
			{
				if(this.cs_Header == null)
				{
					this.cs_Header = Title.CreateInstance(base.Header);
				}
				return this.cs_Header;
			}
		}
		/// <summary>
		/// Gets the chart footer
		/// </summary>
		[LocalizedCategory("Titles"),
		LocalizedDescription("Gets the chart footer"),
		RefreshProperties(RefreshProperties.Repaint)]
		public Title Footer
		{
			get
			{
				if(this.cs_Footer == null)
				{
					this.cs_Footer = Title.CreateInstance(base.Footer);
				}
				return this.cs_Footer;
			}
		}
		/// <summary>
		/// Gets the chart area
		/// </summary>
		[LocalizedCategory("Misc"),
		LocalizedDescription("Gets the ChartArea object."),
		RefreshProperties(RefreshProperties.Repaint)]
		public Area ChartArea
		{
			get
			{
				if(this.cs_ChartArea == null)
				{
					this.cs_ChartArea = Area.FromCore( (ChartAreaCore)base.ChartArea);
				}
				return this.cs_ChartArea;
			}
		}
		/// <summary>
		/// Returns the custom labels collection
		/// </summary>
		[LocalizedCategory("Misc"),
		LocalizedDescription("Gets the ChartLabels object"),
		RefreshProperties(RefreshProperties.Repaint)]
		public ChartLabels ChartLabels
		{
			get {return cs_Labels;}
		}
		
		/// <summary>
		/// Returns the chart groups collection
		/// </summary>
		[LocalizedCategory("Misc"), 
		LocalizedDescription("Gets the ChartGroups object.  Each ChartGroup contains information related to data values and appearance"),
		RefreshProperties(RefreshProperties.Repaint)]
		public ChartGroups ChartGroups
		{
			get {return cs_Groups;}
		}
		/// <summary>
		/// Returns the legend object
		/// </summary>
		[LocalizedCategory("Titles"),
		LocalizedDescription("Gets the chart legend"),
		RefreshProperties(RefreshProperties.Repaint)]
		public Legend Legend
		{
			get
			{
				if(this.cs_Legend == null)
				{
					this.cs_Legend = Legend.CreateInstance((SeriesLegend)base.Legend);
				}
				return this.cs_Legend;
			}
		}
		#endregion	

		#region Image Output

		/// <summary>
		/// Returns an Image object of the current chart Size
		/// </summary>
		public new Image GetImage(Size sz)
		{
			return base.GetImage(sz);
		}

		/// <summary>
		/// Returns an Image object
		/// </summary>
		public new Image GetImage()
		{
			return base.GetImage();
		}

		/// <summary>
		/// Returns an Image object in a specific ImageFormat and Size
		/// </summary>
		public new Image GetImage(System.Drawing.Imaging.ImageFormat imgfmt, Size sz)
		{
			return base.GetImage(imgfmt, sz);
		}

		/// <summary>
		/// Returns an Image object in a specific ImageFormat
		/// </summary>
		public new Image GetImage(System.Drawing.Imaging.ImageFormat imgfmt)
		{
			return base.GetImage(imgfmt);
		}

		/// <summary>
		/// Returns an Metafile object with the current chart Size
		/// </summary>
		public Metafile GetMetafile()
		{
			return getMetafile(this.Size, EmfType.EmfPlusDual);
		}

		/// <summary>
		/// Returns an Metafile object with the specified Size
		/// </summary>
		public Metafile GetMetafile(Size sz)
		{
			return getMetafile(sz, EmfType.EmfPlusDual);
		}

		/// <summary>
		/// Returns an Metafile object with the emf Type
		/// </summary>
		public Metafile GetMetafile(Size sz, System.Drawing.Imaging.EmfType emfType)
		{
			return getMetafile(sz, emfType);
		}

		#endregion

		#region SaveChart to File

		/// <summary>
		/// Saves the current chart display to a file
		/// </summary>
		/// <param name="Filename">string</param>
		public void SaveChartToFile(string Filename)
		{			
			this.chart2DPropBag.SaveToFile(Filename);
		}

		/// <summary>
		/// Saves the current chart display and images as XML to the file specified.
		/// </summary>
		/// <param name="Filename">The name of the file to save the chart XML to.</param>
		public void SaveChartAndImagesToFile(string Filename)
		{
			string newcontent = this.SaveChartAndImagesToString(true);	
			// The file is created or overwritten. The writer is not closed if Write throws.
			System.IO.StreamWriter newfile = System.IO.File.CreateText(Filename);
			newfile.Write(newcontent);
			newfile.Close();
		}

		/// <summary>
		/// Saves the current chart display to a file only as a chart theme
		/// </summary>
		/// <param name="Filename">string</param>
		public void SaveChartTemplateToFile(string Filename)
		{
			// The template flag is raised only for the duration of the save. An exception from the
			// save leaves it set.
			template = true;
			this.SaveChartAndImagesToFile(Filename);	
			template = false;
		}

		/// <summary>
		/// Saves the current chart display to a string without the groups and a different tag name
		/// </summary>
		public string SaveChartTemplateToString()
		{
			template = true;
			string retstring = this.SaveChartAndImagesToString(false);	
			template = false;
			return retstring;
		}

		/// <summary>
		/// Saves the current chart display to a string without the groups and a different tag name
		/// </summary>
		public string SaveChartTemplateToString(bool formatting)
		{
			template = true;
			string retstring = this.SaveChartAndImagesToString(formatting);	
			template = false;
			return retstring;
		}

		#endregion
		
		#region LoadChart from File

		private void synchronizeProperties()
		{
			if (dataSource != null)
			{
				this.ReSetMemberPath();
			}
		}

		private void AlignDataWithTooltipBehavior()
		{
			// Toggling an enabled tooltip off and on again re-attaches it to the newly loaded
			// data. A disabled tooltip is left as it is.
			if(this.ToolTip.Enabled)
			{
				this.ToolTip.Enabled  = false;
				this.ToolTip.Enabled = true;
			}
		}
		/// <summary>
		/// Loads a chart from an XML file specified.
		/// </summary>
		/// <param name="Filename">Filename to load the chart from</param>
		public void LoadChartFromFile(string Filename)
		{
			InvalidateCanvas();
			// The flag is raised only for Reset, so that DataSource survives the reset. It is
			// cleared before loading.
			this.SetDefaultOnLoadChart = true;
			this.Reset();
			this.SetDefaultOnLoadChart = false;
			this.chart2DPropBag.LoadFromFile(Filename);
			// After a load, series bound to a data source re-read their data.
			this.synchronizeProperties();
			this.AlignDataWithTooltipBehavior();
			RevalidateCanvas();
		}

		/// <summary>
		/// Loads a chart from an XML file specified as a chart template file.
		/// </summary>
		/// <param name="Filename">Filename to load the chart from</param>
		public void LoadChartTemplateFromFile(string Filename)
		{
			InvalidateCanvas();
			// Data bindings are suspended around the reset and the load, so the template replaces
			// only appearance. The saved bindings are then restored before template is cleared.
			object temp = this.ChartGroups.SuspendDataBindings();
			this.template = true;
			this.SetDefaultOnLoadChart = true;
			this.Reset();
			this.SetDefaultOnLoadChart = false;
			// This calls LoadChartFromString, which resets the chart again. The bindings suspended
			// above are restored only after that.
			this.LoadChartAndImagesFromFile(Filename);
			this.ChartGroups.RestoreDataBindings(temp);
			this.template = false;
			this.synchronizeProperties();
			this.AlignDataWithTooltipBehavior();
			RevalidateCanvas();
		}

		/// <summary>
		/// Loads a chart from the supplied string as a chart template file.
		/// </summary>
		/// <param name="str">a string containing the XML serialized theme.  Anything in the Groups section will be disregarded</param>
		public void LoadChartTemplateFromString(string str)
		{
			InvalidateCanvas();
			object temp = this.ChartGroups.SuspendDataBindings();
			this.template = true;
			this.SetDefaultOnLoadChart = true;
			this.Reset();
			this.SetDefaultOnLoadChart = false;
			this.LoadChartAndImagesFromString(str);
			this.ChartGroups.RestoreDataBindings(temp);
			this.template = false;
			this.synchronizeProperties();
			this.AlignDataWithTooltipBehavior();
			RevalidateCanvas();
		}

		/// <summary>
		/// Loads a chart and its images from the XML file specified.
		/// </summary>
		/// <param name="Filename">The filename that contains the XML serialized chart.</param>
		public void LoadChartAndImagesFromFile(string Filename)
		{
			// The reader is not closed if ReadToEnd throws.
			System.IO.StreamReader sr = System.IO.File.OpenText(Filename);
			string xml = sr.ReadToEnd();
			sr.Close();
			this.LoadChartAndImagesFromString(xml);
		}
		#endregion

		#region Serialization Methods

		/// <summary>
		/// Overrides the SaveChartToString method to call the property bag for processing.
		/// </summary>
		public override string SaveChartToString()
		{		
			return this.chart2DPropBag.ToXml();
		}

		/// <summary>
		/// Calls the property bag for string processing with formatting.
		/// </summary>
		public string SaveChartToString(bool formatting)
		{		
			return this.chart2DPropBag.ToXml(formatting);
		}

		/// <summary>
		/// Saves Chart XML and Images as a single string with formatting.
		/// </summary>
		public string SaveChartAndImagesToString(bool formatting)
		{		
			// start with the property bag as a string
			string prop = this.chart2DPropBag.ToXml(formatting);
		
			// save any images to
			string images = ImageSerializer.WriteImagesXml(((Control)this).BackgroundImage, this.ImageNames, this.Images, formatting);

			// add the string to the sb
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			// With formatting, the property XML and the images XML go on separate lines. Without
			// it they are joined directly. The images part is added only when it is not empty.
			if(formatting)
			{
				sb.AppendLine(prop);
				prop = null;
				if (images != null && images.Length > 0)
				{
					sb.AppendLine(images);
					images = null;
				}
			}
			else
			{
				sb.Append(prop);
				prop = null;
				if (images != null && images.Length > 0)
				{
					sb.Append(images);
					images = null;
				}
			}
			return sb.ToString();
		}
	
		/// <summary>
		/// Overrides the LoadChartFromString method to call the property bag for processing.
		/// </summary>
		/// <param name="str">String containing the serialized chart information</param>
		public override void LoadChartFromString(string str)
		{
			InvalidateCanvas();
			this.SetDefaultOnLoadChart = true;
			this.Reset();
			this.SetDefaultOnLoadChart = false;
			this.chart2DPropBag.LoadFromXml(str);
			this.synchronizeProperties();
			this.AlignDataWithTooltipBehavior();

			RevalidateCanvas();
		}

		/// <summary>
		/// Overrides the LoadChartAndImagesFromString method to call the property bag for processing.
		/// </summary>
		/// <param name="str">String containing the serialized chart information</param>
		public void LoadChartAndImagesFromString(string str)
		{
			// to store the background image
			Image bckgrndImg = null;

			// get the image section from the string
			string images = ImageSerializer.FindXmlDocumentByRoot(str, "images");

			// fill the image collection if a collection was found
			if(images != null && images.Length > 0)
			{			
				// Image names, images and the background image are read before the chart XML is
				// loaded. The background image is assigned only after loading, because
				// LoadChartFromString resets the chart.
				ImageSerializer.ReadImagesXml(images, ref bckgrndImg, ref this.m_imageNames, ref m_images);
			}
		
			// call the the chart property bag processor
			this.LoadChartFromString(str);

			// set the background image before the layout method is called
			((Control)this).BackgroundImage = bckgrndImg;
		}

		/// <summary>
		/// Saves the image as Filename, ImgFmt and sz
		/// </summary>
		/// <param name="Filename">Filename to be saved with</param>
		/// <param name="ImgFmt">ImageFormat</param>
		/// <param name="sz">Size</param>
		public void SaveImage(string Filename, ImageFormat ImgFmt, Size sz)
		{
			saveImage(Filename, ImgFmt, sz);			
		}
		/// <summary>
		/// Saves the image as Filename and ImgFmt
		/// </summary>
		/// <param name="Filename">Filename to be saved with</param>
		/// <param name="ImgFmt">ImageFormat</param>
		public void SaveImage(string Filename, ImageFormat ImgFmt)
		{
			saveImage(Filename, ImgFmt);
		}

		/// <summary>
		/// Saves the image to a stream with a ImgFmt and sz
		/// </summary>
		/// <param name="stream">Stream to be saved to</param>
		/// <param name="ImgFmt">ImageFormat</param>
		/// <param name="sz">Size</param>
		public void SaveImage(Stream stream, ImageFormat ImgFmt, Size sz)
		{
			saveImage(stream, ImgFmt, sz);			
		}
		/// <summary>
		/// Saves the image to a stream with a ImgFmt
		/// </summary>
		/// <param name="stream">Stream to be saved to</param>
		/// <param name="ImgFmt">ImageFormat</param>
		public void SaveImage(Stream stream, ImageFormat ImgFmt)
		{
			saveImage(stream, ImgFmt);
		}

		/// <summary>
		/// Saves the Image a byte array with a ImgFmt and sz
		/// </summary>
		/// <param name="ByteArray">ByteArray to be saved as</param>
		/// <param name="ImgFmt">ImageFormat</param>
		/// <param name="sz">Size</param>
		public void SaveImage(ref byte[] ByteArray, ImageFormat ImgFmt, Size sz)
		{
			saveImage(ref ByteArray, ImgFmt, sz);			
		}
		/// <summary>
		/// Saves the Image a byte array with a ImgFmt
		/// </summary>
		/// <param name="ByteArray">ByteArray to be saved as</param>
		/// <param name="ImgFmt">ImageFormat</param>
		public void SaveImage(ref byte[] ByteArray, ImageFormat ImgFmt)
		{
			saveImage(ref ByteArray, ImgFmt);
		}

		/// <summary>
		/// Saves the Image a to the clipboard as an ImgFmt with a Size sz
		/// </summary>
		/// <param name="imgfmt">ImageFormat</param>
		/// <param name="sz">Size</param>
		public void SaveImage(System.Drawing.Imaging.ImageFormat imgfmt, Size sz)
		{
			
			saveImage(imgfmt, sz);
		}

		/// <summary>
		/// Saves the Image a to the clipboard as an ImgFmt
		/// </summary>
		/// <param name="ImgFmt">ImageFormat</param>
		public void SaveImage(System.Drawing.Imaging.ImageFormat ImgFmt)
		{
			saveImage(ImgFmt);
		}
		#endregion
		#region misc methods

		/// <summary>
		/// Prints the chart (full page mode not avaliable)
		/// </summary>
        public void PrintChart(PrintScaleEnum scaling, Rectangle r, PageSettings ps, bool bitmap)
        {
            base.PrintChart((PrintScaleMode)scaling, r, ps, bitmap);
        }

		/// <summary>
		/// Prints the chart (full page mode not avaliable)
		/// </summary>
		public void PrintChart(PrintScaleEnum scaling, Rectangle r, PageSettings ps)
		{
			base.PrintChart((PrintScaleMode)scaling, r, ps);
		}

		/// <summary>
		/// Prints the chart (full page mode not avaliable)
		/// </summary>
		public void PrintChart(PrintScaleEnum scaling, Rectangle r)
		{
			base.PrintChart((PrintScaleMode)scaling, r);
		}

		/// <summary>
		/// Prints the chart (full page mode not avaliable)
		/// </summary>
		public void PrintChart(PrintScaleEnum scaling)
		{
			base.PrintChart((PrintScaleMode)scaling);
		}

		/// <summary>
		/// Prints the chart (full page mode not avaliable)
		/// </summary>
		public override	void PrintChart()
		{
			base.PrintChart();
		}


		/// <summary>
		/// Gets or sets whether to allow a print dialog to be used when printing.
		/// </summary>
		[LocalizedDescription("Gets or sets whether a print dialog is used when printing"), DefaultValue(true)]
		public override bool PrintDialogUsage
		{
			get {return base.PrintDialogUsage;}
			set {base.PrintDialogUsage = value;}
		}

        /// <summary>
        /// Presents a PageSetupDialog object to allow user to configure page settings.
        /// </summary>
		public override void PageSetup()
		{
			base.PageSetup();
		}
		/// <summary>
		/// Presents a PageSetupDialog object to allow user to configure print settings.
		/// </summary>
		public override void PrintSetup()
		{
			base.PrintSetup();
		}

		/// <summary>
		/// Show the graphics editor
		/// </summary>
		/// <returns>DialogResult</returns>
		public DialogResult ShowVisualEffectsEditor()
		{
			VisualEffectsDialog geEditor = new VisualEffectsDialog(this.SmartPainter, this);
			return geEditor.ShowDialog();
		}

		/// <summary>
		/// Show the graphics editor
		/// </summary>
		/// <param name="rect">Rectangle</param>
		/// <returns>DialogResult</returns>
		public DialogResult ShowVisualEffectsEditor(ref Rectangle rect)
		{
			VisualEffectsDialog geEditor = new VisualEffectsDialog(this.SmartPainter, this, ref rect);
			DialogResult res = geEditor.ShowDialog();

			rect = new Rectangle(geEditor.Location, geEditor.Size);
			return res;
		}
		/// <summary>
		/// Takes an array of raw values and calculates a histogram with 
		/// defined intervals.  This method does not require the C1Chart object as an instance.
		/// </summary>
		/// <param name="RawData">The raw values that require mapping to an interval range.</param>
		/// <param name="Boundaries">An array of boundaries indices.  If null, default boundaries are created.</param>
		/// <param name="NormalizationWidth">The width of each interval. If the NormalizationWidth is double.NaN,it defaults to interval 0..1</param>
		/// <param name="IntervalBounds">The bounds used determine the input raw data distribution.</param>
		/// <param name="IntervalCounts">The histogram vector with the intervals.</param>
		/// <param name="BoundaryIntervals">The midpoint vector used for plotting relative to the Histogram vector.</param>
		/// <returns>True if successful</returns>
		public static bool GenerateHistogramData(double[] RawData, double[] Boundaries,
			double NormalizationWidth, ref double[] IntervalBounds, ref double[] IntervalCounts,
			ref double[] BoundaryIntervals)
		{
			if (RawData == null)
			{
				throw new System.ArgumentNullException("RawData");
			}
			if (RawData.Length < 2)
			{
				throw new System.ArgumentException(LocalizationManager.GetString("Array is too short to be meaningful."), "RawData");
			}
			// IntervalBounds must already hold at least 2 elements, even though it is replaced on
			// success.
			if (IntervalBounds == null)
			{
				throw new System.ArgumentNullException("IntervalBounds");
			}
			if (IntervalBounds.Length < 2)
			{
				throw new System.ArgumentException(LocalizationManager.GetString("Array is too short to be meaningful."), "IntervalBounds");
			}
			// HistogramBins returns counts at index 0, bounds at index 1 and midpoints at index 2. A
			// null result gives false and leaves the ref arrays unchanged.
			double[][] hd = HistogramBins.ComputeByBoundaries(RawData, Boundaries, NormalizationWidth);
			if (hd == null)
			{
				return false;
			}
			else
			{
				IntervalBounds = hd[1];
				IntervalCounts = hd[0];
				BoundaryIntervals = hd[2];
			}
			return true;
		}

		/// <summary>
		/// Takes an array of raw values and calculates a histogram with 
		/// defined intervals.  This method does not require the C1Chart object as an instance.
		/// </summary>
		/// <param name="RawData">The raw values that require mapping to an interval range.</param>
		/// <param name="Start">The scalar of the starting boundary.</param>
		/// <param name="IncrementalWidth">The amount or width each interval is to increment.</param>
		/// <param name="Count">The number of intervals (boundaries, not subintervals).</param>
		/// <param name="NormalizationWidth">The width of each interval. If the NormalizationWidth is double.NaN,it defaults to interval 0..1</param>
		/// <param name="IntervalBounds">The bounds used determine the input raw data distribution.</param>
		/// <param name="IntervalCounts">The histogram vector with the intervals.</param>
		/// <param name="BoundaryIntervals">The midpoint vector used for plotting relative to the Histogram vector.</param>
		/// <returns>True if successful</returns>
		public static bool GenerateHistogramData(double[] RawData, double Start, double IncrementalWidth, int Count,
			double NormalizationWidth, ref double[] IntervalBounds, ref double[] IntervalCounts,
			ref double[] BoundaryIntervals)
		{
			if (RawData == null)
			{
				throw new System.ArgumentNullException("RawData");
			}
			if (RawData.Length < 2)
			{
				throw new System.ArgumentException(LocalizationManager.GetString("Array is too short to be meaningful."), "RawData");
			}
			// Unlike the Boundaries overload, this one does not check IntervalBounds before it is
			// overwritten.
			double[][] hd = HistogramBins.ComputeByWidth(RawData, Start, IncrementalWidth, Count,
				NormalizationWidth);
			if (hd == null)
			{
				return false;
			}
			else
			{
				IntervalBounds = hd[1];
				IntervalCounts = hd[0];
				BoundaryIntervals = hd[2];
			}
			return true;
		}
		
		#endregion

		#region Assembly Version

		/// <summary>
		/// Gets the Assembly File Version of the chart as a string.
		/// </summary>
		[LocalizedCategory("Version Information"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		LocalizedDescription("Gets the Assembly File Version of the Chart as a string")]
		public string AssemblyFileVersionString
		{
			get { return this.GetAssemblyFileVersionString(); }
		}
		
		/// <summary>
		/// Gets the Assembly Version of the chart as a string.
		/// </summary>
		[LocalizedCategory("Version Information"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		LocalizedDescription("Gets the Assembly Version of the Chart as a string")]
		public string AssemblyVersionString
		{
			get { return this.GetAssemblyVersionString(); }
		}
		#endregion
		
		#region C1Chart 2.0
		#region Interaction

		/// <summary>
		/// Get Interaction object. For internal use only.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		LocalizedDescription("Gets the Interaction object.")]
		public Interaction Interaction
		{
			get { return myInteraction; }
		}

		/// <summary>
		/// Gets the Transform event for the ChartControl.
		/// </summary>
		[LocalizedDescription("Occurs when chart is changing interactively.")]
		public event TransformEventHandler Transform;
		/// <summary>
		/// Raises the Transform event.  For internal use only.
		/// </summary>
		protected internal void OnTransform(object sender, TransformEventArgs e)
		{
			// Handlers run first and can set e.Cancel to stop the default change of the axis
			// ranges.
			if (Transform != null)
				Transform(sender, e);
			// default behaviour if not cancel
			if (!e.Cancel)
			{
				// Repaint is turned off while the three axes are updated and turned back on
				// afterwards. The Repaint setter then invalidates once, instead of once per axis
				// change.
				Repaint = false;
				// An axis with a visible scrollbar takes its new range through the scrollbar, so
				// the thumb stays aligned. Otherwise the core min and max are set directly.
				if (ChartArea.AxisX.ScrollBar.Visible)
					ChartArea.AxisX.ScrollBar.SyncWithTransform(e);
				else
					ChartArea.core.AxisX.SetMinMax(e.MinX, e.MaxX);
				if (ChartArea.AxisY.ScrollBar.Visible)
					ChartArea.AxisY.ScrollBar.SyncWithTransform(e);
				else
					ChartArea.core.AxisY.SetMinMax(e.MinY, e.MaxY);
				if (ChartArea.AxisY2.ScrollBar.Visible)
					ChartArea.AxisY2.ScrollBar.SyncWithTransform(e);
				else
					ChartArea.core.AxisY2.SetMinMax(e.MinY2, e.MaxY2);
				Repaint = true;
			}
		}
		#endregion
		#region DrawDataSeries

		/// <summary>
		/// Gets the <see cref="DrawDataSeriesEventArgs"/> event for the ChartControl.
		/// </summary>
		[LocalizedCategory("Appearance"), 
		LocalizedDescription("Occurs when data series is drawing.")]
		public event DrawDataSeriesEventHandler DrawDataSeries;
		/// <summary>
		/// Raises the <see cref="DrawDataSeries"/> event.  For internal use only.
		/// </summary>
		protected internal void OnDrawDataSeries(object sender, DrawDataSeriesEventArgs e)
		{
			if (DrawDataSeries != null)
				DrawDataSeries(sender, e);
		}

		internal bool isHandleDrawDataSeries
		{
			get { return DrawDataSeries != null; }
		}
		#endregion
		#region DrawLegendEntry

		/// <summary>
		/// Gets the <see cref="DrawLegendEntryEventArgs"/> event for the ChartControl.
		/// </summary>
		[LocalizedCategory("Appearance"),
		LocalizedDescription("Occurs when legend entry is drawing.")]
		public event DrawLegendEntryEventHandler DrawLegendEntry;
		/// <summary>
		/// Raises the <see cref="DrawLegendEntry"/> event.  For internal use only.
		/// </summary>
		protected internal void OnDrawLegendEntry(object sender, DrawLegendEntryEventArgs e)
		{
			if (DrawLegendEntry != null)
				DrawLegendEntry(sender, e);
		}

		internal bool isHandleDrawLegendEntry
		{
			get { return DrawLegendEntry != null; }
		}
		#endregion
		#region PaintPlotArea
		/// <summary>
		/// Gets the <see cref="PaintEventArgs"/> event for the ChartControl.
		/// </summary>
		[LocalizedCategory("Appearance"),
		LocalizedDescription("Occurs when plot area is drawing.")]
		public event PaintEventHandler PaintPlotArea;
		/// <summary>
		/// Raises the <see cref="PaintPlotArea"/> event.  For internal use only.
		/// </summary>
		internal void OnPaintPlotArea(object sender, PaintEventArgs e)
		{
			if (PaintPlotArea != null)
				PaintPlotArea(sender, e);
		}

		internal bool isHandlePaintPlotArea
		{
			get { return PaintPlotArea != null; }
		}
		#endregion
		#region for internal use
		internal event PaintEventHandler PaintAfterPlotArea;
		internal void OnPaintAfterPlotArea(Graphics graph)
		{
			if (PaintAfterPlotArea != null)
				PaintAfterPlotArea(this, new PaintEventArgs(graph, ClientRectangle));
		}
		internal bool isHandleAxisScroll
		{
			get { return AxisScroll != null; }
		}

		internal void OnAxisScroll(AxisScrollEventArgs e)
		{
			if (AxisScroll != null)
				AxisScroll(this, e);
		}
		#endregion
		#region AxisScrollEvent

		/// <summary>
		/// Gets the <see cref="AxisScrollEventArgs"/> event for the ChartControl.
		/// </summary>
		[LocalizedDescription("Occurs whenever the scroll position of the axis scrollbar changes.")]
		public event AxisScrollEventHandler AxisScroll;

		#endregion
		#region DataSource
		/// <summary>
		/// Gets / sets data source. Can be an instance of ADODB.Recordset, System.Data.DataTable,
		/// System.Data.DataView or anything that implements IList.
		/// </summary>
		[LocalizedCategory("Data"), LocalizedDescription("The data source that is bound to the chart."), 
		RefreshProperties(RefreshProperties.Repaint), DefaultValue(null), 
		TypeConverter("System.Windows.Forms.Design.DataSourceConverter,System.Design"),
		AttributeProvider(typeof(IListSource))]
		public object DataSource
		{
			get{return dataSource;}
			set
			{
				// Setting the same source again does nothing: no rebind and no DataSourceChanged
				// event.
				if (!object.Equals(dataSource, value))
				{
					// The Disposed handler is moved from the old source to the new one, so
					// disposing a source that is no longer bound does not clear the chart.
					if (dataSource is IComponent)
						((IComponent)dataSource).Disposed -= new EventHandler(onDataSourceDisposed);
					dataSource = value;
					if (dataSource is IComponent)
						((IComponent)dataSource).Disposed += new EventHandler(onDataSourceDisposed);
					// During designer code serialization, the bindings are left untouched and only
					// the event is raised.
					if(!this.InCodeSerialization)
					{
						// With no web chart, the data fields of every series are first cleared to
						// empty and then re-bound. A web chart keeps its field names and only
						// re-binds.
						if (m_webChart == null)
						{
							ResetMemberPath();
						}
						ReSetMemberPath();
					}
					OnDataSourceChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Occurs when the DataSource property has changed.
		/// </summary>
		[LocalizedDescription("Occurs when the DataSource property has changed.")]
		public event EventHandler DataSourceChanged;

		/// <summary>
		/// Raises the <see cref="DataSourceChanged"/> event.
		/// </summary>
		protected virtual void OnDataSourceChanged(EventArgs e)
		{
			if (DataSourceChanged != null)
				DataSourceChanged(this, e);
		}

		/// <summary>
		/// Rebinds the data series when the binding context changes.
		/// </summary>
		protected override void OnBindingContextChanged(EventArgs e)
		{
			base.OnBindingContextChanged(e);
			ReSetMemberPath();
		}

		private void onDataSourceDisposed(object sender, EventArgs e)
		{
			// Going through the property unhooks the handler and raises DataSourceChanged.
			DataSource = null;
		}
		#endregion
		#region ToolTip

		/// <summary>
		/// Gets the ChartToolTip object.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		LocalizedDescription("Gets the ChartTooltip object.")]
		public ChartToolTip ToolTip
		{
			get { return toolTip; }
		}

		/// <summary>
		/// Occurs when tooltip is shown.
		/// </summary>
		[LocalizedDescription("Occurs when tooltip is shown.")]
		public event ShowTooltipEventHandler ShowTooltip;

		internal void OnShowTooltip(object sender, ShowTooltipEventArgs e)
		{
			if (ShowTooltip != null)
				ShowTooltip(sender, e);
		}

		/// <summary>
		/// Occurs when highlighted data element has been changed.
		/// </summary>
		[LocalizedDescription("Occurs when highlighted data element has been changed.")]
		public event HighlightChangedEventHandler HighlightChanged;

		internal void OnHighlightChanged(object sender, HighlightChangedEventArgs e)
		{
			if (HighlightChanged != null)
				HighlightChanged(sender, e);
		}
		#endregion
		#region Images

		/// <summary>
		/// Gets or sets the images used by the chart titles and labels.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DefaultValue(null)]
		public Image[] Images
		{
			get
			{
				// Header, then Footer, then each label image in index order. This order has to
				// match ImageNames, because the two arrays are saved side by side.
				ArrayList list = new ArrayList();
				try
				{
					if (Header.Image != null)
						list.Add(Header.Image);
					if (Footer.Image != null)
						list.Add(Footer.Image);
					for (int i = 0; i < this.ChartLabels.Count; i++)
					{
						if (this.ChartLabels[i].Image != null)
							list.Add(this.ChartLabels[i].Image);
					}
					if (list.Count > 0)
						return (Image[])list.ToArray(typeof(Image));
				}
				catch
				{
				}
				return null;
			}
			set
			{
				// The setter stores into m_images and does not change the getter's result, which
				// is always rebuilt from the titles and labels.
				m_images = value;
			}
		}

		/// <summary>
		/// Gets or sets the names of the images used by the chart titles and labels.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DefaultValue(null)]
		public string[] ImageNames
		{
			get
			{
				ArrayList list = new ArrayList();
				try
				{
					if (base.Header.ChartStyle.Image != null)
						list.Add("Header");
					if (base.Footer.ChartStyle.Image != null)
						list.Add("Footer");
					for (int i = 0; i < this.ChartLabels.Count; i++)
					{
						if (this.ChartLabels[i].Image != null)
							list.Add("Label" + i.ToString());
					}
					if (list.Count > 0)
						return (string[])list.ToArray(typeof(string));
				}
				catch
				{
				}
				return null;
			}
			set
			{
				// As with Images, the assigned names are stored separately from what the getter
				// rebuilds.
				m_imageNames = value;
			}
		}
		#endregion
		internal void ClearMemberPath()
		{
			#region ClearMemberPath()
			for (int groupIndex = 0; groupIndex < ChartGroups.Count; groupIndex++)
			{
				foreach (ChartDataSeries ps in ChartGroups[groupIndex].ChartData.SeriesList)
				{
					ps.X.UnSetData();
					ps.Y.UnSetData();
					ps.Y1.UnSetData();
					ps.Y2.UnSetData();
					ps.Y3.UnSetData();
				}
			}
			#endregion
		}

		internal void ReSetMemberPath()
		{
			#region ReSetMemberPath()
			for (int groupIndex = 0; groupIndex < ChartGroups.Count; groupIndex++)
			{
				foreach (ChartDataSeries ps in ChartGroups[groupIndex].ChartData.SeriesList)
				{
					ps.X.ReSetData();
					ps.Y.ReSetData();
					ps.Y1.ReSetData();
					ps.Y2.ReSetData();
					ps.Y3.ReSetData();
				}
			}
			#endregion
		}

		internal void ResetMemberPath()
		{
			#region ResetMemberPath()
			for (int groupIndex = 0; groupIndex < ChartGroups.Count; groupIndex++)
			{
				foreach (ChartDataSeries ps in ChartGroups[groupIndex].ChartData.SeriesList)
				{
					ps.X.DataField = "";
					ps.Y.DataField = "";
					ps.Y1.DataField = "";
					ps.Y2.DataField = "";
					ps.Y3.DataField = "";
				}
			}
			#endregion
		}


		internal bool LooksLikeInDesigner
		{
			get { return base.DesignMode || this.m_webDesign; }
		}

	/// <summary>
	/// The chart manages handling of arrow keys for rotation of 3D charts.  This prevents the use of tab control for keyboard navigation.
	/// This overrides the behavior of IsInputKey and allows navigation when rotation is not enabled.
	/// </summary>
	/// <param name="keyData">The key that is evauluated to see if it should be handled or not.</param>
	/// <returns>bool</returns>
		protected override bool IsInputKey(Keys keyData)
		{
			#region IsInputKey(Keys keyData)
			// Arrow keys are treated as input keys only while rotation is enabled. Otherwise they
			// go to the base handling, so focus navigation works.
			if(ChartObject.m_rotationenabled)
			{
				switch(keyData & Keys.KeyCode)
				{
					case Keys.Left:
					case Keys.Right:
					case Keys.Down:
					case Keys.Up:
						return true;
				}
			}
			return base.IsInputKey (keyData);
			#endregion
		}
		#endregion

		#region transform event for internal use        

		internal C1ChartCanvasRenderer viewChart
		{
			get
			{
				// The renderer is created lazily, and only when the static dreamview switch is on.
				// Otherwise this returns null.
				if(this.viewManager == null && C1ChartCanvasRenderer.dreamview)
				{
					this.viewManager = new C1ChartCanvasRenderer(this);
				}
				return this.viewManager;
			}
		}


		#endregion
		#region override WndProc

		/// <summary>
		/// Refreshes cached rendering resources when the system theme changes.
		/// </summary>
		/// <param name="m">The window message.</param>
		protected override void WndProc(ref Message m)
		{
			// On a system theme change, cached fonts are dropped and an existing renderer rebuilds
			// its context. The message still goes to the base handler.
			if (m.Msg == WM_THEMECHANGED)
			{
				C1ChartCanvasRenderer.ResetFonts();
				if (viewManager != null)
				{
					viewManager.RenderContext();
				}
			}
			base.WndProc (ref m);
		}
		#endregion
		#region DataBinding

		/// <summary>
		/// Show designer chart data binding dialog.
		/// </summary>
		/// <returns>DialogResult</returns>
		public DialogResult ShowDataBindingDialog()
		{
			#region ShowDataBindingDialog()
			return ShowDataBindingDialog(null);
			#endregion
		}
		internal DialogResult ShowDataBindingDialog(object[] result)
		{
			#region ShowDataBindingDialog()
			DataBinding.DataBindingForm dbDialog = new DataBinding.DataBindingForm(this, result);
			return dbDialog.ShowDialog();
			#endregion
		}
		#endregion
		#region applies the default styles with custom colors

		internal void initManualCustomization()
		{
			#region manual customization

			InvalidateCanvas();
			// A web chart gets the window color on the control background. Otherwise it goes on
			// the chart area style.
			if (m_webChart != null)
				((Control)this).BackColor = System.Drawing.SystemColors.Window;
			else
				this.ChartArea.Style.BackColor = System.Drawing.SystemColors.Window;

			Color[] dataRgb = new Color[] {Color.LightPink, Color.LightBlue, Color.LightGreen, Color.Orchid};
			Color[] symbolRgb = new Color[]{Color.DeepPink, Color.DarkBlue, Color.DarkGreen, Color.DarkOrchid};
			int count = dataRgb.Length;
			ChartData chartData = this.ChartGroups[0].ChartData;
			int datacount = chartData.SeriesList.Count;
			// Only the first four series of group 0 get these colors. Any further series keep
			// theirs, and fewer series are not an error.
			for (int i =0; i < count; ++i)
			{
				if (i < datacount)
				{
					ChartDataSeries line = chartData[i];
					line.LineStyle.Color = dataRgb[i];
					line.SymbolStyle.Color = dataRgb[i];
					line.SymbolStyle.OutlineColor = symbolRgb[i];
					line.SymbolStyle.OutlineWidth = 1;
				}
			}

			this.Header.Visible = false;
			this.Footer.Visible = false;
			this.ChartArea.AxisX.Text = "Axis X";
			this.ChartArea.AxisX.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
			this.ChartArea.AxisX.GridMajor.Visible = true;
			this.ChartArea.AxisY.Text = "Axis Y";
			this.ChartArea.AxisY.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
			this.ChartArea.AxisY.GridMajor.Visible = true;
			this.ChartArea.AxisY2.Text = "Axis Y2";
			this.ChartArea.AxisY2.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
			this.ChartArea.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.Solid;
			this.ChartArea.Style.Border.Color = System.Drawing.SystemColors.ControlDark;
			this.ChartArea.Style.Border.Rounding.All = 10;
			this.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.Solid;
			this.Style.Border.Thickness = 1;
			this.Style.Border.Color = System.Drawing.SystemColors.ControlDark;
			RevalidateCanvas();
			#endregion
		}
		#endregion
		
		#region anti-alias props
        /// <summary>
        /// Gets or sets a value indicating whether to use anti-aliasing when rendering the chart.
        /// </summary>
        [DefaultValue(false), System.Obsolete("Instead, use UseAntiAliasedText and UseAntiAliasedGraphics to manage text and graphics antialiasing independently.")]
        [LocalizedDescription("Gets or sets a value indicating whether to use anti-aliasing when rendering the chart."), 
        	Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool UseAntiAlias
        {
            get { return base.UseAntiAlias; }
            set { base.UseAntiAlias = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to use anti-aliasing while rendering chart text (only).
        /// </summary>
        [LocalizedDescription("Gets or sets a value indicating whether to use anti-aliasing while rendering chart text (only)."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool UseAntiAliasedText
        {
            get {return base.UseAntiAliasedText;}
            set {base.UseAntiAliasedText = value;}
        }

        /// <summary>
        /// Gets or sets a value indicating whether to use anti-aliasing while rendering chart graphics (only).
        /// </summary>
        [LocalizedDescription("Gets or sets a value indicating whether to use anti-aliasing while rendering chart graphics (only)."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool UseAntiAliasedGraphics
        {
            get {return base.UseAntiAliasedGraphics;}
            set {base.UseAntiAliasedGraphics = value;}
        }
		#endregion

		#region grayscale

        /// <summary>
        /// Gets or sets a value indicating whether to render the chart with grayscale instead of colors by converting colors to grayscale.
        /// </summary>
        [DefaultValue(false), LocalizedDescription("Gets or sets a value indicating whether to render the chart with grayscale instead of color."), 
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool UseGrayscale
        {
            get { return base.UseGrayscale; }
            set { base.UseGrayscale = value; }
        }
		#endregion
		#region ColorGeneration

        /// <summary>
        /// Gets or sets a value specifying theme based automatic color generation.
        /// </summary>
        [LocalizedCategory("Appearance"), DefaultValue(ColorGeneration.Custom), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		LocalizedDescription("Gets or sets a value specifying theme based automatic color generation."), 
        Editor(typeof(ColorGenerationEditor), typeof(UITypeEditor))]
        public ColorGeneration ColorGeneration
        {
            get { return colorGeneration; }
            set
            {
                // When the value is unchanged, nothing happens. So choosing CopyCurrentToCustom
                // while already in Custom still goes through, because it differs from Custom
                // before it is mapped.
                if (value != colorGeneration)
                {
					bool copyColorSourceToTarget = false;
					// CopyCurrentToCustom is not stored as a mode. It becomes Custom, and the
					// series lists are told to copy their current colors into the custom ones.
					if (value == ColorGeneration.CopyCurrentToCustom)
					{
						copyColorSourceToTarget = true;
						value = ColorGeneration.Custom;
					}
                    colorGeneration = value;
                    ColorPalettes.UpdateColors(value);
                    ChartGroups.Group0.ChartData.SeriesList.ApplyAutoStyles(copyColorSourceToTarget);
                    ChartGroups.Group1.ChartData.SeriesList.ApplyAutoStyles(copyColorSourceToTarget);
                }
            }
        }

		#endregion
		#region locale 
        /// <summary>
        /// Saves the localizations.
        /// </summary>
        /// <param name="LocalizationFile">string filename to be saved as.</param>
        /// <returns>True if successful</returns>
        public bool SaveLocalizations(string LocalizationFile)
        {
            return LocalizationManager.SaveToFile(LocalizationFile);
        }
        /// <summary>
        /// Saves the localizations to a stream.
        /// </summary>
        /// <param name="stream">Stream to store the localizations in.</param>
        /// <returns>True if successful</returns>
        public bool SaveLocalizations(Stream stream)
        {
            return LocalizationManager.SaveToStream(stream);
        }
        /// <summary>
        /// Saves the localizations.
        /// </summary>
        /// <param name="byteArray">Byte Array to store the localizations in.</param>
        /// <returns>True if successful</returns>
        public bool SaveLocalizations(out byte[] byteArray)
        {
            return LocalizationManager.SaveToBytes(out byteArray);
        }
        /// <summary>
        /// Load localizations.
        /// </summary>
        /// <param name="LocalizationFile">string filename of the localization file to load.</param>
        /// <returns>True if successful</returns>
        public bool LoadLocalizations(string LocalizationFile)
        {
            bool ret = LocalizationManager.LoadFromFile(LocalizationFile);
            return ret;
        }
        /// <summary>
        /// Loads the localizations.
        /// </summary>
        /// <param name="stream">Stream containing the localization information</param>
        /// <returns>True if successful</returns>
        public bool LoadLocalizations(Stream stream)
        {
            return LocalizationManager.LoadFromStream(stream);
        }
        /// <summary>
        /// Load Localizations
        /// </summary>
        /// <param name="byteArray">Byte Array containing the localization information</param>
        /// <returns>True if successful</returns>
        public bool LoadLocalizations(byte[] byteArray)
        {
            return LocalizationManager.LoadFromBytes(byteArray);
        }
		#endregion locale
		#region VisualEffects
		internal SmartPainterCore SmartPainter
		{
			get
			{
				if (smartPainter == null)
				{
					smartPainter = new SmartPainterCore();
					// The group, header and footer presets are added only if the new painter lacks
					// them. The groups get an empty array, the titles get null.
					if (smartPainter.GetPreset("Group0") == null)
						smartPainter.SetPresetFull("Group0", new float[0], LocalizationManager.GetString("Settings for Group0 override"));
					if (smartPainter.GetPreset("Group1") == null)
						smartPainter.SetPresetFull("Group1", new float[0], LocalizationManager.GetString("Settings for Group1 override"));
					if (smartPainter.GetPreset("Header") == null)
						smartPainter.SetPresetFull("Header", null, LocalizationManager.GetString("Settings for header background"));
					if (smartPainter.GetPreset("Header.Text") == null)
						smartPainter.SetPresetFull("Header.Text", null, LocalizationManager.GetString("Settings for header text"));
					if (smartPainter.GetPreset("Footer") == null)
						smartPainter.SetPresetFull("Footer", null, LocalizationManager.GetString("Settings for footer background"));
					if (smartPainter.GetPreset("Footer.Text") == null)
						smartPainter.SetPresetFull("Footer.Text", null, LocalizationManager.GetString("Settings for footer text"));
				}
				return smartPainter;
			}
		}

		/// <summary>
		/// Gets the VisualEffects object.
		/// </summary>
		[LocalizedCategory("Appearance"),
		Editor(typeof(SmartPainterEditor), typeof(UITypeEditor)),
		LocalizedDescription("Gets the VisualEffects object.")]
		public VisualEffects VisualEffects
		{
			get
			{
				if (visualEffects == null)
					visualEffects = new VisualEffects(this.SmartPainter, this);
				return visualEffects;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		internal string VisualEffectsData
		{
			get
			{
				// An empty string stands for default visual effects, so nothing is written for an
				// unchanged painter. The painter is not created just to be read.
				if (smartPainter != null)
					return (smartPainter.IsDefault()) ? "" : smartPainter.GetFullString();
				return "";
			}
			set
			{
				SmartPainter.SetFullString(value);
			}
		}

		private void OnSmartPainterChanged(object sender, EventArgs e)
		{
			this.effectsChanged = true;
			Invalidate();
		}
		#endregion

		#region Titles and accessibility

		/// <summary>
		/// Creates the title object used for the chart header and footer.
		/// </summary>
		protected override baseChartTitle createTitle(baseChartStyle style, CompassEnum compass)
		{
			return new RotatedChartTitle(style, this, compass);
		}

		/// <summary>
		/// Creates the accessibility object for the chart.
		/// </summary>
		protected override AccessibleObject CreateAccessibilityInstance()
		{
			return new C1ChartAccessibleObject(this);
		}
		#endregion

		#region Themes

		/// <summary>
		/// Applies the settings of the specified theme to the chart.
		/// </summary>
		/// <param name="theme">The theme to apply.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ThemeChanged(object theme)
		{
			// A null theme leaves the chart completely unchanged.
			if (theme == null)
				return;

			// Chart-level colors, border and alignment are reset before the theme is read, so keys
			// the theme leaves out fall back to defaults rather than to the previous theme.
			this.Style.ResetBackColor();
			this.Style.ResetForeColor();
			this.Style.Border.Color = Color.Transparent;
			this.Style.ResetImageAlignment();
			foreach (object axisItem in ChartArea.Axes)
				((Axis)axisItem).ResetForeColor();

			ThemeReader reader = new ThemeReader(theme);
			string key = "C1Chart\\Chart2D\\ColorGeneration";
			if (reader.HasValue(key))
				this.ColorGeneration = reader.GetEnum<ColorGeneration>(key, ColorGeneration.Custom);

			applyThemeStyle(this, reader, this.Style, "C1Chart\\Chart2D\\Styles\\Chart\\");
			applyThemeStyle(ChartArea, reader, ChartArea.Style, "C1Chart\\Chart2D\\Styles\\ChartArea\\");
			applyThemeStyle(Header, reader, Header.Style, "C1Chart\\Chart2D\\Styles\\Header\\");
			applyThemeStyle(Footer, reader, Footer.Style, "C1Chart\\Chart2D\\Styles\\Footer\\");
			applyThemeStyle(this.Legend, reader, this.Legend.Style, "C1Chart\\Chart2D\\Styles\\Legend\\");

			PlotArea plotArea = ChartArea.PlotArea;
			plotArea.ResetBackColor();
			plotArea.ResetForeColor();
			string plotPrefix = "C1Chart\\Chart2D\\Styles\\PlotArea\\";
			key = plotPrefix + "BackColor";
			if (reader.HasValue(key))
				plotArea.BackColor = reader.GetColor(key);
			// BackColor2 is always assigned: a theme without the key sets it to Color.Empty, which
			// clears any earlier second color.
			plotArea.BackColor2 = reader.GetColor(plotPrefix + "BackColor2", Color.Empty);
			key = plotPrefix + "GradientStyle";
			if (reader.HasValue(key))
				plotArea.GradientStyle = reader.GetEnum<GradientStyleEnum>(key, GradientStyleEnum.None);
			key = plotPrefix + "HatchStyle";
			if (reader.HasValue(key))
				plotArea.HatchStyle = reader.GetEnum<HatchStyleEnum>(key, HatchStyleEnum.None);
			key = plotPrefix + "Opaque";
			if (reader.HasValue(key))
				plotArea.Opaque = reader.GetBool(key);
			key = plotPrefix + "ForeColor";
			if (reader.HasValue(key))
				plotArea.ForeColor = reader.GetColor(key);

			foreach (Axis axis in ChartArea.Axes)
			{
				// The same theme values apply to every axis. There are no per-axis keys.
				string axesPrefix = "C1Chart\\Chart2D\\Axes";
				key = axesPrefix + "\\ForeColor";
				if (reader.HasValue(key))
					axis.ForeColor = reader.GetColor(key);
				key = axesPrefix + "\\MajorGridColor";
				if (reader.HasValue(key))
					axis.GridMajor.Color = reader.GetColor(key);
				key = axesPrefix + "\\MinorGridColor";
				if (reader.HasValue(key))
					axis.GridMinor.Color = reader.GetColor(key);
			}

			key = "C1Chart\\Chart2D\\Miscellaneous\\UseAntiAliasedGraphics";
			if (reader.HasValue(key))
				UseAntiAliasedGraphics = reader.GetBool(key);
			key = "C1Chart\\Chart2D\\Miscellaneous\\UseAntiAliasedText";
			if (reader.HasValue(key))
				UseAntiAliasedText = reader.GetBool(key);
		}

		private void applyThemeStyle(object owner, ThemeReader reader, Style style, string prefix)
		{
			// The chart's own Style was already reset by ThemeChanged, and its font is not reset
			// here. Every other owner has its colors, font and image alignment cleared before the
			// theme values are applied.
			if (owner != (object)this)
			{
				style.ResetBackColor();
				style.ResetFont();
				style.ResetForeColor();
				style.ResetImageAlignment();
			}
			style.Border.Color = Color.Transparent;

			string key = prefix + "BackColor";
			if (reader.HasValue(key))
				style.BackColor = reader.GetColor(key);
			style.BackColor2 = reader.GetColor(prefix + "BackColor2", Color.Empty);
			key = prefix + "GradientStyle";
			if (reader.HasValue(key))
				style.GradientStyle = reader.GetEnum<GradientStyleEnum>(key, GradientStyleEnum.None);
			key = prefix + "HatchStyle";
			if (reader.HasValue(key))
				style.HatchStyle = reader.GetEnum<HatchStyleEnum>(key, HatchStyleEnum.None);
			key = prefix + "Opaque";
			if (reader.HasValue(key))
				style.Opaque = reader.GetBool(key);
			key = prefix + "ForeColor";
			if (reader.HasValue(key))
				style.ForeColor = reader.GetColor(key);
			key = prefix + "Font";
			if (reader.HasValue(key))
			{
				themeFont = reader.GetFont(key);
				style.Font = themeFont;
			}
			else if (style.Font.Equals(themeFont))
			{
				style.ResetFont();
			}
			key = prefix + "HorizontalAlignment";
			if (reader.HasValue(key))
				style.HorizontalAlignment = reader.GetEnum<AlignHorzEnum>(key, AlignHorzEnum.General);
			key = prefix + "VerticalAlignment";
			if (reader.HasValue(key))
				style.VerticalAlignment = reader.GetEnum<AlignVertEnum>(key, AlignVertEnum.Center);
			key = prefix + "Rotation";
			if (reader.HasValue(key))
				style.Rotation = reader.GetEnum<RotationEnum>(key, RotationEnum.Rotate0);
			key = prefix + "Opaque";
			if (reader.HasValue(key))
				style.Opaque = reader.GetBool(key);
			key = prefix + "Autowrap";
			if (reader.HasValue(key))
				style.Autowrap = reader.GetBool(key);
			key = prefix + "VerticalText";
			if (reader.HasValue(key))
				style.VerticalText = reader.GetBool(key);

			key = prefix + "Border\\BorderStyle";
			if (reader.HasValue(key))
				style.Border.BorderStyle = reader.GetEnum<BorderStyleEnum>(key, BorderStyleEnum.None);
			key = prefix + "Border\\Color";
			if (reader.HasValue(key))
				style.Border.Color = reader.GetColor(key);
			key = prefix + "Border\\Rounding";
			if (reader.HasValue(key))
				style.Border.Rounding.All = reader.GetInt(key);
			key = prefix + "Border\\Thickness";
			if (reader.HasValue(key))
				style.Border.Thickness = reader.GetInt(key);
		}
		#endregion

		#region Accessibility objects

		/// <summary>
		/// Provides accessibility for the <see cref="ChartArea"/> object.
		/// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
		public class ChartAreaAccessibleObject : baseChart.baseChartRectAccessibleObject
		{
			private Area property;
			/// <summary>
			/// Initializes a new instance of the <see cref="T:C1.Win.C1Chart.ChartAreaAccessibleObject"/> class.
			/// </summary>
			/// <param name="area">Chart area.</param>
			public ChartAreaAccessibleObject(Area area) :
				base("ChartArea", area.Core, area.Core.Chart)
			{
				this.property = area;
			}
			/// <summary>
			///  Gets the number of children belonging to an accessible object.
			/// </summary>
			/// <returns>The number of children belonging to an accessible object.</returns>
			public override int GetChildCount()
			{
				// The four children are AxisX, AxisY, AxisY2 and PlotArea, in the order GetChild
				// uses.
				if (this.property != null)
					return 4; // there are 4 children
				return base.GetChildCount();
			}
			/// <summary>
			///  Retrieves the specified child object based on it's index.
			/// </summary>
			/// <param name="index">A zero-based index that identifies the child.</param>
			/// <returns>The requested child object or null if not found.</returns>
			public override AccessibleObject GetChild(int index)
			{
				#region GetChild
				// The four children are returned only while an Area is held. Without one, the base
				// count is used but every index returns null.
				if (index >= 0 && index < this.GetChildCount() && this.property != null)
				{
					switch (index)
					{
						case 0:
							return new baseChart.baseChartRectAccessibleObject("AxisX", this.property.AxisX.PackedStructBase, this.property.Core.Chart, this);
						case 1:
							return new baseChart.baseChartRectAccessibleObject("AxisY", this.property.AxisY.PackedStructBase, this.property.Core.Chart, this);
						case 2:
							return new baseChart.baseChartRectAccessibleObject("AxisY2", this.property.AxisY2.PackedStructBase, this.property.Core.Chart, this);
						case 3:
							return new baseChart.baseChartRectAccessibleObject("PlotArea", this.property.PlotArea.Core, this.property.Core.Chart, this);
					}
				}
				return null;
				#endregion
			}
		}

        /// <summary>
        /// Provides accessibility for the C1Chart object.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public class C1ChartAccessibleObject : baseChart.baseChartAccessibleObject
        {
            C1Chart chartObject;
            /// <summary>
            /// Initializes a new instance of the <see cref="T:C1.Win.C1Chart.C1Chart.C1ChartAccessibleObject"/> class.
            /// </summary>
            /// <param name="chart">C1Chart object.</param>
            public C1ChartAccessibleObject(C1Chart chart) : base(chart)
            {
                #region constructor
                this.chartObject = chart;
                #endregion
            }

            /// <summary>
            /// Gets the number of children belonging to an accessible object.
            /// </summary>
            /// <returns>The number of children belonging to an accessible object.</returns>
            public override int GetChildCount()
            {
                #region GetChildCount()
                if (this.chartObject != null)
                    return 4 + chartObject.ChartLabels.Count;
                return base.GetChildCount();
                #endregion
            }

            /// <summary>
            /// Retrieves the specified child object.
            /// </summary>
            /// <param name="index">A zero-based index that identifies the child.</param>
            /// <returns>The requested child object or null if not found.</returns>
            public override AccessibleObject GetChild(int index)
            {
                #region GetChild
                if (index >= 0 && index < this.GetChildCount() && this.chartObject != null)
                {
                    int labelCount = chartObject.ChartLabels.Count;
                    if(index < labelCount)
                    {
                        Label label = chartObject.ChartLabels[index];
                        return new baseChart.baseChartRectAccessibleObject(label.Name, label.LabelState, chartObject);
                    }
                    // The accessible children are ordered with every chart label first, then
                    // Header, Footer, Legend and the chart area. With 3 labels, index 3 gives
                    // Header and index 6 gives the chart area, and GetChildCount reports 7.
                    switch (index - labelCount)
                    {
                        case 0:
                            return new baseChart.baseChartRectAccessibleObject("Header", ((baseChart)chartObject).Header, chartObject);
                        case 1:
                            return new baseChart.baseChartRectAccessibleObject("Footer", ((baseChart)chartObject).Footer, chartObject);
                        case 2:
                            return new baseChart.baseChartRectAccessibleObject("Legend", ((baseChart)chartObject).Legend, chartObject);
                        case 3:
                            return new C1Chart.ChartAreaAccessibleObject(chartObject.ChartArea);
                    }
                }
                return null;
                #endregion
            }
        }
		#endregion
	}
}
