/*
 * Builds a Word document package: a ZIP archive whose entries are the XML parts of an Open XML
 * word-processing file, plus any images. WritePackage writes each part through an XmlWriter into a
 * memory buffer and then copies the buffer into a zip entry. While parts are written, their
 * relationship targets are collected in per-part lists, and RegisterImage adds image targets and
 * extensions the same way. The relationship parts and [Content_Types].xml are written last because
 * they read everything collected. Relationship Ids come from each target's position in its list,
 * so the order in which targets are added decides the rIds.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO.Compression;
using System.Globalization;
using System.Xml;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

internal partial class DocxPackageWriter
{
	/// <summary>
	/// Namespace URIs for the package, relationship, content-type, property, DrawingML, VML and
	/// Word markup. They are internal so other code in the assembly can use the same strings.
	/// </summary>
	internal const String OfficeWordNamespace = "http://schemas.microsoft.com/office/word";
	internal const String WordprocessingMlNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main";
	internal const String PackageRelationshipsNamespace = "http://schemas.openxmlformats.org/package/2006/relationships";
	internal const String OfficeRelationshipsNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
	internal const String PictureNamespace = "http://schemas.openxmlformats.org/drawingml/2006/picture";
	internal const String ContentTypesNamespace = "http://schemas.openxmlformats.org/package/2006/content-types";
	internal const String DrawingMlNamespace = "http://schemas.openxmlformats.org/drawingml/2006/main";
	internal const String SpreadsheetDrawingNamespace = "http://schemas.openxmlformats.org/drawingml/2006/spreadsheetDrawing";
	internal const String WordprocessingCanvasNamespace = "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas";
	internal const String MarkupCompatibilityNamespace = "http://schemas.openxmlformats.org/markup-compatibility/2006";
	internal const String ExtendedPropertiesNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/extended-properties";
	internal const String DocPropsVTypesNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/docPropsVTypes";
	internal const String CorePropertiesNamespace = "http://schemas.openxmlformats.org/package/2006/metadata/core-properties";
	internal const String SchemaLibraryNamespace = "http://schemas.openxmlformats.org/schemaLibrary/2006/main";
	internal const String DublinCoreElementsNamespace = "http://purl.org/dc/elements/1.1/";
	internal const String DublinCoreTermsNamespace = "http://purl.org/dc/terms/";
	internal const String DublinCoreTypeNamespace = "http://purl.org/dc/dcmitype/";
	internal const String XmlSchemaInstanceNamespace = "http://www.w3.org/2001/XMLSchema-instance";
	internal const String OfficeMathNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/math";
	internal const String VmlNamespace = "urn:schemas-microsoft-com:vml";
	internal const String LegacyWordNamespace = "urn:schemas-microsoft-com:office:word";
	internal const String LegacyOfficeNamespace = "urn:schemas-microsoft-com:office:office";
	internal const String WordprocessingDrawingNamespace = "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing";
	internal const String WordprocessingDrawing2010Namespace = "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing";
	internal const String Wordml2018Namespace = "http://schemas.microsoft.com/office/word/2018/wordml";
	internal const String Wordml2012Namespace = "http://schemas.microsoft.com/office/word/2012/wordml";
	internal const String Wordml2010Namespace = "http://schemas.microsoft.com/office/word/2010/wordml";
	internal const String WordprocessingGroupNamespace = "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup";
	internal const String WordprocessingInkNamespace = "http://schemas.microsoft.com/office/word/2010/wordprocessingInk";
	internal const String Wordml2006Namespace = "http://schemas.microsoft.com/office/word/2006/wordml";
	internal const String WordprocessingShapeNamespace = "http://schemas.microsoft.com/office/word/2010/wordprocessingShape";



	/// <summary>
	/// Maps an image object's hash code to the part name it was stored under, so a repeated image
	/// reuses one media entry instead of writing another.
	/// </summary>
	private Dictionary<Int32, String> imageNamesByHash;
	/// <summary>
	/// File extension to MIME type; each key becomes one Default element in [Content_Types].xml.
	/// </summary>
	private Dictionary<String, String> contentTypesByExtension;
	/// <summary>
	/// For each owning part name, the ordered relationship targets it refers to. A target's index
	/// decides its rId in WriteDocumentRelationships, so entries must only be appended.
	/// </summary>
	private Dictionary<String, List<String>> hyperlinkTargets;
	private List<String> pendingParts;
	private DocumentContext context;
	private ZipArchive archive;
	private String runStyleName;
	/// <summary>
	/// Key into hyperlinkTargets for the part whose relationships are being collected; both
	/// WritePackage and RegisterImage append to the list under this key.
	/// </summary>
	private String currentPartName;
	private bool hasChanges;
	/// <summary>
	/// Running number used in media file names; it only grows, so each new image gets a distinct
	/// name.
	/// </summary>
	private int imageCounter;
	private int nextId;
	private Dictionary<ShapeKind, int> partIndexByKey = new Dictionary<ShapeKind, int>();
	// Bookmark names in the order met; a name's position is its w:id.
	private List<String> abs = new List<String>();
	/// <summary>
	/// The rels and xml defaults are seeded because every package contains relationship parts and
	/// plain XML parts. The list for "document" is created here so WritePackage and RegisterImage
	/// can index hyperlinkTargets[currentPartName] without a missing-key exception.
	/// </summary>
	public DocxPackageWriter(DocumentContext context)
	{
		hyperlinkTargets = new Dictionary<String, List<String>>();
		contentTypesByExtension = new Dictionary<String, String>();
		imageNamesByHash = new Dictionary<Int32, String>();
		pendingParts = new List<String>();
		contentTypesByExtension.Add("rels", "application/vnd.openxmlformats-package.relationships+xml");
		contentTypesByExtension.Add("xml", "application/xml");
		this.context = context;
		currentPartName = "document";
		hyperlinkTargets.Add(currentPartName, new List<String>());
		nextId = 1024 + 1;
	}

	internal void SaveToFile(String path)
	{
		// FileMode.Create replaces any existing file. The zip is disposed before the file stream,
		// so the archive's central directory is written before the file closes.
		using (FileStream fileStream = new FileStream(path, FileMode.Create, FileAccess.Write, FileShare.ReadWrite))
		{
			using (ZipArchive zip = new ZipArchive(fileStream, ZipArchiveMode.Create))
			{
				this.WritePackage(zip);
			}
		}
	}
	internal void WritePackage(ZipArchive zip)
	{
		List<String> extraParts = new List<String>();
		// Kept in a field so RegisterImage, which runs while the document body is written, can add
		// media entries to the same archive.
		archive = zip;

		{

			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					this.WriteRootRelationships(writer);
					// Flushing pushes the writer's buffered XML into the memory stream before it
					// is copied; without it the entry could be truncated.
					writer.Flush();
					CopyStreamToZipEntry(zip, stream, "_rels/.rels", 3);

				}
			}
			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					this.WriteExtendedProperties(writer);
					writer.Flush();
					CopyStreamToZipEntry(zip, stream, "docProps/app.xml", 3);

				}
			}
			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					this.WriteCoreProperties(writer);
					writer.Flush();
					CopyStreamToZipEntry(zip, stream, "docProps/core.xml", 3);

				}
			}
			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					this.WriteStyles(writer);
					writer.Flush();
					// Styles, settings and webSettings are added first, in this order, so they
					// fill positions 0 to 2 of the document list; WriteDocumentRelationships turns
					// those positions into rId3, rId2 and rId1.
					hyperlinkTargets[currentPartName].Add("styles.xml");
					CopyStreamToZipEntry(zip, stream, "word/styles.xml", 3);

				}
			}
			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					this.WriteSettingsPart(writer);
					writer.Flush();
					hyperlinkTargets[currentPartName].Add("settings.xml");
					CopyStreamToZipEntry(zip, stream, "word/settings.xml", 3);

				}
			}
			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					this.WriteWebSettingsPart(writer);
					writer.Flush();
					hyperlinkTargets[currentPartName].Add("webSettings.xml");
					CopyStreamToZipEntry(zip, stream, "word/webSettings.xml", 3);

				}
			}
			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					// The document part is written after those three targets and before fontTable.
					// Any target it adds, such as an image through RegisterImage, takes position 3
					// onward and so rId4 onward; fontTable, numbering and theme come after
					// whatever the body added.
					this.WriteDocumentPart(writer);
					writer.Flush();
					CopyStreamToZipEntry(zip, stream, "word/document.xml", 3);

				}
			}
			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					this.WriteFontTablePart(writer);
					writer.Flush();
					hyperlinkTargets[currentPartName].Add("fontTable.xml");
					CopyStreamToZipEntry(zip, stream, "word/fontTable.xml", 3);

				}
			}

			var listTable = context.Content.Lists;
			// The numbering part and its relationship are written only when the content has a list
			// table.
			if (listTable != null)
			{
				using (MemoryStream stream = new MemoryStream())
				{
					using (XmlWriter writer = XmlWriter.Create(stream))
					{

						this.WriteNumberingPart(writer, listTable);
						writer.Flush();
						hyperlinkTargets[currentPartName].Add("numbering.xml");
						CopyStreamToZipEntry(zip, stream, "word/numbering.xml", 3);

					}
				}
			}
			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					WriteTheme(writer);
					writer.Flush();
					hyperlinkTargets[currentPartName].Add("theme/theme1.xml");
					CopyStreamToZipEntry(zip, stream, "word/theme/theme1.xml", 3);

				}
			}

			// One relationship part is written per owner that has at least one target; for
			// "document" the entry is word/_rels/document.xml.rels.
			foreach (String owner in hyperlinkTargets.Keys)
			{
				if (hyperlinkTargets[owner].Count != 0)
				{
					using (MemoryStream stream = new MemoryStream())
					{
						using (XmlWriter writer = XmlWriter.Create(stream))
						{

							this.WriteDocumentRelationships(writer, owner);
							writer.Flush();
							CopyStreamToZipEntry(zip, stream, String.Format("word/_rels/{0}.xml.rels", owner), 3);

						}
					}
				}
			}

			using (MemoryStream stream = new MemoryStream())
			{
				using (XmlWriter writer = XmlWriter.Create(stream))
				{

					// Written last, after all images have been registered, so every image
					// extension and every collected part is present.
					this.WriteContentTypes(writer, extraParts.ToArray());
					writer.Flush();
					CopyStreamToZipEntry(zip, stream, "[Content_Types].xml", 3);

				}
			}

		}
	}
	/// <summary>
	/// Writes _rels/.rels, which points the package at the extended properties, core properties and
	/// main document parts.
	/// </summary>
	private void WriteRootRelationships(XmlWriter writer)
	{
		// The true argument makes the declaration standalone="yes"; the raw newline puts the root
		// element on its own line.
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement(String.Empty, "Relationships", DocxPackageWriter.PackageRelationshipsNamespace);
		writer.WriteAttributeString("xmlns", DocxPackageWriter.PackageRelationshipsNamespace);
		String[,] relationships = new String[,] {
	{ "docProps/app.xml", DocxPackageWriter.OfficeRelationshipsNamespace + "/extended-properties" },
	{ "docProps/core.xml", DocxPackageWriter.PackageRelationshipsNamespace + "/metadata/core-properties" },
	{ "word/document.xml", DocxPackageWriter.OfficeRelationshipsNamespace + "/officeDocument" }};
		Int32 count = relationships.GetLength(0);
		for (int index = 0; index < count; index++)
		{
			writer.WriteStartElement("Relationship");
			// Ids count down from the array length: app.xml gets rId3, core.xml gets rId2 and
			// document.xml gets rId1.
			writer.WriteAttributeString("Id", "rId" + (count - index).ToString());
			writer.WriteAttributeString("Type", relationships[index, 1]);
			writer.WriteAttributeString("Target", relationships[index, 0]);
			writer.WriteEndElement();
		}
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
	/// <summary>
	/// Writes the relationship part for one owner, with one Relationship per collected target, in
	/// list order.
	/// </summary>
	private void WriteDocumentRelationships(XmlWriter writer, String owner)
	{
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement(String.Empty, "Relationships", DocxPackageWriter.PackageRelationshipsNamespace);
		writer.WriteAttributeString("xmlns", DocxPackageWriter.PackageRelationshipsNamespace);
		List<String> targets = hyperlinkTargets[owner];
		for (int index = 0; index < targets.Count; index++)
		{
			// For the document part, the first three targets are numbered backwards and the rest
			// by position plus one. Trace: targets styles, settings, webSettings, image give rId3,
			// rId2, rId1, rId4. Other owners number from rId1 upward.
			int id = (index < 3 && owner.Equals("document")) ? 3 - index : index + 1;
			String target = targets[index].ToString();
			String kind = ExtractPartName(target);
			writer.WriteStartElement("Relationship");
			writer.WriteAttributeString("Id", "rId" + id.ToString());
			// The Type is the office relationships namespace plus "/" plus the kind extracted from
			// the target; a target whose kind is "styles" gets the .../relationships/styles type.
			writer.WriteAttributeString("Type", DocxPackageWriter.OfficeRelationshipsNamespace + "/" + kind);
			writer.WriteAttributeString("Target", target);
			// Only hyperlink relationships are marked external; every other target is a part
			// inside the package.
			if (kind.Equals("hyperlink"))
			{
				writer.WriteAttributeString("TargetMode", "External");
			}
			writer.WriteEndElement();
		}
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
	/// <summary>
	/// Writes docProps/app.xml. Template, TotalTime, DocSecurity and the boolean flags are fixed
	/// values; the counts and names come from the context.
	/// </summary>
	private void WriteExtendedProperties(XmlWriter writer)
	{
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement(String.Empty, "Properties", DocxPackageWriter.ExtendedPropertiesNamespace);
		writer.WriteAttributeString("xmlns", DocxPackageWriter.ExtendedPropertiesNamespace);
		writer.WriteAttributeString("xmlns", "vt", null, DocxPackageWriter.DocPropsVTypesNamespace);
		writer.WriteStartElement("Template");
		writer.WriteValue("Normal");
		writer.WriteEndElement();
		writer.WriteStartElement("TotalTime");
		writer.WriteValue("1");
		writer.WriteEndElement();
		Int32 pages, words, characters, spaces, lines, paragraphs;
		// All counts come from one call on the context, so pages, words, characters, spaces, lines
		// and paragraphs are taken together.
		context.CountElementsWithOffset(out pages, out words, out characters, out spaces, out lines, out paragraphs);
		writer.WriteStartElement("Pages");
		writer.WriteValue(pages.ToString());
		writer.WriteEndElement();
		writer.WriteStartElement("Words");
		writer.WriteValue(words.ToString());
		writer.WriteEndElement();
		writer.WriteStartElement("Characters");
		writer.WriteValue(characters.ToString());
		writer.WriteEndElement();
		writer.WriteStartElement("Application");
		writer.WriteValue(context.Creator);
		writer.WriteEndElement();
		writer.WriteStartElement("DocSecurity");
		writer.WriteValue("0");
		writer.WriteEndElement();
		writer.WriteStartElement("Lines");
		writer.WriteValue(lines.ToString());
		writer.WriteEndElement();
		writer.WriteStartElement("Paragraphs");
		writer.WriteValue(paragraphs.ToString());
		writer.WriteEndElement();
		writer.WriteStartElement("ScaleCrop");
		writer.WriteValue(false.ToString().ToLower());
		writer.WriteEndElement();
		String manager = context.ColorPalette.Manager;
		// The Manager element is left out entirely when the manager is an empty string.
		if (manager != String.Empty)
		{
			writer.WriteStartElement("Manager");
			writer.WriteValue(manager);
			writer.WriteEndElement();
		}
		String company = context.ColorPalette.Company;
		// When no company is set, the Windows user domain name of the running process is written
		// instead.
		if (company == String.Empty)
		{
			company = System.Environment.UserDomainName;
		}
		writer.WriteStartElement("Company");
		writer.WriteValue(company);
		writer.WriteEndElement();
		writer.WriteStartElement("LinksUpToDate");
		writer.WriteValue(false.ToString().ToLower());
		writer.WriteEndElement();
		writer.WriteStartElement("CharactersWithSpaces");
		// Characters with spaces is the sum of the two counts; 500 characters and 100 spaces give
		// 600.
		writer.WriteValue((characters + spaces).ToString());
		writer.WriteEndElement();
		writer.WriteStartElement("SharedDoc");
		writer.WriteValue(false.ToString().ToLower());
		writer.WriteEndElement();
		writer.WriteStartElement("HyperlinksChanged");
		writer.WriteValue(false.ToString().ToLower());
		writer.WriteEndElement();
		writer.WriteStartElement("AppVersion");
		String[] versionParts = System.Reflection.Assembly.GetExecutingAssembly().FullName.Split(',');
		String appVersion = "2.0000";
		if (versionParts.Length > 1)
		{
			versionParts = versionParts[1].Trim().Split('=');
			if (versionParts.Length > 1)
			{
				versionParts = versionParts[1].Trim().Split('.');
				if (versionParts.Length > 1)
				{
					StringBuilder builder = new StringBuilder();
					builder.Append(versionParts[0]).Append('.');
					for (int index = 1; index < versionParts.Length; index++)
					{
						builder.Append(versionParts[index]);
					}
					// If the joined text does not parse as a decimal, the default "2.0000" is
					// kept. The default also stays when any of the splits yields fewer than two
					// pieces.
					try
					{
						appVersion = System.Convert.ToDecimal(builder.ToString(), CultureInfo.InvariantCulture).ToString("0.0000", CultureInfo.InvariantCulture);
					}
					catch
					{
					}
				}
			}
		}
		writer.WriteValue(appVersion);
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
	/// <summary>
	/// Writes docProps/core.xml with Dublin Core title, subject, creator and description and the
	/// core-properties keywords, last editor, revision, created and modified fields.
	/// </summary>
	private void WriteCoreProperties(XmlWriter writer)
	{
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement("cp", "coreProperties", DocxPackageWriter.CorePropertiesNamespace);
		writer.WriteAttributeString("xmlns", "cp", null, DocxPackageWriter.CorePropertiesNamespace);
		writer.WriteAttributeString("xmlns", "dc", null, DocxPackageWriter.DublinCoreElementsNamespace);
		writer.WriteAttributeString("xmlns", "dcterms", null, DocxPackageWriter.DublinCoreTermsNamespace);
		writer.WriteAttributeString("xmlns", "dcmitype", null, DocxPackageWriter.DublinCoreTypeNamespace);
		writer.WriteAttributeString("xmlns", "xsi", null, DocxPackageWriter.XmlSchemaInstanceNamespace);
		writer.WriteStartElement("title", DocxPackageWriter.DublinCoreElementsNamespace);
		writer.WriteValue(context.ColorPalette.Title);
		writer.WriteEndElement();
		writer.WriteStartElement("subject", DocxPackageWriter.DublinCoreElementsNamespace);
		writer.WriteValue(context.ColorPalette.Subject);
		writer.WriteEndElement();
		writer.WriteStartElement("creator", DocxPackageWriter.DublinCoreElementsNamespace);
		writer.WriteValue(context.ColorPalette.Author);
		writer.WriteEndElement();
		// Keywords are written only when there is at least one, joined with commas and no spaces;
		// "a" and "b" become "a,b".
		if (context.ColorPalette.Keywords.Length != 0)
		{
			writer.WriteStartElement("keywords", DocxPackageWriter.CorePropertiesNamespace);
			StringBuilder keywords = new StringBuilder();
			foreach (String keyword in context.ColorPalette.Keywords)
			{
				if (keywords.Length > 0)
				{
					keywords.Append(',');
				}
				keywords.Append(keyword);
			}
			writer.WriteValue(keywords.ToString());
			writer.WriteEndElement();
		}
		writer.WriteStartElement("description", DocxPackageWriter.DublinCoreElementsNamespace);
		writer.WriteValue(context.ColorPalette.Comments);
		writer.WriteEndElement();
		writer.WriteStartElement("lastModifiedBy", DocxPackageWriter.CorePropertiesNamespace);
		writer.WriteValue(context.ColorPalette.LastModifiedBy);
		writer.WriteEndElement();
		writer.WriteStartElement("revision", DocxPackageWriter.CorePropertiesNamespace);
		writer.WriteValue("2");
		writer.WriteEndElement();
		DateTime date = context.ColorPalette.CreationTime;
		// An unset creation time (DateTime.MinValue) is replaced by the current local time; the
		// revision time below gets the same fallback.
		if (date == DateTime.MinValue)
		{
			date = DateTime.Now;
		}
		writer.WriteStartElement("created", DocxPackageWriter.DublinCoreTermsNamespace);
		// The xsi:type of dcterms:W3CDTF marks the value as a W3C date-time string.
		writer.WriteAttributeString("xsi", "type", DocxPackageWriter.XmlSchemaInstanceNamespace, "dcterms:W3CDTF");
		writer.WriteValue(FormatIsoDateTime(date));
		writer.WriteEndElement();
		date = context.ColorPalette.RevisionTime;
		if (date == DateTime.MinValue)
		{
			date = DateTime.Now;
		}
		writer.WriteStartElement("modified", DocxPackageWriter.DublinCoreTermsNamespace);
		writer.WriteAttributeString("xsi", "type", DocxPackageWriter.XmlSchemaInstanceNamespace, "dcterms:W3CDTF");
		writer.WriteValue(FormatIsoDateTime(date));
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
	/// <summary>
	/// Stores an image as a media part, or reuses one already stored, and records it as a
	/// relationship target of the current part. Returns the part name relative to word/, which is
	/// also the relationship Target.
	/// </summary>
	private String RegisterImage(Image image, ImageFormat format)
	{
		String extension = GetImageExtension(format);
		// The Default content type is registered once per extension; for an extension of png the
		// type is image/png.
		if (!contentTypesByExtension.ContainsKey(extension))
		{
			contentTypesByExtension.Add(extension, "image/" + extension);
		}
		String partName;
		// Images are keyed by their GetHashCode value, so registering the same object again
		// returns the earlier name and writes no new entry.
		Int32 hash = ((Object)image).GetHashCode();
		if (imageNamesByHash.ContainsKey(hash))
		{
			partName = imageNamesByHash[hash];
			// A reused image is added to the current part's targets only once, so a part does not
			// get duplicate relationships for it.
			if (!hyperlinkTargets[currentPartName].Contains(partName))
			{
				hyperlinkTargets[currentPartName].Add(partName);
			}
			return partName;
		}
		imageCounter++;
		// The first new image with a png extension becomes media/image1.png, the next new one
		// media/image2 with its own extension.
		partName = String.Format("media/image{0}.{1}", imageCounter, extension);
		hyperlinkTargets[currentPartName].Add(partName);
		imageNamesByHash.Add(hash, partName);
		using (MemoryStream stream = new MemoryStream())
		{
			// An image with zero width or height is not saved; its entry is still created, but
			// with no bytes.
			if (image.Width > 0 && image.Height > 0)
			{
				Picture2.SaveImage(stream, image, format);
			}
			// The stream is rewound after saving so the copy reads the image from its start.
			stream.Seek(0, SeekOrigin.Begin);
			CopyStreamToZipEntry(archive, stream, "word/" + partName, 0);
		}
		return partName;
	}
	/// <summary>
	/// Writes [Content_Types].xml: one Default element per registered extension, fixed Overrides
	/// for document.xml, app.xml and core.xml, and one Override per collected part.
	/// </summary>
	private void WriteContentTypes(XmlWriter writer, String[] parts)
	{
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement(String.Empty, "Types", DocxPackageWriter.ContentTypesNamespace);
		writer.WriteAttributeString("xmlns", DocxPackageWriter.ContentTypesNamespace);
		foreach (String extension in contentTypesByExtension.Keys)
		{
			writer.WriteStartElement("Default");
			writer.WriteAttributeString("Extension", extension);
			writer.WriteAttributeString("ContentType", contentTypesByExtension[extension]);
			writer.WriteEndElement();
		}
		writer.WriteStartElement("Override");
		writer.WriteAttributeString("PartName", "/word/document.xml");
		writer.WriteAttributeString("ContentType", "application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml");
		writer.WriteEndElement();
		writer.WriteStartElement("Override");
		writer.WriteAttributeString("PartName", "/docProps/app.xml");
		writer.WriteAttributeString("ContentType", "application/vnd.openxmlformats-officedocument.extended-properties+xml");
		writer.WriteEndElement();
		// Only the target list under currentPartName is read here. Relationship targets kept under
		// any other owner get no Override.
		foreach (String partName in hyperlinkTargets[currentPartName])
		{
			String kind = ExtractPartName(partName);
			// Hyperlinks and images are skipped: hyperlinks are external, and images are typed by
			// their extension's Default entry.
			if (kind.StartsWith("hyperlink")
				|| kind == "image"
			)
			{ continue; }
			writer.WriteStartElement("Override");
			writer.WriteAttributeString("PartName", "/word/" + partName);
			// The theme type sits directly under the officedocument prefix; all other parts use
			// the wordprocessingml prefix, so styles becomes ...wordprocessingml.styles+xml.
			if (kind == "theme")
			{
				writer.WriteAttributeString("ContentType", "application/vnd.openxmlformats-officedocument." + kind + "+xml");
			}
			else
			{
				writer.WriteAttributeString("ContentType", "application/vnd.openxmlformats-officedocument.wordprocessingml." + kind + "+xml");
			}
			writer.WriteEndElement();
		}
		writer.WriteStartElement("Override");
		writer.WriteAttributeString("PartName", "/docProps/core.xml");
		writer.WriteAttributeString("ContentType", "application/vnd.openxmlformats-package.core-properties+xml");
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
}
