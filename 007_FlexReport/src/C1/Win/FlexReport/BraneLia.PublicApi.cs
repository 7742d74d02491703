using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Linq;
using C1.Win.Document;
using C1.Win.Document.Export;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.ScriptEngine;
namespace C1.Win.FlexReport
{
	public partial class BraneLia : C1DocumentSource, IC1Serializable, IGroupContext
	{
		/// <summary>
		/// If greater than 0 overrides the offset between the label and control in Labels report types.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int LabelOffset
		{
			get
			{
				return this.printedPageCount;
			}
			set
			{
				// Negative values are rejected. Zero means no override.
				if (value < 0)
				{
					throw new ArgumentException(Strings.LabelOffsetCannotBeNegative);
				}
				// Setting the same value returns early, so ReportDefinitionChanged is raised only
				// on an actual change. The other setters here follow the same rule.
				if (this.printedPageCount == value)
				{
					return;
				}
				this.printedPageCount = value;
				this.OnReportDefinitionChanged();
			}
		}

		/// <summary>
		/// Specifies the method used to process fields that can grow or shrink when rendered.
		/// </summary>
		[DefaultValue(GrowShrinkModeEnum.C1Report)]
		[C1Category("Behavior")]
		[C1Description("BraneLia.GrowShrinkMode", "Method used to process CanGrow/CanShrink fields.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public GrowShrinkModeEnum GrowShrinkMode
		{
			get
			{
				return this.growShrinkMode;
			}
			set
			{
				if (this.growShrinkMode == value)
				{
					return;
				}
				this.growShrinkMode = value;
				this.OnReportDefinitionChanged();
			}
		}

		/// <summary>
		/// Gets or sets a value that determines whether scripting errors will be ignored.
		/// </summary>
		[DefaultValue(true)]
		[C1Category("Behavior")]
		[C1Description("BraneLia.IgnoreScriptErrors", "Indicates whether by default script errors should be ignored.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IgnoreScriptErrors
		{
			get
			{
				return this.allowEvents;
			}
			set
			{
				if (this.allowEvents == value)
				{
					return;
				}
				this.allowEvents = value;
				this.OnReportDefinitionChanged();
			}
		}

		/// <summary>
		/// Gets or sets a value that determines whether the main report's script should be visible to the subreports.
		/// </summary>
		[DefaultValue(false)]
		[C1Category("Behavior")]
		[C1Description("BraneLia.ExposeScriptObjects", "Indicates whether master report's script objects should be visible to subreports.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool ExposeScriptObjects
		{
			get
			{
				return this.exposeScriptObjects;
			}
			set
			{
				if (this.exposeScriptObjects == value)
				{
					return;
				}
				this.exposeScriptObjects = value;
				this.OnReportDefinitionChanged();
			}
		}

		/// <summary>
		/// If non-zero, specifies the number of detail records to render per page or group.
		/// </summary>
		[DefaultValue(0)]
		[C1Category("Behavior")]
		[C1Description("BraneLia.RecordsPerPage", "If non-0, specifies the number of detail records to render per page or group.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int RecordsPerPage
		{
			get
			{
				return this.currentPageIndex;
			}
			set
			{
				if (this.currentPageIndex == value)
				{
					return;
				}
				this.currentPageIndex = value;
				this.OnReportDefinitionChanged();
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int Page
		{
			get
			{
				// Without a current page the getter reports 0, while the setter throws
				// InvalidOperationException.
				if (this.currentPage == null)
				{
					return 0;
				}
				return this.currentPage.ColumnCount;
			}
			set
			{
				if (this.currentPage == null)
				{
					throw new InvalidOperationException();
				}
				this.currentPage.ColumnCount = value;
			}
		}

		/// <summary>
		/// Gets parent report of the rendered report or null if it is a master report.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public BraneLia ParentReport
		{
			get
			{
				if (this.renderState != null)
				{
					return this.renderState.ParentReport;
				}
				return null;
			}
		}

		/// <summary>
		/// Gets or sets the XML definition of the report.
		/// </summary>
		[Browsable(false)]
		public string ReportDefinition
		{
			get
			{
				// The invariant culture keeps the XML text the same whatever the current culture
				// is.
				using (StringWriter stringWriter = new StringWriter(CultureInfo.InvariantCulture))
				{
					// The declaration is omitted so the string can be passed straight back to
					// SetReportDefinition or stored as a fragment.
					XmlWriterSettings settings = new XmlWriterSettings
					{
						OmitXmlDeclaration = true
					};
					using (XmlWriter writer = XmlWriter.Create(stringWriter, settings))
					{
						// Images and subreports are embedded so the string does not depend on
						// files next to the report. Fonts are not embedded.
						this.Save(writer, true, FontEmbedType.None);
					}
					stringWriter.Flush();
					return stringWriter.ToString();
				}
			}
			set
			{
				this.SetReportDefinition(value, true);
			}
		}

		/// <summary>
		/// Gets the watermark drawn under the report's main content.
		/// </summary>
		[C1Category("Layout")]
		[C1Description("BraneLia.Watermark", "The watermark drawn under the report's main content.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Watermark Watermark
		{
			get
			{
				return this.primaryWatermark;
			}
		}

		/// <summary>
		/// Gets the overlay drawn over the report's main content.
		/// </summary>
		[C1Category("Layout")]
		[C1Description("BraneLia.Overlay", "The overlay drawn over the report's main content.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Watermark Overlay
		{
			get
			{
				return this.overlayValue;
			}
		}

		/// <summary>
		/// Sorts report fields by their z-order.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void SortFields()
		{
			// After sorting, each field's SortIndex equals its position in the list.
			this.fields.Items.Sort(BraneLia.FieldZOrderComparer.Instance);
			for (int i = 0; i < this.fields.Count; i++)
			{
				this.fields[i].SortIndex = i;
			}
		}

		/// <summary>
		/// Starts batching changes to the report definition.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void BeginUpdate()
		{
			// Calls nest and must be paired with EndUpdate.
			this.renderCounter++;
		}

		/// <summary>
		/// Finishes batching changes to the report definition.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void EndUpdate()
		{
			// Every EndUpdate, including inner ones, calls OnReportDefinitionChanged after
			// decrementing.
			this.renderCounter--;
			this.OnReportDefinitionChanged();
		}

		/// <summary>
		/// Gets rendered page as a metafile.
		/// </summary>
		/// <param name="pageIndex">Zero-based index of the page to retrieve.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void GetPageMetafile(int pageIndex, out Metafile metafile, out bool disposeMetafile)
		{
			// The caller owns the returned metafile. Disposal is requested exactly when an image
			// was created, and the result is null when the page is not loaded yet.
			metafile = this.GetPageImage(pageIndex);
			disposeMetafile = (metafile != null);
		}

		/// <summary>
		/// Gets an image of the rendered page.
		/// </summary>
		/// <param name="pageIndex">Zero-based index of the page to retrieve.</param>
		/// <param name="referenceGraphics">Graphics context to use as reference.</param>
		/// <returns>Image of the page, or null (Nothing) if the page is not loaded.</returns>
		/// <remarks>
		/// The method returns a metafile that contains the rendered page. The metafile can be then drawn,
		/// converted to raster formats or saved to EMF or WMF files.
		///
		/// The <paramref name="referenceGraphics">referenceGraphics</paramref> parameter holds an object whose resolution
		/// (DPI values) and compatibility with output device need to be used as the reference while creating the image.
		/// </remarks>
		public Metafile GetPageImage(int pageIndex, Graphics referenceGraphics)
		{
			C1Page loadedPage = this.GetLoadedPage(pageIndex);
			if (loadedPage == null)
			{
				return null;
			}
			float dpiX = referenceGraphics.DpiX;
			float dpiY = referenceGraphics.DpiY;
			// The metafile is recorded against the reference device context so it picks up that
			// device's resolution. The handle must be released with ReleaseHdc before the Graphics
			// object is used again.
			IntPtr hdc = referenceGraphics.GetHdc();
			// The frame is in pixels, so the page's full size is converted from document units at
			// the reference DPI on each axis.
			RectangleF frameRect = new RectangleF(0f, 0f, (float)Unit.Convert(loadedPage.FullWidth, loadedPage.Document.MeasurementUnits, (double)dpiX), (float)Unit.Convert(loadedPage.FullHeight, loadedPage.Document.MeasurementUnits, (double)dpiY));
			// EmfPlusDual stores both EMF+ and plain EMF records, so the image can also be played
			// by GDI-only readers.
			Metafile metafile = new Metafile(hdc, frameRect, MetafileFrameUnit.Pixel, EmfType.EmfPlusDual);
			// The reference device context is only needed to create the metafile; it is released
			// before drawing (Mono's libgdiplus keeps the reference graphics busy until then).
			referenceGraphics.ReleaseHdc(hdc);
			using (Graphics graphics = System.Drawing.Graphics.FromImage(metafile))
			{
				using (C1.Win.Document.Util.C1GdiGraphics graphics2 = new C1.Win.Document.Util.C1GdiGraphics(graphics))
				{
					loadedPage.Draw(graphics2, C1.Win.Document.Utils.ZeroPoint, null, null, DrawAttrs.Whiten);
				}
			}
			return metafile;
		}

		/// <summary>
		/// Gets an image of the rendered page.
		/// </summary>
		/// <param name="pageIndex">Zero-based index of the page to retrieve.</param>
		/// <returns>Image of the page, or null (Nothing) if the page is not loaded.</returns>
		public Metafile GetPageImage(int pageIndex)
		{
			Metafile result;
			// The 1x1 bitmap only supplies a reference Graphics for its resolution and device
			// context. The metafile is fully recorded before the bitmap is disposed.
			using (Bitmap bitmap = new Bitmap(1, 1))
			{
				using (Graphics referenceGraphics = System.Drawing.Graphics.FromImage(bitmap))
				{
					result = this.GetPageImage(pageIndex, referenceGraphics);
				}
			}
			return result;
		}

		/// <summary>
		/// This method is intended for internal and designer use only.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void SetDirty()
		{
			this.OnReportDefinitionChanged();
		}

		/// <summary>
		/// This method is intended for internal and designer use only.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void SetReportDefinition(string reportDefinition, bool isDirty)
		{
			// A null or empty definition just clears the report.
			if (string.IsNullOrEmpty(reportDefinition))
			{
				this.Clear();
			}
			else
			{
				// Clear resets basePath, so it is saved and restored. References in the new
				// definition then resolve against the same base path.
				string savedBasePath = this.basePath;
				this.Clear();
				this.basePath = savedBasePath;
				XmlDocumentWrapperBase xmlDocumentWrapperBase = BraneLia.ParseXmlString(reportDefinition);
				// The first child of the parsed root is loaded as the report, using the current
				// format version.
				this.LoadFromXml(xmlDocumentWrapperBase.Root.GetFirstChild(), BraneLia.GetActualBasePath(this), BraneLia.FormatVersion, null, null);
			}
			// Dirty is set after loading, so changes made while loading do not decide it. The
			// change notification is raised in both branches.
			base.Dirty = isDirty;
			this.OnReportDefinitionChanged();
		}

		/// <summary>
		/// Returns already loaded page of the rendered document without forcing new pages to be generated.
		/// </summary>
		/// <param name="pageIndex">Zero-based index of the page to retrieve.</param>
		/// <returns>The page already loaded, or null (Nothing) if the page is not loaded yet.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override C1Page GetLoadedPage(int pageIndex)
		{
			C1Page result;
			// Pages are read under the same lock that guards the page list while it is being
			// generated. pageIndex must be non-negative, since only the upper bound is checked.
			lock (this.lockObject)
			{
				if (this.currentState == null || pageIndex >= this.currentState.Pages.Count)
				{
					result = null;
				}
				else
				{
					result = this.currentState.Pages[pageIndex];
				}
			}
			return result;
		}

		/// <summary>
		/// Clears the report definition.
		/// </summary>
		public void Clear()
		{
			this.exportFileName = null;
			this.basePath = null;
			this.ResetDefinition();
		}

		private void ResetDefinition()
		{
			// The paginated and continuous buffers are reset under the page lock, because other readers
			// take the same lock.
			lock (this.lockObject)
			{
				this.paginatedBuffer.Reset();
				this.continuousBuffer.Reset();
			}
			this.fields.ClearItems();
			this.sectionCollection.ClearItems();
			this.Parameters.Clear();
			this.groupCollection.ClearItems();
			this.dataSourceCollection.ClearItems();
			// After clearing, the report always has exactly one data source, named "Main", and
			// dataFilePath is set to the same name.
			this.dataSourceCollection.Items.Add(new DataSource
			{
				ParentReport = this,
				Name = "Main"
			});
			this.dataFilePath = "Main";
			this.fontDataCollection.Reset();
			this.layout.Reset();
			this.behaviorOptions.Reset();
			this.primaryWatermark.Reset();
			this.overlayValue.Reset();
			this.rightToLeft = null;
			this.reportInfo.Clear();
			this.exposeScriptObjects = false;
			// These defaults match the DefaultValue attributes: IgnoreScriptErrors is true,
			// GrowShrinkMode is C1Report, and RecordsPerPage is 0. LabelOffset is also reset to 0.
			this.allowEvents = true;
			this.reportName = null;
			this.maxPages = 0;
			this.onOpen = null;
			this.onCloseScript = null;
			this.onNoDataScript = null;
			this.keywordsText = null;
			this.onErrorScript = null;
			this.globalScripts = null;
			this.printedPageCount = 0;
			this.growShrinkMode = GrowShrinkModeEnum.C1Report;
			this.currentPageIndex = 0;
			this.exportFileName = null;
			this.basePath = null;
			// The section count is derived from the group count, so this must run after
			// groupCollection.ClearItems().
			this.sectionCollection.AddGroupSections(this.groupCollection.Count);
			// PageCount is reset, and its event raised, only when pages existed.
			if (base.PageCount != 0)
			{
				base.PageCount = 0;
				this.FirePageCountChanged();
			}
		}

		/// <summary>
		/// Loads the report definition from a stream.
		/// </summary>
		public void Load(Stream stream, string reportName, out bool converted)
		{
			// Loading is refused while the document is busy generating.
			if (base.IsBusy)
			{
				throw new Exception(Strings.Busy);
			}
			// The custom field map is emptied so entries from an earlier load are not carried
			// over. Save with saveAll writes out whatever this map holds.
			if (BraneLia.customFieldMap.Any<KeyValuePair<string, string>>())
			{
				BraneLia.customFieldMap.Clear();
			}
			XmlDocumentWrapperBase doc = BraneLia.ParseXmlStream(stream);
			this.LoadReportDefinition(doc, reportName, out converted, true);
		}

		public void Load(Stream stream, string reportName)
		{
			this.Load(stream, reportName, out _);
		}

		/// <summary>
		/// Loads the report definition from a file.
		/// </summary>
		public void Load(string fileName, string reportName, out bool converted)
		{
			if (base.IsBusy)
			{
				throw new Exception(Strings.Busy);
			}
			if (BraneLia.customFieldMap.Any<KeyValuePair<string, string>>())
			{
				BraneLia.customFieldMap.Clear();
			}
			XmlDocumentWrapperBase doc = BraneLia.ParseXmlFile(fileName);
			this.LoadReportDefinition(doc, reportName, out converted, true);
		}

		public void Load(string fileName, string reportName)
		{
			this.Load(fileName, reportName, out _);
		}

		/// <summary>
		/// Saves the report definition to a file.
		/// </summary>
		public void Save(string fileName)
		{
			this.Save(fileName, false, FontEmbedType.None);
		}

		/// <summary>
		/// Saves the report definition to a file.
		/// </summary>
		public void Save(string fileName, bool embedAll, FontEmbedType embedFonts = FontEmbedType.None)
		{
			// A single embedAll flag controls embedding of both images and subreports.
			this.Save(fileName, embedAll, embedAll, false, embedFonts);
		}

		/// <summary>
		/// Saves the report definition to a file.
		/// </summary>
		public void Save(string fileName, bool embedImages, bool embedSubReports, bool saveAll = false, FontEmbedType embedFonts = FontEmbedType.None)
		{
			// FileMode.Create truncates an existing file. FileShare.Read lets other readers open
			// it during the write.
			using (FileStream fileStream = new FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.Read))
			{
				this.Save(fileStream, embedImages, embedSubReports, saveAll, embedFonts);
			}
		}

		/// <summary>
		/// Loads the report definition from an <see cref="T:System.Xml.XmlDocument" />.
		/// </summary>
		public void Load(XmlDocument doc, string reportName, out bool converted)
		{
			this.Load(doc, reportName, out converted, true);
		}

		/// <summary>
		/// Loads the report definition from an <see cref="T:System.Xml.XmlDocument" />.
		/// </summary>
		/// <param name="doc">An <see cref="T:System.Xml.XmlDocument" /> containing the report definition.</param>
		/// <param name="reportName">Name of the report if the XML document contains multiple reports.</param>
		/// <param name="converted">This parameter returns a value that indicates whether the report definition
		/// has been converted from a previous BraneLia version. If this value is true, the report
		/// object has updated internal report definition and this updated definition is the one that is always returned from the
		/// <see cref="P:C1.Win.FlexReport.BraneLia.ReportDefinition" /> property. Therefore if you also persist the report's definition to a database, you should
		/// use the <see cref="P:C1.Win.FlexReport.BraneLia.ReportDefinition" /> property to read the definition again to save.</param>
		/// <param name="loadAllReports">This parameter defines if all reports should be loaded before any report from the list to allow them reference each other.</param>
		public void Load(XmlDocument doc, string reportName, out bool converted, bool loadAllReports)
		{
			if (BraneLia.customFieldMap.Any<KeyValuePair<string, string>>())
			{
				BraneLia.customFieldMap.Clear();
			}
			this.LoadReportDefinition(XmlDocumentWrapper.FromXmlDocument(doc), reportName, out converted, loadAllReports);
		}

		public void Load(XmlDocument doc, string reportName)
		{
			this.Load(doc, reportName, out _);
		}

		/// <summary>
		/// Loads the report definition from an XML document.
		/// </summary>
		/// <param name="doc">An <see cref="T:System.Xml.Linq.XDocument" /> containing the report definition.</param>
		/// <param name="reportName">Name of the report if the XML document contains multiple reports.</param>
		/// <param name="converted">This parameter returns a value that indicates whether the report definition
		/// has been converted from a previous BraneLia version. If this value is true, the report
		/// object has updated internal report definition and this updated definition is the one that is always returned from the
		/// <see cref="P:C1.Win.FlexReport.BraneLia.ReportDefinition" /> property. Therefore if you also persist the report's definition to a database, you should
		/// use the <see cref="P:C1.Win.FlexReport.BraneLia.ReportDefinition" /> property to read the definition again to save.</param>
		public void Load(XDocument doc, string reportName, out bool converted)
		{
			if (BraneLia.customFieldMap.Any<KeyValuePair<string, string>>())
			{
				BraneLia.customFieldMap.Clear();
			}
			this.LoadReportDefinition(XDocumentWrapper.FromXDocument(doc), reportName, out converted, true);
		}

		public void Load(XDocument doc, string reportName)
		{
			this.Load(doc, reportName, out _);
		}

		/// <summary>
		/// Saves the report definition to the stream.
		/// </summary>
		/// <remarks>
		/// If <paramref name="embedImages">embedImages</paramref> is true, all images
		/// referenced by fields and pictures are saved in the report definition.
		///
		/// If <paramref name="embedSubReports">embedSubReports</paramref> is true, all
		/// subreports are saved in the report definition.
		///
		/// If <paramref name="embedImages">embedImages</paramref> and
		/// <paramref name="embedSubReports">embedSubReports</paramref> are both false, the definition
		/// is saved with external references to all the resources.
		/// </remarks>
		public void Save(Stream stream, bool embedImages, bool embedSubReports, bool saveAll = false, FontEmbedType embedFonts = FontEmbedType.None)
		{
			// With a null encoding, XmlTextWriter writes UTF-8.
			using (XmlTextWriter xmlTextWriter = new XmlTextWriter(stream, null))
			{
				xmlTextWriter.Formatting = Formatting.Indented;
				xmlTextWriter.IndentChar = ' ';
				xmlTextWriter.Indentation = 2;
				xmlTextWriter.WriteStartDocument();
				xmlTextWriter.WriteStartElement("Reports");
				xmlTextWriter.WriteStartElement("FormatVersion");
				xmlTextWriter.WriteString(BraneLia.FormatVersion.ToString());
				xmlTextWriter.WriteEndElement();
				// The writer must be flushed before raw bytes go to BaseStream. Otherwise the
				// buffered Reports and FormatVersion text would end up after them.
				xmlTextWriter.Flush();
				if (saveAll)
				{
					this.CacheReportDefinition();
					foreach (KeyValuePair<string, string> keyValuePair in BraneLia.customFieldMap)
					{
						// Each map value is written as raw UTF-8 preceded by CR LF, bypassing the
						// writer. Nothing is escaped, so every value must already be a complete
						// XML fragment.
						byte[] bytes = Encoding.UTF8.GetBytes(keyValuePair.Value);
						xmlTextWriter.BaseStream.Write(new byte[]
						{
							13,
							10
						}, 0, 2);
						xmlTextWriter.BaseStream.Write(bytes, 0, bytes.Length);
					}
				}
				else
				{
					this.Save(xmlTextWriter, embedImages, embedSubReports, embedFonts);
				}
				// This closes the Reports element in both branches. In the saveAll branch the
				// writer still treats Reports as open, so the closing tag follows the raw content.
				xmlTextWriter.WriteEndElement();
				xmlTextWriter.WriteEndDocument();
			}
		}

		/// <summary>
		/// Saves the report definition to an <see cref="T:System.Xml.XmlWriter" /> - don't embed any resources.
		/// </summary>
		public void Save(XmlWriter writer)
		{
			this.Save(writer, false, false, FontEmbedType.None);
		}

		/// <summary>
		/// Saves the report definition to an <see cref="T:System.Xml.XmlWriter" />. Specify whether to embed all resources.
		/// </summary>
		/// <param name="writer">An <see cref="T:System.Xml.XmlWriter" /> to save the report definition to.</param>
		/// <param name="embed">Specifies whether to embed all resources in the definition.</param>
		public void Save(XmlWriter writer, bool embed, FontEmbedType embedFonts = FontEmbedType.None)
		{
			this.Save(writer, embed, embed, embedFonts);
		}

		/// <summary>
		/// Saves the report definition to an <see cref="T:System.Xml.XmlWriter" />.
		/// </summary>
		public void Save(XmlWriter writer, bool embedImages, bool embedSubReports, FontEmbedType embedFonts = FontEmbedType.None)
		{
			// The report is written as a single "Report" element. Fonts are embedded only as
			// embedFonts specifies.
			new C1ReportSerializer
			{
				EmbedFonts = embedFonts,
				EmbedImages = embedImages,
				EmbedSubReports = embedSubReports,
				BasePath = null
			}.Serialize(writer, this, "Report");
		}

		/// <summary>
		/// Copies the entire content of the source document into this report.
		/// </summary>
		/// <remarks>
		/// This method is useful when you need to create a report similar to an existing report. For example, it is
		/// customary to keep a standard document for business situations like monthly reports, and allow customers to
		/// clone this standard report and modify it. This way the customer can create a document with a similar structure
		/// with little effort.
		/// </remarks>
		public void CopyDefinitionFrom(BraneLia source)
		{
			// Clear empties every collection first, so the AssignFrom calls below replace contents
			// rather than append to them. The source report is only read.
			this.Clear();
			this.fontDataCollection.AssignFrom(source.fontDataCollection);
			this.layout.AssignFrom(source.layout);
			this.behaviorOptions.AssignFrom(source.behaviorOptions);
			this.primaryWatermark.AssignFrom(source.primaryWatermark);
			this.overlayValue.AssignFrom(source.overlayValue);
			this.reportInfo.AssignFrom(source.reportInfo);
			this.maxPages = source.maxPages;
			this.reportName = source.reportName;
			this.onOpen = source.onOpen;
			this.onCloseScript = source.onCloseScript;
			this.onNoDataScript = source.onNoDataScript;
			this.keywordsText = source.keywordsText;
			this.onErrorScript = source.onErrorScript;
			this.globalScripts = source.globalScripts;
			this.allowEvents = source.allowEvents;
			this.exposeScriptObjects = source.exposeScriptObjects;
			this.dataFilePath = source.dataFilePath;
			// Clear does not reset tag, credential or culture, so they change here only by being
			// copied.
			this.tag = source.tag;
			this.printedPageCount = source.printedPageCount;
			this.growShrinkMode = source.growShrinkMode;
			this.currentPageIndex = source.currentPageIndex;
			this.credential = source.credential;
			this.culture = source.culture;
			this.exportFileName = source.exportFileName;
			this.basePath = source.basePath;
			this.rightToLeft = source.rightToLeft;
			this.Parameters.AssignFrom(source.Parameters);
			this.dataSourceCollection.CopyItemsFrom(source.dataSourceCollection);
			this.groupCollection.CopyItemsFrom(source.groupCollection);
			this.sectionCollection.CopyItemsFrom(source.sectionCollection);
			this.fields.CopyItemsFrom(source.fields);
			// The definition is cached after every member has been copied.
			this.CacheReportDefinition();
			this.OnReportDefinitionChanged();
		}

		/// <summary>
		/// Evaluates an expression in the context of the current report.
		/// </summary>
		/// <param name="expression">Expression to evaluate.</param>
		public object Evaluate(string expression)
		{
			object result;
			// The expression text is passed both as the code and as its name.
			this.dataScopeManager.Evaluate(expression, expression, out result);
			return result;
		}

		/// <summary>
		/// Evaluates an expression in the given script context.
		/// </summary>
		/// <param name="expression">Expression to evaluate.</param>
		/// <param name="context">Context of the expression.</param>
		public object Evaluate(string expression, IReportScriptContext context)
		{
			// Each call creates a new engine over the shared dataScopeManager, bound to the given
			// context.
			ReportScriptEngine script = new ReportScriptEngine(this.dataScopeManager, context);
			object result;
			script.Evaluate(expression, expression, out result);
			return result;
		}

		/// <summary>
		/// Executes a statement in the context of the current report.
		/// </summary>
		/// <param name="statement">Statement to execute.</param>
		public void Execute(string statement)
		{
			this.dataScopeManager.Execute(statement, BraneLia.c_ScriptNameUserScript, true);
		}

		/// <summary>
		/// Executes a statement in the given script context.
		/// </summary>
		/// <param name="statement">Statement to execute.</param>
		/// <param name="context">Context to be used to execute the statement.</param>
		public void Execute(string statement, IReportScriptContext context)
		{
			ReportScriptEngine script = new ReportScriptEngine(this.dataScopeManager, context);
			script.Execute(statement, BraneLia.c_ScriptNameUserScript, true);
		}

		/// <summary>
		/// Checks expression syntax.
		/// </summary>
		public Exception ParseExpression(string expression)
		{
			// Syntax errors are returned rather than thrown. A null result means the expression
			// parsed.
			Exception result;
			try
			{
				this.dataScopeManager.Parse(expression);
				result = null;
			}
			catch (Exception e)
			{
				result = e;
			}
			return result;
		}

		/// <summary>
		/// Checks statement(s) syntax.
		/// </summary>
		public Exception ParseStatement(string statement)
		{
			Exception result;
			try
			{
				this.dataScopeManager.ParseStatement(new Script(statement, BraneLia.c_ScriptNameUserScript, false));
				result = null;
			}
			catch (Exception e)
			{
				result = e;
			}
			return result;
		}

		/// <summary>
		/// This method is intended for internal and designer use only.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public Exception ParseStatement(string statement, string name, bool isGlobal)
		{
			Exception result;
			try
			{
				this.dataScopeManager.ParseStatement(new Script(statement, name, isGlobal));
				// A successful global parse sets useGdiLayout. ParseGlobalScript reparses
				// globalScripts only while that flag is set.
				if (isGlobal)
				{
					this.useGdiLayout = true;
				}
				result = null;
			}
			catch (Exception e)
			{
				result = e;
			}
			return result;
		}

		/// <summary>
		/// Performs a scripting syntax check on the global scripts.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ParseGlobalScript()
		{
			// Global scripts are reparsed only when the flag is set and globalScripts is
			// non-empty. The flag is cleared only on success. Parse errors are swallowed, so the
			// flag stays set and the next call tries again.
			if (this.useGdiLayout && !string.IsNullOrEmpty(this.globalScripts))
			{
				try
				{
					this.dataScopeManager.ParseStatement(new Script(this.globalScripts, BraneLia.c_ScriptNameGlobalScripts, true));
					this.useGdiLayout = false;
				}
				catch
				{
				}
			}
		}

		/// <summary>
		/// Returns a list of user-defined sub names.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] GetGlobalSubs()
		{
			// Reparsing first makes the returned names reflect the current globalScripts text.
			this.ParseGlobalScript();
			return this.scriptEngine.GetSubs(true);
		}

		/// <summary>
		/// Returns a list of user-defined function names.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] GetGlobalFunctions()
		{
			this.ParseGlobalScript();
			return this.scriptEngine.GetFunctions(true);
		}

		/// <summary>
		/// Returns a string representation of the value passed.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string ValueToString(object value)
		{
			return this.dataScopeManager.ValueToString(value);
		}

		/// <summary>
		/// Generates all the report's pages.
		/// </summary>
		public void Render()
		{
			base.Generate();
		}

		/// <summary>
		/// Generates all the report's pages asynchronously.
		/// </summary>
		/// <remarks>
		/// This method progressively generates all the report's pages. The <see cref="P:C1.Win.Document.C1DocumentSource.PageCount" />
		/// can be used to track progress while this method is running.
		/// </remarks>
		public IAsyncActionWithProgress<double> RenderAsyncEx()
		{
			return base.GenerateAsyncEx();
		}

		/// <summary>
		/// Generates all the report's pages asynchronously.
		/// </summary>
		/// <remarks>
		/// This method progressively generates all the report's pages. The <see cref="P:C1.Win.Document.C1DocumentSource.PageCount" />
		/// can be used to track progress while this method is running.
		/// </remarks>
		public Task RenderAsync()
		{
			return base.GenerateAsync();
		}

		/// <summary>
		/// Renders the report to an export filter.
		/// </summary>
		/// <remarks>
		/// This allows you to export the report to a file or a stream using any one of the document formats
		/// supported.
		/// </remarks>
		public void RenderToFilter(ExportFilter filter)
		{
			Export(filter);
		}

		/// <summary>
		/// Renders the report to an export filter and returns a handle to the process.
		/// </summary>
		/// <remarks>
		/// This allows you to export the report to a file or a stream using any one of the document formats
		/// supported.
		/// </remarks>
		public IAsyncActionWithProgress<double> RenderToFilterAsyncEx(ExportFilter filter)
		{
			return ExportAsyncEx(filter);
		}

		/// <summary>
		/// Renders the report to an export filter asynchronously.
		/// </summary>
		/// <remarks>
		/// This allows you to export the report to a file or a stream using any one of the document formats
		/// supported.
		/// </remarks>
		public Task RenderToFilterAsync(ExportFilter filter)
		{
			return ExportAsyncEx(filter).Task;
		}

		/// <summary>
		/// Specifies the version of the report definition format.
		/// </summary>
		public static C1FormatVersion FormatVersion
		{
			get
			{
				return BraneLia.formatVersion;
			}
		}

		/// <summary>
		/// Gets the XmlNodeWrapper containing the valid version of the report definition format.
		/// </summary>
		public static XmlNodeWrapperBase VersionNode
		{
			get
			{
				return BraneLia.versionNode;
			}
		}

		/// <summary>
		/// Defines whether reports use RightToLeft reading order by default.
		/// </summary>
		public static bool DefaultRightToLeft
		{
			get
			{
				return BraneLia.fontsCleared;
			}
			set
			{
				// This is a static value shared by every report in the process.
				BraneLia.fontsCleared = value;
			}
		}

		/// <summary>
		/// Defines the default value of the report's <see cref="P:C1.Win.FlexReport.BraneLia.BasePath">BasePath</see> property.
		/// </summary>
		public static string DefaultBasePath
		{
			get
			{
				return BraneLia.fontFolderPath;
			}
			set
			{
				BraneLia.fontFolderPath = value;
			}
		}

		/// <summary>
		/// Defines name of the printer that will be used to compensate screen measurements.
		/// </summary>
		public static string MeasurementPrinterName
		{
			get
			{
				return BraneLia.defaultScriptName;
			}
			set
			{
				BraneLia.defaultScriptName = value;
			}
		}

		/// <summary>
		/// Define whether to use printer for compensating measurement devices.
		/// </summary>
		public static MeasurementDevice MeasurementDevice
		{
			get
			{
				return BraneLia.defaultMeasurementDevice;
			}
			set
			{
				BraneLia.defaultMeasurementDevice = value;
			}
		}

		/// <summary>
		/// This method is intended for internal use only.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public static string GetActualBasePath(BraneLia report)
		{
			// The order of precedence is the report's BasePath, then DefaultBasePath, then the
			// current directory. A null report is allowed.
			if (report != null && !string.IsNullOrEmpty(report.BasePath))
			{
				return report.BasePath;
			}
			if (!string.IsNullOrEmpty(BraneLia.DefaultBasePath))
			{
				return BraneLia.DefaultBasePath;
			}
			return Environment.CurrentDirectory;
		}

		/// <summary>
		/// Returns a string array containing names of all reports defined in the XML definition passed.
		/// </summary>
		public static string[] GetReportList(string fileName)
		{
			return BraneLia.GetReportList(BraneLia.ParseXmlFile(fileName));
		}

		/// <summary>
		/// Return a string array containing names of all reports defined in the XML definition passed.
		/// </summary>
		public static string[] GetReportList(Stream stream)
		{
			return BraneLia.GetReportList(BraneLia.ParseXmlStream(stream));
		}

		/// <summary>
		/// Return a string array containing names of all reports defined in the XML definition passed.
		/// </summary>
		public static string[] GetReportList(XmlDocument doc)
		{
			return BraneLia.GetReportList(XmlDocumentWrapper.FromXmlDocument(doc));
		}

		/// <summary>
		/// Return a string array containing names of all reports defined in the XML definition passed.
		/// </summary>
		public static string[] GetReportList(XDocument doc)
		{
			return BraneLia.GetReportList(XDocumentWrapper.FromXDocument(doc));
		}

		/// <summary>
		/// Occurs when the RenderAsync method has completed.
		/// </summary>
		[Obsolete("Use GenerateCompleted instead")]
		[C1Description("BraneLia.RenderCompleted", "Occurs when the RenderAsync method has completed.")]
		public event EventHandler<AsyncCompletedEventArgs> RenderCompleted
		{
			add
			{
				// Handlers are forwarded to GenerateCompleted, so removing them through either
				// event works.
				base.GenerateCompleted += value;
			}
			remove
			{
				base.GenerateCompleted -= value;
			}
		}

		/// <summary>
		/// Occurs when the current report definition changes.
		/// </summary>
		[C1Description("BraneLia.ReportDefinitionChanged", "Occurs when the current report definition changes.")]
		public event EventHandler ReportDefinitionChanged;

		/// <summary>
		/// Occurs when the report starts rendering, before it opens the datasources and checks parameters.
		/// </summary>
		[C1Description("BraneLia.StartReport", "Occurs when the report starts rendering, before it opens the datasources and checks parameters.")]
		public event EventHandler StartReport;

		/// <summary>
		/// Occurs when the report finishes rendering.
		/// </summary>
		[C1Description("BraneLia.EndReport", "Occurs when the report finishes rendering.")]
		public event EventHandler EndReport;

		/// <summary>
		/// Occurs when an error occurs while rendering a report.
		/// </summary>
		[C1Description("BraneLia.ReportError", "Occurs when an error occurs while rendering a report.")]
		public event ReportErrorEventHandler ReportError;

		/// <summary>
		/// Occurs when an unknown object is found in the report's script or expression.
		/// </summary>
		[C1Description("BraneLia.GetScriptObject", "Occurs when an unknown object is found in the report's script or expression.")]
		public event ReportGetScriptObjectEventHandler GetScriptObject;

		/// <summary>
		/// Occurs when the report starts rendering and the main report data source is empty.
		/// </summary>
		[C1Description("BraneLia.NoData", "Occurs when the report starts rendering and the main report data source is empty.")]
		public event EventHandler NoData;

		/// <summary>
		/// Occurs before each section is formatted.
		/// </summary>
		[C1Description("BraneLia.StartSection", "Occurs before each section is formatted.")]
		public event ReportEventHandler StartSection;

		/// <summary>
		/// Occurs before each Section is printed (after it has been formatted.)
		/// </summary>
		[C1Description("BraneLia.PrintSection", "Occurs before each Section is printed (after it has been formatted.)")]
		public event ReportEventHandler PrintSection;

		/// <summary>
		/// Occurs when a new page starts rendering.
		/// </summary>
		[C1Description("BraneLia.StartPage", "Occurs when a new page starts rendering.")]
		public event ReportEventHandler StartPage;

		/// <summary>
		/// Occurs when a page finishes rendering.
		/// </summary>
		[C1Description("BraneLia.EndPage", "Occurs when a page finishes rendering.")]
		public event ReportEventHandler EndPage;

		void IC1Serializable.Serialize(C1WriterBase writer)
		{
			// The serializer writes the report first, and Write then adds its own data after it.
			this.CreateSerializer().Serialize(writer, this);
			this.Write(writer);
		}

		void IC1Serializable.Deserialize(C1ReaderBase reader)
		{
			// Sections and data sources are cleared first, so deserialized items do not add to the
			// existing ones.
			this.sectionCollection.ClearItems();
			this.dataSourceCollection.ClearItems();
			this.CreateSerializer().Deserialize(reader, this);
		}

		void IC1Serializable.ReadProp(C1ReaderBase reader)
		{
			this.ReadProp(reader);
		}

		Section IGroupContext.FooterSection
		{
			get
			{
				return this.sectionCollection.Footer;
			}
		}

		DataScope IGroupContext.FooterDataScope
		{
			get
			{
				return this.dataScope;
			}
		}

		/// <summary>
		/// Creates a Field from XML.
		/// </summary>
		private Field CreateField(XmlNodeWrapperBase node, string version)
		{
			Field field = new Field();
			field.ParentReport = this;
			field.ReadLegacyXml(node);
			BraneLia.ReportVersion parsedVersion = BraneLia.ReportVersion.Parse(version);
			// When the version is missing, cannot be parsed, or is lower than assemblyVersion,
			// LineSpacing is forced to 100.0.
			if (parsedVersion == null || BraneLia.ReportVersion.Compare(parsedVersion, BraneLia.assemblyVersion) < 0)
			{
				field.LineSpacing = 100.0;
			}
			return field;
		}

		/// <summary>
		/// Creates a chart field from XML.
		/// </summary>
		private FieldBase CreateChartField(XmlNodeWrapperBase node, string version)
		{
			ChartField chartField = new ChartField();
			chartField.ParentReport = this;
			chartField.ReadLegacyXml(node);
			return chartField;
		}

		/// <summary>
		/// Creates a barcode field from XML.
		/// </summary>
		private BarCodeField CreateBarCodeField(XmlNodeWrapperBase node)
		{
			BarCodeField barCodeField = new BarCodeField();
			barCodeField.ParentReport = this;
			barCodeField.ReadLegacyXml(node);
			return barCodeField;
		}

		/// <summary>
		/// Creates a text field from XML.
		/// </summary>
		private TextField CreateTextField(XmlNodeWrapperBase node)
		{
			TextField textField = new TextField();
			textField.ParentReport = this;
			textField.ReadLegacyXml(node);
			return textField;
		}

		/// <summary>
		/// Converts value from XML to specified param type.
		/// </summary>
		private static bool SetPropertyByStringValue(object obj, PropertyInfo prop, string value)
		{
			// This never throws. Any parse, conversion or setter failure returns false and leaves
			// the property unchanged.
			object propertyValue;
			if (prop.PropertyType == typeof(bool))
			{
				int number;
				if (!int.TryParse(value, out number))
				{
					return false;
				}
				// Any non-zero integer means true, so both "-1" and "1" read as true.
				propertyValue = (number != 0);
			}
			else if (prop.PropertyType == typeof(Color))
			{
				Color color;
				if (!Legacy.Utils.TryReadColor(value, out color))
				{
					return false;
				}
				propertyValue = color;
			}
			else
			{
				TypeConverter converter = TypeDescriptor.GetConverter(prop.PropertyType);
				if (converter == null)
				{
					return false;
				}
				try
				{
					if (!converter.CanConvertFrom(typeof(string)))
					{
						return false;
					}
					// The invariant culture matches how WritePropertiesToXml wrote the value.
					propertyValue = converter.ConvertFromInvariantString(value);
				}
				catch
				{
					return false;
				}
			}
			try
			{
				// An exception from the setter is also turned into a false result.
				prop.SetValue(obj, propertyValue, null);
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		///  Saves all properties (based on property type: serializable and public) of a simple (no embedded fields) component.
		/// </summary>
		internal static void WritePropertiesToXml(object obj, XmlWriter writer)
		{
			// DeclaredOnly limits this to properties declared on the object's own type. Inherited
			// properties are neither written here nor read by ReadPropertiesFromXml.
			foreach (PropertyInfo propertyInfo in obj.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public | BindingFlags.DeclaredOnly))
			{
				// A property must be readable, writable and of a serializable type. Properties
				// marked as hidden from designer serialization are skipped. Null values are never
				// written.
				if (propertyInfo.CanRead && propertyInfo.CanWrite && propertyInfo.PropertyType.IsSerializable)
				{
					DesignerSerializationVisibilityAttribute designerSerializationVisibilityAttribute = (DesignerSerializationVisibilityAttribute)propertyInfo.GetCustomAttributes(typeof(DesignerSerializationVisibilityAttribute), false).FirstOrDefault<object>();
					if (designerSerializationVisibilityAttribute == null || designerSerializationVisibilityAttribute.Visibility != DesignerSerializationVisibility.Hidden)
					{
						object propertyValue = propertyInfo.GetValue(obj, null);
						if (propertyValue != null)
						{
							object defaultValue = null;
							DefaultValueAttribute defaultValueAttribute = (DefaultValueAttribute)propertyInfo.GetCustomAttributes(typeof(DefaultValueAttribute), false).FirstOrDefault<object>();
							if (defaultValueAttribute != null)
							{
								// The default is compared with object.Equals, so its type must
								// match the property's type. With DefaultValue(0) on a double
								// property, Equals(0.0, 0) is false, so 0.0 is still written.
								defaultValue = defaultValueAttribute.Value;
							}
							else
							{
								// ShouldSerializeXxx is consulted only when there is no
								// DefaultValue attribute. If it returns true, the default stays
								// null, so any non-null, non-empty value is written.
								MethodInfo method = obj.GetType().GetMethod("ShouldSerialize" + propertyInfo.Name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new Type[0], null);
								if (method != null && !(bool)method.Invoke(obj, null))
								{
									continue;
								}
							}
							// A value is written only when it differs from the default. An empty
							// string is also skipped when there is no default value to compare
							// with. For example, "" with no DefaultValue writes nothing, while ""
							// with DefaultValue("x") writes an empty element.
							if (!object.Equals(propertyValue, defaultValue) && (!object.Equals(propertyValue, string.Empty) || defaultValue != null))
							{
								if (propertyValue is bool)
								{
									// Booleans are written as "-1" or "0".
									// SetPropertyByStringValue reads any non-zero integer back as
									// true. Text such as "True" would fail its integer parse and
									// leave the property unchanged.
									writer.WriteElementString(propertyInfo.Name, ((bool)propertyValue) ? "-1" : "0");
								}
								else if (propertyInfo.PropertyType.IsEnum)
								{
									// Only enums backed by int or short produce an element. An
									// enum with any other underlying type writes nothing here.
									if (propertyInfo.PropertyType.GetEnumUnderlyingType() == typeof(int))
									{
										writer.WriteElementString(propertyInfo.Name, ((int)propertyValue).ToString(CultureInfo.InvariantCulture));
									}
									if (propertyInfo.PropertyType.GetEnumUnderlyingType() == typeof(short))
									{
										writer.WriteElementString(propertyInfo.Name, ((short)propertyValue).ToString(CultureInfo.InvariantCulture));
									}
								}
								else if (propertyValue is Color)
								{
									Color c = (Color)propertyValue;
									// When the default is given as a color name, the ARGB
									// components are compared, so a value equal to the named color
									// is skipped.
									if (defaultValue is string)
									{
										Color color = Color.FromName((string)defaultValue);
										if (c.R == color.R && c.G == color.G && c.B == color.B && c.A == color.A)
										{
											continue;
										}
									}
									// The color is stored as an OLE color integer, which holds no
									// alpha. For example, Color.Red is written as 255.
									writer.WriteElementString(propertyInfo.Name, ColorTranslator.ToOle(c).ToString(CultureInfo.InvariantCulture));
								}
								else
								{
									// Invariant conversion keeps the text independent of the
									// current culture. ConvertFromInvariantString reads it back
									// the same way.
									TypeConverter converter = TypeDescriptor.GetConverter(propertyValue.GetType());
									writer.WriteElementString(propertyInfo.Name, converter.ConvertToInvariantString(propertyValue));
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Sets all serializable properties (based on property type: serializable and public) of a simple (no embedded fields) component.
		/// </summary>
		internal static void ReadPropertiesFromXml(object obj, XmlNodeWrapperBase node)
		{
			// This mirrors the filter in WritePropertiesToXml, so only properties that could have
			// been written are looked up.
			foreach (PropertyInfo propertyInfo in obj.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public | BindingFlags.DeclaredOnly))
			{
				if (propertyInfo.CanRead && propertyInfo.CanWrite && propertyInfo.PropertyType.IsSerializable)
				{
					DesignerSerializationVisibilityAttribute designerSerializationVisibilityAttribute = (DesignerSerializationVisibilityAttribute)propertyInfo.GetCustomAttributes(typeof(DesignerSerializationVisibilityAttribute), false).FirstOrDefault<object>();
					if (designerSerializationVisibilityAttribute == null || designerSerializationVisibilityAttribute.Visibility != DesignerSerializationVisibility.Hidden)
					{
						// Only the first element with the property's name is used. A value that
						// fails to convert is ignored, and the property keeps its current value.
						IList<XmlNodeWrapperBase> list = node.SelectNodes(propertyInfo.Name);
						if (list != null && list.Count != 0)
						{
							BraneLia.SetPropertyByStringValue(obj, propertyInfo, list[0].GetInnerText());
						}
					}
				}
			}
		}

		private Assembly GetAssembly(string name)
		{
			// Failure to find the assembly is reported with its name rather than returned as null.
			Assembly assembly = Assembly.LoadWithPartialName(name);
			if (assembly == null)
			{
				throw new Exception(string.Format(Strings.FailedToLoadCustomFieldAssembly, name));
			}
			return assembly;
		}
	}
}
