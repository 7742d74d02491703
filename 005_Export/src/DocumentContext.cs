/*
 * Builds a word-processing document in memory and writes it out or reads it back. Text, lists,
 * images, bookmarks and hyperlinks become nodes that Add places in the current section, while
 * drawing calls become shapes collected in the current DrawingNode frame. CommitFrame moves that
 * frame into the section, and PrepareForSave calls it before every writer so pending shapes reach
 * the output. Font, colour, pen, alignment and selected shape are kept as current state that later
 * calls reuse. LoadFromFile and SaveToFile choose DOCX, XML, RTF or plain text by file extension.
 * Each constructor also stores the new context in the static instance field.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;

internal partial class DocumentContext : C1.C1Word.Objects.IRtfContent, IEnumerable
{
	/// <summary>
	/// Hook of the EmfPlusRecordHandler type declared at the end of the class; the constructor sets
	/// it to null.
	/// </summary>
	internal EmfPlusRecordHandler metafileHandler;
	/// <summary>
	/// Backing field of DocumentText; each shape made by the Draw methods copies it into its
	/// Description.
	/// </summary>
	private string documentText;
	/// <summary>
	/// The whole document; it stays the same object for the life of the context, and Reset and the
	/// loaders clear it in place.
	/// </summary>
	private WordDocument content;
	private Alignment alignment;
	/// <summary>
	/// The section that Add currently writes to. The constructor makes it the same object as
	/// content; adding a SectionProperties through Add or the PageSize setter switches it to a new
	/// one.
	/// </summary>
	private SectionProperties section;
	private Pen pen;
	private Font font;
	private Color color;
	private PaperKind paperKind;
	private float rotation;
	private FillMode fillMode;
	private bool shapeFilled;
	private bool shapeVisible;
	/// <summary>
	/// pendingBreak and pendingPageBreak are set by SetPaintMode and SetDrawMode and through their
	/// properties.
	/// </summary>
	private bool pendingBreak;
	/// <summary>
	/// True when the next added node must first start a new page; NewSection clears it. Set by the
	/// constructor and by StartNewSection.
	/// </summary>
	private bool newSectionPending;
	private bool pendingPageBreak;
	/// <summary>
	/// True until the first NewSection call, which then raises PageAdded without inserting any
	/// break.
	/// </summary>
	private bool firstPage;
	/// <summary>
	/// Set by DocumentChanged and SetPageMargins; NewSection reads it to choose between adding the
	/// section object and inserting a page break, then clears it.
	/// </summary>
	private bool contentChanged;
	private bool autoHyphenate;
	private bool landscape;
	/// <summary>
	/// Scale from metafile size to destination size, set by RenderMetafile before the metafile is
	/// rendered; 1 after construction.
	/// </summary>
	private float shapeScaleX;
	private float shapeScaleY;
	/// <summary>
	/// The shape made or picked by the last drawing call; SetShapeRotation, SetShapeOpacity,
	/// SetShapeDescription, FillRectangle and DrawImageInRect act on it.
	/// </summary>
	private WordShape selectedShape;
	/// <summary>
	/// Non-null only between BeginPath and EndPath; while set, line, curve and polygon calls append
	/// points to it instead of creating shapes.
	/// </summary>
	private ShapeOutline currentPath;
	private int listLevel;
	private int listId;
	private RectangleF drawingArea;
	private float leftMargin;
	private float topMargin;
	private float lineSpacing;
	private CultureInfo culture;
	private Font defaultFont;
	private Color shapeLineColor;
	private Color shapeFillColor;
	private Dictionary<string, Color[]> palettes;
	/// <summary>
	/// Set by every constructor, so it refers to the most recently created context.
	/// </summary>
	internal static DocumentContext instance;
	internal const string WordmlNamespace = "http://schemas.microsoft.com/office/word/2003/wordml";
	internal const string AuxHintNamespace = "http://schemas.microsoft.com/office/word/2003/auxHint";
	internal const string DefaultFontName = "Times New Roman";
	private bool wrapped;
	/// <summary>
	/// The usual ratio of control-point distance to radius when a quarter circle is drawn as one
	/// cubic Bezier curve; CalculateArcPoints uses it.
	/// </summary>
	private const double BezierCircleFactor = 0.5522847498;

	/// <summary>
	/// The default context is A4 in portrait.
	/// </summary>
	public DocumentContext()
		: this(PaperKind.A4, false)
	{
	}

	/// <summary>
	/// Order matters: ResetFonts runs while font is still null, so it only resets alignment;
	/// SetDefaultPage needs section to exist; Reset then installs colours, font and styles,
	/// skipping its clearing block because the new content is empty.
	/// </summary>
	public DocumentContext(PaperKind paperKind, bool landscape = false)
	{
		instance = this;
		metafileHandler = null;
		autoHyphenate = true;
		shapeScaleX = shapeScaleY = 1f;
		shapeVisible = shapeFilled = true;
		firstPage = newSectionPending = true;
		lineSpacing = 36f;
		palettes = new Dictionary<string, Color[]>();

		ResetFonts();

		// default document
		section = content = new WordDocument(this);

		// setup page size and orientation
		SetDefaultPage(paperKind, landscape);

		// default values
		Reset();
	}

	public float Rotation
	{
		get { return rotation; }
		// Clamped to -360..360: 400 becomes 360 and -500 becomes -360.
		set { rotation = Math.Min(360f, Math.Max(-360f, value)); }
	}

	public PaperKind PaperKind
	{
		get { return paperKind; }
		// Keeps the current orientation, so setting A5 while Landscape is true gives a page of
		// 595.3 by 419.5.
		set { SetDefaultPage(value, Landscape); }
	}

	public int PageCount
	{
		get { return 1; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	[C1.C1Word.C1Description("C1WordDocument.PageSize", "Specifies default page size for the document.")]
	public SizeF PageSize
	{
		get { return section.PageSize; }
		set
		{
			SizeF old = section.PageSize;
			if (old != value)
			{
				// A size within half a unit of the old one, or a section with no paragraphs yet,
				// is changed in place; otherwise the new size starts a new section, so earlier
				// pages keep theirs.
				if (section.Paragraphs.Count == 0 || (Math.Abs(old.Width - value.Width) < 0.5f && Math.Abs(old.Height - value.Height) < 0.5f))
				{
					section.PageSize = value;    // update default page
				}
				else
				{
					// When the document has no nodes yet, content itself is reused and changed in
					// place; otherwise a fresh section copies the current margins.
					SectionProperties r = content.Count > 0 ? new SectionProperties((RtfNode)content) : content;

					r.PageSize = value;
					r.LeftMargin = section.LeftMargin;
					r.TopMargin = section.TopMargin;
					r.RightMargin = section.RightMargin;
					r.BottomMargin = section.BottomMargin;

					if ((object)r != (object)content)
					{
						// CommitFrame(true) runs first so shapes drawn for the old page are added
						// before the switch; Add then makes r the current section.
						CommitFrame(true);
						Add(r);
					}
				}
			}
			// Recomputes paperKind and landscape from the size just set.
			CheckLandscape();
		}
	}

	[DefaultValue(false)]
	public bool Landscape
	{
		get { return landscape; }
		set
		{
			// Swaps width and height only when the page's shape disagrees with the requested
			// orientation, so a square page is never swapped. Assigning PageSize runs
			// CheckLandscape, and the flag is then set to value regardless of that result.
			if (value && section.PageSize.Width < section.PageSize.Height || !value && section.PageSize.Width > section.PageSize.Height)
			{
				PageSize = new SizeF(section.PageSize.Height, section.PageSize.Width);
			}
			landscape = value;
		}
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public int PageIndex
	{
		get { return content.PageIndex; }
		set { content.PageIndex = value; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public int PageNumber
	{
		get { return content.PageNumber; }
		set { content.PageNumber = value; }
	}

	public DocumentProperties ColorPalette
	{
		get { return content.Info; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public string DocumentText
	{
		get
		{
			// An unset text is reported as the empty string.
			if (documentText != null)
			{
				return documentText;
			}
			return "";
		}
		set { documentText = value; }
	}

	[DefaultValue("C1.Word")]
	public string Creator
	{
		get { return content.Generator; }
		set { content.Generator = value; }
	}

	[DefaultValue(true)]
	public bool AutoHyphenate
	{
		get { return autoHyphenate; }
		set { autoHyphenate = value; }
	}

	[DefaultValue(true)]
	public bool Wrapped
	{
		get { return wrapped; }
		set { wrapped = value; }
	}

	[DefaultValue(0f)]
	public float LeftMargin
	{
		get { return leftMargin; }
		set { leftMargin = value; }
	}

	[DefaultValue(0f)]
	public float TopMargin
	{
		get { return topMargin; }
		set { topMargin = value; }
	}

	[DefaultValue(36f)]
	public float LineSpacing
	{
		get { return lineSpacing; }
		set { lineSpacing = value; }
	}

	[DefaultValue(85.05f)]
	public float SectionLeft
	{
		get { return section.LeftMargin; }
		set { section.LeftMargin = value; }
	}

	[DefaultValue(42.55f)]
	public float SectionRight
	{
		get { return section.RightMargin; }
		set { section.RightMargin = value; }
	}

	[DefaultValue(56.7f)]
	public float SectionTop
	{
		get { return section.TopMargin; }
		set { section.TopMargin = value; }
	}

	[DefaultValue(56.7f)]
	public float SectionBottom
	{
		get { return section.BottomMargin; }
		set { section.BottomMargin = value; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public RectangleF PrintableArea
	{
		get { return section.TextArea; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public RtfNode Current
	{
		get { return section.Current; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public int Count
	{
		get { return content.Count; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public SectionProperties CurrentSectionBody
	{
		get { return content; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public Pen CurrentPenValue
	{
		get { return pen; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public Color CurrentColorValue
	{
		get { return color; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public Font CurrentFontValue
	{
		get { return font; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public WordShape SelectedShapeValue
	{
		get { return selectedShape; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public DrawingNode CurrentFrame
	{
		get { return currentFrame; }
		set { currentFrame = value; }
	}

	public CultureInfo Culture
	{
		get { return content.Culture; }
		set
		{
			// The stored culture changes only while it is the invariant culture; the document
			// content always takes the new value, and the getter reads the content's culture.
			if ((object)culture == (object)CultureInfo.InvariantCulture)
			{
				culture = value;
			}
			content.Culture = value;
		}
	}

	[DefaultValue(global::Alignment.Default2)]
	public Alignment Alignment
	{
		get { return alignment; }
		set { alignment = value; }
	}

	[Browsable(false)]
	[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public SectionProperties Section
	{
		get { return section; }
		internal set { section = value; }
	}

	internal WordDocument Content
	{
		get { return content; }
	}

	internal float ShapeScaleX
	{
		get { return shapeScaleX; }
		set { shapeScaleX = value; }
	}

	internal float ShapeScaleY
	{
		get { return shapeScaleY; }
		set { shapeScaleY = value; }
	}

	internal bool ShapeVisible
	{
		get { return shapeVisible; }
		set { shapeVisible = value; }
	}

	internal bool ShapeFilled
	{
		get { return shapeFilled; }
		set { shapeFilled = value; }
	}

	internal Color ShapeLineColor
	{
		get { return shapeLineColor; }
		set { shapeLineColor = value; }
	}

	internal Color ShapeFillColor
	{
		get { return shapeFillColor; }
		set { shapeFillColor = value; }
	}

	internal Font DefaultFont
	{
		get { return defaultFont; }
		set { defaultFont = value; }
	}

	internal CultureInfo CultureValue
	{
		get { return culture; }
		set { culture = value; }
	}

	internal bool ContentChanged
	{
		get { return contentChanged; }
		set { contentChanged = value; }
	}

	internal bool NewSectionPending
	{
		get { return newSectionPending; }
		set { newSectionPending = value; }
	}

	internal bool PendingBreak
	{
		get { return pendingBreak; }
		set { pendingBreak = value; }
	}

	internal bool PendingPageBreak
	{
		get { return pendingPageBreak; }
		set { pendingPageBreak = value; }
	}

	internal int ListLevelValue
	{
		get { return listLevel; }
		set { listLevel = value; }
	}

	internal int ListIdValue
	{
		get { return listId; }
		set { listId = value; }
	}

	internal static DocumentContext DefaultInstance
	{
		get
		{
			// Created on first use only when no context exists; because each constructor
			// overwrites instance, this returns the last context built.
			if (instance == null)
			{
				instance = new DocumentContext();
			}
			return instance;
		}
	}

	#region Load/save

	/// <summary>
	/// PaperKind.Custom has no table size, so only the orientation flag matters: when it changes,
	/// the current page is turned by swapping width and height. Any other kind takes its table
	/// size, swapped for landscape. paperKind and landscape are assigned last because the PageSize
	/// setter runs CheckLandscape, which may change them.
	/// </summary>
	private void SetDefaultPage(PaperKind pk, bool landscape)
	{
		if (pk == PaperKind.Custom)
		{
			if (landscape != this.landscape)
			{
				SizeF size = PageSize;
				PageSize = new SizeF(size.Height, size.Width);
			}
		}
		else
		{
			SizeF size = GetPaperSize(pk);
			if (landscape)
			{
				float width = size.Width;
				float height = size.Height;
				size.Height = width;
				size.Width = height;
			}
			PageSize = size;
		}
		paperKind = pk;
		this.landscape = landscape;
	}

	/// <summary>
	/// Infers paper kind and orientation from the page size by exact comparison. The current kind
	/// is tried first, then every kind in enum value order, so a size shared by several kinds, such
	/// as A4, A4Small and A4Transverse, goes to the first one found. Example: 841.9 by 595.3 with
	/// paperKind A4 gives landscape true without searching. A size that matches nothing becomes
	/// Custom.
	/// </summary>
	internal void CheckLandscape()
	{
		SizeF newsize = PageSize;
		SizeF defSz = GetPaperSize(paperKind);
		// For Custom, GetPaperSize returns the Letter size, so a Letter-sized page keeps Custom
		// here, with landscape false.
		if (defSz == newsize)
		{
			landscape = false;
			return;
		}

		if (defSz.Width == newsize.Height && defSz.Height == newsize.Width)
		{
			landscape = true;
			return;
		}

		foreach (PaperKind value in Enum.GetValues(typeof(PaperKind)))
		{
			if (value == PaperKind.Custom)
				continue;

			defSz = GetPaperSize(value);
			if (defSz == newsize)
			{
				paperKind = value;
				landscape = false;
				return;
			}
			else if (defSz.Width == newsize.Height && defSz.Height == newsize.Width)
			{
				paperKind = value;
				landscape = true;
				return;
			}
		}

		paperKind = PaperKind.Custom;
	}

	/// <summary>
	/// Raised with a ChangeTracker over the current section's paragraphs each time a page is
	/// started.
	/// </summary>
	public event PageAddedHandler PageAdded;

	internal virtual void OnPageAdded(ChangeTracker e)
	{
		// The delegate is copied to a local before the null check, so a handler removed in between
		// cannot lead to a call through null.
		var h = PageAdded;
		if (h != null)
		{
			h(this, e);
		}
	}

	#region Drawing area (Coordinates)

	public RectangleF DrawingArea
	{
		get { return drawingArea; }
		set { SetDrawingArea(value); }
	}

	public void SetDrawingArea(RectangleF rect)
	{
		drawingArea = rect;
	}

	public void ResetDrawingArea()
	{
		drawingArea = RectangleF.Empty;
	}

	#endregion

	#region Load

	public void LoadFromString(string text)
	{
		// Text is encoded as ASCII, so characters above 127 reach the reader as '?'. Unlike
		// LoadRtfStream, this method does not call content.Clear first.
		using (var stream = new MemoryStream(Encoding.ASCII.GetBytes(text), false))
		{
			var rtf = new RtfReader(this, stream);
			content.ReadRtf(rtf);
		}
	}

	public string ToText()
	{
		// Commits pending shapes and registers colours before the content is turned into a string,
		// as the save methods do.
		PrepareForSave();
		return content.ToString();
	}

	public void LoadFromFile(string fileName)
	{
		var fi = new FileInfo(fileName);
		// The extension is lower-cased, so ".DOCX" loads as DOCX; an unknown or missing extension
		// falls through to the plain-text reader.
		var ext = fi.Extension.ToLower();

		switch (ext)
		{
			case ".docx":
				LoadDocxFile(fileName);
				break;
			case ".xml":
				// FileShare.ReadWrite lets other processes keep the file open, even for writing,
				// while it is read.
				using (var stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
				{
					LoadXmlStream(stream);	// load XML
				}
				break;
			case ".rtf":
				using (var stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
				{
					LoadRtfStream(stream);	// load RTF
				}
				break;
			case ".txt":
			default:
				using (var stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
				{
					LoadTextStream(stream);
				}
				break;
		}
	}

	public void LoadDocxFile(string fileName)
	{
		// Each loader clears the content first, so loading replaces the document instead of adding
		// to it.
		content.Clear();

		var docx = new DocxLoader(this);
		docx.Load(fileName);
	}

	internal void LoadXmlStream(Stream stream)
	{
		content.Clear();

		var xtr = new XmlTextReader(stream);
		// DTDs are ignored and no resolver is set, so the reader fetches no external DTD or
		// entity.
		xtr.DtdProcessing = DtdProcessing.Ignore;
		xtr.XmlResolver = null;
		content.ReadXml((XmlReader)xtr);
	}

	public void LoadDocxStream(Stream stream)
	{
		content.Clear();

		var docx = new DocxLoader(this);
		// Disposing the ZipArchive, which is opened without leaveOpen, also closes the caller's
		// stream.
		using (ZipArchive zip = new ZipArchive(stream, ZipArchiveMode.Read))
			docx.ReadArchive(zip);
	}

	public void LoadRtfStream(Stream stream)
	{
		content.Clear();

		var rtf = new RtfReader(this, stream);
		content.ReadRtf(rtf);
	}

	public void LoadTextStream(Stream stream)
	{
		content.Clear();

		// The StreamReader honours a byte order mark and otherwise reads UTF-8.
		var txt = new StreamReader(stream, true);
		content.ReadText((TextReader)txt);
	}

	#endregion

	#region Save to

	public void SaveToFile(string fileName)
	{
		var fi = new FileInfo(fileName);
		var ext = fi.Extension.ToLower();
		// Same extension rule as LoadFromFile. RTF written to a file passes true for
		// allowLinksToExternalFiles, while SaveRtfStream passes false.
		switch (ext)
		{
			case ".docx":
				SaveDocxFile(fileName);
				break;
			case ".xml":
				// FileMode.Create truncates an existing file, so a shorter document leaves no old
				// bytes behind.
				using (var stream = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite))
				{
					SaveToXml(stream);
				}
				break;
			case ".rtf":
				using (var stream = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite))
				{
					WriteRtf(stream, true);
				}
				break;
			case ".txt":
			default:
				using (var stream = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite))
				{
					SaveTextStream(stream);
				}
				break;
		}
	}

	public void SaveToStream(Stream stream, DocumentFileType type)
	{
		switch (type)
		{
			case DocumentFileType.Docx:
				SaveDocxStream(stream);
				break;

			case DocumentFileType.Rtf:
				SaveRtfStream(stream);
				break;

			case DocumentFileType.Text2:
				SaveTextStream(stream);
				break;

			// Any type other than Docx and Text2 is written as RTF.
			default:
				SaveRtfStream(stream);
				break;
		}
	}

	internal void SaveDocxFile(string fileName)
	{
		PrepareForSave();

		DocxPackageWriter docx = new DocxPackageWriter(this);
		docx.SaveToFile(fileName);
	}

	internal void SaveToXml(Stream stream)
	{
		PrepareForSave();

		// XmlTextWriter.Close also closes the underlying stream, and the finally block makes this
		// happen even when WriteXml throws.
		var xtw = new XmlTextWriter(stream, Encoding.UTF8);
		try
		{
			content.WriteXml((XmlWriter)xtw);
		}
		finally
		{
			xtw.Flush();
			xtw.Close();
		}
	}

	internal void SaveDocxStream(Stream stream)
	{
		PrepareForSave();

		var docx = new DocxPackageWriter(this);
		// As in LoadDocxStream, disposing the archive closes stream; PerformGenerationAction hands
		// this method a MemoryStream and copies its bytes so its own target stays open.
		using (ZipArchive zip = new ZipArchive(stream, ZipArchiveMode.Create))
		{
			docx.WritePackage(zip);
		}
	}

	internal void SaveRtfStream(Stream stream)
	{
		// When stream is already a MemoryStream the RTF is written straight into it; otherwise it
		// is built in a temporary MemoryStream and copied to stream with a single Write.
		var useBuffer = false;
		var streamMemory = stream as MemoryStream;
		if (streamMemory == null)
		{
			streamMemory = new MemoryStream();
			useBuffer = true;
		}
		WriteRtf(streamMemory, false);

		if (useBuffer)
		{
			streamMemory.Seek(0L, SeekOrigin.Begin);
			// ToArray returns the whole buffer whatever the current position.
			var b = streamMemory.ToArray();
			stream.Write(b, 0, b.Length);
			streamMemory.Dispose();
		}
	}

	internal void WriteRtf(Stream stream, bool allowLinksToExternalFiles)
	{
		PrepareForSave();

		// The RtfWriter is disposed as soon as content has written itself into it.
		using (var rtf = new RtfWriter(this, stream, allowLinksToExternalFiles))
		{
			content.WriteRtf(rtf);
		}
	}

	public void SaveTextStream(Stream stream)
	{
		PrepareForSave();

		// Disposing the StreamWriter also closes stream; a MemoryStream passed here can still be
		// read with ToArray afterwards.
		using (var txt = new StreamWriter(stream, Encoding.Default))
		{
			content.WriteText((TextWriter)txt);
		}
	}

	private void PrepareForSave()
	{
		// The current frame is committed first, so its shapes are part of the content when colours
		// are registered.
		CommitFrame(false);
		content.RegisterColors(this);
	}
	#endregion

	#endregion

	/// <summary>
	/// Clears current document values and sets it back to Defaults
	/// </summary>
	public void Reset()
	{
		// A brand-new context is empty and skips this block; a used one gets every default back,
		// loses its content, palettes and section splits, and has its page set up again from the
		// stored kind and orientation.
		if (!((RtfNode)content).IsEmpty)
		{
			// default values
			autoHyphenate = true;
			shapeScaleX = shapeScaleY = 1f;
			shapeVisible = shapeFilled = true;
			firstPage = newSectionPending = true;
			lineSpacing = 36f;
			palettes.Clear();
			ResetFonts();
			content.Clear();
			section = content;
			SetDefaultPage(paperKind, landscape);
		}

		Wrapped = true;
		// Runs on every call: a new default frame the size of the printable area, the installed UI
		// culture, and the default shape colours of white with alpha 0 for fills and opaque black
		// for lines.
		currentFrame = CreateDefaultFrame();
		culture = CultureInfo.InstalledUICulture;
		shapeFillColor = Color.FromArgb(0, 255, 255, 255);
		shapeLineColor = Color.FromArgb(255, 0, 0, 0);

		// Black and white are registered first, so in an empty colour table they take indices 0
		// and 1.
		AddColor(Color.FromArgb(255, 0, 0, 0));			// black
		AddColor(Color.FromArgb(255, 255, 255, 255));	// white
		SetColor(Color.FromArgb(255, 0, 0, 0));
		SetPen(new Pen(Color.FromArgb(255, 0, 0, 0), 1f));

		// Times New Roman at 12 becomes the current font, and also the default font when none was
		// set yet.
		Font f = new Font("Times New Roman", 12f, FontStyle.Regular);
		SetFont(f, false);

		// Four base styles are added on every call: a paragraph style, a character style, a table
		// style with 5.4 padding on the left and right, and a list style.
		var normal = new ParagraphStyle((RtfNode)Content.Styles);
		normal.Name = "Normal";
		Content.Styles.Add(normal);

		var nb = new CharacterStyle((RtfNode)Content.Styles);
		nb.Name = "DefaultParagraphFont";
		nb.DisplayName = "Default Paragraph Font";
		nb.UiPriority = 1;
		Content.Styles.Add(nb);

		var mr = new TableStyle((RtfNode)Content.Styles);
		mr.Name = "TableNormal";
		mr.DisplayName = "Normal Table";
		mr.UiPriority = 99;
		mr.Row.PaddingLeft = 5.4f;
		mr.Row.PaddingRight = 5.4f;
		Content.Styles.Add(mr);

		var no = new ListStyle((RtfNode)Content.Styles);
		no.Name = "NoList";
		no.DisplayName = "No List";
		no.UiPriority = 99;
		Content.Styles.Add(no);
	}

	public void FinishPage()
	{
		// Does nothing when the section has no nodes and the frame has no shapes, so repeated
		// calls make no empty pages; otherwise the frame is committed and the next Add starts a
		// new page.
		if (section.Count > 0 || currentFrame != null && currentFrame.Shapes.Count > 0)
		{
			StartNewSection(false);
		}
	}

	public IEnumerator GetEnumerator()
	{
		return content.GetEnumerator();
	}

	public void AppendDocument(DocumentContext r)
	{
		AppendContent(r, null);
	}

	/// <summary>
	/// Merges another context into this one: its fonts and colours go through SetFont and AddColor,
	/// which reuse entries already present; its styles are appended; and its list table, when it
	/// has one, replaces this document's list table outright.
	/// </summary>
	public void AppendContent(DocumentContext r, C1.C1Word.Objects.IRtfContent i)
	{
		// 1) copy fonts
		foreach (RtfFont rf in r.Content.Fonts)
		{
			SetFont(rf.SourceFont, false);
		}

		// 2) copy colors
		foreach (ThemeColor rc in r.Content.Colors)
		{
			AddColor(rc.Color);
		}

		// 3) copy styles
		foreach (Style2 rl in r.Content.Styles)
		{
			content.Styles.Add(rl);
		}

		// 4) copy lists
		if (r.Content.Lists != null)
		{
			content.Lists = r.Content.Lists;
		}

		// 5) add content
		foreach (RtfNode node in ((SectionProperties)r.Content).Paragraphs)
		{
			// With a container i, nodes go straight into it and skip section handling; otherwise
			// each goes through Add, which may first start a pending page.
			if (i != null)
			{
				i.Add(node);
			}
			else
			{
				Add(node);
			}
		}
	}

	/// <summary>
	/// Starts a page before a node is added. The first call only raises PageAdded. Later calls add
	/// the current section object to content when something changed since the last page and
	/// PageIndex is above 0; otherwise they put a PageBreak into the section, plus an empty
	/// paragraph when the incoming node is a table. PageIndex grows by one in every case.
	/// </summary>
	private void NewSection(RtfNode node = null)
	{
		if (firstPage)
		{
			contentChanged = false;
			firstPage = false;
			newSectionPending = false;
			OnPageAdded(new ChangeTracker(section.Paragraphs));				// call event
		}
		else
		{
			newSectionPending = false;
			if (PageIndex > 0 && contentChanged)
			{
				content.Add(section);
			}
			else
			{
				section.Add(new PageBreak());
				if (node is Table2)
				{
					// The empty paragraph sits between the page break and the Table2 that is about
					// to be added.
					section.Add(new Paragraph2());
				}
			}
			OnPageAdded(new ChangeTracker(section.Paragraphs));				// call event
			contentChanged = false;
		}
		content.PageIndex++;
	}

	public void Add(RtfNode node)
	{
		// A SectionProperties node becomes the current section and is added to content directly; a
		// break type other than Default counts as a new page and raises PageAdded, and the pending
		// new-page flag is dropped either way.
		var r = node as SectionProperties;
		if (r != null)
		{
			section = r;
			content.Add(section);
			if (section.BreakType != RtfBorderSide.Default)
			{
				content.PageIndex++;
				OnPageAdded(new ChangeTracker(section.Paragraphs));
			}
			contentChanged = false;
			newSectionPending = false;
			return;
		}

		// Any other node first starts the pending page, if one is pending.
		if (newSectionPending)
		{
			NewSection(node);
		}

		// An RtfEmptyNode still triggers the pending page but is not itself stored.
		if (!(node is RtfEmptyNode))
		{
			section.Add(node);
		}
	}

	public WordShape CreateShape(Element2 source)
	{
		return currentFrame.CreateFromSource(source);
	}

	private static string IntToRoman(int n)
	{
		if (n < 1 || n >= 6000)
		{
			return n.ToString();
		}
		StringBuilder sb = new StringBuilder(15);
		for (int i = 0; i < 4; i++)
		{
			int power = (int)Math.Pow(10, 3 - i);
			int digit = n / power;
			n -= digit * power;
			if (digit > 0)
			{
				sb.Append(romanDigits[digit - 1, i]);
			}
		}
		return sb.ToString();
	}

	/// <summary>
	/// Level text for a list level. The three bullet kinds share one fixed character, shown in the
	/// Symbol font set by GetOrCreateList, and None has no text. Other kinds use placeholders:
	/// level 3 with three level numbers gives "%1.%2.%3.", level 2 with two gives "%1.%2.", and any
	/// other case gives only its own number, such as "%4.".
	/// </summary>
	private static string GetDefaultNumberFormat(ListLevel lf)
	{
		switch (lf.NumberFormat)
		{
			case NumberFormat2.DiamondBullet:
			case NumberFormat2.Bullet:
			case NumberFormat2.SquareBullet:
				return "\uF0B7";
			case NumberFormat2.None:
				return string.Empty;
			default:
				int[] u = lf.LevelNumbers;
				if (u.Length == 3 && lf.Level >= 3)
				{
					return string.Format("%{0}.%{1}.%{2}.", lf.Level - 2, lf.Level - 1, lf.Level);
				}
				else if (u.Length == 2 && lf.Level >= 2)
				{
					return string.Format("%{0}.%{1}.", lf.Level - 1, lf.Level);
				}
				return string.Format("%{0}.", lf.Level);
		}
	}

	/// <summary>
	/// Resolves the id that list items refer to. A list with an OverrideId returns it. Otherwise
	/// the first list in the same table with the same LastAccessedLevel, which may be this list
	/// itself, supplies its OverrideId or, lacking one, its ListId, and that id is stored on both
	/// lists. Without a table or a match the result is 0.
	/// </summary>
	internal int GetListId(ListDefinition rlist)
	{
		int index = rlist.OverrideId;
		if (index > 0)
			return index;

		NumberFormat2 type = rlist.LastAccessedLevel;
		index = 0;

		ListTable parent = ((RtfNode)rlist).Parent as ListTable;
		if (parent != null)
		{
			for (int i = 0; i < parent.Count; i++)
			{
				ListDefinition r = parent[i] as ListDefinition;
				if (r != null && r.LastAccessedLevel == type)
				{
					index = r.OverrideId > 0 ? r.OverrideId : r.ListId;
					rlist.OverrideId = r.OverrideId = index;
					return index;
				}
			}
		}
		return index;
	}

	/// <summary>
	/// Returns the list for a number format, making it on first use; the search matches on
	/// LastAccessedLevel, so every call with the same format shares one list.
	/// </summary>
	internal ListDefinition GetOrCreateList(NumberFormat2 type)
	{
		ListDefinition n = null;
		ListTable t = content.Lists;

		if (t == null)
		{
			t = new ListTable(content);
			t.IsNested = false;
			content.Lists = t;
		}
		else
		{
			for (int i = 0; i < t.Count; i++)
			{
				ListDefinition r = t[i] as ListDefinition;
				if (r != null && r.LastAccessedLevel == type)
				{
					n = r;		// the list with the same type is found
					break;
				}
			}
		}

		if (n == null)
		{
			// TemplateId comes from the table's hash code, Style 9 is used below as the number of
			// levels, and OverrideId is the list's 1-based position after it is added, so the
			// first list gets 1.
			n = new ListDefinition(t);
			n.TemplateId = t.GetHashCode();
			n.Style = 9;
			n.LastAccessedLevel = type;
			t.Add(n);
			n.OverrideId = t.Count;

			var iLevels = new List<int>();
			for (int i = 0; i < n.Style; i++)
			{
				ListLevel lf = new ListLevel(n);
				int n1 = i + 1;
				// Outline levels accumulate entries 3, 5, 7 and so on, so level n has n entries;
				// other formats keep a single entry 1 at every level, which makes
				// GetDefaultNumberFormat give "%n." for them.
				if (type == NumberFormat2.Outline)
				{
					iLevels.Add(i * 2 + 3);
				}
				else
				{
					int r = iLevels.Count;
					if (r > 0)
						iLevels[r - 1] = r;
					else
						iLevels.Add(1 + r);
				}
				lf.StartAt = 1;
				lf.NumberFormat = type;
				lf.Level = n1;
				lf.LevelNumbers = iLevels.ToArray();
				lf.LevelText = GetDefaultNumberFormat(lf);
				// Each level is indented, and given a tab stop, by its level number times
				// LineSpacing: with the default 36, level 1 sits at 36 and level 3 at 108.
				float r1 = n1 * LineSpacing;
				var i1 = new List<float>();
				i1.Add(r1);
				lf.ParagraphProperties.TabStops = i1.ToArray();
				lf.ParagraphProperties.LeftIndent = r1;
				lf.ParagraphProperties.Spacing = LineSpacing;
				lf.ParagraphProperties.Font = CurrentFontValue;

				// Level text uses the default font, switched to Symbol at the same size and style
				// for the bullet formats.
				Font f = DefaultFont;
				switch (type)
				{
					case NumberFormat2.Bullet:
					case NumberFormat2.SquareBullet:
					case NumberFormat2.DiamondBullet:
						f = new Font("Symbol", f.Size, f.Style);
						break;
					default:
						break;
				}
				lf.RunProperties.Font = f;

				n.Add(lf);
			}
		}
		return n;
	}

	/// <summary>
	/// Adds one paragraph per item. The key is a 1-based list level: key 1 gives a ListItem at
	/// level 0 of the list for type, while a key of 0 or less gives a plain paragraph without a
	/// ListItem, which is then absent from the returned array. The current font and colour are
	/// registered again first and used for the text.
	/// </summary>
	public ListItem[] AddListItems(NumberFormat2 type, params KeyValuePair<int, string>[] items)
	{
		SetFont(font, false);
		SetColor(color);
		var result = new List<ListItem>();
		ListDefinition list = GetOrCreateList(type);
		StringFormat format = new StringFormat();
		ListIdValue = GetListId(list);
		for (int i = 0; i < items.Length; i++)
		{
			KeyValuePair<int, string> item = items[i];
			Paragraph2 paragraph = new Paragraph2((RtfNode)section);
			if (item.Key > 0)
			{
				ListItem li = new ListItem(paragraph.Contents);
				li.Level = item.Key - 1;
				li.ListDefinitionId = ListIdValue;
				paragraph.Add(li);
				result.Add(li);
			}
			// A fresh StringFormat has no flags, so the paragraph is clipped, may wrap and keeps
			// its alignment.
			ApplyStringFormat(paragraph, item.Value, font, format, 0f);
			Add(paragraph);
		}
		return result.ToArray();
	}

	#region Text

	public Paragraph2 AddText(string text)
	{
		// AddText keeps the current font, while AddTextWithFont and AddColoredText replace it;
		// every text call leaves its font and colour current for later calls.
		return AddTextRun(text, font, color, alignment);
	}

	public Paragraph2 AddTextWithFont(string text, Font font)
	{
		return AddTextRun(text, font, color, alignment);
	}

	public Paragraph2 AddColoredText(string text, Font font, Color color)
	{
		return AddTextRun(text, font, color, alignment);
	}

	/// <summary>
	/// The font reaches the paragraph through state: SetFont makes it current, and
	/// CreateParagraphFromText builds the runs with the current font and colour. The alignment is
	/// set after the text, so it replaces any alignment taken from the string format.
	/// </summary>
	public Paragraph2 AddTextRun(string text, Font font, Color color, Alignment align)
	{
		SetFont(font, false);
		SetColor(color);
		var paragraph = CreateParagraphFromText(text);
		paragraph.Alignment = align;
		Add(paragraph);
		return paragraph;
	}
	#endregion

	#region Images

	public Picture2 AddImage(Image image)
	{
		return AddImageWithAlignment(image, alignment);
	}

	public Picture2 AddImageWithAlignment(Image image, Alignment align)
	{
		// The picture is placed inline in the current section, not in the drawing frame.
		var pic = new Picture2((RtfNode)section, image);
		pic.Alignment = align;
		Add(pic);
		return pic;
	}

	public WordShape AddFloatingImage(Image image, WrapType2 wrapType, DashStyle3 style = DashStyle3.Default)
	{
		// The ZOrder value comes from the style argument. With a current frame the picture floats
		// in it and appears when the frame is committed; without one it goes to the section
		// through Add.
		var img = new PictureShape(image, -1f, -1f)
		{
			ZOrder = style,
			WrapType = wrapType
		};

		if (CurrentFrame != null)
		{
			CurrentFrame.AddElement(img);
		}
		else
		{
			Add(img);
		}

		return img;
	}
	#endregion

	/// <summary>
	/// AddPageBreak adds a BookmarkStart and AddSectionBreak a BookmarkEnd, both under name, so
	/// this marks the current position with nothing between the two.
	/// </summary>
	public void AddBookmark(string name)
	{
		AddPageBreak(name);
		AddSectionBreak(name);
	}

	public BookmarkStart AddPageBreak(string name)
	{
		var bm = new BookmarkStart(name);
		Add(bm);
		return bm;
	}

	public BookmarkEnd AddSectionBreak(string name)
	{
		var bm = new BookmarkEnd(name);
		Add(bm);
		return bm;
	}

	public HyperlinkField AddLine(string href)
	{
		return AddRawContent(href, null);
	}

	/// <summary>
	/// With a container the hyperlink goes straight into it and bypasses the page handling of Add.
	/// </summary>
	public HyperlinkField AddRawContent(string href, C1.C1Word.Objects.IRtfContent c)
	{
		var hl = new HyperlinkField(href);
		if (c == null)
		{
			Add(hl);
		}
		else
		{
			c.Add(hl);
		}
		return hl;
	}

	/// <summary>
	/// The previous frame is committed as it stands, then replaced by a new frame at rect, which
	/// later drawing calls fill.
	/// </summary>
	public DrawingNode AddFrame(RectangleF rect)
	{
		CommitFrame(false);
		currentFrame = CreateFrame(section, rect);
		return currentFrame;
	}

	// set rotation of the selected shape
	public void SetShapeRotation(float d)
	{
		if (selectedShape == null)
			throw new InvalidOperationException(C1.C1Word.Strings.Errors.NoSelectedShape);

		// Degrees are turned into radians and scaled by a fixed factor: 90 degrees gives about
		// 294,912.
		float r = (float)(d * 0.017453292519943295);
		selectedShape.Rotation = 187746.8f * r;
	}

	// set opacity of the selected shape
	public void SetShapeOpacity(int d)
	{
		if (selectedShape == null)
			throw new InvalidOperationException(C1.C1Word.Strings.Errors.NoSelectedShape);

		// Integer arithmetic from a percentage: 50 gives 32768 and 100 gives 65536.
		selectedShape.FillOpacity = 65536 * d / 100;
	}

	// set description of the selected shape
	public void SetShapeDescription(string d)
	{
		if (selectedShape == null)
			throw new InvalidOperationException(C1.C1Word.Strings.Errors.NoSelectedShape);

		selectedShape.Description = d;
	}

	// begin path
	internal void BeginPath(Pen p, Color c)
	{
		SetPen(p);
		SetColor(c);
		// The path is tied to the current frame; EndPath flushes it, closing its figures when
		// asked, and makes it the selected shape.
		currentPath = new ShapeOutline(currentFrame);
	}

	// end path
	internal void EndPath(bool closeFigures)
	{
		currentPath.Flush(closeFigures);
		selectedShape = currentPath;
		currentPath = null;
	}

	internal void DrawAndFillPath(bool stroke, bool fill, bool close)
	{
		DrawAndFillPath(stroke, fill, close, fillMode);
	}

	internal void DrawAndFillPath(bool stroke, bool fill, bool close, FillMode fillMode)
	{
	}

	internal void SetFillMode(FillMode fillMode)
	{
		this.fillMode = fillMode;
	}

	/// <summary>
	/// Draws a line connecting the two points specified by the coordinate pairs.
	/// </summary>
	/// <param name="pen">Draws the line.</param>
	/// <param name="pt1">The first point to connect.</param>
	/// <param name="pt2">The second point to connect.</param>
	public void DrawLine(Pen pen, PointF pt1, PointF pt2)
	{
		DrawLine(pen, pt1.X, pt1.Y, pt2.X, pt2.Y);
	}

	/// <summary>
	/// Draws a line connecting the two points specified by the coordinate pairs.
	/// </summary>
	/// <param name="p">Draws the line.</param>
	/// <param name="x1">Float containing the x-coordinate of the first point.</param>
	/// <param name="y1">Float containing the y-coordinate of the first point.</param>
	/// <param name="x2">Float containing the x-coordinate of the second point.</param>
	/// <param name="y2">Float containing the y-coordinate of the second point.</param>
	public void DrawLine(Pen p, float x1, float y1, float x2, float y2)
	{
		// A null or fully transparent pen draws nothing and leaves the selected shape unchanged.
		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);

		WordShape sh;
		// Inside an open path the two points extend the path and no shape is selected; otherwise
		// the frame supplies a line shape, which becomes the selected shape.
		if (currentPath != null)
		{
			currentPath.AddPoint(x1, y1);
			currentPath.AddPoint(x2, y2);
			sh = currentPath;
		}
		else
		{
			sh = selectedShape = currentFrame.GetOrAddLine(x1, y1, x2, y2);
		}

		// Pen width is scaled by 9525 and rounded: a 1-wide pen gives 9525 and a 2-wide pen 19050.
		// DrawImageInRect divides by the same factor to get the width back.
		sh.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		sh.Description = DocumentText;
		sh.LineColor = p.Color;
		sh.ZOrder = DashStyle3.Solid;
	}

	/// <summary>
	/// Draws a series of line segments that connect an array of PointF structures.
	/// </summary>
	/// <param name="p">Draws the line.</param>
	/// <param name="rgp">Array of PointF structures that represent the points to connect.</param>
	public void DrawLines(Pen p, PointF[] rgp)
	{
		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);

		WordShape sh;
		if (currentPath != null)
		{
			for (int i = 0; i < rgp.Length; i++)
			{
				currentPath.AddPoint(rgp[i].X, rgp[i].Y);
			}
			sh = currentPath;
		}
		else
		{
			sh = selectedShape = currentFrame.AddPolyline(rgp);
		}

		sh.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		sh.Description = DocumentText;
		sh.LineColor = p.Color;
		sh.ZOrder = DashStyle3.Solid;
	}

	[Obsolete("Use DrawLines instead")]
	public void DrawPolygon(Pen p, PointF[] rgp)
	{
		DrawLines(p, rgp);
	}

	public void DrawPolyline(Pen p, PointF[] rgp)
	{
		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);

		WordShape sh;
		if (currentPath != null)
		{
			for (int i = 0; i < rgp.Length; i++)
			{
				currentPath.AddPoint(rgp[i].X, rgp[i].Y);
			}
			sh = currentPath;
		}
		else
		{
			// Unlike DrawLines, which asks the frame for a polyline, this makes a polygon marked
			// stroke-only.
			sh = selectedShape = currentFrame.AddPolygon(rgp);
			sh.IsStrokeOnly = true;
		}

		sh.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		sh.Description = DocumentText;
		sh.LineColor = p.Color;
		sh.ZOrder = DashStyle3.Solid;
	}

	public void FillPolygon(Color color, PointF[] rgp, FillMode mode = FillMode.Alternate)
	{
		if (color.A == 0)
		{
			return;
		}

		SetColor(color);

		WordShape sh;
		if (currentPath != null)
		{
			for (int i = 0; i < rgp.Length; i++)
			{
				currentPath.AddPoint(rgp[i].X, rgp[i].Y);
			}
			sh = currentPath;
		}
		else if (selectedShape is ShapeOutline && ((ShapeOutline)selectedShape).IntersectsBounds(rgp))
		{
			sh = selectedShape;
		}
		else
		{
			sh = selectedShape = currentFrame.AddPolygon(rgp);
			sh.IsStrokeOnly = false;
		}

		// Opacity from alpha in integer arithmetic: alpha 255 gives 65536 and 128 gives 32896.
		sh.FillOpacity = 65536 * color.A / 255;
		sh.FillColor = color;
		sh.Filled = true;
		sh.ZOrder = DashStyle3.Solid;
	}

	public void DrawBeziers(Pen p, PointF[] rgp)
	{
		// The point count is checked before the pen, so a wrong count throws even with a
		// transparent pen. Valid counts are 4, 7, 10 and so on: a start point and three more per
		// curve.
		if (rgp.Length < 4 || rgp.Length % 3 != 1)
		{
			throw new InvalidOperationException(C1.C1Word.Strings.Errors.BeziersRequires);
		}

		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);

		WordShape sh;
		if (currentPath != null)
		{
			for (int i = 0; i < rgp.Length; i++)
			{
				currentPath.AddCurvePoint(rgp[i].X, rgp[i].Y);
			}
			sh = currentPath;
		}
		else
		{
			sh = selectedShape = currentFrame.AddSmoothCurve(rgp);
		}

		sh.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		sh.Description = DocumentText;
		sh.LineColor = p.Color;
		sh.IsStrokeOnly = true;
		sh.ZOrder = DashStyle3.Solid;

		DrawAndFillPath(false, false, true);
	}

	public void FillClosedBeziers(Color color, PointF[] rgp)
	{
		if (rgp.Length < 4 || rgp.Length % 3 != 1)
		{
			throw new InvalidOperationException(C1.C1Word.Strings.Errors.BeziersRequires);
		}
		// A curve whose last point differs from its first is not closed and is skipped without
		// error.
		if (rgp[0].X != rgp[rgp.Length - 1].X || rgp[0].Y != rgp[rgp.Length - 1].Y)
			return;
		if (color.A == 0)
			return;

		SetColor(color);

		WordShape sh;
		if (currentPath != null)
		{
			for (int i = 0; i < rgp.Length; i++)
			{
				currentPath.AddCurvePoint(rgp[i].X, rgp[i].Y);
			}
			sh = currentPath;
		}
		else if (selectedShape is ShapeOutline && ((ShapeOutline)selectedShape).IntersectsBounds(rgp))
		{
			sh = selectedShape;
		}
		else
		{
			sh = selectedShape = currentFrame.AddSmoothCurve(rgp);
			sh.IsStrokeOnly = false;
		}

		sh.FillOpacity = 65536 * color.A / 255;
		sh.FillColor = color;
		sh.Filled = true;
		sh.ZOrder = DashStyle3.Solid;
	}

	// draw a path specified by an array of points and an array of point types
	public void DrawPath(Pen p, PointF[] rgp, byte[] types, bool pixelOffsetModeHalf)
	{
		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);

		WordShape shp;
		// Path calls always create a new shape, even while a BeginPath path is open.
		selectedShape = shp = currentFrame.AddPathWithTypes(rgp, types, pixelOffsetModeHalf);
		shp.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		shp.Description = DocumentText;
		shp.LineColor = p.Color;
		shp.ZOrder = DashStyle3.Solid;
	}

	// fill a path specified by an array of points and an array of point types
	public void FillPath(Color color, PointF[] rgp, byte[] types, bool pixelOffsetModeHalf)
	{
		if (color.A == 0)
		{
			return;
		}

		SetColor(color);

		WordShape shp;
		selectedShape = shp = currentFrame.AddPathWithTypes(rgp, types, true);
		shp.FillOpacity = 65536 * color.A / 255;
		shp.FillColor = color;
		// The line colour is made transparent so only the interior shows.
		shp.LineColor = Color.Transparent;
		shp.Filled = true;
		shp.ZOrder = DashStyle3.Solid;
	}

	// draw a rectangle specified a 4 coordinates and dimensions
	public void DrawRectangle(Pen p, float x, float y, float w, float h)
	{
		DrawRectangle(p, new RectangleF(x, y, w, h));
	}

	public void DrawRectangle(Pen p, RectangleF r)
	{
		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);

		selectedShape = currentFrame.GetOrAddRectangle(r);
		selectedShape.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		selectedShape.Description = DocumentText;
		selectedShape.LineColor = p.Color;
		selectedShape.IsStrokeOnly = true;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	// fills the interior of a rectangle
	public void FillRectangle(Color color, float x, float y, float w, float h)
	{
		FillRectangle(color, new RectangleF(x, y, w, h));
	}

	// fills the interior of a rectangle
	public void FillRectangle(Color color, RectangleF r)
	{
		if (color.A == 0)
		{
			return;
		}

		SetColor(color);

		// A selected outline lying wholly inside r is filled instead of a rectangle being added.
		if (selectedShape is ShapeOutline && r.Contains(selectedShape.Bounds))
		{
			selectedShape.FillColor = color;
		}
		else
		{
			selectedShape = currentFrame.GetOrAddRectangle(r);
			selectedShape.IsStrokeOnly = false;
		}

		selectedShape.FillOpacity = 65536 * color.A / 255;
		selectedShape.FillColor = color;
		selectedShape.Filled = true;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	// draws a rounded rectangle specified by a rectangle and the radii for the arcs
	public void DrawRoundedRectangle(Pen p, RectangleF r, SizeF rds)
	{
		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);
		// The radius is ten times the sum of the two radii: 4 by 4 gives 80. FillRoundedRectangle
		// falls back to a plain rectangle when this is 0; this method does not.
		float radius = 10f * (rds.Width + rds.Height);
		selectedShape = currentFrame.GetOrAddRoundedRectangle(r, radius);
		selectedShape.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		selectedShape.Description = DocumentText;
		selectedShape.LineColor = p.Color;
		selectedShape.IsStrokeOnly = true;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	// fills a rounded rectangle specified by a rectangle and the radii for the arcs
	public void FillRoundedRectangle(Color color, RectangleF r, SizeF rds)
	{
		if (color.A == 0)
		{
			return;
		}

		SetColor(color);
		float radius = 10f * (rds.Width + rds.Height);
		if (radius > 0f)
		{
			selectedShape = currentFrame.GetOrAddRoundedRectangle(r, radius);
		}
		else
		{
			selectedShape = currentFrame.GetOrAddRectangle(r);
		}
		selectedShape.FillOpacity = 65536 * color.A / 255;
		selectedShape.FillColor = color;
		selectedShape.Filled = true;
		selectedShape.IsStrokeOnly = false;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	/// <summary>
	/// Draws an ellipse defined by a bounding rectangle.
	/// </summary>
	public void DrawEllipse(Pen p, float x, float y, float w, float h)
	{
		DrawEllipse(p, new RectangleF(x, y, w, h));
	}

	public void DrawEllipse(Pen p, RectangleF r)
	{
		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);
		selectedShape = currentFrame.GetOrAddEllipse(r);
		selectedShape.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		selectedShape.Description = DocumentText;
		selectedShape.LineColor = p.Color;
		selectedShape.IsStrokeOnly = true;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	/// <summary>
	/// Fills the interior of an ellipse defined by a bounding rectangle.
	/// </summary>
	public void FillEllipse(Color color, float x, float y, float w, float h)
	{
		FillEllipse(color, new RectangleF(x, y, w, h));
	}

	public void FillEllipse(Color color, RectangleF r)
	{
		if (color.A == 0)
		{
			return;
		}

		SetColor(color);
		selectedShape = currentFrame.GetOrAddEllipse(r);
		selectedShape.FillOpacity = 65536 * color.A / 255;
		selectedShape.FillColor = color;
		selectedShape.Filled = true;
		selectedShape.IsStrokeOnly = false;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	public void DrawPie(Pen p, RectangleF r, float stAngle, float swAngle)
	{
		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);
		// Pies come from AddArc with its last argument true, while DrawArc and FillArc use
		// AddArcSegment.
		selectedShape = currentFrame.AddArc(r, stAngle, swAngle, true);
		selectedShape.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		selectedShape.Description = DocumentText;
		selectedShape.LineColor = p.Color;
		selectedShape.IsStrokeOnly = true;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	public void FillPie(Color color, RectangleF r, float stAngle, float swAngle)
	{
		if (color.A == 0)
		{
			return;
		}

		SetColor(color);
		selectedShape = currentFrame.AddArc(r, stAngle, swAngle, true);
		selectedShape.FillOpacity = 65536 * color.A / 255;
		selectedShape.FillColor = color;
		selectedShape.Filled = true;
		selectedShape.IsStrokeOnly = false;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	public void DrawArc(Pen p, RectangleF r, float stAngle, float swAngle)
	{
		if (p == null || p.Color.A == 0)
		{
			return;
		}

		SetPen(p);

		// Inside an open path the arc is added as Bezier points and the method returns without
		// setting line width or colour.
		if (currentPath != null)
		{
			PointF[] items = CalculateArcPoints(r, stAngle, swAngle);
			for (int i = 0; i < items.Length; i++)
			{
				currentPath.AddCurvePoint(items[i].X, items[i].Y);
			}
			return;
		}

		selectedShape = currentFrame.AddArcSegment(r, stAngle, swAngle, true);
		selectedShape.LineWidth = (int)Math.Round((double)(9525f * p.Width));
		selectedShape.Description = DocumentText;
		selectedShape.LineColor = p.Color;
		selectedShape.IsStrokeOnly = true;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	public void FillArc(Color color, RectangleF r, float stAngle, float swAngle)
	{
		if (color.A == 0)
		{
			return;
		}

		SetColor(color);

		selectedShape = currentFrame.AddArcSegment(r, stAngle, swAngle, true);
		selectedShape.FillOpacity = 65536 * color.A / 255;
		selectedShape.FillColor = color;
		selectedShape.Filled = true;
		selectedShape.IsStrokeOnly = false;
		selectedShape.ZOrder = DashStyle3.Solid;
	}

	/// <summary>
	/// Turns part of an ellipse into cubic Bezier points: a start point, then two control points
	/// and an end point per segment, so the count is 3n+1 as DrawBeziers requires. Angles are in
	/// degrees and each point is the centre plus (w/2·cos a, -h/2·sin a), so positive angles go up
	/// on screen. An empty rectangle gives no points.
	/// </summary>
	private PointF[] CalculateArcPoints(RectangleF rectangle, float sw, float sw1)
	{
		if (rectangle.IsEmpty)
		{
			return new PointF[0];
		}

		var pts = new List<PointF>();

		if (sw1 > 360f)
		{
			sw1 = 360f;
		}
		else if (sw1 < -360f)
		{
			sw1 = -360f;
		}

		// A whole turn starting at 0 is built from four quarter curves beginning and ending at the
		// right-hand middle point, 13 points in all.
		if (sw == 0d && sw1 == 360d)
		{
			float x = rectangle.X;
			float y = rectangle.Y;
			float w = rectangle.Width;
			float w2 = rectangle.Width / 2f;
			float dw = (float)(w2 * BezierCircleFactor);
			float h = rectangle.Height;
			float h2 = rectangle.Height / 2f;
			float dh = (float)(h2 * BezierCircleFactor);
			// ellipse built of four cubic Bezier quarters
			pts.Add(new PointF(x + w, y + h2));
			pts.Add(new PointF(x + w, y + h2 + dh));

			pts.Add(new PointF(x + w2 + dw, y + h));
			pts.Add(new PointF(x + w2, y + h));

			pts.Add(new PointF(x + w2 - dw, y + h));
			pts.Add(new PointF(x, y + h2 + dh));

			pts.Add(new PointF(x, y + h2));
			pts.Add(new PointF(x, y + h2 - dh));

			pts.Add(new PointF(x + w2 - dw, y));
			pts.Add(new PointF(x + w2, y));

			pts.Add(new PointF(x + w2 + dw, y));
			pts.Add(new PointF(x + w, y + h2 - dh));
			pts.Add(new PointF(x + w, y + h2));
		}
		else
		{
			var w2 = rectangle.Width / 2f;
			var h2 = rectangle.Height / 2f;

			// One segment per started 90 degrees: a 135-degree sweep gives 2 segments of 67.5
			// degrees, and a sweep of 0 gives no segment and only the start point.
			int nsp = (int)Math.Ceiling((double)(Math.Abs(sw1) / 90f));

			if (nsp == 0)
			{
				float a = (float)(Math.PI * sw / 180d);
				pts.Add(new PointF(rectangle.X + w2 + w2 * (float)Math.Cos(a), rectangle.Y + h2 - h2 * (float)Math.Sin(a)));
			}
			else
			{
				float angF = (float)(Math.PI * sw1 / (180 * nsp));

				for (var i = 0; i < nsp; i++)
				{
					var a1 = (float)(Math.PI * sw / 180d + i * angF);

					var cosa = (float)Math.Cos(a1);
					var sina = (float)Math.Sin(a1);

					var cosa1 = (float)Math.Cos(a1 + angF);
					var sina1 = (float)Math.Sin(a1 + angF);

					var p1 = new PointF(rectangle.X + w2 + w2 * cosa, rectangle.Y + h2 - h2 * sina);
					var p2 = new PointF(rectangle.X + w2 + w2 * cosa1, rectangle.Y + h2 - h2 * sina1);

					// tangent directions at the endpoints of the segment
					var xd1 = -w2 * sina;
					var yd1 = -h2 * cosa;
					var xd2 = -w2 * sina1;
					var yd2 = -h2 * cosa1;

					// The control-point factor grows with the segment angle: a 90-degree segment
					// gets the full circle factor and a 45-degree one half of it.
					var fact = (float)(BezierCircleFactor * Math.Abs(angF) * 2d / Math.PI);

					if (i == 0)
					{
						pts.Add(p1);
					}

					// The sign of the sweep flips the tangents, so negative sweeps run the other
					// way round.
					int sign = Math.Sign(sw1);

					pts.Add(AddToEnd(p1, new PointF(p1.X + sign * xd1, p1.Y + sign * yd1), fact));

					pts.Add(AddToEnd(p2, new PointF(p2.X - sign * xd2, p2.Y - sign * yd2), fact));
					pts.Add(p2);
				}
			}
		}

		return pts.ToArray();
	}

	// a line from a to b is split at distance f and resulting point returned
	private PointF AddToEnd(PointF a, PointF b, float f)
	{
		// b only gives the direction: the offset is cut to length 1 and then scaled by f, so the
		// result lies f units from a toward b whatever the distance to b.
		float dX = b.X - a.X;
		float dY = b.Y - a.Y;
		float len = (float)Math.Sqrt(dX * dX + dY * dY);
		PointF c = new PointF(a.X + dX / len, a.Y + dY / len);

		dX = c.X - a.X;
		dY = c.Y - a.Y;
		len = (float)Math.Sqrt(dX * dX + dY * dY) * f;
		return new PointF(a.X + dX * len, a.Y + dY * len);
	}

	/// <summary>
	/// Splits text into lines for a layout width and returns each as a pair: X is the start index
	/// and Y the length. Breaks may fall at the characters of wrapChars; at each one the text since
	/// the line start is measured, and a line that grows too wide is cut at the last break that
	/// still fitted. CR, LF and CR LF always end a line; NoWrap turns measuring off, leaving only
	/// those breaks.
	/// </summary>
	private static PointF[] GetWrapPoints(string text, Font font, RectangleF rectangle, StringFormat format, int startIndex = 0)
	{
		List<PointF> ptsLst = new List<PointF>();

		int prevSpacePos = -1;
		int prevPos = 0;
		int textLen = text != null ? text.Length : 0;
		bool isWrapped = false;
		bool wrapEnabled = (format.FormatFlags & StringFormatFlags.NoWrap) == 0;

		for (int i = startIndex; i < textLen; i++)
		{
			char ch = text[i];
			if (wrapChars.IndexOf(ch) >= 0)
			{
				if (wrapEnabled)
				{
					isWrapped = MeasureTextSize(text.Substring(prevPos, i - prevPos + 1), font).Width > rectangle.Width;
				}
				if (!isWrapped)
				{
					prevSpacePos = i;
				}
				if (ch == '\r' || ch == '\n')
				{
					if (isWrapped && prevSpacePos > -1)
					{
						ptsLst.Add(new PointF(prevPos, prevSpacePos - prevPos + 1));
						prevPos = prevSpacePos + 1;
					}

					ptsLst.Add(new PointF(prevPos, i - prevPos));

					// A CR followed by LF counts as a single line end.
					if (ch == '\r' && i + 1 < textLen && text[i + 1] == '\n')
					{
						i++;
					}
					prevPos = i + 1;
					isWrapped = false;
					prevSpacePos = -1;
					continue;
				}
				else if (isWrapped)
				{
					// When no earlier break fitted, the line is cut at the current break even
					// though it is too wide.
					if (prevSpacePos < 0)
					{
						prevSpacePos = i;
					}
					ptsLst.Add(new PointF(prevPos, prevSpacePos - prevPos + 1));
					i = prevPos = prevSpacePos + 1;
					isWrapped = false;
					prevSpacePos = -1;
				}
			}
		}
		// The remaining text becomes the last line, cut once more at the last fitting break when
		// it is too wide.
		if (prevPos < textLen)
		{
			if (wrapEnabled && !isWrapped)
			{
				isWrapped = MeasureTextSize(text.Substring(prevPos, textLen - prevPos), font).Width > rectangle.Width;
			}

			if (isWrapped && prevSpacePos > -1)
			{
				ptsLst.Add(new PointF(prevPos, prevSpacePos - prevPos + 1));
				prevPos = prevSpacePos + 1;
			}
			ptsLst.Add(new PointF(prevPos, textLen - prevPos));
		}
		return ptsLst.ToArray();
	}

	/// <summary>
	/// The measuring call fills two integers that are read as thousandths of the font size: 500 and
	/// 1200 for a 12-point font give 6 by 14.4. Null text is measured as empty.
	/// </summary>
	internal static SizeF MeasureTextSize(string text, Font font)
	{
		if (text == null) text = string.Empty;

		int pall1 = default(int), pall2 = default(int);
		RtfFont.LookupSubset(font).MeasureText(text, font.GdiVerticalFont, ref pall1, ref pall2, 1000);
		var m = (float)(pall1 / 1000d * font.Size);
		var d = (float)(pall2 / 1000d * font.Size);

		return new SizeF(m, d);
	}

	/// <summary>
	/// Height is the number of lines times the line height, plus 0.5. Line height is font size
	/// times the family's line spacing over its em height; if that ratio is 1.15, a 12-point font
	/// has 13.8 per line and three lines measure 41.9. A negative width skips wrapping and returns
	/// the single-line size; otherwise the returned width is width itself.
	/// </summary>
	public static SizeF MeasureWrappedText(string text, Font font, float width, StringFormat format, int startIndex)
	{
		if (width < 0f)
		{
			return MeasureTextSize(text, font);
		}

		FontFamily fam = font.FontFamily;
		int lineSpacing = fam.GetLineSpacing(font.Style);
		int emHeight = fam.GetEmHeight(font.Style);
		var hei = font.Size * lineSpacing / emHeight;
		var layout = new RectangleF(0f, 0f, width, 2147483647f);
		float h = GetWrapPoints(text, font, layout, format, 0).Length * hei + 0.5f;
		return new SizeF(width, h);
	}

	/// <summary>
	/// Measures without wrapping.
	/// </summary>
	public SizeF MeasureText2(string text, Font font)
	{
		return MeasureWrappedText(text, font, -1f, StringFormat.GenericDefault, 0);
	}

	/// <summary>
	/// Measures text wrapped to width with the generic default format.
	/// </summary>
	public SizeF ListLevelFormat(string text, Font font, float width)
	{
		return MeasureWrappedText(text, font, width, StringFormat.GenericDefault, 0);
	}

	/// <summary>
	/// A null font or format falls back to the current font and the generic default format; any
	/// negative width means no wrapping, while a width of 0 still wraps.
	/// </summary>
	public SizeF MeasureText(string text, Font font, float width, StringFormat format)
	{
		if (font == null)
		{
			font = CurrentFontValue;
		}
		if (width < 0f)
		{
			width = -1f;
		}
		if (format == null)
		{
			format = StringFormat.GenericDefault;
		}

		return MeasureWrappedText(text, font, width, format, 0);
	}

	/// <summary>
	/// Calc width additional (over standard) distance between chars to fit text to specifed width
	/// </summary>
	/// <param name="s">String to measure</param>
	/// <param name="font">Font</param>
	/// <param name="width">Width in pts</param>
	public static float FitTextCharSpacing(String s, Font font, double width)
	{
		// Extra spacing per character that stretches text to width: text measuring 80 with 10
		// characters and a width of 100 gives 2. Text already as wide or wider gives 0.
		SizeF size = MeasureTextSize(s, font);
		if (width > size.Width)
		{
			return (float)(width - size.Width) / s.Length;
		}
		return 0f;
	}

	/// <summary>
	/// Adjusts the font size until the measured width is within 0.1 of width, changing the size by
	/// 2·d/length each round: 10 characters measuring 90 against 100 grow by 2 points. It also
	/// stops once the text is wider than width by more than its character count. Fonts made along
	/// the way are disposed, but the caller's font is never disposed.
	/// </summary>
	public static Font FitTextCharHeight(String s, Font font, double width)
	{
		Font nf = font;
		while (true)
		{
			SizeF size = MeasureTextSize(s, nf);
			double d = width - size.Width;

			if (Math.Abs(d) < 0.1 || d < -s.Length)
				break;

			float i = nf.Size + (float)(2d * d / s.Length);
			Font f = new Font(nf.FontFamily, i, nf.Style, nf.Unit, nf.GdiCharSet, nf.GdiVerticalFont);
			if (nf != font)
				nf.Dispose();
			nf = f;
		}
		return nf;
	}

	public Paragraph2 CreateParagraph(Font font)
	{
		return CreateParagraphWithFont(string.Empty, font);
	}

	public Paragraph2 CreateParagraphFromText(string text)
	{
		StringFormat format = new StringFormat();
		return CreateIndentedParagraph(text, format, 0f);
	}

	public Paragraph2 CreateParagraphWithFont(string text, Font font)
	{
		StringFormat format = new StringFormat();
		return CreateParagraphWithFormat(text, font, format, 0f);
	}

	public Paragraph2 CreateFormattedParagraph(string text, StringFormat format)
	{
		return CreateIndentedParagraph(text, format, 0f);
	}

	public Paragraph2 CreateFormattedParagraphWithFont(string text, Font font, StringFormat format)
	{
		return CreateParagraphWithFormat(text, font, format, 0f);
	}

	public Paragraph2 CreateIndentedParagraph(string text, StringFormat format, float indent)
	{
		// The text uses the current font; the float argument is passed on as rightIndent.
		return CreateParagraphWithFormat(text, font, format, indent);
	}

	public Paragraph2 CreateParagraphWithFormat(string text, Font font, StringFormat format, float rightIndent)
	{
		// The paragraph gets the current section as parent but is not added to it; AddTextRun does
		// that through Add and DrawStringFormatted through a text frame.
		Paragraph2 result = new Paragraph2((RtfNode)section);

		ApplyStringFormat(result, text, font, format, rightIndent);

		return result;
	}

	/// <summary>
	/// Fills a paragraph with text in the current colour, first making font current if it is not
	/// already. A format without NoClip makes the paragraph clipped; NoWrap and vertical direction
	/// are copied over. Vertical text takes its alignment from LineAlignment and other text from
	/// Alignment; Near leaves the alignment as it is.
	/// </summary>
	internal void ApplyStringFormat(Paragraph2 result, string text, Font font, StringFormat format, float rightIndent)
	{
		if (text == null) text = string.Empty;

		if (this.font != font)
		{
			SetFont(font, false);
		}

		bool clipped = (format.FormatFlags & StringFormatFlags.NoClip) == 0;
		bool noWrap = (format.FormatFlags & StringFormatFlags.NoWrap) != 0;
		bool vertical = (format.FormatFlags & StringFormatFlags.DirectionVertical) != 0;

		result.ForeColor = color;
		result.Clipped = clipped;
		result.NoWrap = noWrap;

		if (vertical)
		{
			result.TextDirection = (format.FormatFlags & StringFormatFlags.DirectionRightToLeft) != 0
				? RtfTextDirection.VerticalFarEast : RtfTextDirection.Vertical;
		}

		if (vertical)
		{
			switch (format.LineAlignment)
			{
				case StringAlignment.Near: break;
				case StringAlignment.Center:
					result.Alignment = Alignment.Center2;
					break;
				case StringAlignment.Far:
					result.Alignment = Alignment.Right2;
					break;
			}
		}
		else
		{
			switch (format.Alignment)
			{
				case StringAlignment.Near: break;
				case StringAlignment.Center:
					result.Alignment = Alignment.Center2;
					break;
				case StringAlignment.Far:
					result.Alignment = Alignment.Right2;
					break;
			}
		}

		TextRun run = null;
		// Each Environment.NewLine piece becomes one TextRun, with a TextWrapBreak between
		// consecutive runs, so "a", NewLine, "b" gives run, break, run. Every run uses the current
		// font and colour, the shape fill colour as highlight, and the rightIndent value as its
		// CharacterSpacing.
		string[] tmp = text.Split(new[] { Environment.NewLine }, StringSplitOptions.None);
		for (int i = 0; i < tmp.Length; i++)
		{
			string txt = tmp[i];

			if (run != null)
			{
				result.Add(new TextWrapBreak());
			}

			run = new TextRun(txt, this.font);
			run.ForeColor = color;
			run.HighlightColor = shapeFillColor;
			run.CharacterSpacing = rightIndent;

			result.Add(run);
		}
	}

	public void DrawString(string s, RectangleF layoutRectangle)
	{
		DrawText(s, font, color, layoutRectangle);
	}

	public int DrawText(string s, Font font, Color color, RectangleF layoutRectangle)
	{
		return DrawStringFormatted(s, font, color, layoutRectangle, StringFormat.GenericDefault);
	}

	/// <summary>
	/// Null or empty text adds nothing and returns 0; otherwise the whole text goes into a text-box
	/// shape in the current frame and its full length is returned, with no check of how much fits.
	/// </summary>
	public int DrawStringFormatted(string s, Font font, Color color, RectangleF layoutRectangle, StringFormat format)
	{
		if (s == null || s.Length == 0)
		{
			return 0;
		}

		SetFont(font, false);
		SetColor(color);

		Paragraph2 r = CreateFormattedParagraph(s, format);

		AddTextFrame(layoutRectangle, r, false);

		return s.Length;
	}

	public int DrawStringAtPoint(string s, Font font, Color color, PointF point)
	{
		// The point is taken as the text's bottom-left corner: the rectangle starts one text
		// height above it and is as wide as the unwrapped text.
		SizeF size = MeasureTextSize(s, font);
		RectangleF rect = new RectangleF(point.X, point.Y - size.Height, size.Width, size.Height);

		return DrawStringFormatted(s, font, color, rect, StringFormat.GenericDefault);
	}

	public void AddTextFrame(RectangleF rectangle, Paragraph2 r, bool anchorWrapRegion = false)
	{
		if (r == null)
		{
			return;
		}

		CreateTextShape(rectangle, r, anchorWrapRegion);

		selectedShape.TextFlow = r.TextDirection;
		selectedShape.IsTextBox = true;

		// Fitting the shape to the text is turned off only for text that may wrap.
		if (!r.NoWrap)
		{
			selectedShape.FitShapeToText = false;
		}
	}

	internal void CreateTextShape(RectangleF rectangle, RtfNode rc, bool anchorWrapRegion = false)
	{
		if (rc == null)
		{
			return;
		}

		selectedShape = currentFrame.GetOrAddTextBox(rectangle, anchorWrapRegion);
		selectedShape.TextContent.Add(rc);
		selectedShape.IsStrokeOnly = false;
		// Zero text insets let the text use the whole rectangle.
		selectedShape.TextLeft = 0;
		selectedShape.TextTop = 0;
		selectedShape.TextRight = 0;
		selectedShape.TextBottom = 0;
	}

	public void DrawImage(Image image, RectangleF rect)
	{
		DrawImageInRect(image, rect, RectangleF.Empty);
	}

	public void DrawImageInRect(Image image, RectangleF destRect, RectangleF srcRect)
	{
		if (image == null || destRect == RectangleF.Empty)
		{
			return;
		}

		// An image may fill the selected shape instead of adding a picture: the shape must have no
		// picture and an RtfShape element, and the target, grown by 1 plus the pen width (seven
		// times that for outlines with curve points), must contain the shape's bounds. A pen of 2
		// gives a margin of 3, or 21 for a curved outline.
		if (selectedShape != null && selectedShape.Picture == null && selectedShape.Element is RtfShape)
		{
			RectangleF test = destRect;
			float indent = 1f + selectedShape.LineWidth / 9525f;
			if (selectedShape is ShapeOutline && ((ShapeOutline)selectedShape).HasCurvePoints) indent *= 7f;
			test.Inflate(indent, indent);

			if (test.Contains(selectedShape.Bounds))
			{
				test.Inflate(-indent, -indent);
				// Outlines always take the image; other shapes take it only when they also cover
				// the target rectangle itself.
				if (selectedShape is ShapeOutline || selectedShape.Bounds.Contains(test))
				{
					// the image can be placed into the previously created frame
					selectedShape.FillImage = image;
					return;
				}
			}
		}

		selectedShape = currentFrame.GetOrAddPicture(destRect);
		selectedShape.Picture = new Picture2((RtfNode)section, image)
		{
			Height = (float)destRect.Height,
			Width = (float)destRect.Width,
		};
		selectedShape.Description = DocumentText;
		// Cropping applies when srcRect is set, differs from destRect and does not contain it;
		// each crop is how far destRect reaches past their intersection on that side. Example:
		// dest (0,0,100,100) and src (10,0,100,100) meet at (10,0,90,100), giving CropLeft 10 and
		// no other crop.
		if (!srcRect.IsEmpty && srcRect != destRect && RectangleF.Union(srcRect, destRect) != srcRect)
		{	// cropping
			RectangleF intersect = RectangleF.Intersect(srcRect, destRect);
			if (intersect.Left > destRect.Left)
				selectedShape.Picture.CropLeft = (float)(intersect.Left - destRect.Left);
			if (intersect.Right < destRect.Right)
				selectedShape.Picture.CropRight = (float)(destRect.Right - intersect.Right);
			if (intersect.Top > destRect.Top)
				selectedShape.Picture.CropTop = (float)(intersect.Top - destRect.Top);
			if (intersect.Bottom < destRect.Bottom)
				selectedShape.Picture.CropBottom = (float)(destRect.Bottom - intersect.Bottom);
		}
	}

	/// <summary>
	/// Places the metafile at the printable area's top-left corner, shrunk with its aspect ratio
	/// kept when it is larger than the area. Example: 800 by 400 in a 500 by 700 area becomes 500
	/// by 250; 1000 by 1000 in that area is limited by width and becomes 500 by 500.
	/// </summary>
	public void DrawMetafile(Metafile m)
	{
		float x = PrintableArea.Left;
		float y = PrintableArea.Top;

		SizeF s = Picture2.GetSizeInPoints(m);
		float width = s.Width;
		float height = s.Height;
		float wd = PrintableArea.Width;
		float hg = PrintableArea.Height;
		if (width > wd && height > hg)
		{
			if (width / wd > height / hg)
			{
				height = wd / width * height;
				width = wd;
			}
			else
			{
				width = hg / height * width;
				height = hg;
			}
		}
		else
		{
			if (width > wd)
			{
				height = wd / width * height;
				width = wd;
			}
			else if (height > hg)
			{
				width = hg / height * width;
				height = hg;
			}
		}

		RectangleF destRect = new RectangleF(x, y, width, height);
		DrawMetafileShape(m, destRect, destRect.Size, s, true);
	}

	public void DrawMetafileInRect(Metafile m, RectangleF destRect)
	{
		DrawMetafileShape(m, destRect, destRect.Size, Picture2.GetSizeInPoints(m), true);
	}

	internal void DrawMetafileScaled(Metafile m, RectangleF destRect, SizeF metaSize)
	{
		DrawMetafileShape(m, destRect, destRect.Size, metaSize, true);
	}

	internal void DrawMetafileShape(Metafile m, RectangleF destRect, SizeF destSize, SizeF metaSize, bool e = true)
	{
		// The frame that RenderMetafile filled is added straight to the document, and currentFrame
		// still refers to it afterwards.
		if (RenderMetafile(m, destRect, destSize, metaSize, e))
		{
			Add(currentFrame);
		}
	}

	// splits the metafile into graphic primitives and stores them in the current frame
	internal bool RenderMetafile(Metafile m, RectangleF destRect, SizeF destSize, SizeF metaSize, bool e = true)
	{
		if (m == null || destRect == RectangleF.Empty)
		{
			return false;
		}

		// Each metafile gets its own frame at destRect, which replaces the current frame without
		// committing it.
		currentFrame = CreateFrame(section, destRect);

		// Factors that map metafile size to destination size: a 200-wide metafile drawn 100 wide
		// gives 0.5.
		ShapeScaleX = destSize.Width / metaSize.Width;
		ShapeScaleY = destSize.Height / metaSize.Height;

		new EmfRenderer(this).Render(m, e);
		return true;
	}

	internal DrawingNode CreateDefaultFrame()
	{
		RectangleF area = PrintableArea;
		// The default frame has the printable area's size but starts at 0,0.
		return CreateFrame(section, new RectangleF(0f, 0f, area.Width, area.Height));
	}

	internal static DrawingNode CreateFrame(RtfNode owner, RectangleF destRect)
	{
		// The frame's own extent runs from 0,0 to the rectangle's size, while its group bounds
		// carry the rectangle's position.
		return new DrawingNode(owner)
		{
			Left = 0f,
			Top = 0f,
			Right = (float)destRect.Width,
			Bottom = (float)destRect.Height,
			GroupLeft = (float)destRect.Left,
			GroupTop = (float)destRect.Top,
			GroupRight = (float)destRect.Right,
			GroupBottom = (float)destRect.Bottom
		};
	}

	internal void FinishShape(DrawingNode shape)
	{
	}

	internal void CommitFrame(bool clean)
	{
		// A frame is added only when it has shapes and is not in the section yet, so committing
		// twice adds it once. A pending new page is started before the frame is added.
		if (currentFrame != null && currentFrame.Shapes.Count > 0 && !section.Contains(currentFrame))
		{
			if (newSectionPending)
			{
				NewSection(null);
			}
			FinishShape(currentFrame);
			Add(currentFrame);
		}

		// With clean false the committed frame stays current, and later shapes go into that same
		// object.
		if (clean)
		{
			currentFrame = CreateDefaultFrame();
		}
	}

	public void StartNewSection(bool keepSection = false)
	{
		// keepSection true commits the frame and starts a fresh one but keeps writing to the same
		// page.
		CommitFrame(true);
		if (!keepSection)
		{
			newSectionPending = true;
		}
	}

	public void SetPaintMode()
	{
		pendingBreak = true;
	}

	public void SetDrawMode()
	{
		pendingPageBreak = true;
	}

	public void SetPageMargins(SizeF s, Margins m)
	{
		// Each size and margin is multiplied by 0.7 before comparison. Only when one differs is a
		// new SectionProperties made current and contentChanged set, so a later NewSection with
		// PageIndex above 0 adds it to content.
		float pointsToTweips = 0.7f;

		SizeF u = new SizeF(s.Width * pointsToTweips, s.Height * pointsToTweips);
		float pl = m.Left * pointsToTweips;
		float pt = m.Top * pointsToTweips;
		float pr = m.Right * pointsToTweips;
		float pb = m.Bottom * pointsToTweips;

		if (u != section.PageSize
			|| pl != section.LeftMargin
			|| pt != section.TopMargin
			|| pr != section.RightMargin
			|| pb != section.BottomMargin
			)
		{
			section = new SectionProperties((RtfNode)content)
			{
				PageSize = u,
				LeftMargin = pl,
				TopMargin = pt,
				RightMargin = pr,
				BottomMargin = pb
			};
			contentChanged = true;
		}
	}

	internal void ResetFonts()
	{
		// Only alignment and the font's style change; family and size stay. Before any font is set
		// only alignment changes.
		alignment = Alignment.Default2;
		if (font != null)
		{
			font = new Font(font, FontStyle.Regular);
		}
	}

	/// <summary>
	/// Counts through every node and recurses into any node that is itself a container. Page breaks
	/// count pages, each TextWrapBreak a line, and each Paragraph2 a paragraph and a line. In a
	/// TextRun a word starts at each non-whitespace character after whitespace or the run start:
	/// "ab cd" gives 2 words, 4 characters and 1 space, and a word split across two runs counts
	/// twice. A null container gives zeros.
	/// </summary>
	internal void CountElements(C1.C1Word.Objects.IRtfContent container, out int pages, out int words, out int characters, out int spaces, out int lines, out int paragraphs)
	{
		pages = words = characters = spaces = lines = paragraphs = 0;
		if (container == null)
		{
			return;
		}

		foreach (RtfNode node in container)
		{
			if (node is PageBreak)
			{
				pages++;
			}
			else if (node is TextWrapBreak)
			{
				lines++;
			}
			else if (node is Paragraph2)
			{
				paragraphs++;
				lines++;
			}
			else if (node is TextRun)
			{
				bool newWord = true;
				string text = ((TextRun)node).Text;
				for (int i = 0; i < text.Length; i++)
				{
					if (char.IsWhiteSpace(text[i]))
					{
						newWord = true;
						spaces++;
					}
					else
					{
						if (newWord)
						{
							newWord = false;
							words++;
						}
						characters++;
					}
				}
			}
			if (node is C1.C1Word.Objects.IRtfContent)
			{
				int p, w, c, s, l, g;
				CountElements(node as C1.C1Word.Objects.IRtfContent, out p, out w, out c, out s, out l, out g);
				pages += p;
				words += w;
				characters += c;
				spaces += s;
				lines += l;
				paragraphs += g;
			}
		}
	}

	internal void CountElementsWithOffset(out int pages, out int words, out int characters, out int spaces, out int lines, out int paragraphs)
	{
		CountElements(content, out pages, out words, out characters, out spaces, out lines, out paragraphs);
		// The document counts as one page plus one per page break.
		pages = pages + 1;
	}

	/// <summary>
	/// Throws FormatException with the fixed RTF error text when condition is false; the XML and
	/// DOCX variants below do the same with their own texts.
	/// </summary>
	internal static void ThrowIfNotRtf(bool condition)
	{
		if (!condition)
			throw new FormatException(C1.C1Word.Strings.Errors.IncorrectRtf);
	}

	internal static void ThrowIfNotXml(bool condition)
	{
		if (!condition)
			throw new FormatException(C1.C1Word.Strings.Errors.IncorrectXml);
	}

	internal static void ThrowIfNotDocx(bool condition)
	{
		if (!condition)
			throw new FormatException(C1.C1Word.Strings.Errors.IncorrectDocx);
	}

	#region Helpers

	/// <summary>
	/// Characters skipped between RTF tokens, NUL and form feed included.
	/// </summary>
	internal static bool IsRtfWhitespace(char c)
	{
		switch (c)
		{
			case '\0':
			case '\t':
			case '\r':
			case '\f':
			case '\n':
			case ' ':
				return true;
		}
		return false;
	}

	internal static bool IsRtfDelimiter(char c)
	{
		switch (c)
		{
			case '{':
			case '}':
			case '\\':
			case ' ':
				return true;
		}
		return false;
	}

	/// <summary>
	/// Unlike IsRtfDelimiter, this set includes the semicolon and leaves out the space.
	/// </summary>
	internal static bool IsRtfTerminator(char c)
	{
		switch (c)
		{
			case '{':
			case '}':
			case ';':
			case '\\':
				return true;
		}
		return false;
	}

	#endregion

	#region Object place section details

	/// <summary>convert string to RTF BorderStyle value</summary>
	internal static BorderStyle ParseBorderStyle(string p)
	{
		switch (p)
		{
			case "brdrs":
				return BorderStyle.Single;
			case "brdrdb":
				return BorderStyle.Double;
			case "brdrth":
				return BorderStyle.ThickThin;
			case "brdrsh":
				return BorderStyle.ThickThinSmall;
			case "brdrdot":
				return BorderStyle.Dotted;
			case "brdrdash":
				return BorderStyle.Dashed;
			case "brdrdashsm":
				return BorderStyle.DashedSmall;
			case "brdrhair":
				return BorderStyle.Hairline;
			case "brdrdashd":
				return BorderStyle.DashDotDashed;
			case "brdrdashdd":
				return BorderStyle.DashDotDotted;
			case "brdrtriple":
				return BorderStyle.Triple;
			case "brdrtnthsg":
				return BorderStyle.ThinThickSmallGap;
			case "brdrthtnsg":
				return BorderStyle.ThickThinSmallGap;
			case "brdrtnthtnsg":
				return BorderStyle.ThinThickThinSmallGap;
			case "brdrtnthmg":
				return BorderStyle.ThinThickMediumGap;
			case "brdrthtnmg":
				return BorderStyle.ThickThinMediumGap;
			case "brdrtnthtnmg":
				return BorderStyle.ThinThickThinMediumGap;
			case "brdrtnthlg":
				return BorderStyle.ThinThickLargeGap;
			case "brdrthtnlg":
				return BorderStyle.ThickThinLargeGap;
			case "brdrtnthtnlg":
				return BorderStyle.ThinThickThinLargeGap;
			case "brdrwavy":
				return BorderStyle.Wavy;
			case "brdrwavydb":
				return BorderStyle.DoubleWavy;
			case "brdrdashdotstr":
				return BorderStyle.DashDotStroked;
			case "brdremboss":
				return BorderStyle.Emboss;
			case "brdrengrave":
				return BorderStyle.Engrave;
			case "none":
				return BorderStyle.None2;
			default:
				return BorderStyle.BorderStyle;
		}
	}

	// convert RTF BorderStyle value to string
	internal static string FormatBorderStyle(BorderStyle p)
	{
		switch (p)
		{
			case BorderStyle.None2:
				return string.Empty;
			default:
				return "brdrs";
			case BorderStyle.Double:
				return "brdrdb";
			case BorderStyle.ThickThin:
				return "brdrth";
			case BorderStyle.ThickThinSmall:
				return "brdrsh";
			case BorderStyle.Dotted:
				return "brdrdot";
			case BorderStyle.Dashed:
				return "brdrdash";
			case BorderStyle.DashedSmall:
				return "brdrdashsm";
			case BorderStyle.Hairline:
				return "brdrhair";
			case BorderStyle.DashDotDashed:
				return "brdrdashd";
			case BorderStyle.DashDotDotted:
				return "brdrdashdd";
			case BorderStyle.Triple:
				return "brdrtriple";
			case BorderStyle.ThickThinSmallGap:
				return "brdrthtnsg";
			case BorderStyle.ThinThickSmallGap:
				return "brdrtnthsg";
			case BorderStyle.ThinThickThinSmallGap:
				return "brdrtnthtnsg";
			case BorderStyle.ThickThinMediumGap:
				return "brdrthtnmg";
			case BorderStyle.ThinThickMediumGap:
				return "brdrtnthmg";
			case BorderStyle.ThinThickThinMediumGap:
				return "brdrtnthtnmg";
			case BorderStyle.ThickThinLargeGap:
				return "brdrthtnlg";
			case BorderStyle.ThinThickLargeGap:
				return "brdrtnthlg";
			case BorderStyle.ThinThickThinLargeGap:
				return "brdrtnthtnlg";
			case BorderStyle.Wavy:
				return "brdrwavy";
			case BorderStyle.DoubleWavy:
				return "brdrwavydb";
			case BorderStyle.DashDotStroked:
				return "brdrdashdotstr";
			case BorderStyle.Emboss:
				return "brdremboss";
			case BorderStyle.Engrave:
				return "brdrengrave";
		}
	}

	#endregion

	#region Static helpers

	#region Paper size

	/// <summary>
	/// Paper sizes in points, width by height: A4 is 595.3 by 841.9 and Letter 612 by 792. Kinds
	/// without a case, Custom among them, get the Letter size.
	/// </summary>
	internal static SizeF GetPaperSize(PaperKind paperKind)
	{
		switch (paperKind)
		{
			case PaperKind.A2:
				return new SizeF(1190.6f, 1683.8f);
			case PaperKind.A3:
				return new SizeF(841.9f, 1190.6f);
			case PaperKind.A3Extra:
				return new SizeF(912.8f, 1261.4f);
			case PaperKind.A3ExtraTransverse:
				return new SizeF(912.8f, 1261.4f);
			case PaperKind.A3Rotated:
				return new SizeF(1190.6f, 841.9f);
			case PaperKind.A3Transverse:
				return new SizeF(841.9f, 1190.6f);
			case PaperKind.A4:
				return new SizeF(595.3f, 841.9f);
			case PaperKind.A4Extra:
				return new SizeF(669f, 912.8f);
			case PaperKind.A4Plus:
				return new SizeF(595.3f, 935.4f);
			case PaperKind.A4Rotated:
				return new SizeF(841.9f, 595.3f);
			case PaperKind.A4Small:
				return new SizeF(595.3f, 841.9f);
			case PaperKind.A4Transverse:
				return new SizeF(595.3f, 841.9f);
			case PaperKind.A5:
				return new SizeF(419.5f, 595.3f);
			case PaperKind.A5Extra:
				return new SizeF(493.2f, 666.1f);
			case PaperKind.A5Rotated:
				return new SizeF(595.3f, 419.5f);
			case PaperKind.A5Transverse:
				return new SizeF(419.5f, 595.3f);
			case PaperKind.A6:
				return new SizeF(297.6f, 419.5f);
			case PaperKind.A6Rotated:
				return new SizeF(419.5f, 297.6f);
			case PaperKind.APlus:
				return new SizeF(643.5f, 1009.1f);
			case PaperKind.B4:
				return new SizeF(708.7f, 1000.6f);
			case PaperKind.B4Envelope:
				return new SizeF(708.7f, 1000.6f);
			case PaperKind.B4JisRotated:
				return new SizeF(1031.8f, 728.5f);
			case PaperKind.B5:
				return new SizeF(498.9f, 708.7f);
			case PaperKind.B5Envelope:
				return new SizeF(498.9f, 708.7f);
			case PaperKind.B5Extra:
				return new SizeF(569.8f, 782.4f);
			case PaperKind.B5JisRotated:
				return new SizeF(728.5f, 515.9f);
			case PaperKind.B5Transverse:
				return new SizeF(515.9f, 728.5f);
			case PaperKind.B6Envelope:
				return new SizeF(498.9f, 354.3f);
			case PaperKind.B6Jis:
				return new SizeF(362.8f, 515.9f);
			case PaperKind.B6JisRotated:
				return new SizeF(515.9f, 362.8f);
			case PaperKind.BPlus:
				return new SizeF(864.6f, 1380.5f);
			case PaperKind.C3Envelope:
				return new SizeF(918.4f, 1298.3f);
			case PaperKind.C4Envelope:
				return new SizeF(649.1f, 918.4f);
			case PaperKind.C5Envelope:
				return new SizeF(459.2f, 649.1f);
			case PaperKind.C65Envelope:
				return new SizeF(323.1f, 649.1f);
			case PaperKind.C6Envelope:
				return new SizeF(323.1f, 459.2f);
			case PaperKind.CSheet:
				return new SizeF(1224f, 1584f);
			case PaperKind.DLEnvelope:
				return new SizeF(311.8f, 623.6f);
			case PaperKind.DSheet:
				return new SizeF(1584f, 2448f);
			case PaperKind.ESheet:
				return new SizeF(2448f, 3168f);
			case PaperKind.Executive:
				return new SizeF(522f, 756f);
			case PaperKind.Folio:
				return new SizeF(612f, 936f);
			case PaperKind.GermanLegalFanfold:
				return new SizeF(612f, 936f);
			case PaperKind.GermanStandardFanfold:
				return new SizeF(612f, 864f);
			case PaperKind.InviteEnvelope:
				return new SizeF(623.6f, 623.6f);
			case PaperKind.IsoB4:
				return new SizeF(708.7f, 1000.6f);
			case PaperKind.ItalyEnvelope:
				return new SizeF(311.8f, 652f);
			case PaperKind.JapaneseDoublePostcard:
				return new SizeF(566.9f, 419.5f);
			case PaperKind.JapaneseDoublePostcardRotated:
				return new SizeF(419.5f, 566.9f);
			case PaperKind.JapanesePostcard:
				return new SizeF(283.5f, 419.5f);
			case PaperKind.JapanesePostcardRotated:
				return new SizeF(419.5f, 283.5f);
			case PaperKind.Ledger:
				return new SizeF(1224f, 792f);
			case PaperKind.Legal:
				return new SizeF(612f, 1008f);
			case PaperKind.LegalExtra:
				return new SizeF(667.8f, 1080f);
			case PaperKind.Letter:
				return new SizeF(612f, 792f);
			case PaperKind.LetterExtra:
				return new SizeF(667.8f, 864f);
			case PaperKind.LetterExtraTransverse:
				return new SizeF(667.8f, 864f);
			case PaperKind.LetterPlus:
				return new SizeF(612f, 933.1f);
			case PaperKind.LetterRotated:
				return new SizeF(792f, 612f);
			case PaperKind.LetterSmall:
				return new SizeF(612f, 792f);
			case PaperKind.LetterTransverse:
				return new SizeF(595.8f, 792f);
			case PaperKind.MonarchEnvelope:
				return new SizeF(279f, 540f);
			case PaperKind.Note:
				return new SizeF(612f, 792f);
			case PaperKind.Number10Envelope:
				return new SizeF(297f, 684f);
			case PaperKind.Number11Envelope:
				return new SizeF(324f, 747f);
			case PaperKind.Number12Envelope:
				return new SizeF(342f, 792f);
			case PaperKind.Number14Envelope:
				return new SizeF(360f, 828f);
			case PaperKind.Number9Envelope:
				return new SizeF(243.7f, 639f);
			case PaperKind.PersonalEnvelope:
				return new SizeF(261f, 468f);
			case PaperKind.Prc16K:
				return new SizeF(413.9f, 609.4f);
			case PaperKind.Prc16KRotated:
				return new SizeF(413.9f, 609.4f);
			case PaperKind.Prc32K:
				return new SizeF(275f, 428f);
			case PaperKind.Prc32KBig:
				return new SizeF(275f, 428f);
			case PaperKind.Prc32KBigRotated:
				return new SizeF(275f, 428f);
			case PaperKind.Prc32KRotated:
				return new SizeF(275f, 428f);
			case PaperKind.PrcEnvelopeNumber1:
				return new SizeF(289.1f, 467.7f);
			case PaperKind.PrcEnvelopeNumber10:
				return new SizeF(918.4f, 1298.3f);
			case PaperKind.PrcEnvelopeNumber10Rotated:
				return new SizeF(1298.3f, 918.4f);
			case PaperKind.PrcEnvelopeNumber1Rotated:
				return new SizeF(467.7f, 289.1f);
			case PaperKind.PrcEnvelopeNumber2:
				return new SizeF(289.1f, 498.9f);
			case PaperKind.PrcEnvelopeNumber2Rotated:
				return new SizeF(498.9f, 289.1f);
			case PaperKind.PrcEnvelopeNumber3:
				return new SizeF(354.3f, 498.9f);
			case PaperKind.PrcEnvelopeNumber3Rotated:
				return new SizeF(498.9f, 354.3f);
			case PaperKind.PrcEnvelopeNumber4:
				return new SizeF(311.8f, 589.6f);
			case PaperKind.PrcEnvelopeNumber4Rotated:
				return new SizeF(589.6f, 311.8f);
			case PaperKind.PrcEnvelopeNumber5:
				return new SizeF(311.8f, 623.6f);
			case PaperKind.PrcEnvelopeNumber5Rotated:
				return new SizeF(623.6f, 311.8f);
			case PaperKind.PrcEnvelopeNumber6:
				return new SizeF(340.2f, 652f);
			case PaperKind.PrcEnvelopeNumber6Rotated:
				return new SizeF(652f, 340.2f);
			case PaperKind.PrcEnvelopeNumber7:
				return new SizeF(453.5f, 652f);
			case PaperKind.PrcEnvelopeNumber7Rotated:
				return new SizeF(652f, 453.5f);
			case PaperKind.PrcEnvelopeNumber8:
				return new SizeF(340.2f, 875.9f);
			case PaperKind.PrcEnvelopeNumber8Rotated:
				return new SizeF(875.9f, 340.2f);
			case PaperKind.PrcEnvelopeNumber9:
				return new SizeF(649.1f, 918.4f);
			case PaperKind.PrcEnvelopeNumber9Rotated:
				return new SizeF(918.4f, 649.1f);
			case PaperKind.Quarto:
				return new SizeF(609.4f, 779.5f);
			case PaperKind.Standard10x11:
				return new SizeF(720f, 792f);
			case PaperKind.Standard10x14:
				return new SizeF(720f, 1008f);
			case PaperKind.Standard11x17:
				return new SizeF(792f, 1224f);
			case PaperKind.Standard12x11:
				return new SizeF(864f, 792f);
			case PaperKind.Standard15x11:
				return new SizeF(1080f, 792f);
			case PaperKind.Standard9x11:
				return new SizeF(648f, 792f);
			case PaperKind.Statement:
				return new SizeF(396f, 612f);
			case PaperKind.Tabloid:
				return new SizeF(792f, 1224f);
			case PaperKind.TabloidExtra:
				return new SizeF(841.7f, 1296f);
			case PaperKind.USStandardFanfold:
				return new SizeF(1071f, 792f);
			default:
				return GetPaperSize(PaperKind.Letter);
		}
	}
	#endregion

	/// <summary>
	/// Returns the first installed culture with the given LCID, or the current UI culture when none
	/// matches.
	/// </summary>
	internal static CultureInfo GetCultureByLcid(int lcid)
	{
		var cis = CultureInfo.GetCultures(CultureTypes.InstalledWin32Cultures);
		for (int i = 0; i < cis.Length; i++)
		{
			if (cis[i].TextInfo.LCID == lcid)
			{
				return cis[i];
			}
		}
		return CultureInfo.CurrentUICulture;
	}

	#region convert units (Pixels to Points)

	/// <summary>
	/// Converts at 96 pixels and 72 points per inch: 96 pixels are 72 points.
	/// </summary>
	public static float PixelsToPoints(float pixValue)
	{
		return (float)(pixValue / 96d * 72d);
	}

	public static SizeF PixelsToPointsSize(SizeF pixSize)
	{
		return new SizeF(PixelsToPoints(pixSize.Width), PixelsToPoints(pixSize.Height));
	}

	public static RectangleF PixelsToPointsRect(RectangleF pixRectangle)
	{
		return new RectangleF(PixelsToPoints(pixRectangle.X), PixelsToPoints(pixRectangle.Y), PixelsToPoints(pixRectangle.Width), PixelsToPoints(pixRectangle.Height));
	}

	/// <summary>
	/// The inverse conversion: 72 points are 96 pixels.
	/// </summary>
	public static float PointsToPixels(float pointValue)
	{
		return (float)(pointValue / 72d * 96d);
	}

	public static SizeF PointsToPixelsSize(SizeF pointSize)
	{
		return new SizeF(PointsToPixels(pointSize.Width), PointsToPixels(pointSize.Height));
	}

	public static RectangleF PointsToPixelsRect(RectangleF pointRectangle)
	{
		return new RectangleF(PointsToPixels(pointRectangle.X), PointsToPixels(pointRectangle.Y), PointsToPixels(pointRectangle.Width), PointsToPixels(pointRectangle.Height));
	}
	#endregion
	#endregion

	#region Colors

	// add color to the color table, return its index or -1 if transparent
	internal int AddColor(Color colorValue)
	{
		if (ThemeColor.IsTransparent(colorValue))
		{
			return -1;
		}

		int c = content.Colors.Count;
		for (int i = 0; i < c; i++)
		{
			ThemeColor rc = content.Colors[i];
			if ((rc.Color.A == colorValue.A) && (rc.Color.R == colorValue.R) && (rc.Color.G == colorValue.G) && (rc.Color.B == colorValue.B))
			{
				return i;
			}
		}
		content.Colors.Add(new ThemeColor(colorValue));
		return c;
	}

	internal Color GetColor(int nIndex)
	{
		RtfColorTable col = content.Colors;
		// An index past the end of the table gives opaque black.
		if (nIndex < col.Count)
		{
			return content.Colors[nIndex].Color;
		}
		return Color.FromArgb(255, 0, 0, 0);
	}

	#region Theme colors

	internal Color[] GetPaletteColors(string theme)
	{
		// An unknown, empty or null theme name falls back to the shared Office palette.
		if (!string.IsNullOrEmpty(theme) && palettes.ContainsKey(theme) && palettes[theme] != null)
		{
			return palettes[theme];
		}
		return officePalette;
	}

	/// <summary>
	/// Stores as many colours as the Office palette holds, 12: each entry that is missing or zero
	/// (by ThemeColor.IsZero) is taken from the Office palette. A null colors stores the Office
	/// array itself.
	/// </summary>
	internal void SetPalette(string theme, Color[] colors)
	{
		Color[] defColors = officePalette;
		if (colors == null)
		{
			colors = defColors;
		}
		else
		{
			var c = new List<Color>();
			for (int i = 0; i < defColors.Length; i++)
			{
				if (i < colors.Length && !ThemeColor.IsZero(colors[i]))
				{
					c.Add(colors[i]);
				}
				else
				{
					c.Add(defColors[i]);
				}
			}
			colors = c.ToArray();
		}

		if (palettes.ContainsKey(theme))
		{
			palettes[theme] = colors;
			return;
		}
		palettes.Add(theme, colors);
	}

	internal Color GetColorIndex(string colorName, string theme)
	{
		int index = GetThemeColorIndex(colorName);
		return GetPaletteColors(theme)[index];
	}

	internal void SetPaletteColor(string colorName, string theme, Color color)
	{
		int index = GetThemeColorIndex(colorName);
		// The palette is cloned, so changing one entry never alters the shared Office array or
		// another theme.
		Color[] colors = (Color[])GetPaletteColors(theme).Clone();
		if (colors[index] != color)
		{
			colors[index] = color;
			SetPalette(theme, colors);
		}
	}

	internal Color GetOfficeColor(int themeIndex)
	{
		return GetColorOrWhite(themeIndex, GetPaletteColors("Office"));
	}

	/// <summary>
	/// Looks for an Office theme colour and tint that give color. An exact match gives tint 0. A
	/// colour with alpha below 255 is tried as a darkened theme colour with tint A/255 - 1, checked
	/// through TintColor. An opaque colour is tried as a lightened one: each channel is solved for
	/// the tint, the three estimates must agree within a tolerance that tightens as channels move
	/// further from the theme colour, and only channels more than 4 above the theme value are
	/// averaged.
	/// </summary>
	internal bool TryFindOfficeColor(Color color, out int themeIndex, out double tint)
	{
		tint = 0;
		themeIndex = 0;

		Color[] themeColors = GetPaletteColors("Office");

		for (int index = 0; index < themeColors.Length; index++)
		{
			if (color.Equals(themeColors[index]))
			{
				tint = 0;
				themeIndex = index;
				return true;
			}

			if (color.A < 255)
			{
				double t0 = (color.A / 255d) - 1;
				if (TintColor(themeColors[index], t0).Equals(color))
				{
					tint = t0;
					themeIndex = index;
					return !double.IsNaN(tint);
				}
			}
			else
			{
				// 255.1 rather than 255 keeps the division finite when a theme channel is 255.
				// Example: (164,192,222) against the fifth Office entry (74,130,189) gives 0.4975,
				// 0.4964 and 0.5008, which agree, so the result is index 4 with a tint of about
				// 0.498.
				double t1 = 1 - ((255 - color.R) / (255.1 - themeColors[index].R));
				double t2 = 1 - ((255 - color.G) / (255.1 - themeColors[index].G));
				double t3 = 1 - ((255 - color.B) / (255.1 - themeColors[index].B));

				if (!(t1 < 0) && !(t2 < 0) && !(t3 < 0))
				{	// negative t indicates darker theme color was used. only unsigned tint values are applicable
					double epsilon1 = 0.5 / Math.Abs(1 + color.R - themeColors[index].R);
					double epsilon2 = 0.5 / Math.Abs(1 + color.G - themeColors[index].G);
					double epsilon3 = 0.5 / Math.Abs(1 + color.B - themeColors[index].B);
					if (Math.Abs(t1 - t2) < 3d * (epsilon1 + epsilon2) / 4d &&
						Math.Abs(t2 - t3) < 3d * (epsilon2 + epsilon3) / 4d &&
						Math.Abs(t1 - t3) < 3d * (epsilon1 + epsilon3) / 4d)
					{
						int n = 0;
						double tt = 0;
						if (epsilon1 < 0.1)
						{
							tt += t1;
							n++;
						}
						if (epsilon2 < 0.1)
						{
							tt += t2;
							n++;
						}
						if (epsilon3 < 0.1)
						{
							tt += t3;
							n++;
						}

						// When no channel qualifies, n is 0, the tint is NaN and the method
						// returns false.
						tint = tt / n;
						themeIndex = index;
						return !double.IsNaN(tint);
					}
				}
			}
		}

		return false; // no twin found
	}

	/// <summary>
	/// The six-digit RGB hex is mapped to a lower-case colour name for seven values, with both
	/// 008000 and 00FF00 named green; any other colour returns its hex in lower case, with '#' when
	/// hash is true, so (18,52,86) gives "#123456".
	/// </summary>
	internal static string ColorToName(Color color, bool hash)
	{
		string colorSixDigits = ColorToHex(color);

		switch (colorSixDigits)
		{
			case "000000":
				return KnownColor.Black.ToString().ToLower();
			case "0000FF":
				return KnownColor.Blue.ToString().ToLower();
			case "008000":
			case "00FF00":
				return KnownColor.Green.ToString().ToLower();
			case "FF0000":
				return KnownColor.Red.ToString().ToLower();
			case "FFFF00":
				return KnownColor.Yellow.ToString().ToLower();
			case "FF00FF":
				return KnownColor.Magenta.ToString().ToLower();
			case "FFFFFF":
				return KnownColor.White.ToString().ToLower();
			default:
				return hash ? "#" + colorSixDigits.ToLower() : (colorSixDigits).ToLower();
		}
	}

	internal static string ColorToHex(Color color)
	{
		// ToArgb printed as eight hex digits is AARRGGBB, so the six characters from index 2 are
		// RRGGBB.
		return color.ToArgb().ToString("X8").Substring(2, 6);
	}

	internal static int GetThemeColorIndex(string colorName)
	{
		// Names are trimmed and matched without case; anything unknown maps to 0, the same index
		// as window, bg1 and lt1.
		switch (colorName.Trim().ToLower())
		{
			case "window":
			case "bg1":
			case "lt1":
				return 0;
			case "windowtext":
			case "dk1":
			case "tx1":
				return 1;
			case "bg2":
			case "lt2":
				return 2;
			case "tx2":
			case "dk2":
				return 3;
			case "accent1":
				return 4;
			case "accent2":
				return 5;
			case "accent3":
				return 6;
			case "accent4":
				return 7;
			case "accent5":
				return 8;
			case "accent6":
				return 9;
			case "hlink":
			case "hyperlink":
				return 10;
			case "followedhyperlink":
			case "followedhlink":
			case "folhyperlink":
			case "folhlink":
				return 11;
			default:
				return 0;
		}
	}

	internal static Color GetColorOrWhite(int themeIndex, Color[] themeColors)
	{
		// An index outside the array gives opaque white.
		return themeIndex >= 0 && themeIndex < themeColors.Length
			? themeColors[themeIndex]
			: Color.FromArgb(255, 255, 255, 255);
	}

	/// <summary>
	/// A positive tint blends toward white with a factor of 1 - tint rounded to two decimals; a
	/// negative tint scales alpha and every channel by 1 + tint. Example: tint -0.25 turns
	/// (255,100,100,100) into (191,75,75,75). Zero or NaN returns the colour unchanged.
	/// </summary>
	internal static Color TintColor(Color c0, double tint)
	{
		if (tint == 0 || double.IsNaN(tint))
		{
			return c0;
		}
		byte a = c0.A;
		byte r = c0.R;
		byte g = c0.G;
		byte b = c0.B;

		if (tint > 0)
		{
			double f = Math.Round(1 - (double)tint, 2);

			r = (byte)Math.Round(r * f + (255d) * (1 - f));
			g = (byte)Math.Round(g * f + (255d) * (1 - f));
			b = (byte)Math.Round(b * f + (255d) * (1 - f));
		}
		else
		{
			double f = Math.Round(1 + (double)tint, 2);

			a = (byte)Math.Round(a * f);
			r = (byte)Math.Round(r * f);
			g = (byte)Math.Round(g * f);
			b = (byte)Math.Round(b * f);
		}

		return Color.FromArgb(a, r, g, b);
	}
	#endregion

	// add font to the font table and make it current
	internal void SetFont(Font font, bool isSymbol = false)
	{
		if (font == null)
		{
			return;
		}

		RtfFont rtfFont = null;
		int fontIndex = -1;
		foreach (RtfFont rf in content.Fonts)
		{
			if (rf.Matches(font))
			{
				rtfFont = rf;
				fontIndex = content.Fonts.GetOrAddFont((Font)rf);
				break;
			}
		}

		if (rtfFont == null)
		{
			rtfFont = new RtfFont(font);
			fontIndex = content.Fonts.Count;
			content.Fonts.Add(rtfFont);
			rtfFont.Index = fontIndex;
		}
		else
		{
			rtfFont.Assign(font);
		}

		if (!isSymbol)
		{
			this.font = font;
			if (defaultFont == null)
			{
				defaultFont = font;
			}
		}
	}

	internal void SetPen(Pen p)
	{
		// A null pen leaves the current pen in place.
		if (p != null)
		{
			pen = p;
		}
	}

	/// <summary>
	/// The colour always becomes current, but only a colour with non-zero alpha enters the colour
	/// table.
	/// </summary>
	internal void SetColor(Color color)
	{
		this.color = color;
		if (this.color.A == 0)
		{
			return;
		}

		AddColor(this.color);
	}

	#endregion

	private static string[,] romanDigits = new string[,]
	{
		{ "M", "C", "X", "I" },
		{ "MM", "CC", "XX", "II" },
		{ "MMM", "CCC", "XXX", "III" },
		{ "MMMM", "CD", "XL", "IV" },
		{ "MMMMM", "D", "L", "V" },
		{ null, "DC", "LX", "VI" },
		{ null, "DCC", "LXX", "VII" },
		{ null, "DCCC", "LXXX", "VIII" },
		{ null, "CM", "XC", "IX" }
	};

	/// <summary>
	/// Characters at which GetWrapPoints may break a line: space, hyphen, tab, LF and CR.
	/// </summary>
	private static string wrapChars = " -\t\n\r";

	/// <summary>
	/// Twelve colours in the index order of GetThemeColorIndex: window or first background, text,
	/// second background, second text, six accents, hyperlink and followed hyperlink.
	/// GetPaletteColors returns this array for unknown themes.
	/// </summary>
	internal static Color[] officePalette = new Color[]
	{
		Color.FromArgb(255, 255, 255, 255),
		Color.FromArgb(255, 0, 0, 0),
		Color.FromArgb(255, 239, 239, 231),
		Color.FromArgb(255, 24, 73, 123),
		Color.FromArgb(255, 74, 130, 189),
		Color.FromArgb(255, 198, 81, 74),
		Color.FromArgb(255, 156, 186, 90),
		Color.FromArgb(255, 132, 101, 165),
		Color.FromArgb(255, 74, 174, 198),
		Color.FromArgb(255, 247, 150, 66),
		Color.FromArgb(255, 24, 12, 189),
		Color.FromArgb(255, 99, 0, 156)
	};

	/// <summary>
	/// Signature of the metafileHandler field: the context, the renderer, the EMF+ record type, its
	/// flags and a reader over the record.
	/// </summary>
	internal delegate bool EmfPlusRecordHandler(DocumentContext context, EmfRenderer renderer, EmfPlusRecordType recordType, int flags, BinaryReader reader);
}
