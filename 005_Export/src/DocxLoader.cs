/*
 * Reads a Word .docx package, which is a zip archive of Open XML parts, into the DocumentContext
 * passed to the constructor. ReadArchive opens the parts in a fixed order: content types and
 * relationship tables first, then core properties, styles, theme colours, fonts and numbering, and
 * word/document.xml last, so document-wide state exists before the body is walked. The body is
 * read by recursive readers for body, paragraph, run, table, row, cell, drawing and shape. They
 * share one forward-only XmlReader, and most of them read up to the end tag of the element they
 * were called on, so their caller resumes after it. Relationship ids found in the content are
 * resolved through relationshipState, in the table named by currentRelationship, which is switched
 * while a header or footer part is read; malformed input mostly ends in a FormatException raised
 * by Check.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;
using C1.C1Word.Objects;

/// <summary>
/// Keeps state for one package only: content types and relationship tables are filled with
/// Dictionary.Add, so a second ReadArchive on the same instance meets keys that are already present
/// and throws ArgumentException. Create a new loader for each file.
/// </summary>
internal class DocxLoader
{
    /// <summary>
    /// Open XML schema URL for document relationship.
    /// </summary>
    internal const string RelationshipNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";

    /// <summary>
    /// Open XML schema URL for document main content.
    /// </summary>
    internal const string WordprocessingNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main";

    /// <summary>
    /// Relationship targets grouped by owning part: the empty key holds _rels/.rels, "document"
    /// holds word/_rels/document.xml.rels, and a header or footer part name such as "header1" holds
    /// that part's own table. Inner keys are the numbers after the "rId" prefix, so "rId7" is
    /// stored under 7 with its Target string.
    /// </summary>
    private Dictionary<string, Dictionary<int, string>> relationshipState;

    /// <summary>
    /// Maps each extension to its content type, from the Default entries of [Content_Types].xml.
    /// </summary>
    private Dictionary<string, string> contentState;

    /// <summary>
    /// Maps each part name to its content type, from the Override entries of the same part; part
    /// names are kept as written, leading slash included.
    /// </summary>
    private Dictionary<string, string> overridedContentState;

    /// <summary>
    /// Theme colour slots by name without the "a:" prefix, such as dk1, lt1 or accent1, plus the
    /// aliases bg1, bg2, tx1 and tx2 that ReadTheme adds; ReadThemeColor looks schemeClr values up
    /// here.
    /// </summary>
    private Dictionary<string, Color> colorSchemeLst;

    /// <summary>
    /// Cell spans collected while one table is read, each packed into a long: the row span sits in
    /// the upper 32 bits and the column span in the low 20 bits, so 2^32 + 3 means one row by three
    /// columns. ReadTable clears it on entry and applies it at the table's end tag.
    /// </summary>
    private Dictionary<RtfCell, long> verticalMergeState;

    /// <summary>
    /// Names of bookmarkStart elements in the order found; each bookmarkEnd pops the most recent
    /// one and uses it only when no start with the same id is found near the end marker.
    /// </summary>
    private Stack<string> bookmarkNameState;

    /// <summary>
    /// The archive being read, kept so that images and header or footer parts can be opened on
    /// demand while document.xml is still being parsed.
    /// </summary>
    private ZipArchive packageFile;

    /// <summary>
    /// Font name taken from the styles' rPrDefault and used by ReadRunProperties when a run names
    /// no font; it stays null when the defaults give no name.
    /// </summary>
    private string defaultFontName;

    /// <summary>
    /// Document language, starting at the current UI culture and replaced by a valid lang value
    /// found in styles.xml.
    /// </summary>
    private CultureInfo docLang;

    /// <summary>
    /// Target model that receives properties, styles, fonts, list tables, default font settings and
    /// the section tree.
    /// </summary>
    private DocumentContext doc;

    /// <summary>
    /// Key into relationshipState used to resolve relationship ids: "document" normally, switched
    /// to a header or footer part name while that part is read so its images resolve through its
    /// own table, and set back afterwards.
    /// </summary>
    private string currentRelationship;

    /// <summary>
    /// The starting currentRelationship matches the key under which ReadArchive stores
    /// word/_rels/document.xml.rels.
    /// </summary>
    public DocxLoader(DocumentContext document)
    {
        this.overridedContentState = new Dictionary<string, string>();
        this.contentState = new Dictionary<string, string>();
        this.relationshipState = new Dictionary<string, Dictionary<int, string>>();
        this.colorSchemeLst = new Dictionary<string, Color>();
        this.bookmarkNameState = new Stack<string>();
        this.verticalMergeState = new Dictionary<RtfCell, long>();
        this.docLang = CultureInfo.CurrentUICulture;
        this.doc = document;
        this.currentRelationship = "document";
    }

    /// <summary>
    /// Opens a .docx on disk and reads it. The file stream and the archive are disposed when
    /// reading ends, so every part, images and headers included, has to be read inside ReadArchive.
    /// </summary>
    public void Load(string fileName)
    {
        // FileShare.ReadWrite lets the file be read while another process still has it open for
        // writing.
        using (FileStream fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
        {
            using (ZipArchive archive = new ZipArchive(fileStream, ZipArchiveMode.Read))
            {
                this.ReadArchive(archive);
            }
        }
    }

    /// <summary>
    /// Reads the parts in dependency order: relationship tables before anything that resolves an
    /// rId, styles before paragraphs look up pStyle, numbering before list items renumber, and
    /// document.xml last. The archive is not disposed here, so a caller passing its own archive
    /// keeps ownership of it. Required parts are opened without a null check, so a missing one
    /// surfaces as an exception from XmlReader.Create.
    /// </summary>
    public void ReadArchive(ZipArchive archive)
    {
        this.packageFile = archive;
        using (Stream part = DocxLoader.OpenPart(archive, "[Content_Types].xml"))
        {
            using (XmlReader reader = XmlReader.Create(part))
            {
                this.ReadContentTypes(reader);
            }
        }
        // Package-level relationships go under the empty key, which every rId lookup skips; the
        // document's relationships follow under "document", the key that currentRelationship names
        // outside header and footer parts.
        using (Stream part = DocxLoader.OpenPart(archive, "_rels/.rels"))
        {
            using (XmlReader reader = XmlReader.Create(part))
            {
                this.ReadRelationships(reader, string.Empty);
            }
        }
        using (Stream part = DocxLoader.OpenPart(archive, "word/_rels/document.xml.rels"))
        {
            using (XmlReader reader = XmlReader.Create(part))
            {
                this.ReadRelationships(reader, "document");
            }
        }
        // Core properties, the theme and numbering are optional: OpenPart returns null for them
        // when absent and that step is skipped.
        Stream optionalPart = DocxLoader.OpenPart(archive, "docProps/core.xml");
        if (optionalPart != null)
        {
            using (optionalPart)
            {
                using (XmlReader reader = XmlReader.Create(optionalPart))
                {
                    this.ReadCoreProperties(reader);
                }
            }
        }
        // Styles must be in place before document.xml, because pStyle, tblStyle and basedOn look
        // styles up by id in doc.Content.Styles.
        using (Stream part = DocxLoader.OpenPart(archive, "word/styles.xml"))
        {
            using (XmlReader reader = XmlReader.Create(part))
            {
                this.ReadStyles(reader);
            }
        }
        // The theme fills colorSchemeLst, which ReadThemeColor consults; ReadSchemeColor, used for
        // drawing shapes, reads DocumentContext.officePalette instead.
        optionalPart = DocxLoader.OpenPart(archive, "word/theme/theme1.xml");
        if (optionalPart != null)
        {
            using (optionalPart)
            {
                using (XmlReader reader = XmlReader.Create(optionalPart))
                {
                    this.ReadTheme(reader);
                }
            }
        }
        // The font table clears doc.Content.Fonts again, after ReadStyles has cleared it, and then
        // registers each font it lists.
        using (Stream part = DocxLoader.OpenPart(archive, "word/fontTable.xml"))
        {
            using (XmlReader reader = XmlReader.Create(part))
            {
                this.ReadFontTable(reader);
            }
        }
        // Numbering is read before the body so list items created from numPr can be renumbered
        // against the new list table; when the part is absent, doc.Content.Lists keeps its earlier
        // value.
        optionalPart = DocxLoader.OpenPart(archive, "word/numbering.xml");
        if (optionalPart != null)
        {
            using (optionalPart)
            {
                using (XmlReader reader = XmlReader.Create(optionalPart))
                {
                    this.ReadNumbering(reader);
                }
            }
        }
        // The main document comes last; header and footer parts are read from inside it, when a
        // sectPr references them.
        using (Stream part = DocxLoader.OpenPart(archive, "word/document.xml"))
        {
            using (XmlReader reader = XmlReader.Create(part))
            {
                this.ReadDocument(reader);
            }
        }
    }

    /// <summary>
    /// Opens a part by path without reporting its length; returns null when no entry matches.
    /// </summary>
    private static Stream OpenPart(ZipArchive archive, string path)
    {
        long length;
        return DocxLoader.OpenPartWithLength(archive, path, out length);
    }

    /// <summary>
    /// Finds a zip entry by a linear scan over all entries and opens it. Returns null with length
    /// -1 when nothing matches; the returned stream belongs to the caller, and each call site
    /// disposes it with a using block.
    /// </summary>
    private static Stream OpenPartWithLength(ZipArchive archive, string path, out long length)
    {
        length = -1L;
        foreach (ZipArchiveEntry entry in archive.Entries)
        {
            // Both separator forms are tried: for "word\media/image1.png" the two replacements
            // give "word\media\image1.png" and "word/media/image1.png", so entries written with
            // either separator are found. The comparison is ordinal and case-sensitive.
            if (!entry.FullName.Equals(path.Replace('/', '\\')) && !entry.FullName.Equals(path.Replace('\\', '/')))
            {
                continue;
            }
            // The length reported is the entry's uncompressed size.
            length = entry.Length;
            return entry.Open();
        }
        return null;
    }

    /// <summary>
    /// Fills contentState and overridedContentState from [Content_Types].xml, reading attributes by
    /// qualified name and ignoring every element other than Default and Override.
    /// </summary>
    private void ReadContentTypes(XmlReader reader)
    {
        while (reader.Read())
        {
            if (reader.NodeType != XmlNodeType.Element)
            {
                continue;
            }
            string name = reader.Name;
            if (name == "Default")
            {
                string extension = null;
                string contentType = null;
                while (reader.MoveToNextAttribute())
                {
                    string attribute = reader.Name;
                    if (attribute == "Extension")
                    {
                        extension = reader.Value;
                    }
                    else if (attribute == "ContentType")
                    {
                        contentType = reader.Value;
                    }
                }
                DocxLoader.Check(extension != null || contentType != null);
                // Dictionary.Add throws ArgumentException for an extension that appears twice and
                // ArgumentNullException when the element had no Extension attribute.
                this.contentState.Add(extension, contentType);
            }
            else if (name == "Override")
            {
                string partName = null;
                string contentType = null;
                while (reader.MoveToNextAttribute())
                {
                    string attribute = reader.Name;
                    if (attribute == "PartName")
                    {
                        partName = reader.Value;
                    }
                    else if (attribute == "ContentType")
                    {
                        contentType = reader.Value;
                    }
                }
                DocxLoader.Check(partName != null || contentType != null);
                // The same holds for Override: a repeated or absent PartName makes Add throw.
                this.overridedContentState.Add(partName, contentType);
            }
        }
    }

    /// <summary>
    /// Reads one relationships part into a new table under key. The table is registered before
    /// reading, so the key exists even for a part without Relationship elements; registering the
    /// same key twice throws ArgumentException from Dictionary.Add.
    /// </summary>
    private void ReadRelationships(XmlReader reader, string key)
    {
        Dictionary<int, string> targets = new Dictionary<int, string>();
        this.relationshipState.Add(key, targets);
        while (reader.Read())
        {
            if (reader.NodeType != XmlNodeType.Element)
            {
                continue;
            }
            string name = reader.Name;
            if (name == "Relationships")
            {
                // The root must be at depth zero and its first attribute must be the default
                // namespace declaration; anything else raises FormatException.
                DocxLoader.Check(reader.Depth == 0);
                DocxLoader.Check(reader.MoveToNextAttribute());
                DocxLoader.Check(reader.Name == "xmlns");
            }
            else if (name == "Relationship")
            {
                string target = null;
                string type = null;
                string id = null;
                while (reader.MoveToNextAttribute())
                {
                    string attribute = reader.Name;
                    if (attribute == "Id")
                    {
                        id = reader.Value;
                    }
                    else if (attribute == "Type")
                    {
                        type = reader.Value;
                    }
                    else if (attribute == "Target")
                    {
                        target = reader.Value;
                    }
                }
                DocxLoader.Check(id != null || type != null);
                // The numeric index is everything after the first three characters, so "rId12"
                // gives 12. Any failure here, whether a missing Id, a non-numeric tail or an index
                // already in the table, is caught and turned into FormatException by Check(false).
                try
                {
                    int index = Convert.ToInt32(id.Substring(3));
                    targets.Add(index, target);
                }
                catch
                {
                    DocxLoader.Check(false);
                }
            }
        }
    }

    /// <summary>
    /// Copies Dublin Core and core-property values from docProps/core.xml onto doc.ColorPalette.
    /// Each recognised element sets a flag, and the next text node is stored under the first flag
    /// set and clears it. Any node that is neither an element nor text, such as an end tag or
    /// whitespace, clears all flags.
    /// </summary>
    private void ReadCoreProperties(XmlReader reader)
    {
        bool inTitle = false;
        bool inCreator = false;
        bool inDescription = false;
        bool inSubject = false;
        bool inKeywords = false;
        bool inLastModifiedBy = false;
        bool inModified = false;
        bool inCreated = false;
        while (reader.Read())
        {
            switch (reader.NodeType)
            {
                case XmlNodeType.Element:
                    {
                        string name = reader.Name;
                        if (name == "dc:creator")
                        {
                            inCreator = true;
                        }
                        else if (name == "dc:title")
                        {
                            inTitle = true;
                        }
                        else if (name == "dc:subject")
                        {
                            inSubject = true;
                        }
                        else if (name == "cp:keywords")
                        {
                            inKeywords = true;
                        }
                        else if (name == "dc:description")
                        {
                            inDescription = true;
                        }
                        else if (name == "cp:lastModifiedBy")
                        {
                            inLastModifiedBy = true;
                        }
                        else if (name == "dcterms:created")
                        {
                            inCreated = true;
                        }
                        else if (name == "dcterms:modified")
                        {
                            inModified = true;
                        }
                        break;
                    }
                case XmlNodeType.Text:
                    {
                        if (inCreator)
                        {
                            this.doc.ColorPalette.Author = reader.Value;
                            inCreator = false;
                        }
                        else if (inTitle)
                        {
                            this.doc.ColorPalette.Title = reader.Value;
                            inTitle = false;
                        }
                        else if (inSubject)
                        {
                            this.doc.ColorPalette.Subject = reader.Value;
                            inSubject = false;
                        }
                        else if (inKeywords)
                        {
                            // Keywords are split on commas and semicolons without trimming: "a,
                            // b;c" gives "a", " b" and "c".
                            this.doc.ColorPalette.Keywords = reader.Value.Split(new char[] { ',', ';' });
                            inKeywords = false;
                        }
                        else if (inDescription)
                        {
                            this.doc.ColorPalette.Comments = reader.Value;
                            inDescription = false;
                        }
                        else if (inLastModifiedBy)
                        {
                            this.doc.ColorPalette.LastModifiedBy = reader.Value;
                            inLastModifiedBy = false;
                        }
                        else if (inCreated)
                        {
                            // Both timestamps go through ParseDate, so a value not in the expected
                            // form raises FormatException.
                            this.doc.ColorPalette.CreationTime = DocxLoader.ParseDate(reader.Value);
                            inCreated = false;
                        }
                        else if (inModified)
                        {
                            this.doc.ColorPalette.RevisionTime = DocxLoader.ParseDate(reader.Value);
                            inModified = false;
                        }
                        break;
                    }
                default:
                    {
                        inCreated = false;
                        inModified = false;
                        inLastModifiedBy = false;
                        inKeywords = false;
                        inSubject = false;
                        inDescription = false;
                        inCreator = false;
                        inTitle = false;
                        break;
                    }
            }
        }
    }

    /// <summary>
    /// Loads an embedded image named by a relationship id such as "rId5", through the relationship
    /// table of the part being read.
    /// </summary>
    private Image LoadImage(string relationshipId)
    {
        // Only the digits of the id are kept, so "rId12" yields 12; an id without digits makes
        // int.Parse throw FormatException.
        StringBuilder digits = new StringBuilder();
        for (int i = 0; i < relationshipId.Length; i++)
        {
            char character = relationshipId[i];
            if (char.IsDigit(character))
            {
                digits.Append(character);
            }
        }
        int index = int.Parse(digits.ToString());
        string relationshipKey = string.Empty;
        // Picks the table to use. The package table under the empty key is skipped, the first
        // non-empty key enumerated is taken, and a key whose lower-case form equals
        // currentRelationship replaces it, so inside a header with its own .rels that header's
        // table is used.
        foreach (string key in this.relationshipState.Keys)
        {
            if (string.IsNullOrEmpty(key))
            {
                continue;
            }
            if (string.IsNullOrEmpty(relationshipKey) || key.ToLower().Equals(this.currentRelationship))
            {
                relationshipKey = key;
            }
        }
        // Dictionary lookups throw KeyNotFoundException when the chosen table has no entry for the
        // index.
        Dictionary<int, string> targets = this.relationshipState[relationshipKey];
        // Targets are relative to the word folder, so "media/image1.png" becomes
        // "word\media/image1.png"; OpenPartWithLength accepts the mixed separators.
        string path = string.Concat("word\\", targets[index]);
        long length;
        using (Stream stream = DocxLoader.OpenPartWithLength(this.packageFile, path, out length))
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                // The entry stream is copied into a MemoryStream and rewound, so
                // Picture2.LoadImage receives a seekable stream positioned at its start, together
                // with the part path.
                stream.CopyTo(memoryStream);
                memoryStream.Position = 0;
                return Picture2.LoadImage(memoryStream, path);
            }
        }
    }

    /// <summary>
    /// Collects the colour slots of each named a:clrScheme in theme1.xml into colorSchemeLst, which
    /// is cleared first. Inside a scheme, every a:-prefixed element is taken as a slot and handed
    /// to ReadThemeColor, which reads it up to its end tag, inner colour elements included.
    /// </summary>
    private void ReadTheme(XmlReader reader)
    {
        string schemeName = string.Empty;
        this.colorSchemeLst.Clear();
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                if (reader.Name == "a:clrScheme")
                {
                    // The scheme must sit at depth two, under the theme root and its elements
                    // container; otherwise FormatException.
                    DocxLoader.Check(reader.Depth == 2);
                    schemeName = string.Empty;
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "name")
                        {
                            schemeName = reader.Value;
                        }
                    }
                }
                else if (!string.IsNullOrEmpty(schemeName) && reader.Name.StartsWith("a:"))
                {
                    // The slot name drops the two-character prefix, so "a:accent1" is stored as
                    // "accent1".
                    string colorName = reader.Name.Substring(2);
                    Color color = this.ReadThemeColor(reader);
                    // Transparent results are skipped and the first value for a name wins, so a
                    // later scheme cannot replace a slot that an earlier one filled.
                    if (!ThemeColor.IsTransparent(color) && !this.colorSchemeLst.ContainsKey(colorName))
                    {
                        this.colorSchemeLst.Add(colorName, color);
                        // Light and dark slots are also stored under the background and text names
                        // that schemeClr values use, so "lt1" is reachable as "bg1" and "dk1" as
                        // "tx1".
                        if (colorName == "lt1")
                        {
                            this.colorSchemeLst.Add("bg1", color);
                        }
                        else if (colorName == "lt2")
                        {
                            this.colorSchemeLst.Add("bg2", color);
                        }
                        else if (colorName == "dk1")
                        {
                            this.colorSchemeLst.Add("tx1", color);
                        }
                        else if (colorName == "dk2")
                        {
                            this.colorSchemeLst.Add("tx2", color);
                        }
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement)
            {
                if (reader.Name == "a:clrScheme")
                {
                    schemeName = string.Empty;
                }
            }
        }
    }

    /// <summary>
    /// Reads styles.xml. It clears the document's fonts and styles, creates a style object for each
    /// w:style of a known type, fills it from its children, and takes the default run font from
    /// rPrDefault. One current style is kept across sibling elements, so each name, basedOn, pPr or
    /// rPr applies to the style created last.
    /// </summary>
    private void ReadStyles(XmlReader reader)
    {
        // fontName and fontSize collect the rPrDefault values and become the document font at that
        // element's end tag.
        string fontName = string.Empty;
        float fontSize = 0f;
        Style2 style = null;
        string styleType = string.Empty;
        string styleId = string.Empty;
        this.doc.Content.Fonts.Clear();
        this.doc.Content.Styles.Clear();
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalName(reader);
                // rPrDefault comes before any w:style, so the current style is still null and its
                // inner rPr is not given to ReadRunProperties; its rFonts, sz and lang children
                // reach the branches below instead. The size starts at 12 in case none is given.
                if (name == "rPrDefault")
                {
                    fontName = string.Empty;
                    fontSize = 12f;
                }
                else if (name == "rFonts")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        // Only the ascii font name is taken here; other font attributes are
                        // ignored.
                        if (DocxLoader.GetLocalName(reader) == "ascii")
                        {
                            fontName = reader.Value;
                        }
                    }
                }
                else if (name == "sz" || name == "szCs")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            // Sizes are in half-points, so a val of 24 gives 12. sz and szCs write
                            // the same variable, so whichever comes later wins.
                            fontSize = DocxLoader.ParseInt(reader.Value) / 2f;
                        }
                    }
                }
                else if (name == "lang")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            // An unknown language tag keeps the earlier language.
                            try
                            {
                                this.docLang = new CultureInfo(reader.Value);
                            }
                            catch (ArgumentException)
                            {
                            }
                        }
                    }
                }
                else if (name == "style")
                {
                    // Each style element starts fresh; type and styleId are both required for a
                    // style to be created.
                    styleType = string.Empty;
                    styleId = string.Empty;
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "type")
                        {
                            styleType = reader.Value;
                        }
                        else if (attribute == "default")
                        {
                            DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "styleId")
                        {
                            styleId = reader.Value;
                        }
                    }
                    if (string.IsNullOrEmpty(styleType) || string.IsNullOrEmpty(styleId))
                    {
                        continue;
                    }
                    style = null;
                    // Only paragraph, character, table and numbering types produce a style; other
                    // types leave style null, so the branches that test style ignore their
                    // children.
                    if (styleType == "paragraph")
                    {
                        style = new ParagraphStyle((RtfNode)this.doc.Content.Styles);
                    }
                    else if (styleType == "character")
                    {
                        style = new CharacterStyle((RtfNode)this.doc.Content.Styles);
                    }
                    else if (styleType == "table")
                    {
                        style = new TableStyle((RtfNode)this.doc.Content.Styles);
                    }
                    else if (styleType == "numbering")
                    {
                        style = new ListStyle((RtfNode)this.doc.Content.Styles);
                    }
                    if (style != null)
                    {
                        // The style is added first and then given its styleId as Name, which
                        // pStyle, tblStyle and basedOn lookups use.
                        this.doc.Content.Styles.Add(style);
                        style.Name = styleId;
                    }
                    styleType = string.Empty;
                }
                else if (name == "name")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && style != null)
                        {
                            style.DisplayName = reader.Value;
                        }
                    }
                }
                else if (name == "uiPriority")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && style != null)
                        {
                            style.UiPriority = DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "basedOn")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && style != null)
                        {
                            // The base is looked up among the styles added so far, at the moment
                            // basedOn is read.
                            Style2 baseStyle = this.doc.Content.Styles[reader.Value];
                            style.ParentStyle = baseStyle;
                        }
                    }
                }
                else if (name == "pPr")
                {
                    // Paragraph properties of a paragraph style are read into its ChildStyles. For
                    // other style types the pPr start tag is passed over, and its children are
                    // handled only where a branch here matches them.
                    if (style is ParagraphStyle)
                    {
                        this.ReadParagraphProperties(reader, ((ParagraphStyle)style).ChildStyles, false);
                    }
                }
                else if (name == "rPr")
                {
                    // Run properties of paragraph and character styles are read into their
                    // Formatting. doc.DefaultFont is overwritten each time, so after the whole
                    // part it holds the font of the last such style that had an rPr.
                    if (style is ParagraphStyle)
                    {
                        this.ReadRunProperties(reader, ((ParagraphStyle)style).Formatting);
                        this.doc.DefaultFont = ((ParagraphStyle)style).Formatting.Font;
                    }
                    else if (style is CharacterStyle)
                    {
                        this.ReadRunProperties(reader, ((CharacterStyle)style).Formatting);
                        this.doc.DefaultFont = ((CharacterStyle)style).Formatting.Font;
                    }
                }
                else if (name == "tblInd")
                {
                    // The table indent is in twentieths of a point; a positive value becomes the
                    // left offset of the table style's row, so 360 gives 18.
                    float indent = 0f;
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "w")
                        {
                            indent = DocxLoader.ParseLength(reader.Value);
                        }
                    }
                    if (style is TableStyle && indent > 0f)
                    {
                        ((TableStyle)style).Row.Left = indent;
                    }
                }
                else if (name == "tblCellMar")
                {
                    // Cell margins and borders apply only to table styles, going to the style's
                    // Cell and Grid objects.
                    if (style is TableStyle)
                    {
                        this.ReadCellMargins(reader, ((TableStyle)style).Cell);
                    }
                }
                else if (name == "tblBorders")
                {
                    if (style is TableStyle)
                    {
                        this.ReadBorders(reader, ((TableStyle)style).Grid);
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement)
            {
                // At the end of rPrDefault the collected name and size become the document font. A
                // named font falls back to 12 points when its size is zero and is remembered in
                // defaultFontName; with no name but a size, Times New Roman is used at that size.
                if (DocxLoader.GetLocalName(reader) == "rPrDefault")
                {
                    if (!string.IsNullOrEmpty(fontName))
                    {
                        fontSize = (fontSize == 0f ? 12f : fontSize);
                        this.doc.SetFont(new Font(fontName, fontSize), false);
                        this.defaultFontName = fontName;
                    }
                    else if (fontSize != 0f)
                    {
                        this.doc.SetFont(new Font("Times New Roman", fontSize), false);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Reads fontTable.xml. Each w:font becomes an RtfFont with its name, panose, charset and
    /// family, and is registered with the document at the font's end tag. Reading stops at
    /// &lt;/w:fonts&gt;, leaving anything after it unread.
    /// </summary>
    private void ReadFontTable(XmlReader reader)
    {
        RtfFont rtfFont = null;
        this.doc.Content.Fonts.Clear();
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalName(reader);
                if (name == "font")
                {
                    rtfFont = new RtfFont();
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "name")
                        {
                            rtfFont.Name = reader.Value;
                        }
                    }
                }
                else if (name == "panose1")
                {
                    // panose1, charset, family and sig must appear inside a w:font, otherwise
                    // FormatException.
                    DocxLoader.Check(rtfFont != null);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            rtfFont.Panose = reader.Value;
                        }
                    }
                }
                else if (name == "charset")
                {
                    DocxLoader.Check(rtfFont != null);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            // The charset is a hexadecimal byte, so "CC" gives 204 and "00" gives
                            // 0; a value above FF makes Convert.ToByte throw OverflowException.
                            rtfFont.CharSet = Convert.ToByte(reader.Value, 16);
                        }
                    }
                }
                else if (name == "family")
                {
                    DocxLoader.Check(rtfFont != null);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            rtfFont.Family = reader.Value;
                        }
                    }
                }
                else if (name == "sig")
                {
                    DocxLoader.Check(rtfFont != null);
                }
            }
            else if (nodeType == XmlNodeType.EndElement)
            {
                string name = DocxLoader.GetLocalName(reader);
                if (name == "font")
                {
                    DocxLoader.Check(rtfFont != null);
                    // SetFont is called with the new font and then with the saved current font, so
                    // the document's current font is the same after this entry as it was before.
                    Font currentFont = this.doc.CurrentFontValue;
                    this.doc.SetFont((Font)rtfFont, false);
                    this.doc.SetFont(currentFont, false);
                    rtfFont = null;
                }
                else if (name == "fonts")
                {
                    return;
                }
            }
        }
    }

    /// <summary>
    /// Reads numbering.xml into a new ListTable. Each abstractNum becomes a ListDefinition with
    /// ListLevels, and each num maps its numId onto the definition named by its abstractNumId.
    /// definition and level track the open abstractNum and lvl and are cleared at their end tags,
    /// so level properties found outside them raise FormatException through Check.
    /// </summary>
    private void ReadNumbering(XmlReader reader)
    {
        int numberingId = -1;
        ListTable listTable = null;
        ListDefinition definition = null;
        ListLevel level = null;
        Dictionary<int, ListDefinition> definitions = new Dictionary<int, ListDefinition>();
        // Lists is reset first, so a numbering part without a w:numbering root leaves the document
        // with no list table.
        this.doc.Content.Lists = null;
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalName(reader);
                if (name == "numbering")
                {
                    listTable = new ListTable(this.doc.Content);
                    this.doc.Content.Lists = listTable;
                }
                else if (name == "abstractNum")
                {
                    DocxLoader.Check(listTable != null);
                    definition = new ListDefinition(listTable);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "abstractNumId")
                        {
                            continue;
                        }
                        // abstractNumId goes through ParseNumber, which switches to hexadecimal
                        // when any character is not a digit. Only the first definition for each id
                        // enters the local map used by num entries, while each definition with an
                        // id is added to the list table.
                        definition.AbstractNumId = DocxLoader.ParseNumber(reader.Value, true);
                        if (!definitions.ContainsKey(definition.AbstractNumId))
                        {
                            definitions.Add(definition.AbstractNumId, definition);
                        }
                        listTable.Add(definition);
                    }
                }
                else if (name == "multiLevelType")
                {
                    DocxLoader.Check(listTable != null);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && listTable != null)
                        {
                            // multiLevelType sets IsNested on the whole list table, so the last
                            // one read decides it: hybridMultilevel gives true, any other value
                            // false.
                            listTable.IsNested = reader.Value.Equals("hybridMultilevel");
                        }
                    }
                }
                else if (name == "tmpl")
                {
                    DocxLoader.Check(definition != null);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && definition != null)
                        {
                            definition.TemplateId = DocxLoader.ParseNumber(reader.Value, true);
                        }
                    }
                }
                else if (name == "lvl")
                {
                    // A level joins the definition only when it carries an ilvl attribute, and
                    // levels are appended in the order found rather than placed by their ilvl
                    // value.
                    DocxLoader.Check(definition != null);
                    level = new ListLevel(definition);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "ilvl")
                        {
                            DocxLoader.ParseNumber(reader.Value, true);
                            definition.Add(level);
                        }
                    }
                }
                else if (name == "start")
                {
                    // Start, number format, level text and justification all go to the open level.
                    DocxLoader.Check(level != null);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && level != null)
                        {
                            level.StartAt = DocxLoader.ParseNumber(reader.Value, true);
                        }
                    }
                }
                else if (name == "numFmt")
                {
                    DocxLoader.Check(level != null);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && level != null)
                        {
                            level.NumberFormat = DocxLoader.ParseNumberFormat(reader.Value);
                        }
                    }
                }
                else if (name == "lvlText")
                {
                    DocxLoader.Check(level != null);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && level != null)
                        {
                            level.LevelText = reader.Value;
                        }
                    }
                }
                else if (name == "lvlJc")
                {
                    DocxLoader.Check(level != null);
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && level != null)
                        {
                            level.Alignment = DocxLoader.ParseAlignment(reader.Value);
                        }
                    }
                }
                else if (name == "pPr")
                {
                    DocxLoader.Check(level != null);
                    this.ReadParagraphProperties(reader, level.ParagraphProperties, false);
                    // A positive paragraph spacing in a level's pPr becomes the document line
                    // spacing, so the last such level read sets it.
                    if (level.ParagraphProperties.Spacing > 0f)
                    {
                        this.doc.LineSpacing = level.ParagraphProperties.Spacing;
                    }
                }
                else if (name == "rPr")
                {
                    DocxLoader.Check(level != null);
                    if (level != null)
                    {
                        this.ReadRunProperties(reader, level.RunProperties);
                    }
                }
                else if (name == "numPicBullet")
                {
                    // Picture bullets are skipped whole.
                    this.SkipElement(reader);
                }
                else if (name == "num")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "numId")
                        {
                            // numberingId keeps its value until the next num, and only positive
                            // ids are mapped, so a numId of zero is never attached to a
                            // definition.
                            numberingId = DocxLoader.ParseNumber(reader.Value, true);
                        }
                    }
                }
                else if (name == "abstractNumId")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "val")
                        {
                            continue;
                        }
                        int abstractId = DocxLoader.ParseNumber(reader.Value, true);
                        // The abstract definition receives the concrete list id; when several num
                        // entries point at the same abstractNum, the last one read wins.
                        if (numberingId > 0 && definitions.ContainsKey(abstractId))
                        {
                            definitions[abstractId].ListIdValue = numberingId;
                        }
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement)
            {
                string name = DocxLoader.GetLocalName(reader);
                if (name == "lvl")
                {
                    level = null;
                }
                else if (name == "abstractNum")
                {
                    definition = null;
                }
            }
        }
    }

    /// <summary>
    /// Finds the body of document.xml and hands it to ReadBody with the document's current section;
    /// the depth checks reject a document or body nested deeper than the standard layout.
    /// </summary>
    private void ReadDocument(XmlReader reader)
    {
        while (reader.Read())
        {
            if (reader.NodeType != XmlNodeType.Element)
            {
                continue;
            }
            string name = DocxLoader.GetLocalName(reader);
            if (name == "document")
            {
                DocxLoader.Check(reader.Depth <= 1);
            }
            else if (name == "body")
            {
                DocxLoader.Check(reader.Depth <= 2);
                this.ReadBody(reader, this.doc.CurrentSectionBody);
            }
        }
    }

    /// <summary>
    /// Reads a header or footer part named by a relationship id into section. The id is resolved as
    /// image ids are. If the part has its own .rels, that table is loaded under the part's file
    /// name and made current while the part is read, so its images resolve through it.
    /// currentRelationship is set back to "document" afterwards.
    /// </summary>
    private void ReadHeaderFooterPart(SectionProperties section, string relationshipId, string kind)
    {
        StringBuilder digits = new StringBuilder();
        for (int i = 0; i < relationshipId.Length; i++)
        {
            char character = relationshipId[i];
            if (char.IsDigit(character))
            {
                digits.Append(character);
            }
        }
        int index = int.Parse(digits.ToString());
        string relationshipKey = string.Empty;
        foreach (string key in this.relationshipState.Keys)
        {
            if (string.IsNullOrEmpty(key))
            {
                continue;
            }
            if (string.IsNullOrEmpty(relationshipKey) || key.ToLower().Equals(this.currentRelationship))
            {
                relationshipKey = key;
            }
        }
        Dictionary<int, string> targets = this.relationshipState[relationshipKey];
        // For a target "header1.xml" the path is "word\header1.xml" and the part name is
        // "header1", whose relationships live at "word/_rels/header1.xml.rels".
        string path = string.Concat("word\\", targets[index]);
        string partName = Path.GetFileNameWithoutExtension(path);
        Stream relationshipStream = DocxLoader.OpenPart(this.packageFile, string.Format("word/_rels/{0}.xml.rels", partName));
        // Without a .rels for the part, ids inside it keep resolving through the document's table.
        if (relationshipStream != null)
        {
            using (relationshipStream)
            {
                using (XmlReader relationshipReader = XmlReader.Create(relationshipStream))
                {
                    this.ReadRelationships(relationshipReader, partName);
                }
            }
            this.currentRelationship = partName;
        }
        using (Stream partStream = DocxLoader.OpenPart(this.packageFile, path))
        {
            using (XmlReader partReader = XmlReader.Create(partStream))
            {
                this.ReadHeaderFooter(partReader, section, kind);
            }
        }
        this.currentRelationship = "document";
    }

    /// <summary>
    /// Walks a header or footer part, sending its content to section.Header for w:hdr and to
    /// section.Footer for w:ftr. Anything read before the root sets block is dropped.
    /// </summary>
    private void ReadHeaderFooter(XmlReader reader, SectionProperties section, string kind)
    {
        ContentBlock block = null;
        while (reader.Read())
        {
            if (reader.NodeType != XmlNodeType.Element)
            {
                continue;
            }
            string name = DocxLoader.GetLocalName(reader);
            if (name == "hdr")
            {
                block = section.Header;
            }
            else if (name == "ftr")
            {
                block = section.Footer;
            }
            else if (name == "sdt")
            {
                // Structured document tags become SectionBreak nodes added to the open block.
                SectionBreak tag = this.ReadStructuredDocumentTag(reader, section);
                if (tag == null || block == null)
                {
                    continue;
                }
                block.Add(tag);
            }
            else
            {
                // ReadElement consumes the elements it recognises up to their end tags; for the
                // others it returns null and the loop moves on into their children. Only GroupNode
                // results are kept.
                RtfNode node = this.ReadElement(reader, block);
                if (!(node is GroupNode) || block == null)
                {
                    continue;
                }
                block.Paragraphs.Add(node);
            }
        }
    }

    /// <summary>
    /// Reads a w:tabs element up to its end tag and returns the positions of left and start tabs in
    /// points. Positions are in twentieths of a point, so pos 720 gives 36.
    /// </summary>
    private float[] ReadTabs(XmlReader reader)
    {
        List<float> positions = new List<float>();
        while (reader.Read())
        {
            switch (reader.NodeType)
            {
                case XmlNodeType.Element:
                    {
                        if (DocxLoader.GetLocalName(reader) != "tab")
                        {
                            break;
                        }
                        string tabType = string.Empty;
                        while (reader.MoveToNextAttribute())
                        {
                            string attribute = DocxLoader.GetLocalName(reader);
                            if (attribute == "val")
                            {
                                // The type must come before pos in the same tab element, because
                                // pos is kept only if val has already been read as left or start.
                                tabType = reader.Value.Trim().ToLower();
                            }
                            else if (attribute == "pos")
                            {
                                float position = (float)(DocxLoader.ParseDouble(reader.Value) / 20d);
                                if (tabType.Equals("left") || tabType.Equals("start"))
                                {
                                    positions.Add(position);
                                }
                            }
                        }
                        break;
                    }
                case XmlNodeType.EndElement:
                    {
                        if (DocxLoader.GetLocalName(reader) == "tabs")
                        {
                            return positions.ToArray();
                        }
                        break;
                    }
            }
        }
        return positions.ToArray();
    }

    /// <summary>
    /// Reads paragraph properties when the caller has no use for the alignment.
    /// </summary>
    private SectionProperties ReadParagraphProperties(XmlReader reader, Paragraph2 paragraph, bool renumber = false)
    {
        Alignment alignment;
        return this.ReadParagraphPropertiesCore(reader, paragraph, renumber, out alignment);
    }

    /// <summary>
    /// Reads a w:pPr element up to its end tag into paragraph and reports jc through alignment,
    /// which stays Default2 when absent. It returns a new SectionProperties when the pPr carries a
    /// sectPr for a paragraph whose parent is a section, telling the caller that the following
    /// content belongs to a new section; otherwise it returns null.
    /// </summary>
    private SectionProperties ReadParagraphPropertiesCore(XmlReader reader, Paragraph2 paragraph, bool renumber, out Alignment alignment)
    {
        alignment = Alignment.Default2;
        // An empty pPr has no end tag, so reading on would consume the paragraph's following
        // content.
        if (reader.IsEmptyElement)
        {
            return null;
        }
        int depth = reader.Depth;
        ListItem listItem = null;
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalName(reader);
                if (name == "numPr")
                {
                    // numPr opens a list item on the paragraph, and ilvl and numId then fill it.
                    // Empty ilvl and numId elements produce no end tag, so the first end tag after
                    // this is normally </w:numPr>, where the item is renumbered.
                    listItem = new ListItem(paragraph);
                    paragraph.Add(listItem);
                }
                else if (name == "ilvl")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && listItem != null)
                        {
                            // The level is stored as written, zero-based, unlike ReadParagraph,
                            // which adds one.
                            listItem.Level = DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "numId")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && listItem != null)
                        {
                            listItem.ListDefinitionId = DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "spacing")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "before")
                        {
                            // Spacing values are twentieths of a point, so before=240 gives 12.
                            paragraph.SpaceBefore = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "after")
                        {
                            paragraph.SpaceAfter = DocxLoader.ParseLength(reader.Value);
                        }
                    }
                }
                else if (name == "pStyle")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "val")
                        {
                            continue;
                        }
                        // Only paragraph styles are applied, and the style's ChildStyles font is
                        // then passed to doc.SetFont.
                        Style2 style = this.doc.Content.Styles[reader.Value];
                        if (!(style is ParagraphStyle))
                        {
                            continue;
                        }
                        paragraph.Style = (ParagraphStyle)style;
                        this.doc.SetFont(paragraph.Style.ChildStyles.Font, false);
                    }
                }
                else if (name == "jc")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            alignment = DocxLoader.ParseAlignment(reader.Value);
                        }
                    }
                }
                else if (name == "tabs")
                {
                    // ReadTabs consumes the tabs element up to its end tag, so its children are
                    // not seen here.
                    paragraph.TabStops = this.ReadTabs(reader);
                }
                else if (name == "ind")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "leftChars")
                        {
                            // Left and right indents are twentieths of a point, so left=720 gives
                            // 36; leftChars is stored without conversion.
                            paragraph.Index = DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "left")
                        {
                            paragraph.LeftIndent = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "right")
                        {
                            paragraph.RightIndent = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "hanging")
                        {
                            paragraph.Spacing = DocxLoader.ParseLength(reader.Value);
                        }
                    }
                }
                else if (name == "sectPr")
                {
                    // A section break in paragraph properties counts only for a paragraph whose
                    // parent is a SectionProperties: the properties go to that section and a fresh
                    // one under CurrentSectionBody is returned. The method returns at once,
                    // leaving the rest of the pPr to the caller's loop.
                    SectionProperties section = ((RtfNode)paragraph).Parent as SectionProperties;
                    if (section == null)
                    {
                        continue;
                    }
                    this.ReadSectionProperties(reader, section);
                    return new SectionProperties((RtfNode)((RtfNode)paragraph).ParentDocument.CurrentSectionBody);
                }
                else if (name == "rPr")
                {
                    // Paragraph-mark run properties are read into a scratch run, and its font and
                    // colour are copied to the paragraph when they differ.
                    TextRun run = new TextRun((RtfNode)paragraph);
                    this.ReadRunProperties(reader, run);
                    if (!run.Font.Equals(paragraph.Font))
                    {
                        paragraph.Font = run.Font;
                    }
                    if (!run.ForeColor.Equals(paragraph.ForeColor))
                    {
                        paragraph.ForeColor = run.ForeColor;
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement)
            {
                // Any end tag closes a pending list item, renumbering it against the document with
                // the caller's renumber flag.
                if (listItem != null)
                {
                    listItem.Renumber(this.doc, renumber);
                    listItem = null;
                }
                // The end tag of the pPr itself, or anything shallower, ends the read.
                if (reader.Depth <= depth)
                {
                    return null;
                }
            }
        }
        return null;
    }

    /// <summary>
    /// Reads a w:p element, or an element shaped like one such as w:hyperlink, up to its end tag
    /// into a new Paragraph2 under parent. Properties are read first, children go through
    /// ReadElement, and alignment and language are applied at the end tag. If the pPr holds a
    /// section break, the new SectionProperties is returned instead and the rest of the paragraph
    /// is left to the caller.
    /// </summary>
    private RtfNode ReadParagraph(XmlReader reader, RtfNode parent, bool renumber = false)
    {
        int depth = reader.Depth;
        Paragraph2 paragraph = new Paragraph2(parent);
        if (reader.IsEmptyElement)
        {
            // An empty element yields an empty paragraph without reading further.
            return paragraph;
        }
        // culture and alignment start from the document's values, and only a change from them is
        // pushed to the runs and the paragraph at the end.
        CultureInfo culture = this.doc.Culture;
        Alignment alignment = this.doc.Alignment;
        ListItem listItem = null;
        while (reader.Read())
        {
            // A numPr handled here is one outside pPr, since ReadParagraphPropertiesCore consumes
            // the pPr subtree; its end tag renumbers the item without forcing renumbering.
            if (DocxLoader.GetLocalName(reader) == "numPr")
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    listItem = new ListItem(paragraph);
                    paragraph.Add(listItem);
                }
                else
                {
                    listItem.Renumber(this.doc, false);
                    listItem = null;
                }
                continue;
            }
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalName(reader);
                // Only the sdt start tag is passed over; its children are read as if they belonged
                // to the paragraph.
                if (name == "sdt")
                {
                    continue;
                }
                else if (name == "pPr")
                {
                    SectionProperties section = this.ReadParagraphPropertiesCore(reader, paragraph, renumber, out alignment);
                    if (section != null)
                    {
                        return section;
                    }
                }
                else if (name == "rPr")
                {
                    TextRun run = new TextRun((RtfNode)paragraph);
                    this.ReadRunProperties(reader, run);
                    paragraph.ak = run.HighlightColor;
                }
                else if (name == "shd")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "color")
                        {
                            DocxLoader.ParseHexColor(reader.Value, 255);
                        }
                        else if (attribute == "after")
                        {
                            paragraph.ak = DocxLoader.ParseHexColor(reader.Value, 255);
                        }
                    }
                }
                else if (name == "lang")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            try
                            {
                                // An unknown language tag throws CultureNotFoundException, which
                                // derives from ArgumentException, so the paragraph keeps its
                                // previous culture.
                                culture = CultureInfo.GetCultureInfo(reader.Value);
                            }
                            catch (ArgumentException)
                            {
                            }
                        }
                    }
                }
                else if (name == "jc")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            alignment = DocxLoader.ParseAlignment(reader.Value);
                        }
                    }
                }
                else if (name == "ilvl")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            // List levels found here are stored one-based: ilvl 0 gives level 1.
                            listItem.Level = DocxLoader.ParseInt(reader.Value) + 1;
                        }
                    }
                }
                else if (name == "numId")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            listItem.ListDefinitionId = DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "oMath")
                {
                    // Office Math is skipped whole.
                    this.SkipElement(reader);
                }
                else
                {
                    // ReadElement returns null for elements it doesn't handle, and the loop then
                    // reads their children on later passes.
                    RtfNode child = this.ReadElement(reader, paragraph);
                    if (child == null)
                    {
                        continue;
                    }
                    // Drawings go to the paragraph's parent when that parent is an IFieldHost
                    // rather than staying inline; otherwise they are dropped.
                    if (child is DrawingNode)
                    {
                        IFieldHost host = ((RtfNode)paragraph).Parent as IFieldHost;
                        if (host != null)
                        {
                            host.Add(child);
                        }
                    }
                    else if (child is ContentCollection)
                    {
                        foreach (RtfNode item in (ContentCollection)child)
                        {
                            paragraph.Add(item);
                        }
                    }
                    else if (child is ILayoutable)
                    {
                        // Any other result is added only when it implements ILayoutable.
                        paragraph.Add(child);
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement)
            {
                // End tags of nested elements are ignored; the paragraph's own end tag finishes
                // it.
                if (reader.Depth > depth)
                {
                    continue;
                }
                // A paragraph alignment inside a table cell also sets the cell's horizontal
                // alignment, keeping the cell's vertical position.
                if (alignment != Alignment.Default2)
                {
                    paragraph.Alignment = alignment;
                    RtfCell cell = ((RtfNode)paragraph).Parent as RtfCell;
                    if (cell != null)
                    {
                        ((AlignedItem)cell).Alignment = DocxLoader.ApplyHorizontalAlignment(((AlignedItem)cell).Alignment, alignment);
                    }
                }
                // A lang found directly in the paragraph is applied to each TextRun directly in
                // it, replacing the cultures those runs set for themselves.
                if (culture != this.doc.Culture)
                {
                    foreach (object item in paragraph.Contents)
                    {
                        if (item is TextRun)
                        {
                            ((TextRun)item).Culture = culture;
                        }
                    }
                }
                return paragraph;
            }
        }
        // Running out of input before the paragraph's end tag raises FormatException.
        DocxLoader.Check(false);
        return null;
    }

    /// <summary>
    /// Reads w:rPr up to its end tag into run and builds run.Font at the end tag from the collected
    /// name, size and style. An empty rPr returns at once and leaves run.Font unset by this call.
    /// </summary>
    private void ReadRunProperties(XmlReader reader, TextRun run)
    {
        if (reader.IsEmptyElement)
        {
            return;
        }
        int depth = reader.Depth;
        string fontName = string.Empty;
        float fontSize = 0f;
        bool bold = false;
        bool italic = false;
        bool strikeout = false;
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalName(reader);
                // The ascii name wins whatever the attribute order, since hAnsi or eastAsia fill
                // the name only while it is still empty; hint="eastAsia" is kept as a flag on the
                // run.
                if (name == "rFonts")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "ascii")
                        {
                            fontName = reader.Value;
                        }
                        else if (attribute == "hAnsi" || attribute == "eastAsia")
                        {
                            if (string.IsNullOrEmpty(fontName))
                            {
                                fontName = reader.Value;
                            }
                        }
                        else if (attribute == "hint")
                        {
                            run.EastAsianHint = reader.Value.Equals("eastAsia");
                        }
                    }
                }
                else if (name == "sz")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            // Sizes are half-points, so 28 gives 14. szCs counts only while sz
                            // hasn't set a size, and a later sz overwrites it, so sz wins in
                            // either order.
                            fontSize = DocxLoader.ParseInt(reader.Value) / 2f;
                        }
                    }
                }
                else if (name == "szCs")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && fontSize == 0f)
                        {
                            fontSize = DocxLoader.ParseInt(reader.Value) / 2f;
                        }
                    }
                }
                else if (name == "b" || name == "bCs")
                {
                    // Bold, italic and strikeout are set when the element is present.
                    bold = true;
                }
                else if (name == "i" || name == "iCs")
                {
                    italic = true;
                }
                else if (name == "strike")
                {
                    strikeout = true;
                }
                else if (name == "u")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            run.Underline = DocxLoader.ParseUnderline(reader.Value);
                        }
                    }
                }
                else if (name == "vertAlign")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "val")
                        {
                            continue;
                        }
                        string position = reader.Value.Trim().ToLower();
                        if (position == "subscript")
                        {
                            run.Subscript = true;
                        }
                        else if (position == "superscript")
                        {
                            run.Superscript = true;
                        }
                    }
                }
                else if (name == "vanish")
                {
                    // Hidden text is represented by a fully transparent white fore colour.
                    run.ForeColor = Color.FromArgb(0, 255, 255, 255);
                }
                else if (name == "color")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            // Colours must be six hex digits; any other value, "auto" included,
                            // gives transparent white from ParseHexColor.
                            run.ForeColor = DocxLoader.ParseHexColor(reader.Value, 255);
                        }
                    }
                }
                else if (name == "shd")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "fill")
                        {
                            run.HighlightColor = DocxLoader.ParseHexColor(reader.Value, 255);
                        }
                    }
                }
                else if (name == "lang")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        // The x-none placeholder is skipped and any failing culture lookup is
                        // ignored, leaving the run's culture unchanged.
                        if (DocxLoader.GetLocalName(reader) != "val" || reader.Value.Equals("x-none"))
                        {
                            continue;
                        }
                        try
                        {
                            run.Culture = CultureInfo.GetCultureInfo(reader.Value);
                        }
                        catch
                        {
                        }
                    }
                }
                else if (name == "highlight")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            // Highlight uses the short named-colour list, so names outside it
                            // become transparent white.
                            run.HighlightColor = DocxLoader.ParseNamedColor(reader.Value);
                        }
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement && reader.Depth <= depth)
            {
                // At the rPr end tag the style flags are combined, and a missing name or size
                // falls back to defaultFontName or the current document font, then to 12 points.
                // For example, sz 28 with b and no rFonts gives a bold 14-point font in the
                // default face.
                FontStyle fontStyle = FontStyle.Regular;
                if (bold)
                {
                    fontStyle |= FontStyle.Bold;
                }
                if (italic)
                {
                    fontStyle |= FontStyle.Italic;
                }
                if (strikeout)
                {
                    fontStyle |= FontStyle.Strikeout;
                }
                if (string.IsNullOrEmpty(fontName))
                {
                    fontName = (string.IsNullOrEmpty(this.defaultFontName) ? this.doc.CurrentFontValue.Name : this.defaultFontName);
                }
                if (fontSize == 0f)
                {
                    fontSize = (this.doc.CurrentFontValue != null ? this.doc.CurrentFontValue.Size : 12f);
                }
                run.Font = new Font(fontName, fontSize, fontStyle);
                return;
            }
        }
        // Input that ends inside the rPr raises FormatException.
        DocxLoader.Check(false);
    }

    /// <summary>
    /// Reads a w:r element and returns what it produced: a TextRun, a PageBreak or TextWrapBreak, a
    /// picture or drawing, or a ContentCollection holding a recognised field. While a field is
    /// open, the method doesn't stop at the run's end tag but keeps reading the sibling runs, so a
    /// field whose begin, instruction and end sit in separate runs is read by one call.
    /// </summary>
    private RtfNode ReadRun(XmlReader reader, RtfNode parent)
    {
        int depth = reader.Depth;
        TextRun run = new TextRun(parent);
        StringBuilder text = new StringBuilder();
        bool hasBreak = false;
        ParagraphCollection fieldContent = null;
        // field starts as the Toc of the nearest FieldHost ancestor, so separate and end markers
        // in this run update a table of contents opened by an earlier run.
        FieldHost host = (FieldHost)(object)parent.FindAncestor(typeof(FieldHost));
        FieldBase field = (host != null ? host.Toc : null);
        bool fieldBegun = false;
        bool inFieldCode = false;
        string symbolFont = string.Empty;
        int symbolChar = -1;
        while (reader.Read())
        {
            switch (reader.NodeType)
            {
                case XmlNodeType.Element:
                    {
                        string name = DocxLoader.GetLocalName(reader);
                        if (name == "r")
                        {
                            // A sibling run reached while a field keeps this call reading empties
                            // the text buffer for that run.
                            text.Remove(0, text.Length);
                        }
                        else if (name == "rPr")
                        {
                            this.ReadRunProperties(reader, run);
                        }
                        else if (name == "hyperlink")
                        {
                            // A hyperlink is taken only while a field is known; it is added to the
                            // field content, which is returned at once.
                            if (field == null)
                            {
                                continue;
                            }
                            HyperlinkField link = this.ReadHyperlink(reader, fieldContent);
                            fieldContent.Add(link);
                            return fieldContent;
                        }
                        else if (name == "br")
                        {
                            hasBreak = true;
                            while (reader.MoveToNextAttribute())
                            {
                                // A page break returns at once; the caller's loop then reaches the
                                // remaining nodes of the run.
                                if (DocxLoader.GetLocalName(reader) == "type" && reader.Value == "page")
                                {
                                    return new PageBreak(parent);
                                }
                            }
                        }
                        else if (name == "tab")
                        {
                            text.Append('\t');
                        }
                        else if (name == "sym")
                        {
                            while (reader.MoveToNextAttribute())
                            {
                                string attribute = DocxLoader.GetLocalName(reader);
                                if (attribute == "font")
                                {
                                    symbolFont = reader.Value;
                                }
                                else if (attribute == "char")
                                {
                                    // The symbol code is hexadecimal, so char "F0B7" gives 61623;
                                    // the character is appended, in the symbol font, when the run
                                    // ends.
                                    symbolChar = DocxLoader.ParseIntBase(reader.Value, 16);
                                }
                            }
                        }
                        else if (name == "t")
                        {
                            // xml:space="preserve" on a t element puts one space in the buffer. A
                            // following whitespace-only node replaces that space with its own
                            // text, while ordinary text is appended after it.
                            while (reader.MoveToNextAttribute())
                            {
                                if (DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "xml" }) == "space" && reader.Value.ToLower().Equals("preserve"))
                                {
                                    text.Append(' ');
                                }
                            }
                        }
                        else if (name == "fldChar")
                        {
                            while (reader.MoveToNextAttribute())
                            {
                                if (DocxLoader.GetLocalName(reader) != "fldCharType")
                                {
                                    continue;
                                }
                                string charType = reader.Value;
                                // begin marks that instruction text may follow. separate and end
                                // move the current field's Owner state on, and end also closes the
                                // instruction, so the call can return at the next run end.
                                if (charType == "begin")
                                {
                                    fieldBegun = true;
                                }
                                else if (charType == "separate")
                                {
                                    if (field != null)
                                    {
                                        field.Owner = FieldCharKind.Separate;
                                    }
                                    fieldBegun = false;
                                }
                                else if (charType == "end")
                                {
                                    if (field != null)
                                    {
                                        field.Owner = FieldCharKind.End;
                                    }
                                    inFieldCode = false;
                                }
                            }
                        }
                        else if (name == "instrText")
                        {
                            // Instruction text switches the call into field mode until the field's
                            // end marker.
                            inFieldCode = true;
                            while (reader.MoveToNextAttribute())
                            {
                                if (DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "xml" }) == "space" && reader.Value.ToLower().Equals("preserve"))
                                {
                                    text.Append(' ');
                                }
                            }
                        }
                        else if (name == "pict")
                        {
                            // VML pictures and embedded objects are returned as soon as they are
                            // read, and the rest of the run is left to the caller.
                            return this.ReadVmlPicture(reader, parent, false);
                        }
                        else if (name == "drawing" || name == "mc:AlternateContent")
                        {
                            // mc:AlternateContent keeps its prefix because GetLocalName strips
                            // only w. After the drawing, the loop reads forward to the run's own
                            // end tag, so the caller resumes after the run.
                            DrawingNode drawing = this.ReadDrawing(reader, parent);
                            do
                            {
                                reader.Read();
                            }
                            while (reader.Depth > depth);
                            return drawing;
                        }
                        else if (name == "object")
                        {
                            RtfNode embedded = this.ReadObject(reader, parent);
                            if (embedded != null)
                            {
                                return embedded;
                            }
                        }
                        break;
                    }
                case XmlNodeType.SignificantWhitespace:
                    {
                        // Whitespace-only text replaces the single preserve space added for the t
                        // element, and is converted through TextRun.ToCp1252 with true as its
                        // second argument.
                        if (text.Length > 0 && text[text.Length - 1] == ' ')
                        {
                            text.Remove(text.Length - 1, 1);
                        }
                        text.Append(TextRun.ToCp1252(reader.Value, true));
                        break;
                    }
                case XmlNodeType.Text:
                    {
                        // Once begin has been seen, instruction text is recognised by its first
                        // word: " PAGE \* MERGEFORMAT " trims and splits into PAGE, \*,
                        // MERGEFORMAT and creates a PageField. A TOC field is also registered as
                        // the host's Toc. An unrecognised word clears field, and the text is kept
                        // as ordinary run text.
                        if (fieldBegun & inFieldCode)
                        {
                            string[] parts = reader.Value.Trim().Split(' ');
                            string fieldName = parts[0];
                            if (fieldName == "AUTONUM")
                            {
                                field = new AutoNumberField(parent);
                            }
                            else if (fieldName == "SEQ")
                            {
                                field = new SequenceField(parent);
                            }
                            else if (fieldName == "PAGE")
                            {
                                field = new PageField(parent);
                            }
                            else if (fieldName == "NUMPAGES")
                            {
                                field = new NumPagesField(parent);
                            }
                            else if (fieldName == "DATE")
                            {
                                field = new DateField(parent);
                            }
                            else if (fieldName == "TIME")
                            {
                                field = new TimeField(parent);
                            }
                            else if (fieldName == "FILENAME")
                            {
                                field = new FileNameField(parent);
                            }
                            else if (fieldName == "PAGEREF")
                            {
                                field = new PageRefField(parent);
                            }
                            else if (fieldName == "TOC")
                            {
                                field = new TocField(parent);
                                if (host != null)
                                {
                                    host.Toc = (TocField)field;
                                }
                            }
                            else
                            {
                                field = null;
                            }
                            if (field != null)
                            {
                                // Fields that take arguments read the remaining words. The field
                                // goes into a new ContentCollection after any text collected so
                                // far, which is added as its own run. The run's font and colour
                                // are copied onto field.f when that is set, and a new run then
                                // collects what follows.
                                ArgumentedField argumentedField = field as ArgumentedField;
                                if (argumentedField != null)
                                {
                                    argumentedField.Read(parts);
                                }
                                field.Owner = FieldCharKind.Instruction;
                                fieldContent = new ContentCollection(parent);
                                if (text.Length > 0)
                                {
                                    run.Text = text.ToString();
                                    text.Remove(0, text.Length);
                                    fieldContent.Add(run);
                                }
                                if (field.f != null)
                                {
                                    field.f.Font = run.Font;
                                    field.f.ForeColor = run.ForeColor;
                                }
                                fieldContent.Add(field);
                                run = new TextRun(parent);
                                break;
                            }
                        }
                        text.Append(TextRun.ToCp1252(reader.Value, false));
                        break;
                    }
                case XmlNodeType.EndElement:
                    {
                        // Nested end tags are passed over; only an end tag no deeper than the
                        // run's start is handled below.
                        if (reader.Depth > depth)
                        {
                            break;
                        }
                        // With a field collected and its instruction closed by the end marker, the
                        // collection is returned.
                        if (fieldContent != null && !inFieldCode)
                        {
                            return fieldContent;
                        }
                        // A sym element adds its character in the symbol font, keeping the run's
                        // size and style.
                        if (symbolChar >= 0)
                        {
                            if (!string.IsNullOrEmpty(symbolFont))
                            {
                                Font font = run.Font;
                                run.Font = new Font(symbolFont, font.Size, font.Style);
                            }
                            text.Append((char)symbolChar);
                        }
                        run.Text = text.ToString();
                        // A break with no text becomes a TextWrapBreak of its own. With text, the
                        // break is added to the paragraph now, ahead of the run that the caller
                        // adds afterwards.
                        if (hasBreak)
                        {
                            if (text.Length == 0)
                            {
                                return new TextWrapBreak(parent);
                            }
                            Paragraph2 paragraph = parent as Paragraph2;
                            if (paragraph != null)
                            {
                                paragraph.Contents.Add(new TextWrapBreak(parent));
                            }
                        }
                        // In field mode the run is not returned. Non-empty text is added to the
                        // field content while begin is active and a field exists, and the loop
                        // goes on into the next sibling run.
                        if (fieldBegun | inFieldCode)
                        {
                            if (fieldContent != null & fieldBegun && run.Text.Length > 0)
                            {
                                fieldContent.Add(run);
                            }
                        }
                        else
                        {
                            // Outside a field, the run's end tag returns the run.
                            return run;
                        }
                        break;
                    }
            }
        }
        // Input ending before the run's end raises FormatException.
        DocxLoader.Check(false);
        return null;
    }

    /// <summary>
    /// Builds a HyperlinkField from a w:hyperlink: anchor gives an internal target, r:id an
    /// external one resolved through the relationship tables, and history sets IsProcessed when it
    /// equals 1. The element's children are then read by ReadParagraph as if it were a paragraph,
    /// and the resulting runs, colour and highlight are moved onto the link.
    /// </summary>
    private HyperlinkField ReadHyperlink(XmlReader reader, RtfNode parent)
    {
        string relationshipId = string.Empty;
        HyperlinkField link = new HyperlinkField(parent);
        while (reader.MoveToNextAttribute())
        {
            string attribute = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "w", "r" });
            if (attribute == "anchor")
            {
                link.Target = reader.Value;
            }
            else if (attribute == "history")
            {
                link.IsProcessed = DocxLoader.ParseInt(reader.Value) == 1;
            }
            else if (attribute == "id")
            {
                relationshipId = reader.Value;
            }
        }
        // The reader goes back from its last attribute to the element, because ReadParagraph reads
        // IsEmptyElement and Depth of the current node.
        reader.MoveToElement();
        if (!string.IsNullOrEmpty(relationshipId))
        {
            // The id's digits select the entry in the table chosen as in LoadImage, so r:id "rId8"
            // reads entry 8, overriding any anchor set above.
            StringBuilder digits = new StringBuilder();
            for (int i = 0; i < relationshipId.Length; i++)
            {
                char character = relationshipId[i];
                if (char.IsDigit(character))
                {
                    digits.Append(character);
                }
            }
            int index = int.Parse(digits.ToString());
            string relationshipKey = string.Empty;
            foreach (string key in this.relationshipState.Keys)
            {
                if (string.IsNullOrEmpty(key))
                {
                    continue;
                }
                if (string.IsNullOrEmpty(relationshipKey) || key.ToLower().Equals(this.currentRelationship))
                {
                    relationshipKey = key;
                }
            }
            link.Target = this.relationshipState[relationshipKey][index];
        }
        // The temporary paragraph stops at </w:hyperlink>, since ReadParagraph ends at the first
        // end tag no deeper than where it started.
        Paragraph2 paragraph = this.ReadParagraph(reader, parent, false) as Paragraph2;
        if (paragraph != null)
        {
            link.ForeColor = paragraph.ForeColor;
            link.BackColor = paragraph.ak;
            foreach (RtfNode child in paragraph.Contents)
            {
                link.Content.Add(child);
            }
        }
        return link;
    }

    /// <summary>
    /// Reads a w:tbl up to its own end tag into a new Table2: table properties, grid columns and
    /// rows. It then applies the spans gathered in verticalMergeState and fills missing cell widths
    /// from the grid. Nested tables are read by their cells through ReadElement, so the
    /// &lt;/w:tbl&gt; that ends this loop is this table's own.
    /// </summary>
    private Table2 ReadTable(XmlReader reader, RtfNode parent)
    {
        string elementName = DocxLoader.GetLocalName(reader);
        if (!elementName.Equals("tbl"))
        {
            return null;
        }

        Table2 table = new Table2(parent);
        // The span map is shared with ReadTableCell and reset when a table starts.
        this.verticalMergeState.Clear();
        bool inTableProperties = false;
        bool inCellMargins = false;
        Alignment alignment = Alignment.Default2;
        while (reader.Read())
        {
            string name = DocxLoader.GetLocalName(reader);
            // Container elements toggle flags on both tags: the start tag of tblPr sets the flag
            // and its end tag clears it, so borders and cell margins are read only inside the
            // table properties.
            if (name == "tblPr")
            {
                inTableProperties = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            if (name == "tblCellMar")
            {
                inCellMargins = inTableProperties && reader.NodeType == XmlNodeType.Element;
                continue;
            }
            if (name == "tblGrid")
            {
                continue;
            }
            if (reader.NodeType == XmlNodeType.Element)
            {
                if (name == "tblBorders")
                {
                    if (inTableProperties)
                    {
                        this.ReadBorders(reader, table);
                    }
                }
                else if (name == "tblW")
                {
                    // Widths are in twentieths of a point, so w=9360 gives 468; type auto sets
                    // zero, which a later w attribute would overwrite.
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "w")
                        {
                            table.PreferredWidth = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "type" && reader.Value.Equals("auto"))
                        {
                            table.PreferredWidth = 0f;
                        }
                    }
                }
                else if (name == "tblInd")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "w")
                        {
                            table.Indent = (float)DocxLoader.ParseDouble(reader.Value);
                        }
                        else if (attribute == "type" && reader.Value.Equals("auto"))
                        {
                            table.Indent = 0f;
                        }
                    }
                }
                else if (name == "left")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "w" && inCellMargins)
                        {
                            this.doc.LeftMargin = (float)DocxLoader.ParseDouble(reader.Value);
                        }
                    }
                }
                else if (name == "right")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "w" && inCellMargins)
                        {
                            this.doc.TopMargin = (float)DocxLoader.ParseDouble(reader.Value);
                        }
                    }
                }
                else if (name == "jc")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "val")
                        {
                            continue;
                        }
                        // Table alignment is also written to doc.Alignment, and the table takes
                        // its horizontal part from it while keeping its vertical position.
                        this.doc.Alignment = DocxLoader.ParseAlignment(reader.Value);
                        table.Alignment = DocxLoader.ApplyHorizontalAlignment(table.Alignment, this.doc.Alignment);
                    }
                }
                else if (name == "tblStyle")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            // Only a TableStyle is kept; the as cast gives null for any other
                            // style type.
                            table.Style = this.doc.Content.Styles[reader.Value] as TableStyle;
                        }
                    }
                }
                else if (name == "gridCol")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "w")
                        {
                            // Grid column widths, in twentieths of a point, kept in document order
                            // for the width fill-in at the end.
                            table.ColumnValues.Add(DocxLoader.ParseLength(reader.Value));
                        }
                    }
                }
                else if (name == "tr")
                {
                    // Each row is read up to its end tag by ReadTableRow, which returns null only
                    // for an element other than tr.
                    RtfRow row = this.ReadTableRow(reader, table, alignment);
                    if (row != null)
                    {
                        table.Rows.Add(row);
                    }
                }
            }
            else if (reader.NodeType == XmlNodeType.EndElement && name.Equals(elementName))
            {
                // Unpacks each recorded span: the row span from the upper 32 bits, the column span
                // from the low 20 bits. A value of 3·2^32 + 2 gives ApplySpan(3, 2, true); cells
                // already merged into another and one-by-one spans are left alone.
                foreach (RtfCell cell in this.verticalMergeState.Keys)
                {
                    long span = this.verticalMergeState[cell];
                    if (!cell.IsMerged)
                    {
                        int rowSpan = (int)(span >> 32);
                        int columnSpan = (int)(span & 1048575L);
                        if (rowSpan > 1 || columnSpan > 1)
                        {
                            cell.ApplySpan(rowSpan, columnSpan, true);
                        }
                    }
                }
                // Grid widths go only to merge-head cells with the default merge type and no width
                // of their own, and only in the first row where such a cell is found. With a grid
                // of 100 and 200 and an unsized first row, both cells get those widths and the
                // loop stops there.
                if (table.ColumnValues.Count > 0)
                {
                    int assigned = 0;
                    for (int i = 0; i < table.Rows.Count; i++)
                    {
                        for (int j = 0; j < table.ColumnValues.Count; j++)
                        {
                            RtfCell cell = table[i, j];
                            if (cell != null && cell.IsMainMerged && cell.MergeType == default && cell.Width == 0f)
                            {
                                cell.Width = table.ColumnValues[j];
                                assigned++;
                            }
                        }
                        if (assigned > 0)
                        {
                            break;
                        }
                    }
                }
                return table;
            }
        }
        // Input ending inside the table raises FormatException.
        DocxLoader.Check(false);
        return null;
    }

    /// <summary>
    /// Reads a w:tr up to its end tag into a new RtfRow, with row height, alignment, spacing from a
    /// row-level tblPrEx, and its cells. The row is not yet in table.Rows while its cells are read;
    /// ReadTable adds it afterwards, which the vertical-merge tracking depends on.
    /// </summary>
    private RtfRow ReadTableRow(XmlReader reader, Table2 table, Alignment alignment = Alignment.Default2)
    {
        string elementName = DocxLoader.GetLocalName(reader);
        if (!elementName.Equals("tr"))
        {
            return null;
        }

        RtfRow row = new RtfRow(table.Rows);
        bool inExceptions = false;
        bool inCellMargins = false;
        while (reader.Read())
        {
            string name = DocxLoader.GetLocalName(reader);
            // tblPrEx toggles on its start and end tags, and tblCellMar counts only inside it.
            if (name == "tblPrEx")
            {
                inExceptions = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            if (name == "tblCellMar")
            {
                inCellMargins = inExceptions && reader.NodeType == XmlNodeType.Element;
                continue;
            }
            if (name == "trPr")
            {
                continue;
            }
            if (reader.NodeType == XmlNodeType.Element)
            {
                // Top and bottom margins from tblPrEx set the row's spacing, taken from w without
                // conversion.
                if (name == "top")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "w" && inCellMargins)
                        {
                            row.SpacingTop = (float)DocxLoader.ParseDouble(reader.Value);
                        }
                    }
                }
                else if (name == "bottom")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "w" && inCellMargins)
                        {
                            row.SpacingBottom = (float)DocxLoader.ParseDouble(reader.Value);
                        }
                    }
                }
                else if (name == "trHeight")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            // Height is in twentieths of a point, so 360 gives 18.
                            row.Height = DocxLoader.ParseLength(reader.Value);
                        }
                    }
                }
                else if (name == "jc")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "val")
                        {
                            continue;
                        }
                        // As for tables, the alignment is written to doc.Alignment, and the row
                        // takes the new horizontal part while keeping its vertical position.
                        this.doc.Alignment = DocxLoader.ParseAlignment(reader.Value);
                        ((AlignedItem)row).Alignment = DocxLoader.ApplyHorizontalAlignment(((AlignedItem)row).Alignment, this.doc.Alignment);
                    }
                }
                else if (name == "tc")
                {
                    RtfCell cell = this.ReadTableCell(reader, row);
                    if (cell != null)
                    {
                        row.Cells.Add(cell);
                    }
                }
            }
            else if (reader.NodeType == XmlNodeType.EndElement && name.Equals(elementName))
            {
                return row;
            }
        }
        DocxLoader.Check(false);
        return null;
    }

    /// <summary>
    /// Reads a w:tc up to its end tag into a new RtfCell: width, borders, margins, spans, vertical
    /// alignment and shading, then its content through ReadElement. Span information goes into
    /// verticalMergeState for ReadTable to apply once the whole table is known.
    /// </summary>
    private RtfCell ReadTableCell(XmlReader reader, RtfRow row)
    {
        string elementName = DocxLoader.GetLocalName(reader);
        if (!elementName.Equals("tc"))
        {
            return null;
        }

        RtfCell cell = new RtfCell(row.Cells);
        bool inCellProperties = false;
        while (reader.Read())
        {
            string name = DocxLoader.GetLocalName(reader);
            // tcPr toggles the properties flag on its start and end tags; borders, margins and
            // width are taken only while it is set.
            if (name == "tcPr" || name == "tblGrid")
            {
                inCellProperties = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            if (name == "tblCellMar")
            {
                continue;
            }
            if (reader.NodeType == XmlNodeType.Element)
            {
                if (name == "tcBorders")
                {
                    if (inCellProperties)
                    {
                        this.ReadBorders(reader, cell);
                    }
                }
                else if (name == "tcMar")
                {
                    if (inCellProperties)
                    {
                        this.ReadCellMargins(reader, cell);
                    }
                }
                else if (name == "tcW")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "w")
                        {
                            if (inCellProperties)
                            {
                                // Width is in twentieths of a point, so 2880 gives 144.
                                cell.Width = DocxLoader.ParseLength(reader.Value);
                            }
                        }
                        else if (attribute == "type" && reader.Value.Equals("auto"))
                        {
                            cell.Width = 0f;
                        }
                    }
                }
                else if (name == "gridSpan")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "val")
                        {
                            continue;
                        }
                        // A column span n is recorded as one row by n columns, 2^32 + n.
                        // Dictionary.Add throws if the cell already has an entry, so gridSpan is
                        // expected before vMerge, which is the order tcPr uses.
                        int columnSpan = DocxLoader.ParseInt(reader.Value);
                        if (columnSpan > 0)
                        {
                            this.verticalMergeState.Add(cell, 4294967296L + columnSpan);
                        }
                    }
                }
                else if (name == "vMerge")
                {
                    // A vMerge with val restart opens a one-row merge, unless gridSpan already
                    // recorded the cell, whose column span is then kept. Any other vMerge,
                    // including one with no val, extends an open merge instead.
                    bool restart = false;
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val")
                        {
                            restart = reader.Value.Equals("restart");
                        }
                    }
                    if (restart)
                    {
                        if (!this.verticalMergeState.ContainsKey(cell))
                        {
                            this.verticalMergeState.Add(cell, 4294967297L);
                        }
                    }
                    else
                    {
                        // The merge extended is the first entry whose rows end just above this
                        // row; table.Rows.Count equals this row's index because the row is added
                        // after it is read. A merge starting in row 2 with a span of 1 matches row
                        // 3 and grows to 2 rows, keeping its column span.
                        foreach (KeyValuePair<RtfCell, long> mergeEntry in this.verticalMergeState)
                        {
                            int rowIndex = mergeEntry.Key.Row.Index;
                            long span = mergeEntry.Value;
                            int rowSpan = (int)(span >> 32);
                            if (rowIndex + rowSpan != cell.Table.Rows.Count)
                            {
                                continue;
                            }
                            int columnSpan = (int)(span & 1048575L);
                            this.verticalMergeState[mergeEntry.Key] = ((rowSpan + 1L) << 32) + columnSpan;
                            // Leaving right after the write means the enumerator is not advanced
                            // over the dictionary it has just changed.
                            break;
                        }
                    }
                }
                else if (name == "vAlign")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "val")
                        {
                            continue;
                        }
                        // Vertical alignment keeps the cell's horizontal position: TopRight with
                        // center becomes MiddleRight, and with bottom BottomRight. top and other
                        // values leave the alignment unchanged.
                        string verticalAlignment = reader.Value.Trim().ToLower();
                        ContentAlignment current = ((AlignedItem)cell).Alignment;
                        bool isCenter = current == ContentAlignment.TopCenter || current == ContentAlignment.MiddleCenter || current == ContentAlignment.BottomCenter;
                        bool isRight = current == ContentAlignment.TopRight || current == ContentAlignment.MiddleRight || current == ContentAlignment.BottomRight;
                        if (verticalAlignment == "center")
                        {
                            ((AlignedItem)cell).Alignment = (isCenter ? ContentAlignment.MiddleCenter : (isRight ? ContentAlignment.MiddleRight : ContentAlignment.MiddleLeft));
                        }
                        else if (verticalAlignment == "bottom")
                        {
                            ((AlignedItem)cell).Alignment = (isCenter ? ContentAlignment.BottomCenter : (isRight ? ContentAlignment.BottomRight : ContentAlignment.BottomLeft));
                        }
                    }
                }
                else if (name == "shd")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "fill")
                        {
                            cell.BackgroundColor = DocxLoader.ParseHexColor(reader.Value, 255);
                        }
                    }
                }
                else if (name == "hyperlink" || name == "tbl" || name == "pict" || name == "bookmarkStart" || name == "bookmarkEnd" || name == "p" || name == "r")
                {
                    RtfNode node = this.ReadElement(reader, cell);
                    cell.Paragraphs.Add(node);
                }
            }
            else if (reader.NodeType == XmlNodeType.EndElement && name.Equals(elementName))
            {
                return cell;
            }
        }
        DocxLoader.Check(false);
        return null;
    }

    /// <summary>
    /// Dispatches on the local name, with the w prefix removed, to the matching reader, most of
    /// which consume their element up to its end tag. Bookmark markers are built here; any other
    /// element gives null and is left for the caller's loop to walk through.
    /// </summary>
    private RtfNode ReadElement(XmlReader reader, RtfNode parent)
    {
        string name = DocxLoader.GetLocalName(reader);
        if (name == "p")
        {
            return this.ReadParagraph(reader, parent, false);
        }
        else if (name == "pict")
        {
            return this.ReadVmlPicture(reader, parent, false);
        }
        else if (name == "hyperlink")
        {
            return this.ReadHyperlink(reader, parent);
        }
        else if (name == "r")
        {
            return this.ReadRun(reader, parent);
        }
        else if (name == "tbl")
        {
            return this.ReadTable(reader, parent);
        }
        else if (name == "drawing")
        {
            return this.ReadDrawing(reader, parent);
        }
        else if (name == "bookmarkStart")
        {
            BookmarkStart bookmarkStart = new BookmarkStart(parent);
            while (reader.MoveToNextAttribute())
            {
                string attribute = DocxLoader.GetLocalName(reader);
                if (attribute == "id")
                {
                    bookmarkStart.Id = DocxLoader.ParseInt(reader.Value);
                }
                else if (attribute == "name")
                {
                    bookmarkStart.Name = reader.Value;
                    // Named starts are pushed so an unmatched end can still be given the most
                    // recent name.
                    this.bookmarkNameState.Push(bookmarkStart.Name);
                }
            }
            return bookmarkStart;
        }
        else if (name == "bookmarkEnd")
        {
            BookmarkEnd bookmarkEnd = new BookmarkEnd(parent);
            while (reader.MoveToNextAttribute())
            {
                if (DocxLoader.GetLocalName(reader) == "id")
                {
                    bookmarkEnd.Id = DocxLoader.ParseInt(reader.Value);
                }
            }
            // The matching start is searched in the paragraph's contents, then in the paragraph's
            // parent when that is a collection or a section. The name stack is popped on every
            // end, matched or not, so pushes and pops stay paired for nested bookmarks; the popped
            // name is used only when no start with the same id was found.
            BookmarkStart matchingStart = null;
            if (parent is Paragraph2)
            {
                matchingStart = this.FindBookmarkStart(((Paragraph2)parent).Contents, bookmarkEnd.Id);
                if (matchingStart == null)
                {
                    parent = ((RtfNode)parent).Parent;
                }
            }
            if (matchingStart == null)
            {
                RtfObjectCollection collection = (object)parent as RtfObjectCollection;
                if (collection != null)
                {
                    matchingStart = this.FindBookmarkStart(collection, bookmarkEnd.Id);
                }
            }
            if (matchingStart == null && parent is SectionProperties)
            {
                matchingStart = this.FindBookmarkStart(((SectionProperties)parent).Paragraphs, bookmarkEnd.Id);
            }
            string bookmarkName = (this.bookmarkNameState.Count > 0 ? this.bookmarkNameState.Pop() : string.Empty);
            if (matchingStart != null)
            {
                bookmarkEnd.Name = matchingStart.Name;
            }
            else
            {
                bookmarkEnd.Name = bookmarkName;
            }
            return bookmarkEnd;
        }
        return null;
    }

    /// <summary>
    /// Returns the first BookmarkStart with the given id among the items of collection and, one
    /// level down, the children of items that are IRtfContent; deeper levels are not searched, and
    /// a null collection gives null.
    /// </summary>
    private BookmarkStart FindBookmarkStart(RtfObjectCollection collection, int id)
    {
        if (collection == null)
        {
            return null;
        }
        foreach (object item in collection)
        {
            BookmarkStart bookmarkStart = item as BookmarkStart;
            if (bookmarkStart != null && bookmarkStart.Id == id)
            {
                return bookmarkStart;
            }
            IRtfContent content = item as IRtfContent;
            if (content == null)
            {
                continue;
            }
            foreach (object child in content)
            {
                BookmarkStart childStart = child as BookmarkStart;
                if (childStart != null && childStart.Id == id)
                {
                    return childStart;
                }
            }
        }
        return null;
    }

    /// <summary>
    /// Reads w:sectPr up to its end tag into section: page size and margins in twentieths of a
    /// point, page borders, break type, columns, and header and footer references. Header and
    /// footer parts are read on the spot through a separate XmlReader, so this reader's position is
    /// unaffected.
    /// </summary>
    private void ReadSectionProperties(XmlReader reader, SectionProperties section)
    {
        int depth = reader.Depth;
        int columnCount = 0;
        while (reader.Read())
        {
            string name = DocxLoader.GetLocalName(reader);
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                if (name == "pgSz")
                {
                    double width = 0d;
                    double height = 0d;
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "w")
                        {
                            width = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "h")
                        {
                            height = DocxLoader.ParseLength(reader.Value);
                        }
                    }
                    // A page of 12240 by 15840 becomes 612 by 792 points.
                    section.PageSize = new SizeF((float)width, (float)height);
                }
                else if (name == "pgMar")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "top")
                        {
                            section.TopMargin = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "right")
                        {
                            section.RightMargin = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "bottom")
                        {
                            section.BottomMargin = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "left")
                        {
                            section.LeftMargin = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "header")
                        {
                            section.HeaderDistance = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "footer")
                        {
                            section.FooterDistance = DocxLoader.ParseLength(reader.Value);
                        }
                    }
                }
                else if (name == "pgBorders")
                {
                    // Page borders use ReadBorders with the section as the target.
                    this.ReadBorders(reader, section);
                }
                else if (name == "type")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "val")
                        {
                            continue;
                        }
                        // Only evenPage, continuous and oddPage change the break type; other
                        // values leave it as it was.
                        string sectionType = reader.Value;
                        if (sectionType == "evenPage")
                        {
                            section.BreakType = RtfBorderSide.EvenPage;
                        }
                        else if (sectionType == "continuous")
                        {
                            section.BreakType = RtfBorderSide.Continuous;
                        }
                        else if (sectionType == "oddPage")
                        {
                            section.BreakType = RtfBorderSide.OddPage;
                        }
                    }
                }
                else if (name == "cols")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "num")
                        {
                            // num comes from the cols attributes, which are read before any col
                            // child; zero or absent means no padding at the end.
                            columnCount = DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "space")
                        {
                            section.ColumnSpacing = DocxLoader.ParseLength(reader.Value);
                        }
                    }
                }
                else if (name == "col")
                {
                    RtfColumn column = new RtfColumn();
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "w")
                        {
                            column.StoredWidth = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "space")
                        {
                            column.Space = DocxLoader.ParseLength(reader.Value);
                        }
                    }
                    // A col beyond the count that num declared raises FormatException.
                    DocxLoader.Check(section.Columns.Count < columnCount);
                    section.Columns.Add(column);
                }
                else if (name == "headerReference" || name == "footerReference")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        // The r:id attribute names the part, and the kind passed along is "hdr" or
                        // "ftr".
                        if (DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "r" }) == "id")
                        {
                            this.ReadHeaderFooterPart(section, reader.Value, (name == "headerReference" ? "hdr" : "ftr"));
                        }
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement && reader.Depth <= depth)
            {
                // At the end tag the column list is padded with default columns up to num, so
                // num=2 with no col entries gives two default columns.
                while (section.Columns.Count < columnCount)
                {
                    section.Columns.Add(new RtfColumn());
                }
                return;
            }
        }
    }

    /// <summary>
    /// Reads a w:sdt up to its end tag into a SectionBreak under section. sdtPr, sdtEndPr,
    /// sdtContent and docPartObj toggle flags on their start and end tags. Run properties, id and
    /// doc-part values are read from the properties, breaks become break nodes, and other elements
    /// go through ReadElement.
    /// </summary>
    private SectionBreak ReadStructuredDocumentTag(XmlReader reader, SectionProperties section)
    {
        SectionBreak tag = new SectionBreak(section);
        int depth = reader.Depth;
        bool inPartObject = false;
        bool inContent = false;
        bool inEndProperties = false;
        bool inProperties = false;
        while (reader.Read())
        {
            string name = DocxLoader.GetLocalName(reader);
            if (name == "sdtPr")
            {
                inProperties = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            if (name == "sdtEndPr")
            {
                inEndProperties = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            if (name == "sdtContent")
            {
                inContent = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            if (name == "docPartObj")
            {
                inPartObject = inProperties && reader.NodeType == XmlNodeType.Element;
                continue;
            }
            if (reader.NodeType == XmlNodeType.Element)
            {
                if (name == "rPr")
                {
                    if (inProperties)
                    {
                        this.ReadRunProperties(reader, tag.RunProperties);
                    }
                    else if (inEndProperties)
                    {
                        this.ReadRunProperties(reader, tag.EndRunProperties);
                    }
                }
                else if (name == "id")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "val")
                        {
                            continue;
                        }
                        int id;
                        // The id is taken only from the properties and only when it parses as an
                        // int; a malformed id is ignored.
                        if (inProperties && int.TryParse(reader.Value, out id))
                        {
                            tag.Id = id;
                        }
                    }
                }
                else if (name == "docPartGallery")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && inProperties & inPartObject)
                        {
                            tag.DocPartGallery = reader.Value;
                        }
                    }
                }
                else if (name == "docPartUnique")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) == "val" && inProperties & inPartObject)
                        {
                            tag.DocPartUnique = reader.Value;
                        }
                    }
                }
                else if (name == "br")
                {
                    // A br with type page gives a PageBreak, column a ColumnBreak, and any other
                    // type or none a TextWrapBreak.
                    BreakNode breakNode = null;
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "type")
                        {
                            continue;
                        }
                        if (reader.Value == "page")
                        {
                            breakNode = new PageBreak((RtfNode)section);
                        }
                        else if (reader.Value == "column")
                        {
                            breakNode = new ColumnBreak((RtfNode)section);
                        }
                        else
                        {
                            breakNode = new TextWrapBreak((RtfNode)section);
                        }
                    }
                    if (breakNode == null)
                    {
                        breakNode = new TextWrapBreak((RtfNode)section);
                    }
                    tag.Add(breakNode);
                }
                else
                {
                    RtfNode node = this.ReadElement(reader, tag);
                    // Content outside sdtContent is dropped, and so is anything read after the
                    // tag's Toc field has reached its End state.
                    if (node == null || !inContent || tag.Toc != null && ((FieldBase)tag.Toc).Owner == FieldCharKind.End)
                    {
                        continue;
                    }
                    tag.Add(node);
                }
            }
            else if (reader.NodeType == XmlNodeType.EndElement && reader.Depth <= depth)
            {
                return tag;
            }
        }
        return tag;
    }

    /// <summary>
    /// Reads w:body up to its end tag into section, creating one under CurrentSectionBody when none
    /// is given. When ReadParagraph reports a section break with a new SectionProperties, that
    /// section is added to CurrentSectionBody and receives what follows. The body-level sectPr
    /// fills the section that is current when it is reached.
    /// </summary>
    private SectionProperties ReadBody(XmlReader reader, SectionProperties section = null)
    {
        int depth = reader.Depth;
        if (section == null)
        {
            section = new SectionProperties();
            ((RtfNode)section).Parent = this.doc.CurrentSectionBody;
        }
        while (reader.Read())
        {
            string name = DocxLoader.GetLocalName(reader);
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                if (name == "body")
                {
                    // Any body element found here must sit at depth two, otherwise
                    // FormatException.
                    DocxLoader.Check(reader.Depth == 2);
                }
                else if (name == "sectPr")
                {
                    this.ReadSectionProperties(reader, section);
                }
                else if (name == "sdt")
                {
                    // Body-level structured document tags become SectionBreak nodes in the current
                    // section.
                    SectionBreak tag = this.ReadStructuredDocumentTag(reader, section);
                    if (tag != null)
                    {
                        section.Add(tag);
                    }
                }
                else if (name == "br")
                {
                    // Breaks map as in ReadStructuredDocumentTag: page, column, and a
                    // TextWrapBreak for anything else.
                    BreakNode breakNode = null;
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalName(reader) != "type")
                        {
                            continue;
                        }
                        if (reader.Value == "page")
                        {
                            breakNode = new PageBreak((RtfNode)section);
                        }
                        else if (reader.Value == "column")
                        {
                            breakNode = new ColumnBreak((RtfNode)section);
                        }
                        else
                        {
                            breakNode = new TextWrapBreak((RtfNode)section);
                        }
                    }
                    if (breakNode == null)
                    {
                        breakNode = new TextWrapBreak((RtfNode)section);
                    }
                    section.Add(breakNode);
                }
                else
                {
                    // ReadElement gives a SectionProperties only through ReadParagraph when a pPr
                    // held a section break. GroupNode results join the current section, and
                    // anything else is dropped.
                    RtfNode node = this.ReadElement(reader, section);
                    if (node is SectionProperties)
                    {
                        this.doc.CurrentSectionBody.Paragraphs.Add(node);
                        section = (SectionProperties)node;
                    }
                    else if (node is GroupNode)
                    {
                        section.Paragraphs.Add(node);
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement && reader.Depth <= depth)
            {
                return section;
            }
        }
        return section;
    }

    /// <summary>
    /// Moves the reader to the end tag of the current element; an empty element is left as it is
    /// since it has no end tag. The caller's next Read moves past it either way.
    /// </summary>
    private void SkipElement(XmlReader reader)
    {
        if (reader.IsEmptyElement)
        {
            return;
        }
        int depth = reader.Depth;
        while (reader.Read())
        {
            if (reader.NodeType == XmlNodeType.EndElement && reader.Depth <= depth)
            {
                return;
            }
        }
    }

    /// <summary>
    /// Embedded objects are read as VML pictures with isObject set.
    /// </summary>
    private RtfNode ReadObject(XmlReader reader, RtfNode parent)
    {
        return this.ReadVmlPicture(reader, parent, true);
    }

    /// <summary>
    /// Reads a VML w:pict or w:object up to its end tag into a DrawingNode. A v:group sets id,
    /// name, position and size; v:shapetype sets defaults for the shapes that follow; each shape,
    /// line, rect or oval adds a WordShape with geometry, colours, path, image or text-box content.
    /// When exactly one shape holding a picture results, the picture alone is returned, sized from
    /// its shape.
    /// </summary>
    private RtfNode ReadVmlPicture(XmlReader reader, RtfNode parent, bool isObject = false)
    {
        int depth = reader.Depth;
        DrawingNode drawing = new DrawingNode(parent);
        bool inFormulas = false;
        bool inHandles = false;
        bool inTextBoxContent = false;
        // kind, filled and stroked come from the last shapetype read and seed each shape created
        // afterwards.
        ShapeKind kind = ShapeKind.NotPrimitive;
        bool filled = false;
        bool stroked = true;
        WordShape shape = null;
        while (reader.Read())
        {
            // formulas, handles and txbxContent toggle flags on their start and end tags;
            // txbxContent admits paragraphs into a text box.
            string groupName = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "v", "w" });
            if (groupName == "formulas")
            {
                inFormulas = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            else if (groupName == "handles")
            {
                inHandles = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            else if (groupName == "txbxContent")
            {
                inTextBoxContent = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            // Nested end tags are ignored; the element's own end tag finishes it.
            if (reader.NodeType == XmlNodeType.EndElement)
            {
                if (reader.Depth > depth)
                {
                    continue;
                }
                if (drawing.Shapes.Count == 1 && drawing.Shapes[0].Picture != null)
                {
                    Picture2 picture = drawing.Shapes[0].Picture;
                    picture.Width = drawing.Shapes[0].Width;
                    picture.Height = drawing.Shapes[0].Height;
                    return picture;
                }
                return drawing;
            }
            if (reader.NodeType != XmlNodeType.Element)
            {
                continue;
            }
            string name = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "v", "o", "w" });
            if (name == "group")
            {
                while (reader.MoveToNextAttribute())
                {
                    string attribute = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "o" });
                    if (attribute == "id")
                    {
                        // VML ids such as "_x0000_s1026" carry a number after the eighth
                        // character: with twelve characters it is read as hex, "1026" giving 4134,
                        // otherwise as decimal. Ids that are shorter or lack the "_x" prefix
                        // become the drawing's name instead.
                        if (!reader.Value.ToLower().StartsWith("_x") || reader.Value.Length <= 8)
                        {
                            drawing.Name = reader.Value;
                        }
                        else if (reader.Value.Length == 12)
                        {
                            drawing.Id = DocxLoader.ParseIntBase(reader.Value.Substring(8), 16);
                        }
                        else
                        {
                            drawing.Id = DocxLoader.ParseInt(reader.Value.Substring(8));
                        }
                    }
                    else if (attribute == "spid")
                    {
                        if (!reader.Value.ToLower().StartsWith("_x") || reader.Value.Length <= 8)
                        {
                            continue;
                        }
                        if (reader.Value.Length == 12)
                        {
                            drawing.Id = DocxLoader.ParseIntBase(reader.Value.Substring(8), 16);
                        }
                        else
                        {
                            drawing.Id = DocxLoader.ParseInt(reader.Value.Substring(8));
                        }
                    }
                    else if (attribute == "style")
                    {
                        // style is a CSS-like list, split into declarations on ';' and into name
                        // and value on ':'. width and height are added to the Left and Top read so
                        // far, so "margin-left:10pt;width:50pt" gives Left 10 and Right 60, while
                        // the reverse order measures from the earlier Left.
                        string[] declarations = reader.Value.Split(';');
                        for (int i = 0; i < declarations.Length; i++)
                        {
                            string[] pair = declarations[i].Split(':');
                            if (pair.Length < 2)
                            {
                                continue;
                            }
                            string property = pair[0].Trim().ToLower();
                            if (property == "margin-left")
                            {
                                drawing.Left = DocxLoader.ParseLength(pair[1]);
                            }
                            else if (property == "margin-top")
                            {
                                drawing.Top = DocxLoader.ParseLength(pair[1]);
                            }
                            else if (property == "width")
                            {
                                drawing.Right = drawing.Left + DocxLoader.ParseLength(pair[1]);
                            }
                            else if (property == "height")
                            {
                                drawing.Bottom = drawing.Top + DocxLoader.ParseLength(pair[1]);
                            }
                            else if (property == "mso-position-horizontal-relative")
                            {
                                // Horizontal anchors margin, page and paragraph map directly; any
                                // other value gives Column.
                                string relative = pair[1].Trim().ToLower();
                                if (relative == "margin")
                                {
                                    drawing.PositionRelH = RelativePosition.Margin;
                                }
                                else if (relative == "page")
                                {
                                    drawing.PositionRelH = RelativePosition.Page;
                                }
                                else if (relative == "paragraph")
                                {
                                    drawing.PositionRelH = RelativePosition.Paragraph;
                                }
                                else
                                {
                                    drawing.PositionRelH = RelativePosition.Column;
                                }
                            }
                            else if (property == "mso-position-vertical-relative")
                            {
                                // Vertical anchors column, margin and page map directly; any other
                                // value gives Paragraph.
                                string relative = pair[1].Trim().ToLower();
                                if (relative == "column")
                                {
                                    drawing.PositionRelV = RelativePosition.Column;
                                }
                                else if (relative == "margin")
                                {
                                    drawing.PositionRelV = RelativePosition.Margin;
                                }
                                else if (relative == "page")
                                {
                                    drawing.PositionRelV = RelativePosition.Page;
                                }
                                else
                                {
                                    drawing.PositionRelV = RelativePosition.Paragraph;
                                }
                            }
                        }
                    }
                }
            }
            else if (name == "shapetype")
            {
                while (reader.MoveToNextAttribute())
                {
                    string attribute = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "o" });
                    if (attribute == "id")
                    {
                        // A shapetype id such as "_x0000_t202" yields 202 from the ninth character
                        // on; an spt attribute sets the kind directly.
                        if (reader.Value.ToLower().StartsWith("_x") && reader.Value.Length > 8)
                        {
                            kind = (ShapeKind)DocxLoader.ParseInt(reader.Value.Substring(8));
                        }
                    }
                    else if (attribute == "spt")
                    {
                        kind = (ShapeKind)DocxLoader.ParseInt(reader.Value);
                    }
                    else if (attribute == "filled")
                    {
                        // VML booleans are "t" for true; other values, "true" included, read as
                        // false.
                        filled = reader.Value.ToLower().Equals("t");
                    }
                    else if (attribute == "stroked")
                    {
                        stroked = reader.Value.ToLower().Equals("t");
                    }
                }
            }
            else if (name == "shape" || name == "line" || name == "rect" || name == "oval")
            {
                // line, rect and oval elements fix the kind whatever the shapetype said; a plain
                // shape keeps the shapetype's kind.
                if (name.Equals("line") && kind != ShapeKind.Line)
                {
                    kind = ShapeKind.Line;
                }
                else if (name.Equals("rect") && kind != ShapeKind.Rectangle)
                {
                    kind = ShapeKind.Rectangle;
                }
                else if (name.Equals("oval") && kind != ShapeKind.Ellipse)
                {
                    kind = ShapeKind.Ellipse;
                }
                shape = new WordShape((RtfNode)drawing, kind);
                shape.Filled = filled;
                // A shapetype with stroked false gives the shape a transparent line.
                if (!stroked)
                {
                    shape.LineColor = Color.FromArgb(0, 255, 255, 255);
                }
                drawing.Shapes.Add(shape);
                while (reader.MoveToNextAttribute())
                {
                    // Shape attributes are matched by qualified name, so only unprefixed names
                    // reach the branches below.
                    string attribute = reader.Name;
                    if (attribute == "id")
                    {
                        if (!reader.Value.ToLower().StartsWith("_x") || reader.Value.Length <= 8)
                        {
                            continue;
                        }
                        if (reader.Value.Length == 12)
                        {
                            shape.Index = DocxLoader.ParseIntBase(reader.Value.Substring(8), 16);
                        }
                        else
                        {
                            shape.Index = DocxLoader.ParseInt(reader.Value.Substring(8));
                        }
                    }
                    else if (attribute == "spid")
                    {
                        if (!reader.Value.ToLower().StartsWith("_x") || reader.Value.Length <= 8)
                        {
                            continue;
                        }
                        if (reader.Value.Length == 12)
                        {
                            drawing.Id = DocxLoader.ParseIntBase(reader.Value.Substring(8), 16);
                        }
                        else
                        {
                            drawing.Id = DocxLoader.ParseInt(reader.Value.Substring(8));
                        }
                    }
                    else if (attribute == "type")
                    {
                        // type is a reference such as "#_x0000_t202"; the number after the ninth
                        // character, 202, becomes the shape type.
                        shape.ShapeType = (ShapeKind)DocxLoader.ParseInt(reader.Value.Substring(9));
                    }
                    else if (attribute == "style")
                    {
                        string[] declarations = reader.Value.Split(';');
                        for (int i = 0; i < declarations.Length; i++)
                        {
                            string[] pair = declarations[i].Split(':');
                            if (pair.Length < 2)
                            {
                                continue;
                            }
                            string property = pair[0].Trim().ToLower();
                            if (property == "left" || property == "margin-left")
                            {
                                shape.Left = DocxLoader.ParseLength(pair[1]);
                            }
                            else if (property == "top" || property == "margin-top")
                            {
                                shape.Top = DocxLoader.ParseLength(pair[1]);
                            }
                            else if (property == "rotation")
                            {
                                shape.Rotation = (float)(DocxLoader.ParseDouble(pair[1]) * 187746.796875 / 180d * Math.PI);
                            }
                            else if (property == "width")
                            {
                                shape.Width = DocxLoader.ParseLength(pair[1]);
                            }
                            else if (property == "height")
                            {
                                shape.Height = DocxLoader.ParseLength(pair[1]);
                            }
                            else if (property == "flip")
                            {
                                // flip lists the mirrored axes, so "x y" sets both the horizontal
                                // and the vertical flip.
                                string flip = pair[1].Trim().ToLower();
                                if (flip.Contains("x"))
                                {
                                    shape.FlipH = true;
                                }
                                if (flip.Contains("y"))
                                {
                                    shape.FlipV = true;
                                }
                            }
                            else if (property == "mso-wrap-style")
                            {
                                // The wrapping style sets Reversed: none clears it, square and
                                // other values set it, and tight sets it only when FitShapeToText
                                // is false at the moment this declaration is read.
                                string wrapStyle = pair[1].Trim().ToLower();
                                if (wrapStyle == "none")
                                {
                                    shape.Reversed = false;
                                }
                                else if (wrapStyle == "tight")
                                {
                                    shape.Reversed = !shape.FitShapeToText;
                                }
                                else
                                {
                                    shape.Reversed = true;
                                }
                            }
                            else if (property == "visibility")
                            {
                                shape.Hidden = pair[1].Trim().ToLower().Equals("hidden");
                            }
                        }
                    }
                    else if (attribute == "from")
                    {
                        // from and to are "x,y" pairs for a line's end points, each converted by
                        // ParseLength; a pair that doesn't split into exactly two parts is
                        // ignored.
                        string[] coordinates = reader.Value.Split(',');
                        if (coordinates.Length == 2)
                        {
                            shape.Left = DocxLoader.ParseLength(coordinates[0]);
                            shape.Top = DocxLoader.ParseLength(coordinates[1]);
                        }
                    }
                    else if (attribute == "to")
                    {
                        string[] coordinates = reader.Value.Split(',');
                        if (coordinates.Length == 2)
                        {
                            shape.Right = DocxLoader.ParseLength(coordinates[0]);
                            shape.Bottom = DocxLoader.ParseLength(coordinates[1]);
                        }
                    }
                    else if (attribute == "path")
                    {
                        // The path string is parsed into segment codes and vertices. Digits
                        // accumulate, and every other character first pushes the number gathered
                        // so far, or 0 if none. Once two numbers per point of the current command
                        // are stacked, they are popped into points. The letters m, l, c, x and e
                        // append their codes, and a run of l or c points is closed by its count
                        // when the next command letter arrives.
                        shape.ShapeType = ShapeKind.Freeform;
                        int pointsPerCommand = 0;
                        int lineCount = -1;
                        int curveCount = -1;
                        Stack<int> numbers = new Stack<int>();
                        List<PointF> points = new List<PointF>();
                        List<int> commands = new List<int>();
                        StringBuilder digits = new StringBuilder();
                        string path = reader.Value.Trim();
                        for (int i = 0; i < path.Length; i++)
                        {
                            char character = path[i];
                            if (char.IsDigit(character))
                            {
                                digits.Append(character);
                                continue;
                            }
                            int number;
                            if (!int.TryParse(digits.ToString(), out number))
                            {
                                number = 0;
                            }
                            digits.Remove(0, digits.Length);
                            numbers.Push(number);
                            // For "m0,0l100,0e" this gives the points (0,0) and (100,0) and the
                            // codes 16384, 44032, 1, 44032, 32768: m adds 16384, l adds 44032, and
                            // at e the one gathered line point is written as 1 followed by 44032
                            // before e adds 32768.
                            if (pointsPerCommand > 0 && numbers.Count == 2 * pointsPerCommand)
                            {
                                if (lineCount >= 0)
                                {
                                    lineCount += pointsPerCommand;
                                }
                                else if (curveCount >= 0)
                                {
                                    // Curves count one per three points, and the count is written
                                    // combined with 8192, so two curve triples give 8194.
                                    curveCount += pointsPerCommand / 3;
                                }
                                List<PointF> segmentPoints = new List<PointF>();
                                for (int j = 0; j < pointsPerCommand; j++)
                                {
                                    int y = numbers.Pop();
                                    int x = numbers.Pop();
                                    // Points are popped last-first and inserted at the front,
                                    // which restores their written order.
                                    segmentPoints.Insert(0, new PointF((float)x, (float)y));
                                }
                                points.AddRange(segmentPoints);
                            }
                            if (character == ',')
                            {
                                continue;
                            }
                            if (lineCount > 0)
                            {
                                commands.Add(lineCount);
                                commands.Add(44032);
                                lineCount = -1;
                            }
                            else if (curveCount > 0)
                            {
                                commands.Add(8192 | curveCount);
                                commands.Add(44032);
                                curveCount = -1;
                            }
                            if (character == 'm')
                            {
                                commands.Add(16384);
                                pointsPerCommand = 1;
                                // m discards numbers left on the stack, so a move starts its point
                                // fresh.
                                numbers.Clear();
                            }
                            else if (character == 'x')
                            {
                                commands.Add(24577);
                                pointsPerCommand = 0;
                            }
                            else if (character == 'e')
                            {
                                commands.Add(32768);
                                pointsPerCommand = 0;
                            }
                            else if (character == 'l')
                            {
                                commands.Add(44032);
                                lineCount = 0;
                                pointsPerCommand = 1;
                            }
                            else if (character == 'c')
                            {
                                commands.Add(44288);
                                curveCount = 0;
                                pointsPerCommand = 3;
                            }
                        }
                        // Vertices are truncated to ints in an n-by-2 array of x and y.
                        int count = points.Count;
                        shape.SegmentInfo = commands.ToArray();
                        shape.Vertices = new int[count, 2];
                        for (int i = 0; i < count; i++)
                        {
                            shape.Vertices[i, 0] = (int)points[i].X;
                            shape.Vertices[i, 1] = (int)points[i].Y;
                        }
                    }
                    else if (attribute == "filled")
                    {
                        shape.FillOk = reader.Value.ToLower().Equals("t");
                    }
                    else if (attribute == "fillcolor")
                    {
                        shape.FillColor = DocxLoader.ParseNamedColor(reader.Value);
                    }
                    else if (attribute == "strokecolor")
                    {
                        shape.LineColor = DocxLoader.ParseNamedColor(reader.Value);
                    }
                    else if (attribute == "strokeweight")
                    {
                        // The stroke weight in points is scaled by 12700 and rounded: "1pt" gives
                        // 12700 and "0.75pt" 9525.
                        shape.LineWidth = (int)Math.Round((double)(DocxLoader.ParseLength(reader.Value) * 12700f));
                    }
                }
            }
            else if (name == "imagedata")
            {
                // imagedata names an image relationship by r:id. The image is loaded through
                // LoadImage and becomes the current shape's picture, with the title as its
                // description; without an id or an image nothing is attached.
                string relationshipId = string.Empty;
                string title = string.Empty;
                while (reader.MoveToNextAttribute())
                {
                    string attribute = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "r", "o" });
                    if (attribute == "id")
                    {
                        relationshipId = reader.Value;
                    }
                    else if (attribute == "title")
                    {
                        title = reader.Value;
                    }
                }
                if (string.IsNullOrEmpty(relationshipId))
                {
                    continue;
                }
                Image image = this.LoadImage(relationshipId);
                if (image == null)
                {
                    continue;
                }
                Picture2 picture = new Picture2(parent, image);
                picture.Description = title;
                shape.Picture = picture;
            }
            else if (name == "wrap")
            {
                while (reader.MoveToNextAttribute())
                {
                    if (DocxLoader.GetLocalName(reader) == "type" && shape != null)
                    {
                        // A wrap type is mapped by ParseWrapType, unknown values giving Inline.
                        shape.Element.Fill = DocxLoader.ParseWrapType(reader.Value);
                    }
                }
            }
            else if (name == "textbox")
            {
                while (reader.MoveToNextAttribute())
                {
                    string attribute = reader.Name;
                    if (attribute == "style")
                    {
                        string[] declarations = reader.Value.Split(';');
                        for (int i = 0; i < declarations.Length; i++)
                        {
                            string[] pair = declarations[i].Split(':');
                            string property = pair[0];
                            // mso-fit-shape-to-text with no value counts as true; otherwise only
                            // "t" does.
                            if (property == "mso-fit-shape-to-text")
                            {
                                shape.FitShapeToText = (pair.Length < 2 ? true : pair[1].Equals("t"));
                            }
                            else if (property == "layout-flow")
                            {
                                // vertical-ideographic gives Vertical, any other flow containing
                                // "vertical" gives Vertical270, and mso-layout-flow-alt
                                // bottom-to-top also gives Vertical270.
                                if (pair.Length > 1)
                                {
                                    if (pair[1].Equals("vertical-ideographic"))
                                    {
                                        shape.TextFlow = RtfTextDirection.Vertical;
                                    }
                                    else if (pair[1].Contains("vertical"))
                                    {
                                        shape.TextFlow = RtfTextDirection.Vertical270;
                                    }
                                }
                            }
                            else if (property == "mso-layout-flow-alt")
                            {
                                if (pair.Length > 1 && pair[1].Equals("bottom-to-top"))
                                {
                                    shape.TextFlow = RtfTextDirection.Vertical270;
                                }
                            }
                        }
                    }
                    else if (attribute == "inset")
                    {
                        TextElement textElement = shape.Element as TextElement;
                        if (textElement == null)
                        {
                            continue;
                        }
                        // inset lists left, top, right and bottom, and each number is multiplied
                        // by 635 and rounded, so 10 gives 6350. Slots that don't parse, such as
                        // ones with a unit, are skipped but still counted, so ",5" sets only the
                        // top to 3175.
                        int position = 0;
                        string[] insets = reader.Value.Split(',');
                        for (int i = 0; i < insets.Length; i++)
                        {
                            position++;
                            double inset;
                            if (!double.TryParse(insets[i], out inset))
                            {
                                continue;
                            }
                            if (position == 1)
                            {
                                textElement.LeftIndent = (int)Math.Round(inset * 635d);
                            }
                            else if (position == 2)
                            {
                                textElement.TopIndent = (int)Math.Round(inset * 635d);
                            }
                            else if (position == 3)
                            {
                                textElement.RightIndent = (int)Math.Round(inset * 635d);
                            }
                            else if (position == 4)
                            {
                                textElement.BottomIndent = (int)Math.Round(inset * 635d);
                            }
                        }
                    }
                }
            }
            else if (name == "p")
            {
                // Paragraphs count only inside txbxContent and only when the shape's Element is a
                // TextElement; they are read with the shape as parent and added to its content.
                if (!inTextBoxContent)
                {
                    continue;
                }
                TextElement textElement = shape.Element as TextElement;
                if (textElement == null)
                {
                    continue;
                }
                Paragraph2 paragraph = this.ReadParagraph(reader, shape, false) as Paragraph2;
                if (paragraph == null)
                {
                    continue;
                }
                ((RtfShape)textElement).Content.Add(paragraph);
            }
            else if (name == "fill")
            {
                while (reader.MoveToNextAttribute())
                {
                    if (DocxLoader.GetLocalName(reader) == "opacity" && shape != null)
                    {
                        // Opacity is a fraction scaled by 65536 and rounded, so 0.5 gives 32768.
                        double opacity = DocxLoader.ParseDouble(reader.Value);
                        shape.FillOpacity = (int)Math.Round(65536d * opacity);
                    }
                }
            }
            else if (name == "OLEObject")
            {
                // OLE object details are skipped whole.
                this.SkipElement(reader);
            }
        }
        DocxLoader.Check(false);
        return null;
    }

    /// <summary>
    /// Reads a DrawingML w:drawing, or an mc:AlternateContent wrapping one, up to its end tag into
    /// a DrawingNode: anchor position, extent, document properties, and shapes from wps:wsp, inline
    /// pictures and wrapTight entries. Positions and extents are divided by 12600, so an extent cx
    /// of 1260000 gives 100.
    /// </summary>
    private DrawingNode ReadDrawing(XmlReader reader, RtfNode parent)
    {
        int depth = reader.Depth;
        float width = -1f;
        float height = -1f;
        DrawingNode drawing = new DrawingNode(parent);
        bool inPositionV = false;
        bool inPositionH = false;
        string elementName = reader.Name;
        bool inTransform = false;
        WordShape currentShape = null;
        while (reader.Read())
        {
            // positionH, positionV and xfrm toggle flags on their start and end tags, and
            // posOffset uses the position flags to decide which axis its value belongs to. Several
            // wrapper elements are passed over so that only their children are handled.
            string groupName = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "mc", "a", "w", "wp", "wpc", "wps" });
            if (groupName == "positionH")
            {
                inPositionH = reader.NodeType == XmlNodeType.Element;
            }
            else if (groupName == "positionV")
            {
                inPositionV = reader.NodeType == XmlNodeType.Element;
            }
            else if (groupName == "xfrm")
            {
                inTransform = reader.NodeType == XmlNodeType.Element;
            }
            else if (groupName == "extLst")
            {
                inTransform = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            else if (groupName == "cNvGraphicFramePr" || groupName == "solidFill" || groupName == "bg" || groupName == "whole" || groupName == "ln")
            {
                continue;
            }
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "mc", "a", "a14", "pic", "w", "wp", "wpc", "wps", "wp14" });
                if (name == "simplePos")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "x")
                        {
                            // simplePos offsets are divided by 12600, so 126000 gives 10.
                            drawing.Left = DocxLoader.ParseInt(reader.Value) / 12600f;
                        }
                        else if (attribute == "y")
                        {
                            drawing.Top = DocxLoader.ParseInt(reader.Value) / 12600f;
                        }
                    }
                }
                else if (name == "positionH")
                {
                    inPositionH = true;
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name != "relativeFrom")
                        {
                            continue;
                        }
                        // character anchors are treated as paragraph-relative; other relativeFrom
                        // values, such as insideMargin, leave the setting unchanged.
                        string relative = reader.Value.ToLower();
                        if (relative == "margin")
                        {
                            drawing.PositionRelH = RelativePosition.Margin;
                        }
                        else if (relative == "page")
                        {
                            drawing.PositionRelH = RelativePosition.Page;
                        }
                        else if (relative == "character")
                        {
                            drawing.PositionRelH = RelativePosition.Paragraph;
                        }
                        else if (relative == "column")
                        {
                            drawing.PositionRelH = RelativePosition.Column;
                        }
                    }
                }
                else if (name == "positionV")
                {
                    inPositionV = true;
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name != "relativeFrom")
                        {
                            continue;
                        }
                        string relative = reader.Value.ToLower();
                        if (relative == "margin")
                        {
                            drawing.PositionRelV = RelativePosition.Margin;
                        }
                        else if (relative == "page")
                        {
                            drawing.PositionRelV = RelativePosition.Page;
                        }
                        else if (relative == "paragraph" || relative == "line")
                        {
                            drawing.PositionRelV = RelativePosition.Paragraph;
                        }
                    }
                }
                else if (name == "posOffset")
                {
                    if (inPositionH)
                    {
                        // posOffset holds its number as text content, so the reader steps onto the
                        // text node to read it; positionH takes priority when both flags are set.
                        reader.Read();
                        drawing.PositionH = DocxLoader.ParseInt(reader.Value) / 12600f;
                    }
                    else if (inPositionV)
                    {
                        reader.Read();
                        drawing.PositionV = DocxLoader.ParseInt(reader.Value) / 12600f;
                    }
                }
                else if (name == "extent")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "cx")
                        {
                            // Right and Bottom are the Left and Top read so far plus the extent,
                            // so the simplePos offset counts only when it comes first.
                            width = DocxLoader.ParseInt(reader.Value) / 12600f;
                            drawing.Right = drawing.Left + width;
                        }
                        else if (attribute == "cy")
                        {
                            height = DocxLoader.ParseInt(reader.Value) / 12600f;
                            drawing.Bottom = drawing.Top + height;
                        }
                    }
                }
                else if (name == "docPr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "id")
                        {
                            drawing.Id = DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "name")
                        {
                            drawing.Name = reader.Value;
                        }
                    }
                }
                else if (name == "wsp")
                {
                    // ReadWordprocessingShape consumes the wsp element, and its result becomes the
                    // shape that a later pic belongs to.
                    WordShape shape = this.ReadWordprocessingShape(reader, drawing);
                    if (shape == null)
                    {
                        continue;
                    }
                    drawing.Shapes.Add(shape);
                    currentShape = shape;
                }
                else if (name == "inline")
                {
                    // An inline drawing gets a shape with a transparent line and text distances
                    // taken raw from distT, distB, distL and distR; later pic elements attach to
                    // it.
                    currentShape = new WordShape((RtfNode)drawing);
                    currentShape.LineColor = Color.FromArgb(0, 255, 255, 255);
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "distT")
                        {
                            currentShape.TextTop = DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "distB")
                        {
                            currentShape.TextBottom = DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "distL")
                        {
                            currentShape.TextLeft = DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "distR")
                        {
                            currentShape.TextRight = DocxLoader.ParseInt(reader.Value);
                        }
                    }
                    drawing.Shapes.Add(currentShape);
                }
                else if (name == "cNvPr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "id")
                        {
                            DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "ext")
                {
                    if (!inTransform)
                    {
                        continue;
                    }
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "cx" || attribute == "cy")
                        {
                            DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "srgbClr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "val")
                        {
                            DocxLoader.ParseHexColor(reader.Value, 255);
                        }
                    }
                }
                else if (name == "pic")
                {
                    if (currentShape != null)
                    {
                        currentShape.Picture = this.ReadPicture(reader, currentShape);
                    }
                }
                else if (name == "Fallback")
                {
                    // Fallback content is skipped, so an AlternateContent is read from its Choice
                    // branch.
                    this.SkipElement(reader);
                }
                else if (name == "wrapTight")
                {
                    // wrapTight starts a new empty shape and its polygon is skipped.
                    currentShape = new WordShape((RtfNode)drawing);
                    drawing.Shapes.Add(currentShape);
                    this.SkipElement(reader);
                }
            }
            else if (nodeType == XmlNodeType.EndElement)
            {
                // The end tag of the start element, or anything shallower, returns the drawing.
                if (reader.Depth <= depth)
                {
                    return drawing;
                }
                // A deeper end tag with the same qualified name as the start ends the read with
                // null.
                if (reader.Name.Equals(elementName))
                {
                    return null;
                }
            }
        }
        // Input ending inside the drawing raises FormatException.
        DocxLoader.Check(false);
        return null;
    }

    /// <summary>
    /// Reads a wps:wsp shape up to its end tag: non-visual properties, transform, custom path, line
    /// and fill colours, text-box body settings and paragraphs, and an embedded picture. Path
    /// commands are collected as PathSegment entries and turned into SegmentInfo codes and vertices
    /// at the end tag.
    /// </summary>
    private WordShape ReadWordprocessingShape(XmlReader reader, RtfNode parent)
    {
        int depth = reader.Depth;
        WordShape shape = new WordShape(parent);
        // Shapes start with a transparent line; an a:ln with a width makes it opaque black before
        // any colour inside it applies.
        shape.LineColor = Color.FromArgb(0, 255, 255, 255);
        string shapeName = string.Empty;
        bool isTextBox = false;
        bool inConnections = false;
        bool inPathList = false;
        bool inBodyProperties = false;
        bool inTextBoxContent = false;
        bool inLine = false;
        int pointIndex = 0;
        List<DocxLoader.PathSegment> segments = new List<DocxLoader.PathSegment>();
        while (reader.Read())
        {
            string groupName = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "a", "w", "wp", "wps", "wne" });
            // At the end of spPr the type is taken from the cNvPr name read earlier: "Rectangle 3"
            // gives Rectangle and "Text Box 5" TextBox, while other names leave the type as it
            // was.
            if (groupName == "spPr" && reader.NodeType != XmlNodeType.Element)
            {
                if (shapeName.StartsWith("Line "))
                {
                    shape.ShapeType = ShapeKind.Line;
                }
                else if (shapeName.StartsWith("Rectangle "))
                {
                    shape.ShapeType = ShapeKind.Rectangle;
                }
                else if (shapeName.StartsWith("Oval "))
                {
                    shape.ShapeType = ShapeKind.Ellipse;
                }
                else if (shapeName.StartsWith("Arc "))
                {
                    shape.ShapeType = ShapeKind.Arc;
                }
                else if (shapeName.StartsWith("Text Box "))
                {
                    shape.ShapeType = ShapeKind.TextBox;
                }
                continue;
            }
            else if (groupName == "extLst" || groupName == "avLst" || groupName == "gdLst" || groupName == "solidFill")
            {
                continue;
            }
            else if (groupName == "cxnLst")
            {
                inConnections = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            else if (groupName == "pathLst")
            {
                inPathList = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            else if (groupName == "txbx")
            {
                isTextBox = reader.NodeType == XmlNodeType.Element;
                // A txbx marks a text box and sets the TextBox type only if no type was set
                // before.
                if (isTextBox && shape.ShapeType == default(ShapeKind))
                {
                    shape.ShapeType = ShapeKind.TextBox;
                }
                continue;
            }
            else if (groupName == "txbxContent")
            {
                inTextBoxContent = isTextBox && reader.NodeType == XmlNodeType.Element;
                continue;
            }
            else if (groupName == "style")
            {
                this.SkipElement(reader);
                continue;
            }
            else if (groupName == "ln")
            {
                inLine = reader.NodeType == XmlNodeType.Element;
                if (!inLine)
                {
                    continue;
                }
                while (reader.MoveToNextAttribute())
                {
                    string attribute = reader.Name;
                    if (attribute == "w")
                    {
                        shape.LineColor = Color.FromArgb(255, 0, 0, 0);
                        // The line width stays in the raw units of the w attribute.
                        shape.LineWidth = DocxLoader.ParseInt(reader.Value);
                    }
                    else if (attribute == "cmpd")
                    {
                        shape.Element.Pattern = DocxLoader.ParseCompoundType(reader.Value);
                    }
                }
                continue;
            }
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "a", "a14", "w", "wp", "wps", "wne" });
                if (name == "cNvPr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "id")
                        {
                            shape.Index = DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "name")
                        {
                            shapeName = reader.Value;
                        }
                    }
                }
                else if (name == "cNvSpPr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "txBox")
                        {
                            isTextBox = DocxLoader.ParseInt(reader.Value) == 1;
                        }
                    }
                }
                else if (name == "off")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "x")
                        {
                            // Offsets and extents are divided by 12700, so x=127000 gives 10;
                            // Right and Bottom add the extent to the offset read before.
                            shape.Left = DocxLoader.ParseInt(reader.Value) / 12700f;
                        }
                        else if (attribute == "y")
                        {
                            shape.Top = DocxLoader.ParseInt(reader.Value) / 12700f;
                        }
                    }
                }
                else if (name == "ext")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "cx")
                        {
                            shape.Right = shape.Left + DocxLoader.ParseInt(reader.Value) / 12700f;
                        }
                        else if (attribute == "cy")
                        {
                            shape.Bottom = shape.Top + DocxLoader.ParseInt(reader.Value) / 12700f;
                        }
                    }
                }
                else if (name == "path")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "w" || attribute == "h")
                        {
                            DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "moveTo")
                {
                    // Each path command opens a segment with room for its points: one for moveTo
                    // and lnTo, three for cubicBezTo, one for close. pointIndex restarts so the
                    // following pt elements fill the new segment in order.
                    segments.Add(new DocxLoader.PathSegment() { Command = 16384, Points = new PointF[1] });
                    pointIndex = 0;
                }
                else if (name == "lnTo")
                {
                    segments.Add(new DocxLoader.PathSegment() { Command = 44032, Points = new PointF[1] });
                    pointIndex = 0;
                }
                else if (name == "cubicBezTo")
                {
                    segments.Add(new DocxLoader.PathSegment() { Command = 44288, Points = new PointF[3] });
                    pointIndex = 0;
                }
                else if (name == "close")
                {
                    segments.Add(new DocxLoader.PathSegment() { Command = 24577, Points = new PointF[1] });
                    pointIndex = 0;
                }
                else if (name == "pt")
                {
                    int x = 0;
                    int y = 0;
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "x")
                        {
                            x = DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "y")
                        {
                            y = DocxLoader.ParseInt(reader.Value);
                        }
                    }
                    // Points count only inside pathLst and fill the last segment's slots in order;
                    // points beyond its size are ignored.
                    if (inPathList && segments.Count > 0)
                    {
                        DocxLoader.PathSegment segment = segments[segments.Count - 1];
                        if (segment.Points.Length != 0 && pointIndex < segment.Points.Length)
                        {
                            segment.Points[pointIndex] = new PointF((float)x, (float)y);
                            pointIndex++;
                        }
                    }
                }
                else if (name == "srgbClr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name != "val")
                        {
                            continue;
                        }
                        // srgbClr inside a:ln is the line colour and anywhere else the fill
                        // colour; schemeClr below is split the same way.
                        if (inLine)
                        {
                            shape.LineColor = DocxLoader.ParseHexColor(reader.Value, 255);
                        }
                        else
                        {
                            shape.FillColor = DocxLoader.ParseHexColor(reader.Value, 255);
                        }
                    }
                }
                else if (name == "schemeClr")
                {
                    Color color = this.ReadSchemeColor(reader);
                    if (inLine)
                    {
                        shape.LineColor = color;
                    }
                    else
                    {
                        shape.FillColor = color;
                    }
                }
                else if (name == "hiddenLine")
                {
                    this.SkipElement(reader);
                }
                else if (name == "bodyPr")
                {
                    inBodyProperties = true;
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "rot")
                        {
                            shape.Rotation = (float)DocxLoader.ParseDouble(reader.Value);
                        }
                        else if (attribute == "vert")
                        {
                            string direction = reader.Value;
                            if (direction == "horz")
                            {
                                shape.TextFlow = RtfTextDirection.Horizontal;
                            }
                            else if (direction == "eaVert")
                            {
                                shape.TextFlow = RtfTextDirection.Vertical;
                            }
                            else if (direction == "vert270")
                            {
                                shape.TextFlow = RtfTextDirection.Vertical270;
                            }
                        }
                        else if (attribute == "wrap")
                        {
                            shape.Reversed = reader.Value.Equals("square");
                        }
                        else if (attribute == "lIns")
                        {
                            // Insets are divided by 20 with integer division, so 91440 gives 4572.
                            shape.TextLeft = DocxLoader.ParseInt(reader.Value) / 20;
                        }
                        else if (attribute == "tIns")
                        {
                            shape.TextTop = DocxLoader.ParseInt(reader.Value) / 20;
                        }
                        else if (attribute == "rIns")
                        {
                            shape.TextRight = DocxLoader.ParseInt(reader.Value) / 20;
                        }
                        else if (attribute == "bIns")
                        {
                            shape.TextBottom = DocxLoader.ParseInt(reader.Value) / 20;
                        }
                        else if (attribute == "anchor")
                        {
                            // A centred anchor sets UseShapeAnchor, and any other anchor clears
                            // it.
                            shape.UseShapeAnchor = reader.Value.Equals("ctr");
                        }
                    }
                }
                else if (name == "spAutoFit")
                {
                    // Auto-fit choices count only once bodyPr has been seen.
                    if (inBodyProperties)
                    {
                        shape.FitShapeToText = true;
                    }
                }
                else if (name == "noAutofit")
                {
                    if (inBodyProperties)
                    {
                        shape.FitShapeToText = false;
                    }
                }
                else if (name == "prstTxWarp")
                {
                    if (!inBodyProperties)
                    {
                        continue;
                    }
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "prst" && reader.Value.Equals("textNoShape"))
                        {
                            shape.Reversed = false;
                        }
                    }
                }
                else if (name == "p")
                {
                    if (!inTextBoxContent)
                    {
                        continue;
                    }
                    TextElement textElement = shape.Element as TextElement;
                    if (textElement == null)
                    {
                        continue;
                    }
                    Paragraph2 paragraph = this.ReadParagraph(reader, shape, false) as Paragraph2;
                    if (paragraph == null)
                    {
                        continue;
                    }
                    ((RtfShape)textElement).Content.Add(paragraph);
                }
                else if (name == "pic")
                {
                    shape.Picture = this.ReadPicture(reader, shape);
                }
            }
            else if (nodeType == XmlNodeType.EndElement && reader.Depth <= depth)
            {
                // The segments become codes. Each adds its command, with close repeating the
                // previous command; lnTo then adds its point count and cubicBezTo 8193, close adds
                // its own code, and 32768 ends the list. moveTo, lnTo, close gives 16384, 44032,
                // 1, 44032, 24577, 32768 and two vertices, since close adds no point.
                if (segments.Count > 0)
                {
                    int previousCommand = 0;
                    List<int> commands = new List<int>();
                    List<PointF> points = new List<PointF>();
                    foreach (DocxLoader.PathSegment segment in segments)
                    {
                        commands.Add((segment.Command == 24577 ? previousCommand : segment.Command));
                        if (segment.Points.Length != 0)
                        {
                            if (segment.Command == 16384)
                            {
                                points.AddRange(segment.Points);
                            }
                            else if (segment.Command == 44032)
                            {
                                commands.Add(segment.Points.Length);
                                points.AddRange(segment.Points);
                            }
                            else if (segment.Command == 44288)
                            {
                                commands.Add(8193);
                                points.AddRange(segment.Points);
                            }
                        }
                        if (segment.Command == 24577)
                        {
                            commands.Add(segment.Command);
                        }
                        previousCommand = segment.Command;
                    }
                    commands.Add(32768);
                    int count = points.Count;
                    shape.SegmentInfo = commands.ToArray();
                    shape.Vertices = new int[count, 2];
                    for (int i = 0; i < count; i++)
                    {
                        shape.Vertices[i, 0] = (int)points[i].X;
                        shape.Vertices[i, 1] = (int)points[i].Y;
                    }
                }
                return shape;
            }
        }
        DocxLoader.Check(false);
        return null;
    }

    /// <summary>
    /// Reads a pic:pic up to its end tag into a Picture2 attached to shape: name from cNvPr, image
    /// relationship from the blip's r:embed, size from ext and offset from off. Returns null when
    /// no embed id was found; otherwise the shape becomes a picture frame.
    /// </summary>
    private Picture2 ReadPicture(XmlReader reader, WordShape shape)
    {
        int depth = reader.Depth;
        bool inBlipFill = false;
        bool inLine = false;
        string pictureName = string.Empty;
        string embedId = string.Empty;
        double width = 0d;
        double height = 0d;
        while (reader.Read())
        {
            string groupName = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "a", "pic" });
            if (groupName == "blipFill")
            {
                inBlipFill = reader.NodeType == XmlNodeType.Element;
                continue;
            }
            else if (groupName == "nvPicPr" || groupName == "extLst" || groupName == "avLst" || groupName == "stretch" || groupName == "spPr" || groupName == "xfrm")
            {
                continue;
            }
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "w", "a", "a14", "pic" });
                if (name == "cNvPr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "id")
                        {
                            DocxLoader.ParseInt(reader.Value);
                        }
                        else if (attribute == "name")
                        {
                            pictureName = reader.Value;
                        }
                    }
                }
                else if (name == "blip")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "r" }) == "embed")
                        {
                            embedId = reader.Value;
                        }
                    }
                }
                else if (name == "ext")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "a" });
                        if (attribute == "uri")
                        {
                            // An ext carrying a uri must hold a GUID; any other value makes the
                            // Guid constructor throw FormatException.
                            new Guid(reader.Value);
                        }
                        else if (attribute == "cx")
                        {
                            // cx and cy are divided by 12600, so 1260000 gives 100; the shape
                            // takes them only while its own size is not positive.
                            width = DocxLoader.ParseDouble(reader.Value) / 12600d;
                            if (shape.Width <= 0f)
                            {
                                shape.Width = (float)width;
                            }
                        }
                        else if (attribute == "cy")
                        {
                            height = DocxLoader.ParseDouble(reader.Value) / 12600d;
                            if (shape.Height <= 0f)
                            {
                                shape.Height = (float)height;
                            }
                        }
                    }
                }
                else if (name == "useLocalDpi")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "val")
                        {
                            DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "off")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = reader.Name;
                        if (attribute == "x")
                        {
                            shape.Left = DocxLoader.ParseInt(reader.Value) / 12700f;
                        }
                        else if (attribute == "y")
                        {
                            shape.Top = DocxLoader.ParseInt(reader.Value) / 12700f;
                        }
                    }
                }
                else if (name == "noFill")
                {
                    // noFill after an ln start hides the outline; before it, it clears the fill.
                    if (inLine)
                    {
                        shape.HasLine = false;
                    }
                    else
                    {
                        shape.Filled = false;
                    }
                }
                else if (name == "ln")
                {
                    inLine = true;
                }
            }
            else if (nodeType == XmlNodeType.EndElement && reader.Depth <= depth)
            {
                if (string.IsNullOrEmpty(embedId))
                {
                    return null;
                }
                Image image = this.LoadImage(embedId);
                // The picture's size is the ext size read here, which can differ from a size the
                // shape already had.
                Picture2 picture = new Picture2((RtfNode)shape, image);
                picture.Width = (float)width;
                picture.Height = (float)height;
                picture.Description = pictureName;
                shape.ShapeType = ShapeKind.PictureFrame;
                return picture;
            }
        }
        DocxLoader.Check(false);
        return null;
    }

    /// <summary>
    /// Reads a borders element up to the end tag matching its qualified name into borders, side by
    /// side. Widths and spacings are in eighths of a point, so sz 4 gives 0.5 and sz 8 gives 1;
    /// color auto is opaque black, and other values are parsed as six hex digits. Returns false if
    /// the input ends first.
    /// </summary>
    private bool ReadBorders(XmlReader reader, RtfBorders borders)
    {
        string elementName = reader.Name;
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalName(reader);
                if (name == "top")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "val")
                        {
                            borders.TopStyle = DocxLoader.ParseBorderStyle(reader.Value);
                            // A val that maps to the enum's default member marks the side with
                            // width -1, which a later sz attribute on the same element overwrites.
                            if (borders.TopStyle == default(BorderStyle))
                            {
                                borders.TopWidth = -1f;
                            }
                        }
                        else if (attribute == "sz")
                        {
                            borders.TopWidth = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "space")
                        {
                            borders.TopSpacing = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "color")
                        {
                            borders.TopColor = (reader.Value.Equals("auto") ? Color.FromArgb(255, 0, 0, 0) : DocxLoader.ParseHexColor(reader.Value, 255));
                        }
                    }
                }
                else if (name == "bottom")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "val")
                        {
                            borders.BottomStyle = DocxLoader.ParseBorderStyle(reader.Value);
                            if (borders.BottomStyle == default(BorderStyle))
                            {
                                borders.BottomWidth = -1f;
                            }
                        }
                        else if (attribute == "sz")
                        {
                            borders.BottomWidth = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "space")
                        {
                            borders.BottomSpacing = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "color")
                        {
                            borders.BottomColor = (reader.Value.Equals("auto") ? Color.FromArgb(255, 0, 0, 0) : DocxLoader.ParseHexColor(reader.Value, 255));
                        }
                    }
                }
                else if (name == "left")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "val")
                        {
                            borders.LeftStyle = DocxLoader.ParseBorderStyle(reader.Value);
                            if (borders.LeftStyle == default(BorderStyle))
                            {
                                borders.LeftWidth = -1f;
                            }
                        }
                        else if (attribute == "sz")
                        {
                            borders.LeftWidth = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "space")
                        {
                            borders.LeftSpacing = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "color")
                        {
                            borders.LeftColor = (reader.Value.Equals("auto") ? Color.FromArgb(255, 0, 0, 0) : DocxLoader.ParseHexColor(reader.Value, 255));
                        }
                    }
                }
                else if (name == "right")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "val")
                        {
                            borders.RightStyle = DocxLoader.ParseBorderStyle(reader.Value);
                            if (borders.RightStyle == default(BorderStyle))
                            {
                                borders.RightWidth = -1f;
                            }
                        }
                        else if (attribute == "sz")
                        {
                            borders.RightWidth = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "space")
                        {
                            borders.RightSpacing = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "color")
                        {
                            borders.RightColor = (reader.Value.Equals("auto") ? Color.FromArgb(255, 0, 0, 0) : DocxLoader.ParseHexColor(reader.Value, 255));
                        }
                    }
                }
                else if (name == "insideH")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "val")
                        {
                            borders.HorizontalStyle = DocxLoader.ParseBorderStyle(reader.Value);
                        }
                        else if (attribute == "sz")
                        {
                            borders.HorizontalWidth = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "color")
                        {
                            borders.HorizontalColor = (reader.Value.Equals("auto") ? Color.FromArgb(255, 0, 0, 0) : DocxLoader.ParseHexColor(reader.Value, 255));
                        }
                    }
                }
                else if (name == "insideV")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "val")
                        {
                            borders.VerticalStyle = DocxLoader.ParseBorderStyle(reader.Value);
                        }
                        else if (attribute == "sz")
                        {
                            borders.VerticalWidth = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "color")
                        {
                            borders.VerticalColor = (reader.Value.Equals("auto") ? Color.FromArgb(255, 0, 0, 0) : DocxLoader.ParseHexColor(reader.Value, 255));
                        }
                    }
                }
                else if (name == "tr2bl")
                {
                    // Diagonal borders are stored on a BorderedFrame, so the cast throws
                    // InvalidCastException when borders is not one.
                    BorderedFrame frame = (BorderedFrame)(object)borders;
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "val")
                        {
                            frame.GrBorderStyle = DocxLoader.ParseBorderStyle(reader.Value);
                        }
                        else if (attribute == "sz")
                        {
                            frame.GrBorderWidth = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "color")
                        {
                            frame.GrBorderColor = (reader.Value.Equals("auto") ? Color.FromArgb(255, 0, 0, 0) : DocxLoader.ParseHexColor(reader.Value, 255));
                        }
                    }
                }
                else if (name == "tl2br")
                {
                    BorderedFrame frame = (BorderedFrame)(object)borders;
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "val")
                        {
                            frame.GlBorderStyle = DocxLoader.ParseBorderStyle(reader.Value);
                        }
                        else if (attribute == "sz")
                        {
                            frame.GlBorderWidth = (float)DocxLoader.ParseDouble(reader.Value) / 8f;
                        }
                        else if (attribute == "color")
                        {
                            frame.GlBorderColor = (reader.Value.Equals("auto") ? Color.FromArgb(255, 0, 0, 0) : DocxLoader.ParseHexColor(reader.Value, 255));
                        }
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement && reader.Name.Equals(elementName))
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Reads a cell margin element up to its matching end tag into the cell's paddings, each in
    /// twentieths of a point, so w=108 gives 5.4. type auto sets zero, which a w attribute after it
    /// overwrites.
    /// </summary>
    private bool ReadCellMargins(XmlReader reader, RtfCell cell)
    {
        string elementName = reader.Name;
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalName(reader);
                if (name == "top")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "w")
                        {
                            cell.TopPadding = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "type" && reader.Value.Equals("auto"))
                        {
                            cell.TopPadding = 0f;
                        }
                    }
                }
                else if (name == "bottom")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "w")
                        {
                            cell.BottomPadding = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "type" && reader.Value.Equals("auto"))
                        {
                            cell.BottomPadding = 0f;
                        }
                    }
                }
                else if (name == "left")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "w")
                        {
                            cell.LeftPadding = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "type" && reader.Value.Equals("auto"))
                        {
                            cell.LeftPadding = 0f;
                        }
                    }
                }
                else if (name == "right")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string attribute = DocxLoader.GetLocalName(reader);
                        if (attribute == "w")
                        {
                            cell.RightPadding = DocxLoader.ParseLength(reader.Value);
                        }
                        else if (attribute == "type" && reader.Value.Equals("auto"))
                        {
                            cell.RightPadding = 0f;
                        }
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement && reader.Name.Equals(elementName))
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Resolves an a:schemeClr against the fixed DocumentContext.officePalette rather than
    /// colorSchemeLst. lumMod and shade combine into one tint for TintColor: lumMod 75000 gives
    /// 0.75, shade 50000 alone gives -0.5, both together give their difference, and zero leaves the
    /// colour unchanged. An empty element returns the palette colour at once.
    /// </summary>
    private Color ReadSchemeColor(XmlReader reader)
    {
        int depth = reader.Depth;
        string schemeName = string.Empty;
        int luminanceModulation = 0;
        int shade = 0;
        while (reader.MoveToNextAttribute())
        {
            if (reader.Name == "val")
            {
                schemeName = reader.Value.Trim();
            }
        }
        int paletteIndex = DocumentContext.GetThemeColorIndex(schemeName);
        // MoveToElement leaves the attributes so that IsEmptyElement refers to the element.
        reader.MoveToElement();
        if (reader.IsEmptyElement)
        {
            return DocumentContext.officePalette[paletteIndex];
        }
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "a" });
                if (name == "lumMod")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "val")
                        {
                            luminanceModulation = DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "shade")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "val")
                        {
                            shade = DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement && reader.Depth <= depth)
            {
                Color color = DocumentContext.officePalette[paletteIndex];
                double tint = luminanceModulation / 100000d;
                tint += -shade / 100000d;
                if (tint != 0d)
                {
                    color = DocumentContext.TintColor(color, tint);
                }
                return color;
            }
        }
        // Input that ends inside the element gives transparent white.
        return Color.FromArgb(0, 255, 255, 255);
    }

    /// <summary>
    /// Reads one theme colour slot up to the end tag with its qualified name. A schemeClr found in
    /// colorSchemeLst takes precedence, tinted when a tint was read; failing that, a six-digit
    /// srgbClr or sysClr lastClr value is used with the alpha read; otherwise the result is
    /// transparent white. A tint val of 40000 gives 0.6.
    /// </summary>
    private Color ReadThemeColor(XmlReader reader)
    {
        int alpha = 255;
        string elementName = reader.Name;
        Color color = Color.FromArgb(0, 0, 0, 0);
        string hexValue = string.Empty;
        double tint = 0d;
        while (reader.Read())
        {
            XmlNodeType nodeType = reader.NodeType;
            if (nodeType == XmlNodeType.Element)
            {
                string name = DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "a" });
                if (name == "alpha")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "val")
                        {
                            alpha = DocxLoader.ParseInt(reader.Value);
                        }
                    }
                }
                else if (name == "schemeClr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "val" && this.colorSchemeLst.ContainsKey(reader.Value))
                        {
                            color = this.colorSchemeLst[reader.Value];
                        }
                    }
                }
                else if (name == "srgbClr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "val")
                        {
                            hexValue = reader.Value;
                        }
                    }
                }
                else if (name == "sysClr")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "lastClr")
                        {
                            hexValue = reader.Value;
                        }
                    }
                }
                else if (name == "tint")
                {
                    while (reader.MoveToNextAttribute())
                    {
                        if (reader.Name == "val")
                        {
                            tint = 1d - DocxLoader.ParseDouble(reader.Value) / 100000d; // the share of the colour kept, 100000 for no tint
                        }
                    }
                }
            }
            else if (nodeType == XmlNodeType.EndElement && reader.Name.Equals(elementName))
            {
                if (!ThemeColor.IsZero(color))
                {
                    if (tint != 0d)
                    {
                        return ThemeColor.ApplyTint(color, tint);
                    }
                    return color;
                }
                if (hexValue != string.Empty && hexValue.Length == 6)
                {
                    return DocxLoader.ParseHexColor(hexValue, alpha);
                }
                return Color.FromArgb(0, 255, 255, 255);
            }
        }
        return Color.FromArgb(0, 255, 255, 255);
    }

    /// <summary>
    /// Format checks in this class raise FormatException with the same message through here.
    /// </summary>
    private static void Check(bool condition)
    {
        if (!condition)
        {
            throw new FormatException("Incorrect format of Word Open XML file (*.docx).");
        }
    }

    /// <summary>
    /// Local name with only the w prefix removed; names with other prefixes keep them, so
    /// "mc:AlternateContent" comes back unchanged.
    /// </summary>
    internal static string GetLocalName(XmlReader reader)
    {
        return DocxLoader.GetLocalNameWithoutPrefix(reader, new string[] { "w" });
    }

    /// <summary>
    /// Removes the reader's prefix and colon when it is one of prefixes, otherwise returns the
    /// qualified name: "wp:extent" gives "extent" with prefixes wp and a, but stays "wp:extent"
    /// with only w.
    /// </summary>
    internal static string GetLocalNameWithoutPrefix(XmlReader reader, params string[] prefixes)
    {
        string name = reader.Name;
        for (int i = 0; i < prefixes.Length; i++)
        {
            if (reader.Prefix == prefixes[i])
            {
                name = name.Substring(prefixes[i].Length + 1);
            }
        }
        return name;
    }

    /// <summary>
    /// Maps a numFmt value case-insensitively; unknown formats become None.
    /// </summary>
    private static NumberFormat2 ParseNumberFormat(string value)
    {
        switch (value.Trim().ToLower())
        {
            case "decimal":
                return NumberFormat2.Decimal;
            case "bullet":
                return NumberFormat2.Bullet;
            case "lowerroman":
                return NumberFormat2.LowerRoman;
            case "lowerletter":
                return NumberFormat2.LowerLetter;
            case "upperroman":
                return NumberFormat2.UpperRoman;
            case "upperletter":
                return NumberFormat2.UpperLetter;
            case "none":
                return NumberFormat2.None;
            case "aiueofullwidth":
                return NumberFormat2.AiueoFullWidth;
            case "decimalenclosedcircle":
                return NumberFormat2.EncloseCircle;
            case "ordinal":
                return NumberFormat2.Ordinal;
            case "ordinaltext":
                return NumberFormat2.OrdinalText;
            case "cardinaltext":
                return NumberFormat2.CardinalText;
            case "decimalzero":
                return NumberFormat2.DecimalZero;
            default:
                return NumberFormat2.None;
        }
    }

    /// <summary>
    /// Maps a:ln cmpd values; unknown ones become Single.
    /// </summary>
    private static CompoundBorderType ParseCompoundType(string value)
    {
        switch (value)
        {
            case "sng":
                return CompoundBorderType.Single;
            case "dbl":
                return CompoundBorderType.Double;
            case "thickThin":
                return CompoundBorderType.ThickThin;
            case "thinThick":
                return CompoundBorderType.ThinThick;
            case "tri":
                return CompoundBorderType.Triple;
            default:
                return CompoundBorderType.Single;
        }
    }

    /// <summary>
    /// Maps DrawingML preset dash names; unknown ones become Solid.
    /// </summary>
    private static DashStyle2 ParseDashStyle(string value)
    {
        switch (value)
        {
            case "solid":
                return DashStyle2.Solid;
            case "sysDash":
                return DashStyle2.Dash;
            case "sysDot":
                return DashStyle2.Dot;
            case "sysDashDot":
                return DashStyle2.DashDot;
            case "sysDashDotDot":
                return DashStyle2.DashDotDot;
            case "dot":
                return DashStyle2.Dot_Thin;
            case "dash":
                return DashStyle2.Dash_Med;
            case "lgDash":
                return DashStyle2.LongDash_Bold;
            case "dashDot":
                return DashStyle2.DashDot_Thin;
            case "lgDashDot":
                return DashStyle2.LongDashDot_Bold;
            case "lgDashDotDot":
                return DashStyle2.LongDashDotDot_Bold;
            default:
                return DashStyle2.Solid;
        }
    }

    /// <summary>
    /// Maps VML wrap types: around becomes Square and unknown values Inline.
    /// </summary>
    private static WrapType2 ParseWrapType(string value)
    {
        switch (value)
        {
            case "around":
                return WrapType2.Square;
            case "through":
                return WrapType2.Through;
            case "tight":
                return WrapType2.Tight;
            default:
                return WrapType2.Inline;
        }
    }

    /// <summary>
    /// Maps jc values case-insensitively: left becomes None2, both and justify Justified, and auto,
    /// none or anything unknown Default2, which callers treat as no alignment set.
    /// </summary>
    private static Alignment ParseAlignment(string value)
    {
        switch (value.ToLower())
        {
            case "auto":
            case "none":
                return Alignment.Default2;
            case "left":
                return Alignment.None2;
            case "right":
                return Alignment.Right2;
            case "center":
                return Alignment.Center2;
            case "both":
            case "justify":
                return Alignment.Justified;
            default:
                return Alignment.Default2;
        }
    }

    /// <summary>
    /// Keeps the vertical part of current and replaces the horizontal part, so BottomCenter with
    /// Right2 gives BottomRight. None2 counts as left, while Justified, Default2 and any other
    /// value give TopLeft whatever the vertical part was.
    /// </summary>
    private static ContentAlignment ApplyHorizontalAlignment(ContentAlignment current, Alignment alignment)
    {
        bool isMiddle = current == ContentAlignment.MiddleLeft || current == ContentAlignment.MiddleCenter || current == ContentAlignment.MiddleRight;
        bool isBottom = current == ContentAlignment.BottomLeft || current == ContentAlignment.BottomCenter || current == ContentAlignment.BottomRight;
        if (alignment == Alignment.None2)
        {
            if (isMiddle)
            {
                return ContentAlignment.MiddleLeft;
            }
            if (isBottom)
            {
                return ContentAlignment.BottomLeft;
            }
            return ContentAlignment.TopLeft;
        }
        if (alignment == Alignment.Center2)
        {
            if (isMiddle)
            {
                return ContentAlignment.MiddleCenter;
            }
            if (isBottom)
            {
                return ContentAlignment.BottomCenter;
            }
            return ContentAlignment.TopCenter;
        }
        if (alignment == Alignment.Right2)
        {
            if (isMiddle)
            {
                return ContentAlignment.MiddleRight;
            }
            if (isBottom)
            {
                return ContentAlignment.BottomRight;
            }
            return ContentAlignment.TopRight;
        }
        return ContentAlignment.TopLeft;
    }

    /// <summary>
    /// Maps underline values case-insensitively; dot and dotted both give Dotted, and unknown
    /// values None.
    /// </summary>
    private static UnderlineStyle ParseUnderline(string value)
    {
        switch (value.ToLower())
        {
            case "none":
                return UnderlineStyle.None;
            case "single":
                return UnderlineStyle.Single;
            case "words":
                return UnderlineStyle.Word;
            case "double":
                return UnderlineStyle.Double;
            case "dotted":
                return UnderlineStyle.Dotted;
            case "hidden":
                return UnderlineStyle.Hidden;
            case "thick":
                return UnderlineStyle.ThickSingle;
            case "dash":
                return UnderlineStyle.Dash;
            case "dashedheavy":
                return UnderlineStyle.DashHeavy;
            case "dashlong":
                return UnderlineStyle.DashLong;
            case "dashlongheavy":
                return UnderlineStyle.DashLongHeavy;
            case "dot":
                return UnderlineStyle.Dotted;
            case "dottedheavy":
                return UnderlineStyle.DotHeavy;
            case "dotdash":
                return UnderlineStyle.DotDash;
            case "dashdotheavy":
                return UnderlineStyle.DotDashHeavy;
            case "dotdotdash":
                return UnderlineStyle.DotDotDash;
            case "dashdotdotheavy":
                return UnderlineStyle.DotDotDashHeavy;
            case "wave":
                return UnderlineStyle.Wave;
            case "wavydouble":
                return UnderlineStyle.WaveDouble;
            case "wavyheavy":
                return UnderlineStyle.WaveHeavy;
            default:
                return UnderlineStyle.None;
        }
    }

    /// <summary>
    /// Maps border names case-sensitively; unknown names, nil included, give Nil.
    /// </summary>
    private static BorderStyle ParseBorderStyle(string value)
    {
        switch (value)
        {
            case "none":
                return BorderStyle.None;
            case "single":
                return BorderStyle.Single;
            case "doubleThick":
                return BorderStyle.DoubleThick;
            case "shadowed":
                return BorderStyle.Shadowed;
            case "dotted":
                return BorderStyle.Dotted;
            case "dashed":
                return BorderStyle.Dashed;
            case "dashSmallGap":
                return BorderStyle.DashSmallGap;
            case "hairline":
                return BorderStyle.Hairline;
            case "triple":
                return BorderStyle.Triple;
            case "double":
                return BorderStyle.Double;
            case "dotDash":
                return BorderStyle.DotDash;
            case "dotDotDash":
                return BorderStyle.DotDotDash;
            case "thickThinSmallGap":
                return BorderStyle.ThickThinSmallGap;
            case "thinThickSmallGap":
                return BorderStyle.ThinThickSmallGap;
            case "thinThickThinSmallGap":
                return BorderStyle.ThinThickThinSmallGap;
            case "thickThinMediumGap":
                return BorderStyle.ThickThinMediumGap;
            case "thinThickMediumGap":
                return BorderStyle.ThinThickMediumGap;
            case "thinThickThinMediumGap":
                return BorderStyle.ThinThickThinMediumGap;
            case "thickThinLargeGap":
                return BorderStyle.ThickThinLargeGap;
            case "thinThickLargeGap":
                return BorderStyle.ThinThickLargeGap;
            case "thinThickThinLargeGap":
                return BorderStyle.ThinThickThinLargeGap;
            case "wavy":
                return BorderStyle.Wavy;
            case "doubleWave":
                return BorderStyle.DoubleWavy;
            case "dashDotStroked":
                return BorderStyle.DashDotStroked;
            case "threeDEmboss":
                return BorderStyle.Emboss;
            case "threeDEngrave":
                return BorderStyle.Engrave;
            default:
                return BorderStyle.Nil;
        }
    }

    /// <summary>
    /// Parses core-property timestamps: the T separator becomes a space, and the result must match
    /// the "u" pattern, date and time with a trailing Z, in the invariant culture. Anything else,
    /// such as fractional seconds or an offset, raises FormatException.
    /// </summary>
    private static DateTime ParseDate(string value)
    {
        DateTime date = DateTime.Now;
        try
        {
            date = DateTime.ParseExact(value.Replace('T', ' ').Trim(), "u", CultureInfo.InvariantCulture);
        }
        catch
        {
            DocxLoader.Check(false);
        }
        return date;
    }

    /// <summary>
    /// Converts a length to points: pt as is, in times 72, pc times 12, mm times 72/25.4, cm times
    /// 72/2.54, and tw or unitless values divided by 20. "1in", "2.54cm" and "1440" all give 72;
    /// empty or null gives 0. Unitless values must be whole numbers because they go through
    /// ParseIntBase, so "12.5" raises FormatException.
    /// </summary>
    private static float ParseLength(string value)
    {
        if (string.IsNullOrEmpty(value))
        {
            return 0f;
        }
        if (value.EndsWith("pt"))
        {
            return (float)DocxLoader.ParseDouble(value.Substring(0, value.Length - 2).Trim());
        }
        if (value.EndsWith("in"))
        {
            return (float)(72d * DocxLoader.ParseDouble(value.Substring(0, value.Length - 2).Trim()));
        }
        if (value.EndsWith("pc"))
        {
            return (float)(12d * DocxLoader.ParseDouble(value.Substring(0, value.Length - 2).Trim()));
        }
        if (value.EndsWith("mm"))
        {
            return (float)(72d * DocxLoader.ParseDouble(value.Substring(0, value.Length - 2).Trim()) / 25.4);
        }
        if (value.EndsWith("cm"))
        {
            return (float)(72d * DocxLoader.ParseDouble(value.Substring(0, value.Length - 2).Trim()) / 2.54);
        }
        if (value.EndsWith("tw"))
        {
            return DocxLoader.ParseInt(value.Substring(0, value.Length - 2).Trim()) / 20f;
        }
        return DocxLoader.ParseIntBase(value, 10) / 20f;
    }

    /// <summary>
    /// Tries int.TryParse first and falls back to base-10 Convert, which turns text that is not a
    /// number into FormatException through Check.
    /// </summary>
    private static int ParseInt(string value)
    {
        int number;
        if (int.TryParse(value, out number))
        {
            return number;
        }
        return DocxLoader.ParseIntBase(value, 10);
    }

    /// <summary>
    /// Chooses base 16 when any character other than a leading minus is not a digit, so "12" reads
    /// as 12 and "0A" as 10; a value such as "-0A" fails and raises FormatException through Check.
    /// </summary>
    private static int ParseNumber(string value, bool allowHex)
    {
        int numberBase = 10;
        for (int i = 0; i < value.Length; i++)
        {
            if (!char.IsDigit(value, i) && (i != 0 || value[0] != '-'))
            {
                numberBase = 16;
                break;
            }
        }
        return DocxLoader.ParseIntBase(value, numberBase);
    }

    /// <summary>
    /// Converts in the given base and turns any conversion failure, overflow included, into
    /// FormatException through Check.
    /// </summary>
    private static int ParseIntBase(string value, int numberBase)
    {
        int number = 0;
        try
        {
            number = Convert.ToInt32(value, numberBase);
        }
        catch
        {
            DocxLoader.Check(false);
        }
        return number;
    }

    /// <summary>
    /// Parses with the invariant culture, so '.' is the decimal point whatever the current culture;
    /// failures raise FormatException through Check.
    /// </summary>
    private static double ParseDouble(string value)
    {
        double number = 0d;
        try
        {
            number = Convert.ToDouble(value, CultureInfo.InvariantCulture);
        }
        catch
        {
            DocxLoader.Check(false);
        }
        return number;
    }

    /// <summary>
    /// Returns fixed opaque colours for indices 0 to 9: white for 0 and for any index outside that
    /// range, black for 1.
    /// </summary>
    private static Color GetDefaultThemeColor(int index)
    {
        switch (index)
        {
            case 0:
                return Color.FromArgb(255, 255, 255, 255);
            case 1:
                return Color.FromArgb(255, 0, 0, 0);
            case 2:
                return Color.FromArgb(255, 238, 236, 225);
            case 3:
                return Color.FromArgb(255, 31, 73, 125);
            case 4:
                return Color.FromArgb(255, 79, 129, 189);
            case 5:
                return Color.FromArgb(255, 192, 80, 77);
            case 6:
                return Color.FromArgb(255, 155, 187, 89);
            case 7:
                return Color.FromArgb(255, 128, 100, 162);
            case 8:
                return Color.FromArgb(255, 75, 172, 198);
            case 9:
                return Color.FromArgb(255, 247, 150, 70);
            default:
                return Color.FromArgb(255, 255, 255, 255);
        }
    }

    /// <summary>
    /// Parses a VML colour: either a name from a short list, with anything after '[' ignored so
    /// "red [2]" is red, or '#' followed by six hex digits. Other values, three-digit forms
    /// included, give transparent white.
    /// </summary>
    private static Color ParseNamedColor(string value)
    {
        switch (value.Split('[')[0].Trim().ToLower())
        {
            case "red":
                return Color.FromArgb(255, 255, 0, 0);
            case "green":
                return Color.FromArgb(255, 0, 255, 0);
            case "blue":
                return Color.FromArgb(255, 0, 0, 255);
            case "cian":
                return Color.FromArgb(255, 0, 255, 255);
            case "yellow":
                return Color.FromArgb(255, 255, 255, 0);
            case "magenta":
                return Color.FromArgb(255, 255, 0, 255);
            case "white":
                return Color.FromArgb(255, 255, 255, 255);
            case "black":
                return Color.FromArgb(255, 0, 0, 0);
        }
        if (!value.StartsWith("#"))
        {
            return Color.FromArgb(0, 255, 255, 255);
        }
        return DocxLoader.ParseHexColor(value.Substring(1), 255);
    }

    /// <summary>
    /// Builds a colour from exactly six hex digits with the given alpha cast to byte, so "FF8000"
    /// gives red 255, green 128, blue 0. Other lengths give transparent white, and non-hex digits
    /// raise FormatException.
    /// </summary>
    private static Color ParseHexColor(string value, int alpha)
    {
        if (!string.IsNullOrEmpty(value) && value.Length == 6)
        {
            int red = DocxLoader.ParseIntBase(value.Substring(0, 2), 16);
            int green = DocxLoader.ParseIntBase(value.Substring(2, 2), 16);
            int blue = DocxLoader.ParseIntBase(value.Substring(4, 2), 16);
            return Color.FromArgb((byte)alpha, (byte)red, (byte)green, (byte)blue);
        }
        return Color.FromArgb(0, 255, 255, 255);
    }

    /// <summary>
    /// One DrawingML path command with room for the points it takes, filled in order by pt
    /// elements.
    /// </summary>
    private class PathSegment
    {
        /// <summary>
        /// The code written into SegmentInfo: 16384 for moveTo, 44032 for lnTo, 44288 for
        /// cubicBezTo, 24577 for close.
        /// </summary>
        internal int Command;

        internal PointF[] Points;
    }
}
