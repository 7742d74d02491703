/*
 * Models one document section: its page size, margins, header/footer distances, column spacing,
 * page borders, break type, header, footer, columns and body paragraphs. Every constructor funnels
 * into Initialize, which builds the child collections and sets default layout values; Reset reuses
 * it to clear those collections in place. ReadToken handles RTF tokens for the section, turning
 * twip values into points by dividing by 20, and nested "sect" groups become child sections passed
 * through Add. Add consults the pending-break flags on the shared DocumentContext before appending
 * a node. WriteRtf emits the section back as RTF, and a WordDocument instance gets a reduced
 * preamble.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Xml;
using Drawing = System.Drawing;
using C1.C1Word.Objects;

// Represents a section element.
internal class SectionProperties : RtfBorders, IFieldHost, IRtfContent, IEnumerable, GroupNode, IRtfWritable, FieldHost
{
	private SizeF pageSize;
	private float leftMargin;
	private float rightMargin;
	private float topMargin;
	private float bottomMargin;
	private float columnSpacing;
	private float headerDistance;
	private float footerDistance;
	private HeaderSection header;
	private FooterSection footer;
	private int viewScale;
	private int sectionRsid;
	private RtfBorderSide breakType;
	private bool flagged;
	private ParagraphCollection paragraphs;
	private RtfColumns columns;
	private TocField tocField;

	/// <summary>
	/// Defaults to A4 paper; the size comes from DocumentContext.GetPaperSize.
	/// </summary>
	public SectionProperties() : this(System.Drawing.Printing.PaperKind.A4)
	{
	}

	public SectionProperties(System.Drawing.Printing.PaperKind paperKind)
	{
		this.Initialize(DocumentContext.GetPaperSize(paperKind), true);
	}

	/// <summary>
	/// Takes the page size from the parent's document, so a nested section starts with the
	/// document-wide size rather than a paper kind.
	/// </summary>
	internal SectionProperties(RtfNode parent) : base(parent)
	{
		this.Initialize(parent.Document.PageSize, true);
	}

	/// <summary>
	/// With create true, new header, footer, column and paragraph objects are built. With create
	/// false, the existing objects are cleared and kept, so references to them stay valid. Either
	/// way the size and the default margins, distances, column spacing and view scale (100) are set
	/// again. breakType, sectionRsid, the ContainingBlock flag and Toc are not touched here, so
	/// they keep their values through Reset.
	/// </summary>
	private void Initialize(SizeF size, bool create)
	{
		if (create)
		{
			this.header = new HeaderSection(this);
			this.footer = new FooterSection(this);
			this.columns = new RtfColumns(this);
			this.paragraphs = new ParagraphCollection(this);
		}
		else
		{
			this.header.Paragraphs.Clear();
			this.footer.Paragraphs.Clear();
			this.columns.Clear();
			this.paragraphs.Clear();
		}
		this.pageSize = size;
		this.leftMargin = 85.05f;
		this.rightMargin = 42.55f;
		this.topMargin = 56.7f;
		this.bottomMargin = 56.7f;
		this.headerDistance = 35.45f;
		this.footerDistance = 35.45f;
		this.columnSpacing = 35.4f;
		this.viewScale = 100;
	}

	public RtfNode Current
	{
		get
		{
			return this.paragraphs.Current;
		}
	}

	public int Count
	{
		get
		{
			return this.paragraphs.Count;
		}
	}

	public RtfColumns Columns
	{
		get
		{
			return this.columns;
		}
	}

	/// <summary>
	/// Reads the pageSize field directly, so the A4 fallback in PageSize does not apply here.
	/// Example: width 595.3 with margins 85.05 and 42.55 gives a text width of 467.7, starting at x
	/// = 85.05.
	/// </summary>
	public RectangleF TextArea
	{
		get
		{
			float width = this.pageSize.Width - this.leftMargin - this.rightMargin;
			float attribute = this.pageSize.Height - this.topMargin - this.bottomMargin;
			return new RectangleF(this.leftMargin, this.topMargin, width, attribute);
		}
	}

	public SizeF PageSize
	{
		get
		{
			// An empty size, for example one never set, reports A4 instead; the stored field stays
			// empty.
			if (!this.pageSize.IsEmpty)
			{
				return this.pageSize;
			}
			return DocumentContext.GetPaperSize(System.Drawing.Printing.PaperKind.A4);
		}
		set
		{
			this.pageSize = value;
		}
	}

	public float LeftMargin
	{
		get
		{
			return this.leftMargin;
		}
		set
		{
			this.leftMargin = value;
		}
	}

	public float RightMargin
	{
		get
		{
			return this.rightMargin;
		}
		set
		{
			this.rightMargin = value;
		}
	}

	public float TopMargin
	{
		get
		{
			return this.topMargin;
		}
		set
		{
			this.topMargin = value;
		}
	}

	public float BottomMargin
	{
		get
		{
			return this.bottomMargin;
		}
		set
		{
			this.bottomMargin = value;
		}
	}

	public bool ContainingBlock
	{
		get
		{
			return this.flagged;
		}
		set
		{
			this.flagged = value;
		}
	}

	public RtfBorderSide BreakType
	{
		get
		{
			return this.breakType;
		}
		set
		{
			this.breakType = value;
		}
	}

	public ParagraphCollection Paragraphs
	{
		get
		{
			return this.paragraphs;
		}
	}

	public TocField Toc
	{
		get
		{
			return tocField;
		}
		set
		{
			tocField = value;
		}
	}

	TocField FieldHost.Toc
	{
		get { return this.Toc; }
		set { this.Toc = value; }
	}

	public HeaderSection Header
	{
		get
		{
			return this.header;
		}
	}

	public FooterSection Footer
	{
		get
		{
			return this.footer;
		}
	}

	public float HeaderDistance
	{
		get
		{
			return this.headerDistance;
		}
		set
		{
			this.headerDistance = value;
		}
	}

	public float FooterDistance
	{
		get
		{
			return this.footerDistance;
		}
		set
		{
			this.footerDistance = value;
		}
	}

	internal float ColumnSpacing
	{
		get
		{
			return this.columnSpacing;
		}
		set
		{
			this.columnSpacing = value;
		}
	}

	/// <summary>
	/// Resolves to this instance when the section is itself the WordDocument, otherwise to the
	/// parent if that is one; null in any other case.
	/// </summary>
	internal WordDocument RootDocument
	{
		get
		{
			return (this as WordDocument) ?? (this.Parent as WordDocument);
		}
	}

	public virtual void Clear()
	{
		this.paragraphs.Clear();
	}

	/// <summary>
	/// Before the node is appended, up to three markers may be inserted, in this fixed order: a
	/// PageBreak when a new section is pending (only when this section has a parent), then a
	/// ColumnBreak, then a TextWrapBreak. Each consumed flag on the context is reset, so each
	/// marker is inserted only once per request.
	/// </summary>
	public virtual void Add(RtfNode node)
	{
		DocumentContext context = base.Document;
		if (this.Parent != null && context.NewSectionPending)
		{
			this.paragraphs.Add(new PageBreak());
			// The context is told a page was added, with a ChangeTracker over the body paragraphs
			// that now include the PageBreak.
			context.OnPageAdded(new ChangeTracker(this.paragraphs));
			// Count is at least one here because of the PageBreak just added, so a Table2 or
			// DrawingNode always gets an empty Paragraph2 placed in front of it.
			if (this.paragraphs.Count > 0 && (node is Table2 || node is DrawingNode))
			{
				this.paragraphs.Add(new Paragraph2());
			}
			context.NewSectionPending = false;
		}
		if (context.PendingPageBreak)
		{
			this.paragraphs.Add(new ColumnBreak(this));
			context.PendingPageBreak = false;
		}
		if (context.PendingBreak)
		{
			this.paragraphs.Add(new TextWrapBreak(this));
			context.PendingBreak = false;
		}
		this.paragraphs.Add(node);
	}

	/// <summary>
	/// Searches the header, then the footer, then the body; true if any of them holds the node.
	/// </summary>
	public bool Contains(RtfNode node)
	{
		return this.header.Paragraphs.Contains(node) || this.footer.Paragraphs.Contains(node) || this.paragraphs.Contains(node);
	}

	public IEnumerator GetEnumerator()
	{
		return this.paragraphs.GetEnumerator();
	}

	internal int[] GetFieldOffsets(ListItem item)
	{
		List<int> list = new List<int>();
		return list.ToArray();
	}

	/// <summary>
	/// Scans only the top-level body paragraphs, not header or footer, and collects each ListItem
	/// in a Paragraph2's Contents whose Level equals value. Returns an empty list when none match.
	/// </summary>
	internal List<ListItem> FindFieldCharacters(int value)
	{
		List<ListItem> list = new List<ListItem>();
		foreach (RtfNode current in this.Paragraphs)
		{
			Paragraph2 paragraph = current as Paragraph2;
			if (paragraph != null)
			{
				foreach (RtfNode current2 in paragraph.Contents)
				{
					ListItem item = current2 as ListItem;
					if (item != null && item.Level == value)
					{
						list.Add(item);
					}
				}
			}
		}
		return list;
	}

	bool IFieldHost.TryReadContent(RtfReader reader)
	{
		return this.ReadToken(reader);
	}

	/// <summary>
	/// Returns false only for a control word or numbered control word it does not recognise, which
	/// lets the caller handle that token. Any other token kind is reported as handled.
	/// </summary>
	internal virtual bool ReadToken(RtfReader reader)
	{
		switch (reader.CurrentKind)
		{
		case TokenKind.ControlWord:
		{
			_ = (RtfControlWord)reader.Current;
			string text = reader.CurrentText;
			switch (text)
			{
			case "pgbrdrt":
			case "pgbrdrl":
			case "pgbrdrb":
			case "pgbrdrr":
				this.ReadBorderSide(reader, reader.CurrentText);
				break;
			case "sect":
			{
				// A nested section is read with this section as parent and then goes through Add,
				// so pending page, column and wrap breaks apply to it.
				SectionProperties section = new SectionProperties(this);
				section.ReadRtf(reader);
				this.Add(section);
				break;
			}
			case "header":
			{
				// The freshly read header replaces the one built by Initialize; the footer case
				// below works the same way.
				HeaderSection headerSection = new HeaderSection(this);
				headerSection.ReadRtf(reader);
				this.header = headerSection;
				break;
			}
			case "footer":
			{
				FooterSection footerSection = new FooterSection(this);
				footerSection.ReadRtf(reader);
				this.footer = footerSection;
				break;
			}
			case "sbkodd":
				this.breakType = RtfBorderSide.OddPage;
				break;
			case "sbkeven":
				this.breakType = RtfBorderSide.EvenPage;
				break;
			case "sbknone":
				this.breakType = RtfBorderSide.Continuous;
				break;
			case "ftnsepc":
			case "aftnsep":
			case "ftnsep":
			case "aftnsepc":
			case "xmlnstbl":
			case "datastore":
			case "themedata":
			case "wgrffmtfilter":
			case "colorschememapping":
			case "latentstyles":
				// These destination groups are consumed whole and discarded.
				RtfContentBlock.SkipGroup(reader);
				break;
			default:
				return false;
			}
			break;
		}
		case TokenKind.Integer:
		{
			RtfNumberedControlWord word = (RtfNumberedControlWord)reader.Current;
			string text = reader.CurrentText;
			switch (text)
			{
			// Recognised but ignored, so they count as handled without changing any state.
			case "viewzk":
			case "linex":
			case "stshfbi":
			case "dghshow":
			case "dgvshow":
			case "stshfdbch":
			case "stshfloch":
			case "stshfhich":
			case "dghorigin":
			case "dgvorigin":
			case "dghspace":
			case "dgvspace":
			case "hyphcaps":
			case "viewkind":
			case "viewnobound":
			case "fet":
			case "psz":
			case "sectlinegrid":
				break;
			// RTF gives lengths in twips, and dividing by 20 stores points. Example: paperw11906
			// sets a width of 595.3.
			case "paperw":
				this.pageSize.Width = word.Value / 20f;
				break;
			case "paperh":
				this.pageSize.Height = word.Value / 20f;
				break;
			case "margl":
				this.leftMargin = word.Value / 20f;
				break;
			case "margr":
				this.rightMargin = word.Value / 20f;
				break;
			case "margt":
				this.topMargin = word.Value / 20f;
				break;
			case "margb":
				this.bottomMargin = word.Value / 20f;
				break;
			case "headery":
				this.headerDistance = word.Value / 20f;
				break;
			case "footery":
				this.footerDistance = word.Value / 20f;
				break;
			case "colsx":
				this.columnSpacing = word.Value / 20f;
				break;
			case "viewscale":
				this.viewScale = word.Value;
				break;
			case "sectrsid":
				this.sectionRsid = word.Value;
				break;
			case "pnseclvl":
				RtfContentBlock.SkipGroup(reader);
				break;
			case "cols":
				// Column definitions are read by RtfColumns itself from the reader's current
				// position.
				this.columns.ReadRtf(reader);
				break;
			default:
				return false;
			}
			break;
		}
		default:
			return true;
		}
		return true;
	}

	internal override void ReadRtf(RtfReader reader)
	{
		// When ReadContent returns false, the remaining input is passed to
		// WordDocument.SkipUnknown.
		if (!RtfContentBlock.ReadContent(reader, this))
		{
			WordDocument.SkipUnknown(reader);
		}
	}

	internal override void WriteRtf(RtfWriter writer)
	{
		// True when writing the document root, which emits "fet" instead of a "sect" separator and
		// omits the per-section page size and margins.
		bool flag = this is WordDocument;
		if (flag)
		{
			writer.WriteControlWord("fet", 0);
		}
		else
		{
			writer.WriteControlWord("sect");
			writer.WriteSeparator();
		}
		writer.WriteControlWord("sectd");
		writer.WriteSeparator();
		// Page is the default break and writes nothing; only odd, even and continuous breaks get a
		// control word.
		if (this.breakType != RtfBorderSide.Page)
		{
			switch (this.breakType)
			{
			case RtfBorderSide.OddPage:
				writer.WriteControlWord("sbkodd");
				break;
			case RtfBorderSide.EvenPage:
				writer.WriteControlWord("sbkeven");
				break;
			case RtfBorderSide.Continuous:
				writer.WriteControlWord("sbknone");
				break;
			}
		}
		if (!flag)
		{
			writer.WriteTwips("pgwsxn", this.PageSize.Width);
			writer.WriteTwips("pghsxn", this.PageSize.Height);
			writer.WriteTwips("marglsxn", this.LeftMargin);
			writer.WriteTwips("margrsxn", this.RightMargin);
			writer.WriteTwips("margtsxn", this.TopMargin);
			writer.WriteTwips("margbsxn", this.BottomMargin);
		}
		this.WriteBorderSide(writer, "pgbrdrt");
		this.WriteBorderSide(writer, "pgbrdrl");
		this.WriteBorderSide(writer, "pgbrdrb");
		this.WriteBorderSide(writer, "pgbrdrr");
		// Treats the page as landscape when its width exceeds its height.
		bool flag2 = this.PageSize.Width > this.PageSize.Height;
		bool flag3 = this.header.Paragraphs.Count > 0 || this.footer.Paragraphs.Count > 0;
		// A non-root section always writes this block. The root writes it only when it has
		// columns, a landscape page, or header or footer content.
		if ((!flag || this.columns.Count > 0) || flag2 || flag3)
		{
			if (flag2)
			{
				writer.WriteControlWord("");
			}
			writer.WriteControlWord("linex", 0);
			if (this.columns.Count > 0)
			{
				this.columns.WriteRtf(writer);
			}
			else
			{
				// Header and footer distances and column spacing are written only when the header
				// or footer has paragraphs, and only when no explicit columns were written.
				if (flag3)
				{
					writer.WriteTwips("headery", this.headerDistance);
					writer.WriteTwips("footery", this.footerDistance);
					writer.WriteTwips("colsx", this.columnSpacing);
				}
				writer.WriteControlWord("endnhere");
				writer.WriteControlWord("sectlinegrid", 360);
			}
			writer.WriteControlWord("sectdefaultcl");
			writer.WriteControlWord("sectrsid", this.sectionRsid);
			writer.WriteControlWord("");
		}
		// Header and footer groups are written here only for the root document and only when they
		// have paragraphs.
		if (flag && flag3)
		{
			if (this.header.Paragraphs.Count > 0)
			{
				this.header.WriteRtf(writer);
			}
			if (this.footer.Paragraphs.Count > 0)
			{
				this.footer.WriteRtf(writer);
			}
		}
		this.paragraphs.WriteRtf(writer);
	}

	internal override void ReadXml(XmlReader reader)
	{
	}

	/// <summary>
	/// Writes only an empty sect element in the WordML "wx" namespace; no section properties or
	/// paragraphs are included.
	/// </summary>
	internal override void WriteXml(XmlWriter writer)
	{
		string text = "http://schemas.microsoft.com/office/word/2003/wordml";
		writer.WriteStartElement("wx", "sect", text);
		writer.WriteEndElement();
	}

	internal override void ReadText(TextReader reader)
	{
	}

	/// <summary>
	/// Plain-text output is the body paragraphs only; the header and footer are left out.
	/// </summary>
	internal override void WriteText(TextWriter writer)
	{
		this.paragraphs.WriteText(writer);
	}

	public override bool IsEmpty
	{
		get
		{
			return ((RtfNode)this.paragraphs).IsEmpty;
		}
	}

	/// <summary>
	/// Clears the header, footer, columns and body in place while keeping the current page size.
	/// Margins and distances return to their defaults.
	/// </summary>
	internal override void Reset()
	{
		base.Reset();
		this.Initialize(this.pageSize, false);
	}

	/// <summary>
	/// Header and footer are null-checked before registering, while paragraphs and columns are
	/// assumed to exist. Colors are registered in this order: base, header, body, footer, columns.
	/// </summary>
	internal override void RegisterColors(DocumentContext context)
	{
		base.RegisterColors(context);
		if (this.header != null)
		{
			this.header.RegisterColors(context);
		}
		this.paragraphs.RegisterColors(context);
		if (this.footer != null)
		{
			this.footer.RegisterColors(context);
		}
		this.columns.RegisterColors(context);
	}
}
