/*
 * Validates report parameters, renders the report into page buffers, exports and prints, loads
 * report definitions from XML, and exposes report-level settings. Parameters are checked in an
 * order where each one's dependents come before it. A failed dependency empties or drops the
 * allowed-values list. Generation publishes its buffer through currentState and activeState under
 * lockObject. Export reuses the matching buffer once it has been generated, and otherwise renders
 * into a throwaway buffer. Report definitions are kept as XML strings in customFieldMap keyed by
 * report name, which lets Load switch between reports and CacheReportDefinition write the current
 * one back. Many setters call OnReportDefinitionChanged only when the value actually differs; the
 * script, credential, cancel and DoEvents setters just store the value.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;
using C1.Win.Document;
using C1.Win.Document.Export;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
	public partial class BraneLia : C1DocumentSource, IC1Serializable, IGroupContext
	{
		/// <summary>
		/// Fills errors with one entry per failing parameter and sets each parameter's
		/// AllowedValues and DisplayText. Entries already in errors when the method is called also
		/// count as failed dependencies.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void InternalValidateParameters(List<ParameterValidationError> errors, IExecutionContext context)
		{
			// Builds the processing order by placing each parameter's dependents ahead of it. Only
			// dependents are checked for duplicates, so a parameter that was already added as an
			// earlier parameter's dependent is appended again and processed twice. For example, if
			// B is listed before A and B depends on A, the order is A, B, A.
			List<ReportParameter> orderedParameters = new List<ReportParameter>();
			foreach (ReportParameter parameter in Parameters)
			{
				foreach (ReportParameter dependency in parameter.GetDependents())
				{
					if (orderedParameters.IndexOf(dependency) == -1)
					{
						orderedParameters.Add(dependency);
					}
				}
				orderedParameters.Add(parameter);
			}
			foreach (ReportParameter parameter in orderedParameters)
			{
				try
				{
					// Cleared first so that any path which records an error, or skips via
					// continue, leaves DisplayText empty.
					parameter.DisplayText = string.Empty;
					// A non-null array means a multi-value parameter; every element is then
					// checked on its own.
					Array values = parameter.Value as Array;
					bool dependencyFailed = false;
					List<ReportParameter> dependencies = parameter.GetDependents();
					if (dependencies.Count > 0)
					{
						foreach (ReportParameter dependency in dependencies)
						{
							// Earlier iterations add their errors to the same list, which is why
							// dependents must be processed first for this check to see their
							// failures.
							if (errors.FirstOrDefault((ParameterValidationError pve) => pve.Parameter == dependency) != null)
							{
								dependencyFailed = true;
								break;
							}
						}
					}
					// When the definition is empty, a null AllowedValues means the value is
					// unrestricted. Otherwise an empty list makes every lookup below fail, so the
					// parameter reports an invalid value unless it is empty and nullable.
					if (dependencyFailed)
					{
						if (parameter.AllowedValuesDefinition.Empty)
						{
							parameter.AllowedValues = null;
						}
						else
						{
							parameter.AllowedValues = LabeledValues.Empty;
						}
					}
					else
					{
						// A null result from the definition means no restriction, and the value is
						// then only formatted.
						IList<LabeledValue> allowedList = parameter.AllowedValuesDefinition.GetLabeledValues();
						parameter.AllowedValues = ((allowedList != null) ? new LabeledValues(allowedList) : null);
					}
					// The null/empty check runs before the allowed-values lookup, so a
					// non-nullable empty value always reports "cannot be null" rather than
					// "invalid value".
					if (C1.Win.Document.Utils.IsEmpty(parameter.Value) && !parameter.Nullable)
					{
						ParameterValidationError error = new ParameterValidationError(parameter, parameter.Value, string.Format(C1.Win.Document.Strings.ParameterCanNotBeNull, parameter.Name));
						errors.Add(error);
					}
					else if (parameter.DataType == ParameterType.String && !parameter.AllowBlank && values == null && !C1.Win.Document.Utils.IsEmpty(parameter.Value) && string.IsNullOrEmpty(FormatParameterValue(parameter.Value, parameter.DataType, false)))
					{
						// Reached only for a single, non-empty string value that formats to an
						// empty string while AllowBlank is off.
						ParameterValidationError error = new ParameterValidationError(parameter, parameter.Value, string.Format(C1.Win.Document.Strings.ParameterCanNotBeEmpty, parameter.Name));
						errors.Add(error);
					}
					else if (parameter.AllowedValues != null)
					{
						if (values == null)
						{
							// Single value: a match supplies the label shown in DisplayText.
							LabeledValue labeledValue = FindLabeledValue(parameter.AllowedValues, parameter.Value);
							if (labeledValue == null)
							{
								// An empty value on a nullable parameter is accepted even when it
								// is not in the list, and is displayed as the localized Null text.
								if (C1.Win.Document.Utils.IsEmpty(parameter.Value) && parameter.Nullable)
								{
									parameter.DisplayText = C1.Win.Document.Strings.Null;
								}
								else
								{
									ParameterValidationError error = new ParameterValidationError(parameter, parameter.Value, string.Format(Strings.InvalidValueForReportParameter, ScopeStack.ValueToStringCheckNull(parameter.Value)));
									errors.Add(error);
								}
							}
							else
							{
								parameter.DisplayText = labeledValue.Label;
							}
						}
						else
						{
							// Each element is looked up in turn. The first element that has no
							// label records an error for that element only and stops the loop, so
							// later elements are not checked.
							StringBuilder labels = new StringBuilder();
							bool allFound = true;
							int i = 0;
							for (int length = values.GetLength(0); i < length; i++)
							{
								object value = values.GetValue(i);
								LabeledValue labeledItem = FindLabeledValue(parameter.AllowedValues, value);
								if (labeledItem == null)
								{
									allFound = false;
									ParameterValidationError error = new ParameterValidationError(parameter, value, string.Format(Strings.InvalidValueForReportParameter, ScopeStack.ValueToStringCheckNull(value)));
									errors.Add(error);
									break;
								}
								labels.Append(labeledItem.Label);
								labels.Append(",");
								labels.Append(' ');
							}
							if (!allFound)
							{
								// Skips the DisplayText assignment, so a partly matched list
								// leaves the text empty.
								continue;
							}
							// Drops the trailing ", ". For example, labels X and Y build "X, Y, ",
							// which becomes "X, Y". A zero-length array leaves the builder empty
							// and skips the removal.
							if (labels.Length > 0)
							{
								labels.Remove(labels.Length - 2, 2);
							}
							parameter.DisplayText = labels.ToString();
						}
					}
					else if (values == null)
					{
						// No allowed-values list: the single value is formatted directly with the
						// display flag set.
						parameter.DisplayText = FormatParameterValue(parameter.Value, parameter.DataType, true);
					}
					else if (values.GetLength(0) <= 0)
					{
						parameter.DisplayText = string.Empty;
					}
					else
					{
						StringBuilder texts = new StringBuilder();
						int j = 0;
						for (int length = values.GetLength(0); j < length; j++)
						{
							texts.Append(FormatParameterValue(values.GetValue(j), parameter.DataType, true));
							texts.Append(",");
							texts.Append(' ');
						}
						// Safe here because this branch needs at least one element, so at least
						// two characters were appended.
						texts.Remove(texts.Length - 2, 2);
						parameter.DisplayText = texts.ToString();
					}
				}
				catch (Exception ex)
				{
					// Any exception while building or checking the list marks the parameter as
					// having no valid values and records the message. The loop then continues with
					// the next parameter.
					parameter.AllowedValues = LabeledValues.Empty;
					ParameterValidationError error = new ParameterValidationError(parameter, parameter.Value, string.Format(Strings.ExceptionWhileBuildingListOfAllowedValues, ex.Message));
					errors.Add(error);
				}
			}
		}

		/// <summary>
		/// The cancel flag is cleared after the base setup, so a Cancel set before this call does
		/// not stop the new run.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void BeginGenerate()
		{
			base.BeginGenerate();
			cancel = false;
		}

		/// <summary>
		/// Renders into the buffer that matches the current mode. currentState, which backs
		/// Document, stays pointed at that buffer after the run; activeState is cleared in the
		/// finally block.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void InternalGenerate(IExecutionContext context)
		{
			// Paginated output renders into paginatedBuffer and continuous output into
			// continuousBuffer. Each mode keeps its own buffer.
			PageBuffer buffer = (base.Paginated ? paginatedBuffer : continuousBuffer);
			object syncRoot = lockObject;
			lock (syncRoot)
			{
				currentState = buffer;
				activeState = buffer;
			}
			try
			{
				// Page events fire during normal generation but are turned off when InternalExport
				// renders on its own.
				firePageEvents = true;
				if (base.Paginated)
				{
					RenderReportBody(context);
				}
				else
				{
					RenderReport(context);
				}
				// Set only when rendering returns normally. After an exception the buffer stays
				// fresh, and export will render again.
				buffer.IsFresh = false;
			}
			finally
			{
				syncRoot = lockObject;
				lock (syncRoot)
				{
					activeState = null;
				}
			}
		}

		/// <summary>
		/// Copies the report metadata to the exporter and limits the page range to the generated
		/// page count. If no paginated output has been generated yet, the count is unknown and the
		/// limit is null.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void InternalSetupExporter(ExportFilter exporter)
		{
			exporter.DocumentInfo = reportInfo.ConvertToC1DocumentInfo();
			ExportFilter exportFilter = exporter;
			if (paginatedBuffer != null && !paginatedBuffer.IsFresh)
			{
				exportFilter.MaxPageNumber = paginatedBuffer.Pages.Count;
			}
			else
			{
				exportFilter.MaxPageNumber = null;
			}
		}

		/// <summary>
		/// Progress is split: rendering, when needed, reports over 0 to 0.5 and the export itself
		/// over 0.5 to 1.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public virtual void InternalExport(ExportFilter exporter, IExecutionContext context)
		{
			ExportFilter exportFilter = exporter;
			ExportContext exportContext = new ExportContext(context)
			{
				Start = 0.0,
				End = 0.5
			};
			bool paginated = exportFilter.IsPaginated();
			PageBuffer buffer = (paginated ? paginatedBuffer : continuousBuffer);
			// A buffer that has never been generated is not filled in place. Rendering goes into a
			// new PageBuffer with page events off, leaving the cached buffers and currentState
			// untouched.
			if (buffer.IsFresh)
			{
				activeState = new PageBuffer();
				try
				{
					firePageEvents = false;
					if (paginated)
					{
						RenderReportBody(exportContext);
					}
					else
					{
						RenderReport(exportContext);
					}
					buffer = activeState;
				}
				finally
				{
					activeState = null;
				}
			}
			// Pages and document are handed to the filter only for the Export call and are
			// detached in finally, even when Export throws.
			exportFilter.Pages = buffer.Pages;
			exportFilter.Document = buffer.Document;
			exportFilter.PageSettings = PageSettings;
			try
			{
				exportContext.Start = 0.5;
				exportContext.End = 1.0;
				exportFilter.Export(exportContext);
			}
			finally
			{
				exportFilter.Document = null;
				exportFilter.Pages = null;
			}
		}

		/// <summary>
		/// Printing is delegated to a C1DXPrintManager that reads pages back from this document
		/// source.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override void InternalPrint(C1PrintOptions options, IExecutionContext context)
		{
			C1DXPrintManager c1DXPrintManager = new C1DXPrintManager();
			c1DXPrintManager.DocumentSource = this;
			c1DXPrintManager.Options = options;
			c1DXPrintManager.Print();
		}

		/// <summary>
		/// Selects one report from an XML definition document and loads it, replacing the current
		/// definition. The method throws while a generation or other busy state is active.
		/// isLegacyFormat reports whether the document had no FormatVersion node.
		/// </summary>
		internal void LoadReportDefinition(XmlDocumentWrapperBase doc, string reportName, out bool isLegacyFormat, bool indexReports = true)
		{
			if (base.IsBusy)
			{
				throw new Exception(Strings.Busy);
			}
			string fileName = doc.FileName;
			XmlNodeWrapperBase reportsNode = doc.Root.SelectSingleNode("Reports");
			// Without a Reports element, falls back to the XML previously stored in customFieldMap
			// under this name.
			if (reportsNode == null && customFieldMap.TryGetValue(reportName, out var value))
			{
				reportsNode = ParseXmlString(value).Root;
			}
			if (reportsNode == null)
			{
				throw new ArgumentException(string.Format(Strings.NoReportDefinitions, doc.BaseURI));
			}
			IList<XmlNodeWrapperBase> nameNodes = reportsNode.SelectNodes("Report/Name");
			XmlNodeWrapperBase reportNode = null;
			// With no name, the first child of Reports is taken. Otherwise the name is matched
			// against Report/Name case-insensitively, and the first match wins.
			if (string.IsNullOrEmpty(reportName))
			{
				reportNode = reportsNode.GetFirstChild();
				if (reportNode == null)
				{
					throw new ArgumentException(string.Format(Strings.NoReportDefinitions, doc.BaseURI));
				}
			}
			else
			{
				if (nameNodes == null || nameNodes.Count <= 0)
				{
					throw new ArgumentException(string.Format(Strings.NoReportDefinitions, doc.BaseURI));
				}
				foreach (XmlNodeWrapperBase item in nameNodes)
				{
					if (string.Compare(item.GetInnerText(), reportName, StringComparison.OrdinalIgnoreCase) == 0)
					{
						reportNode = item.GetParent();
						break;
					}
				}
				if (reportNode == null)
				{
					throw new ArgumentException(string.Format(Strings.ReportNotFound, reportName, doc.BaseURI));
				}
			}
			// Clearing happens only after a report node was found, so every lookup failure above
			// throws without altering the current definition.
			Clear();
			exportFileName = fileName;
			if (!string.IsNullOrEmpty(fileName))
			{
				// basePath changes only when the document has a file name; otherwise the previous
				// value is kept.
				basePath = Path.GetDirectoryName(fileName);
			}
			// The presence of this node chooses between the versioned reader (LoadFromXml) and the
			// legacy reader (ReadReport).
			versionNode = doc.Root.SelectSingleNode("Reports/FormatVersion");
			if (versionNode != null)
			{
				C1FormatVersion c1FormatVersion = C1FormatVersion.Parse(versionNode.GetInnerText(), false);
				if (c1FormatVersion == null)
				{
					// A FormatVersion whose text does not parse rejects the whole document.
					throw new ArgumentException(Strings.InvalidReportDefinition);
				}
				LoadFromXml(reportNode, GetActualBasePath(this), c1FormatVersion, nameNodes, null);
				isLegacyFormat = false;
				if (indexReports)
				{
					// Only the versioned path clears customFieldMap before re-indexing; the legacy
					// path re-indexes into the existing map.
					customFieldMap.Clear();
					IndexReportNodes(doc);
				}
			}
			else
			{
				ReadReport(reportNode);
				if (indexReports)
				{
					IndexReportNodes(doc);
				}
				isLegacyFormat = true;
			}
			OnReportDefinitionChanged();
		}

		/// <summary>
		/// Switches to another report whose XML is already held in customFieldMap. Asking for the
		/// current name does nothing.
		/// </summary>
		public void Load(string reportName)
		{
			if (this.reportName == reportName)
			{
				return;
			}
			string value;
			if (!customFieldMap.TryGetValue(reportName, out value))
			{
				throw new ArgumentException(string.Format(Strings.ReportNotFound, reportName, exportFileName));
			}
			if (VersionNode != null)
			{
				// Saves any edits to the current report under its current name before the
				// definition is reset, so switching back later restores them.
				CacheReportDefinition();
				ResetDefinition();
				// Subreports are resolved by name from the same map, taking the first child of
				// each stored XML root.
				LoadFromXml(ParseXmlString(value).Root.GetFirstChild(), GetActualBasePath(this), FormatVersion, null, (string subreportName) => ParseXmlString(customFieldMap[subreportName]).Root.GetFirstChild());
			}
			else
			{
				ResetDefinition();
				ReadReport(ParseXmlString(value).Root.GetFirstChild());
			}
			OnReportDefinitionChanged();
		}

		/// <summary>
		/// Serializes the current definition as indented XML without a declaration and stores it
		/// under reportName, overwriting any earlier entry. Without a name nothing is stored.
		/// </summary>
		internal void CacheReportDefinition()
		{
			if (reportName == null)
			{
				return;
			}
			StringBuilder stringBuilder = new StringBuilder();
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.Indent = true;
			settings.IndentChars = "  ";
			settings.OmitXmlDeclaration = true;
			using (XmlWriter xmlWriter = XmlWriter.Create(stringBuilder, settings))
			{
				Save(xmlWriter, false, false, FontEmbedType.None);
			}
			customFieldMap[reportName] = stringBuilder.ToString();
		}

		/// <summary>
		/// Loads the first report from versioned XML held in memory and returns false if any
		/// required part is missing or unparsable. Clear runs before the FormatVersion checks, so a
		/// false result from those checks leaves the definition already cleared.
		/// </summary>
		private bool LoadReportFromBytes(byte[] data)
		{
			using (MemoryStream memoryStream = new MemoryStream(data))
			{
				XmlNodeWrapperBase reportsNode = ParseXmlStream(memoryStream).Root.SelectSingleNode("Reports");
				if (reportsNode == null)
				{
					return false;
				}
				IList<XmlNodeWrapperBase> nameNodes = reportsNode.SelectNodes("Report/Name");
				if (nameNodes == null || nameNodes.Count <= 0)
				{
					return false;
				}
				XmlNodeWrapperBase reportNode = nameNodes[0].GetParent();
				Clear();
				XmlNodeWrapperBase formatVersionNode = reportsNode.SelectSingleNode("FormatVersion");
				if (formatVersionNode == null)
				{
					return false;
				}
				C1FormatVersion c1FormatVersion = C1FormatVersion.Parse(formatVersionNode.GetInnerText(), false);
				if (c1FormatVersion == null)
				{
					return false;
				}
				LoadFromXml(reportNode, GetActualBasePath(this), c1FormatVersion, nameNodes, null);
				return true;
			}
		}

		/// <summary>
		/// Returns the report names in document order, or null when the document has none.
		/// </summary>
		public static string[] GetReportList(XmlDocumentWrapperBase doc)
		{
			IList<XmlNodeWrapperBase> list = doc.Root.SelectNodes("Reports/Report/Name");
			if (list.Count < 1)
			{
				return null;
			}
			string[] array = new string[list.Count];
			for (int i = 0; i < list.Count; i++)
			{
				array[i] = list[i].GetInnerText();
			}
			return array;
		}

		/// <summary>
		/// Builds a measurement graphics holder for the default device and script name. The device
		/// and state message it reports back are discarded.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public static GraphicsHolder CreateMeasurementGraphics()
		{
			MeasurementDevice outDevice = default(MeasurementDevice);
			string stateMessage = null;
			return GraphicsHolder.FromDevice(defaultMeasurementDevice, defaultScriptName, ref outDevice, ref stateMessage);
		}

		[C1Description("BraneLia.RightToLeft", "Indicates whether the fields of the report should use right-to-left rules for rendering text. May be overridden by individual fields.")]
		[Browsable(false)]
		[C1Category("Appearance")]
		public bool? RightToLeft
		{
			get
			{
				return rightToLeft;
			}
			set
			{
				// Nullable comparison: the value is treated as changed when HasValue differs or
				// the underlying bool differs. For example, null to false counts as a change.
				if (!((rightToLeft.GetValueOrDefault() == value.GetValueOrDefault()) & (rightToLeft.HasValue == value.HasValue)))
				{
					rightToLeft = value;
					OnReportDefinitionChanged();
				}
			}
		}

		/// <summary>
		/// Falls back first to the render state's direction, then to DefaultRightToLeft when no
		/// render state exists.
		/// </summary>
		[Browsable(false)]
		public bool ActualRightToLeft => rightToLeft.GetValueOrDefault(renderState?.IsRightToLeft ?? DefaultRightToLeft);

		/// <summary>
		/// The busy state and pagination are read from RootReport, but the height is measured from
		/// this instance's pageLayout cursor and currentY.
		/// </summary>
		[Browsable(false)]
		public double AvailableHeight
		{
			get
			{
				BraneLia braneLia = RootReport;
				if (braneLia.BusyState != C1DocumentSourceBusyState.Generating)
				{
					// -1 signals that no generation is running.
					return -1.0;
				}
				if (!braneLia.Paginated)
				{
					return double.MaxValue;
				}
				return pageLayout.CursorY - currentY;
			}
		}

		[Browsable(false)]
		public DataScope CurrentDataScope => dataScopeManager.DataScope;

		/// <summary>
		/// Scopes form a stack; each push must be matched by PopDataScope so CurrentDataScope
		/// returns to the enclosing scope.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void PushDataScope(DataScope scope)
		{
			dataScopeManager.PushDataScope(scope);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void PopDataScope()
		{
			dataScopeManager.PopDataScope();
		}

		/// <summary>
		/// The getter builds new settings from Layout on each call, so changing the returned object
		/// does not affect the report until it is assigned back.
		/// </summary>
		public override C1PageSettings PageSettings
		{
			get
			{
				return Layout.ToPageSettings();
			}
			set
			{
				if (value == null)
				{
					throw new ArgumentException("PageSettings");
				}
				Layout.ApplyPageSettings(value);
				OnReportDefinitionChanged();
			}
		}

		[Browsable(false)]
		public CultureInfo ActualCulture
		{
			get
			{
				if (culture != null)
				{
					return culture;
				}
				return CultureInfo.CurrentCulture;
			}
		}

		[C1Description("BraneLia.Culture", "Culture used to convert to/from strings. By default CultureInfo.CurrentCulture is used.")]
		[Browsable(false)]
		[DefaultValue(null)]
		[C1Category("Behavior")]
		public CultureInfo Culture
		{
			get
			{
				return culture;
			}
			set
			{
				// Compared through IsCulturesSame rather than by reference, so assigning an
				// equivalent culture does not raise a change.
				if (!C1.Win.Document.Utils.IsCulturesSame(culture, value))
				{
					culture = value;
					OnReportDefinitionChanged();
				}
			}
		}

		/// <summary>
		/// Each call returns a new array of the eleven supported export formats.
		/// </summary>
		public virtual ExportProvider[] SupportedExportProviders => new ExportProvider[11]
		{
			ExportProvider.PdfExportProvider,
			ExportProvider.HtmlExportProvider,
			ExportProvider.DocxExportProvider,
			ExportProvider.RtfExportProvider,
			ExportProvider.XlsxExportProvider,
			ExportProvider.TiffExportProvider,
			ExportProvider.BmpExportProvider,
			ExportProvider.PngExportProvider,
			ExportProvider.JpegExportProvider,
			ExportProvider.GifExportProvider,
			ExportProvider.CsvExportProvider
		};

		public override C1DocumentSourceFeatures Features => reportFeatures;

		public override NetworkCredential Credential
		{
			get
			{
				return credential;
			}
			set
			{
				credential = value;
			}
		}

		/// <summary>
		/// Read under lockObject because generation swaps currentState under the same lock. The
		/// result is null until a generation has started.
		/// </summary>
		public override C1Document Document
		{
			get
			{
				lock (lockObject)
				{
					return currentState?.Document;
				}
			}
		}

		public override string DocumentName => reportName;

		[RefreshProperties(RefreshProperties.All)]
		[ParenthesizePropertyName(true)]
		[C1Description("BraneLia.ReportName", "Gets or sets the report name.")]
		[MergableProperty(false)]
		[DefaultValue(null)]
		[C1Category("Design")]
		public string ReportName
		{
			get
			{
				return reportName;
			}
			// Renaming moves the cached XML: the entry under the old name is removed and the
			// definition is stored again under the new one. Setting null only removes the entry,
			// since CacheReportDefinition skips a null name.
			set
			{
				if (reportName != value)
				{
					if (reportName != null)
					{
						customFieldMap.Remove(reportName);
					}
					reportName = value;
					CacheReportDefinition();
				}
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public FieldCollection Fields => fields;

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public DataSourceCollection DataSources => dataSourceCollection;

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public SectionCollection Sections => sectionCollection;

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public ReportParameterCollection Parameters => (ReportParameterCollection)base.Parameters;

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public GroupCollection Groups => groupCollection;

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public string FileName
		{
			get
			{
				return exportFileName;
			}
			internal set
			{
				exportFileName = value;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public string BasePath
		{
			get
			{
				return basePath;
			}
			set
			{
				basePath = value;
			}
		}

		/// <summary>
		/// The default font is the first entry in the font collection. The setter moves a matching
		/// entry, or inserts a new one, at index 0 to make it the default. A null value, or one
		/// without a Font, changes nothing but still raises the change event.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Description("BraneLia.Font", "The default font used by report fields.")]
		[Browsable(false)]
		[C1Category("Appearance")]
		public FontHolder Font
		{
			get
			{
				return fontDataCollection.Default;
			}
			set
			{
				FontHolder font = Font;
				if (font == value)
				{
					return;
				}
				if (value != null && value.Font != null)
				{
					FontData fontData = fontDataCollection.FindFont(value.Font, true);
					if (fontData != null)
					{
						if (fontData != value)
						{
							fontDataCollection.Remove(fontData);
							fontDataCollection.Insert(0, fontData);
						}
					}
					else
					{
						fontDataCollection.Insert(0, new FontData(value, FontEmbedType.None));
					}
				}
				OnReportDefinitionChanged();
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Description("BraneLia.Fonts", "The data used by report fonts.")]
		[C1Category("Appearance")]
		public FontDataCollection Fonts => fontDataCollection;

		/// <summary>
		/// Attaches a FontData to the holder on first use, reusing a matching entry or appending a
		/// new one. The text drawn with that font is then recorded on it.
		/// </summary>
		internal void ApplyFontToHolder(FontHolder holder, string text)
		{
			if (holder.FontData == null)
			{
				FontData fontData = fontDataCollection.FindFont(holder.Font, false);
				if (fontData == null)
				{
					fontData = new FontData(holder, FontEmbedType.None);
					fontDataCollection.Add(fontData);
				}
				holder.FontData = fontData;
			}
			holder.FontData.AddUsedText(text);
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[TypeConverter(typeof(StringConverter))]
		[C1Category("Design")]
		[DefaultValue(null)]
		[C1Description("BraneLia.Tag", "Specifies arbitrary user-defined data.")]
		public object Tag
		{
			get
			{
				return tag;
			}
			set
			{
				// Object != compares references, so assigning a newly boxed but equal value still
				// counts as a change.
				if (tag != value)
				{
					tag = value;
					OnReportDefinitionChanged();
				}
			}
		}

		[C1Description("BraneLia.BehaviorOptions", "Options controlling the behavior of the report.")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[C1Category("Behavior")]
		public BehaviorOptions BehaviorOptions => behaviorOptions;

		[TypeConverter(typeof(ExpandableObjectConverter))]
		[C1Description("BraneLia.ReportInfo", "The report metadata (title, author, keywords, etc).")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[C1Category("Design")]
		public ReportInfo ReportInfo
		{
			get
			{
				return reportInfo;
			}
			// Moves the PropertyChanged subscription from the old info object to the new one, so
			// edits to the metadata raise the owner's change handling.
			set
			{
				if (reportInfo != value)
				{
					if (reportInfo != null)
					{
						reportInfo.PropertyChanged -= OnOwnerPropertyChanged;
					}
					reportInfo = value;
					if (reportInfo != null)
					{
						reportInfo.PropertyChanged += OnOwnerPropertyChanged;
					}
					OnReportDefinitionChanged();
				}
			}
		}

		/// <summary>
		/// The main data source is stored only by name and resolved from DataSources on each get.
		/// The setter rejects a source that is not in the collection; null clears the name.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Description("BraneLia.DataSource", "The report's main data source (none if the report is unbound).")]
		[Browsable(false)]
		[C1Category("Data")]
		public DataSource DataSource
		{
			get
			{
				return dataSourceCollection.FindByName(dataFilePath);
			}
			set
			{
				if (value == null)
				{
					if (string.IsNullOrEmpty(dataFilePath))
					{
						return;
					}
					dataFilePath = null;
				}
				else
				{
					if (dataSourceCollection.IndexOf(value) < 0)
					{
						throw new ArgumentException();
					}
					if (dataFilePath == value.Name)
					{
						return;
					}
					dataFilePath = value.Name;
				}
				OnReportDefinitionChanged();
			}
		}

		/// <summary>
		/// Unlike DataSource, this setter accepts any name without checking the collection, so
		/// DataSource may then return no match.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public string DataSourceName
		{
			get
			{
				return dataFilePath;
			}
			set
			{
				if (dataFilePath != value)
				{
					dataFilePath = value;
					OnReportDefinitionChanged();
				}
			}
		}

		[C1Description("BraneLia.Layout", "The report's page layout.")]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Category("Layout")]
		public Layout Layout => layout;

		/// <summary>
		/// Stored as given, and a change of value raises the definition-changed event.
		/// </summary>
		[DefaultValue(0)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Description("BraneLia.MaxPages", "The maximum number of pages to render.")]
		[C1Category("Behavior")]
		[Browsable(false)]
		public int MaxPages
		{
			get
			{
				return maxPages;
			}
			set
			{
				if (maxPages != value)
				{
					maxPages = value;
					OnReportDefinitionChanged();
				}
			}
		}

		[DefaultValue(true)]
		[C1Description("BraneLia.DoEvents", "Indicates whether Windows messages should be processed while rendering the report.")]
		[C1Category("Behavior")]
		public bool DoEvents
		{
			get
			{
				return doEvents;
			}
			set
			{
				doEvents = value;
			}
		}

		/// <summary>
		/// Cleared by BeginGenerate at the start of each generation.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool Cancel
		{
			get
			{
				return cancel;
			}
			set
			{
				cancel = value;
			}
		}

		/// <summary>
		/// The script properties here only store their text and raise no change event.
		/// </summary>
		[DefaultValue(null)]
		[C1Category("Script")]
		[C1Description("BraneLia.OnOpen", "Script executed when the report starts rendering.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public string OnOpen
		{
			get
			{
				return onOpen;
			}
			set
			{
				onOpen = value;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[DefaultValue(null)]
		[C1Description("BraneLia.OnClose", "Script executed when the report finishes rendering.")]
		[C1Category("Script")]
		public string OnClose
		{
			get
			{
				return onCloseScript;
			}
			set
			{
				onCloseScript = value;
			}
		}

		[DefaultValue(null)]
		[Browsable(false)]
		[C1Description("BraneLia.OnNoData", "Script executed if the report has no data.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Category("Script")]
		public string OnNoData
		{
			get
			{
				return onNoDataScript;
			}
			set
			{
				onNoDataScript = value;
			}
		}

		[Browsable(false)]
		[C1Description("BraneLia.OnPage", "Script executed when a new page is created.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Category("Script")]
		[DefaultValue(null)]
		public string OnPage
		{
			get
			{
				return keywordsText;
			}
			set
			{
				keywordsText = value;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1Description("BraneLia.OnError", "Script executed when an error occurs.")]
		[Browsable(false)]
		[DefaultValue(null)]
		[C1Category("Script")]
		public string OnError
		{
			get
			{
				return onErrorScript;
			}
			set
			{
				onErrorScript = value;
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DefaultValue(null)]
		[C1Description("BraneLia.GlobalScripts", "Script module where global (within the current report) VBScript functions and subroutines can be defined.")]
		[C1Category("Script")]
		public string GlobalScripts
		{
			get
			{
				return globalScripts;
			}
			set
			{
				globalScripts = value;
			}
		}
	}
}
