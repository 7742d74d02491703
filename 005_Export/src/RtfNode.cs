/*
 * Defines the base node of the RTF document tree and two families built on it. Each RtfNode holds
 * a parent link and six abstract read/write methods. The Containing* properties walk that parent
 * chain upward to find enclosing cells, rows, sections and blocks, and Document resolves the
 * owning document with a shared fallback. RtfBorders stores width, color and style for six border
 * sides, parses brdr* token runs and writes them back. RtfShading adds a fill pattern and two
 * colors. Color indexes pass through the document's color table as one-based numbers on write and
 * zero-based on read. RegisterColors chains from subclass to base so every color is added before
 * output.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Text;
using System.Xml;

using C1.C1Word;

#nullable disable
#pragma warning disable 1591

internal abstract class RtfNode : ICloneable
{
	/// <summary>
	/// Set by constructors and by the Parent setter, and cleared on Clone. All ancestor walks start
	/// here, never at this node.
	/// </summary>
	private RtfNode parent;

	#region Native/binary/text/xml i/o methods

	internal abstract void ReadRtf(RtfReader reader);
	internal abstract void WriteRtf(RtfWriter writer);

	internal abstract void ReadXml(XmlReader reader);
	internal abstract void WriteXml(XmlWriter writer);

	internal abstract void ReadText(TextReader reader);
	internal abstract void WriteText(TextWriter writer);
	#endregion

	internal RtfNode() : this(null) { }
	internal RtfNode(RtfNode parent) { this.parent = parent; }

	/// <summary>
	/// The explicit interface member forwards to the virtual Clone, so subclass overrides also
	/// apply through ICloneable.
	/// </summary>
	object ICloneable.Clone()
	{
		return this.Clone();
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public virtual bool IsEmpty { get { return false; } }

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public RtfNode Parent
	{
		get { return parent; }
		// Assigning a node as its own parent is ignored; longer cycles are not checked.
		internal set { if (value != this) parent = value; }
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public virtual DocumentContext Document
	{
		get
		{
			// Nodes outside a WordDocument tree resolve to DocumentContext.DefaultInstance, so
			// this getter itself never gives null.
			return ParentDocument ?? DocumentContext.DefaultInstance;
		}
	}

	internal DocumentContext ParentDocument
	{
		get
		{
			// Returns the Document of the nearest WordDocument ancestor, or null when the chain
			// has none.
			for (RtfNode v = this.parent; v != null; v = v.parent)
				if (v is WordDocument)
					return v.Document;
			return null;
		}
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public bool IsBlockContainer
	{
		get
		{
			// Only Paragraph2 and Table2 nodes, including their subclasses, count as block
			// containers.
			if (this is Paragraph2 || this is Table2)
				return true;
			else
				return false;
		}
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public RtfCell ContainingCell
	{
		get
		{
			// Finds the nearest RtfCell ancestor. A SectionProperties or DrawingNode ancestor ends
			// the search with null, so a node inside a drawing that is itself inside a cell gets
			// no cell. The cell test runs before the boundary test on the same node.
			for (RtfNode v = this.parent; v != null; v = v.parent)
			{
				RtfCell cell = v as RtfCell;
				if (cell != null) return cell;
				if (v is SectionProperties || v is DrawingNode) return null;
			}
			return null;
		}
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public WordShape ContainingParagraph
	{
		get
		{
			// Returns the nearest WordShape ancestor with no boundary check.
			for (RtfNode v = this.parent; v != null; v = v.parent)
				if (v is WordShape)
					return (WordShape)v;
			return null;
		}
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public Paragraph2 ContainingRow
	{
		get
		{
			// Finds the nearest Paragraph2 ancestor, but stops with null on reaching an RtfCell or
			// SectionProperties first.
			for (RtfNode v = this.parent; v != null; v = v.parent)
			{
				if (v is Paragraph2) return (Paragraph2)v;
				if (v is RtfCell || v is SectionProperties) return null;
			}
			return null;
		}
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public SectionProperties ContainingSection
	{
		get
		{
			for (RtfNode v = this.parent; v != null; v = v.parent)
				if (v is SectionProperties)
					return (SectionProperties)v;
			return null;
		}
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public ContentBlock ContainingBlock
	{
		get
		{
			// Unlike the other Containing* lookups, this one includes the node itself.
			if (this is ContentBlock)
				return (ContentBlock)this;
			for (RtfNode v = this.parent; v != null; v = v.parent)
				if (v is ContentBlock)
					return (ContentBlock)v;
			return null;
		}
	}

	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public SectionBreak ContainingSpan
	{
		get
		{
			for (RtfNode v = this.parent; v != null; v = v.parent)
				if (v is SectionBreak)
					return (SectionBreak)v;
			return null;
		}
	}

	/// <summary>
	/// Inline means layoutable, with BreakNode and BookmarkMarker nodes left out even though they
	/// may be ILayoutable.
	/// </summary>
	public bool IsInline { get { return (this is ILayoutable && !(this is BreakNode) && !(this is BookmarkMarker)); } }

	public virtual RtfNode Clone()
	{
		// MemberwiseClone makes a shallow copy, so reference fields are shared with the source.
		// The copy starts detached, with a null parent, until it is added elsewhere.
		RtfNode v = (RtfNode)MemberwiseClone();
		v.parent = null; return v;
	}

	/// <summary>
	/// Empty hook; subclasses reinitialise their own fields and call this first.
	/// </summary>
	internal virtual void Reset()
	{
	}

	internal RtfNode FindAncestor(Type type)
	{
		// An interface type matches any ancestor that implements it. A class type matches only the
		// exact runtime type, so subclasses are not found. A null type gives null.
		if (type != null)
			for (RtfNode u = this.parent; u != null; u = u.parent)
			{
				Type t = u.GetType();
				if (type.IsInterface && type.IsAssignableFrom(t)) return u;
				if (t == type) return u;
			}
		return null;
	}

	internal int CountAncestors(Type type)
	{
		int n = 0;
		// Counts ancestors only, not this node. A null type counts every ancestor; otherwise only
		// exact runtime-type matches are counted.
		for (RtfNode t = this.parent; t != null; t = t.parent)
			if (type == null || t.GetType() == type)
				n++;
		return n;
	}

	/// <summary>
	/// Empty hook for the color registration pass; overrides add their colors to the document and
	/// then call the base.
	/// </summary>
	internal virtual void RegisterColors(DocumentContext document)
	{
	}

	/// <summary>
	/// Returns ASCII RTF text for this node and all its children.
	/// </summary>
	/// <returns>ASCII RTF text.</returns>
	public override string ToString()
	{
		DocumentContext od = this.Document;
		// The base Document never returns null, but an override may; in that case the object's
		// default string is used.
		if (od == null) return base.ToString();

		using (MemoryStream mu = new MemoryStream())
		{
			using (RtfWriter writer = new RtfWriter(od, mu))
			{
				this.WriteRtf(writer);
				// The RTF bytes are decoded as ASCII, so any byte above 127 becomes '?'.
				return new string(Encoding.ASCII.GetChars(mu.ToArray()));
			}
		}
	}
}

/// <summary>
/// Placeholder node that reports IsEmpty, ignores every read and write, and converts to an empty
/// string.
/// </summary>
internal class RtfEmptyNode : RtfNode
{
	public override bool IsEmpty { get { return true; } }

	#region Native/binary/text/xml i/o methods

	internal override void ReadRtf(RtfReader reader) { }
	internal override void WriteRtf(RtfWriter writer) { }

	internal override void ReadXml(XmlReader reader) { }
	internal override void WriteXml(XmlWriter writer) { }

	internal override void ReadText(TextReader reader) { }
	internal override void WriteText(TextWriter writer) { }
	#endregion

	public override string ToString()
	{
		return "";
	}
}

/// <summary>
/// Border settings for top, left, right, bottom, horizontal and vertical sides. Each side has a
/// width in points, a color and a style, plus spacing values for the four outer sides.
/// </summary>
internal abstract class RtfBorders : RtfNode
{
	#region Native/binary/text/xml i/o methods

	internal override void ReadRtf(RtfReader reader) { }
	internal override void WriteRtf(RtfWriter writer)
	{
		// WriteRtf emits only the borders; ReadRtf does nothing, and parsing goes through
		// ReadBorderSide.
		this.WriteBorders(writer);
	}

	internal override void ReadXml(XmlReader reader) { }
	internal override void WriteXml(XmlWriter writer) { }

	internal override void Reset()
	{
		base.Reset();
		this.Initialize();
	}
	#endregion
	#region Borders
	/// <summary>
	/// Spacing fields start at 0 and are not touched by Initialize or Reset.
	/// </summary>
	private float topWidth; private float leftWidth; private float rightWidth; private float bottomWidth; private float horizontalWidth; private float verticalWidth; private float topSpacing; private float leftSpacing; private float rightSpacing; private float bottomSpacing;
	private System.Drawing.Color topColor; private System.Drawing.Color leftColor; private System.Drawing.Color rightColor; private System.Drawing.Color bottomColor; private System.Drawing.Color horizontalColor; private System.Drawing.Color verticalColor;
	private BorderStyle topStyle; private BorderStyle leftStyle; private BorderStyle rightStyle; private BorderStyle bottomStyle; private BorderStyle horizontalStyle; private BorderStyle verticalStyle;

	internal RtfBorders(RtfNode parent) : base(parent)
	{
		this.Initialize();
	}

	internal RtfBorders() { this.Initialize(); }

	private void Initialize()
	{
		// A fresh or reset side has width 0, opaque black and style Nil, so every Has*Border test
		// is false.
		this.topWidth = this.leftWidth = this.rightWidth = this.bottomWidth = this.horizontalWidth = this.verticalWidth = 0;
		this.topColor = this.leftColor = this.rightColor = this.bottomColor = this.horizontalColor = this.verticalColor = System.Drawing.Color.FromArgb(255, 0, 0, 0);
		this.topStyle = this.leftStyle = this.rightStyle = this.bottomStyle = this.horizontalStyle = this.verticalStyle = BorderStyle.Nil;
	}

	public float TopWidth
	{
		get { return this.topWidth; }
		set { this.topWidth = value; }
	}
	public float LeftWidth
	{
		get { return this.leftWidth; }
		set { this.leftWidth = value; }
	}
	public float RightWidth
	{
		get { return this.rightWidth; }
		set { this.rightWidth = value; }
	}
	public float BottomWidth
	{
		get { return this.bottomWidth; }
		set { this.bottomWidth = value; }
	}
	public float HorizontalWidth
	{
		get { return this.horizontalWidth; }
		set { this.horizontalWidth = value; }
	}
	public float VerticalWidth
	{
		get { return this.verticalWidth; }
		set { this.verticalWidth = value; }
	}
	public float TopSpacing
	{
		get { return this.topSpacing; }
		set { this.topSpacing = value; }
	}
	public float LeftSpacing
	{
		get { return this.leftSpacing; }
		set { this.leftSpacing = value; }
	}
	public float RightSpacing
	{
		get { return this.rightSpacing; }
		set { this.rightSpacing = value; }
	}
	public float BottomSpacing
	{
		get { return this.bottomSpacing; }
		set { this.bottomSpacing = value; }
	}
	public System.Drawing.Color TopColor
	{
		get { return this.topColor; }
		set { this.topColor = value; }
	}
	public System.Drawing.Color LeftColor
	{
		get { return this.leftColor; }
		set { this.leftColor = value; }
	}
	public System.Drawing.Color RightColor
	{
		get { return this.rightColor; }
		set { this.rightColor = value; }
	}
	public System.Drawing.Color BottomColor
	{
		get { return this.bottomColor; }
		set { this.bottomColor = value; }
	}
	public System.Drawing.Color HorizontalColor
	{
		get { return this.horizontalColor; }
		set { this.horizontalColor = value; }
	}
	public System.Drawing.Color VerticalColor
	{
		get { return this.verticalColor; }
		set { this.verticalColor = value; }
	}
	public BorderStyle TopStyle
	{
		get { return this.topStyle; }
		set { this.topStyle = value; }
	}
	public BorderStyle LeftStyle
	{
		get { return this.leftStyle; }
		set { this.leftStyle = value; }
	}
	public BorderStyle RightStyle
	{
		get { return this.rightStyle; }
		set { this.rightStyle = value; }
	}
	public BorderStyle BottomStyle
	{
		get { return this.bottomStyle; }
		set { this.bottomStyle = value; }
	}
	public BorderStyle HorizontalStyle
	{
		get { return this.horizontalStyle; }
		set { this.horizontalStyle = value; }
	}
	public BorderStyle VerticalStyle
	{
		get { return this.verticalStyle; }
		set { this.verticalStyle = value; }
	}

	/// <summary>
	/// Sets only the four outer sides; the horizontal and vertical sides keep their values.
	/// </summary>
	public void SetAllBorders(BorderStyle style, System.Drawing.Color color, float width)
	{
		this.RightColor = this.BottomColor = this.TopColor = this.LeftColor = color;
		this.RightStyle = this.BottomStyle = this.TopStyle = this.LeftStyle = style;
		this.RightWidth = this.BottomWidth = this.TopWidth = this.LeftWidth = width;
	}

	internal bool HasTopBorder
	{
		// A side counts as present when it has a positive width or any style other than Nil.
		get { return (this.TopWidth > 0 || this.TopStyle != BorderStyle.Nil); }
	}

	internal bool HasLeftBorder
	{
		get { return (this.LeftWidth > 0 || this.LeftStyle != BorderStyle.Nil); }
	}

	internal bool HasRightBorder
	{
		get { return (this.RightWidth > 0 || this.RightStyle != BorderStyle.Nil); }
	}

	internal bool HasBottomBorder
	{
		get { return (this.BottomWidth > 0 || this.BottomStyle != BorderStyle.Nil); }
	}

	internal bool HasHorizontalBorder
	{
		get { return (this.HorizontalWidth > 0 || this.HorizontalStyle != BorderStyle.Nil); }
	}

	internal bool HasVerticalBorder
	{
		get { return (this.VerticalWidth > 0 || this.VerticalStyle != BorderStyle.Nil); }
	}

	internal virtual bool HasAnyBorder
	{
		get
		{
			if (this.TopWidth > 0 || this.LeftWidth > 0 || this.RightWidth > 0 || this.BottomWidth > 0 || this.HorizontalWidth > 0 || this.VerticalWidth > 0 ||
				this.TopStyle != BorderStyle.Nil || this.LeftStyle != BorderStyle.Nil || this.RightStyle != BorderStyle.Nil || this.BottomStyle != BorderStyle.Nil || this.HorizontalStyle != BorderStyle.Nil || this.VerticalStyle != BorderStyle.Nil)
				return true;
			else return false;
		}
	}

	internal bool HasNoBorders
	{
		get
		{
			// Checks only the four outer sides and needs width exactly 0. A side read from
			// brdrnone has width -1, so it fails both this test and HasTopBorder.
			if (this.TopWidth == 0 && this.TopStyle == BorderStyle.Nil &&
				this.LeftWidth == 0 && this.LeftStyle == BorderStyle.Nil &&
				this.RightWidth == 0 && this.RightStyle == BorderStyle.Nil &&
				this.BottomWidth == 0 && this.BottomStyle == BorderStyle.Nil)
				return true;
			else
				return false;
		}
	}

	internal void ReadBorder(RtfReader reader, out float width, out System.Drawing.Color color, out BorderStyle style)
	{
		// Defaults used when the run gives no value: width 0, opaque black, Single style.
		width = 0;
		color = System.Drawing.Color.FromArgb(255, 0, 0, 0);
		style = BorderStyle.Single;
		// Reads tokens until one is not part of the border description. Such a token is pushed
		// back; brdrnone is consumed and ends the run.
		while (reader.Read(false, false))
		{
			if (reader.CurrentText == "brdrnone")
			{
				// brdrnone marks the side as explicitly absent: width -1, fully transparent color,
				// style Nil.
				width = -1; color = System.Drawing.Color.FromArgb(0, 0, 0, 0);
				style = BorderStyle.Nil;
				break;
			}
			else if (reader.CurrentText == "brdrw")
			{
				DocumentContext.ThrowIfNotRtf(reader.CurrentKind == TokenKind.Integer);
				// Twips to points; brdrw15 gives 0.75.
				width = ((RtfNumberedControlWord)reader.Current).Value / 20f;
			}
			else if (reader.CurrentText == "brdrcf")
			{
				DocumentContext.ThrowIfNotRtf(reader.CurrentKind == TokenKind.Integer);
				// Color table indexes are written as AddColor + 1 by WriteBorder, so brdrcf4 maps
				// back to GetColor(3).
				color = this.Document.GetColor(((RtfNumberedControlWord)reader.Current).Value - 1);
			}
			else if (reader.CurrentKind == TokenKind.ControlWord)
			{
				DocumentContext.ThrowIfNotRtf(reader.CurrentKind == TokenKind.ControlWord);
				// A control word that names a border style sets the style and keeps reading. Any
				// other control word ends the run.
				BorderStyle bz = DocumentContext.ParseBorderStyle(reader.CurrentText);
				if (bz != BorderStyle.Nil)
				{
					style = bz; continue;
				}
				reader.PushBack();
				break;
			}
			else
			{
				reader.PushBack();
				break;
			}
		}
	}

	internal virtual void ReadBorderSide(RtfReader reader, string keyword)
	{
		System.Drawing.Color vc; float f; BorderStyle bz; this.ReadBorder(reader, out f, out vc, out bz);
		// The last two letters of the keyword pick the side: brdrt and clbrdrt give rt (top),
		// clbrdrl gives rl (left). With an unknown suffix the values are read and discarded.
		string s = keyword.Substring(keyword.Length - 2);
		if (s == "rt") { this.topColor = vc; this.topWidth = f; this.topStyle = bz; }
		else if (s == "rl") { this.leftColor = vc; this.leftWidth = f; this.leftStyle = bz; }
		else if (s == "rr") { this.rightColor = vc; this.rightWidth = f; this.rightStyle = bz; }
		else if (s == "rb") { this.bottomColor = vc; this.bottomWidth = f; this.bottomStyle = bz; }
		else if (s == "rh") { this.horizontalColor = vc; this.horizontalWidth = f; this.horizontalStyle = bz; }
		else if (s == "rv") { this.verticalColor = vc; this.verticalWidth = f; this.verticalStyle = bz; }
	}

	internal void WriteBorder(RtfWriter writer, float width, System.Drawing.Color color, BorderStyle style)
	{
		// BorderStyle.None writes nothing, while Nil is still passed to FormatBorderStyle.
		if (style == BorderStyle.None) return;
		writer.WriteControlWord(DocumentContext.FormatBorderStyle(style));
		writer.WriteTwips("", width);
		// Black is left out, and any other color is written as a one-based color table index.
		if (!ThemeColor.IsBlack(color)) writer.WriteControlWord("brdrcf", 1 + this.Document.AddColor(color));
	}

	internal virtual void WriteBorderSide(RtfWriter writer, string keyword)
	{
		float f = 0;
		System.Drawing.Color vc = System.Drawing.Color.FromArgb(255, 0, 0, 0);
		BorderStyle style = BorderStyle.Nil;
		// Uses the same two-letter suffix rule as ReadBorderSide; an unknown suffix leaves width
		// 0.
		switch (keyword.Substring(keyword.Length - 2))
		{
			case "rt": vc = this.topColor; f = this.topWidth; style = this.topStyle; break;
			case "rl": vc = this.leftColor; f = this.leftWidth; style = this.leftStyle; break;
			case "rr": vc = this.rightColor; f = this.rightWidth; style = this.rightStyle; break;
			case "rb": vc = this.bottomColor; f = this.bottomWidth; style = this.bottomStyle; break;
			case "rh": vc = this.horizontalColor; f = this.horizontalWidth; style = this.horizontalStyle; break;
			case "rv": vc = this.verticalColor; f = this.verticalWidth; style = this.verticalStyle; break;
		}
		// A side is written only with a positive width, so a side with a style but width 0 or -1
		// is dropped. Keywords starting with ts are written bare even then.
		if (f > 0)
		{ writer.WriteControlWord(keyword); this.WriteBorder(writer, f, vc, style); }
		else if (keyword.StartsWith("ts"))
			writer.WriteControlWord(keyword);
	}

	internal virtual void WriteBorders(RtfWriter writer)
	{
		// Sides are written in the order top, left, bottom, right, horizontal, vertical.
		this.WriteBorderSide(writer, "brdrt"); this.WriteBorderSide(writer, "brdrl"); this.WriteBorderSide(writer, "brdrb");this.WriteBorderSide(writer, "brdrr"); this.WriteBorderSide(writer, "brdrh"); this.WriteBorderSide(writer, "brdrv");
	}

	internal override void RegisterColors(DocumentContext document)
	{
		// All six colors are added, including the default black of unused sides.
		document.AddColor(this.topColor); document.AddColor(this.leftColor); document.AddColor(this.bottomColor);
		document.AddColor(this.rightColor); document.AddColor(this.horizontalColor); document.AddColor(this.verticalColor);
		base.RegisterColors(document);
	}
	#endregion
}

/// <summary>
/// Extends borders with a fill pattern and foreground and background pattern colors.
/// </summary>
internal abstract class RtfShading : RtfBorders
{
	#region Native/binary/text/xml i/o methods

	internal override void ReadRtf(RtfReader reader) { }
	internal override void WriteRtf(RtfWriter writer)
	{
		base.WriteRtf(writer);
		// Borders come first, then the pattern type, then the pattern colors, each without a
		// prefix.
		this.WriteShading(writer, ""); this.WritePatternColors(writer, "");
	}

	internal override void ReadXml(XmlReader reader) { }
	internal override void WriteXml(XmlWriter writer) { }

	internal override void Reset()
	{
		base.Reset();
		this.Initialize();
	}
	#endregion
	#region Shading
	private RtfPatternType patternType;
	private System.Drawing.Color foregroundColor;
	private System.Drawing.Color backgroundColor;

	internal RtfShading(RtfNode parent) : base(parent)
	{
		this.Initialize();
	}

	internal RtfShading() { this.Initialize(); }

	private void Initialize()
	{
		this.patternType = RtfPatternType.Automatic;
		// Both colors start as fully transparent white, so HasShading is false until a color or
		// pattern is set.
		this.foregroundColor = this.backgroundColor = System.Drawing.Color.FromArgb(0, 255, 255, 255);
	}

	public virtual System.Drawing.Color ForegroundColor
	{
		get { return this.foregroundColor; }
		set { this.foregroundColor = value; }
	}

	public virtual System.Drawing.Color BackgroundColor
	{
		get { return this.backgroundColor; }
		set { this.backgroundColor = value; }
	}

	public virtual RtfPatternType PatternType
	{
		get { return this.patternType; }
		set { this.patternType = value; }
	}

	internal bool HasShading
	{
		get
		{
			if (!ThemeColor.IsTransparent(this.backgroundColor) || !ThemeColor.IsTransparent(this.foregroundColor)) return true;
			if (this.patternType != RtfPatternType.Automatic) return true;
			else return false;
		}
	}

	internal bool ReadPatternColors(RtfReader reader, string prefix)
	{
		// Handles one token already read and does not advance the reader. It returns true only
		// when the token was a pattern color word with the given prefix; colors are read as index
		// - 1.
		RtfNumberedControlWord word = reader.Current as RtfNumberedControlWord;
		if (word != null)
		{
			if (reader.CurrentText == prefix + "cfpat" ||
				reader.CurrentText == prefix + "cfpatraw")
			{ this.foregroundColor = this.Document.GetColor(word.Value - 1); return true; }
			else if (reader.CurrentText == prefix + "cbpat" ||
					 reader.CurrentText == prefix + "cbpatraw")
			{ this.backgroundColor = this.Document.GetColor(word.Value - 1); return true; }
		}
		return false;
	}

	internal void WritePatternColors(RtfWriter writer, string prefix)
	{
		this.WriteColorPair(writer, prefix, this.ForegroundColor, this.BackgroundColor);
	}

	internal void WriteColorPair(RtfWriter writer, string prefix, System.Drawing.Color foreColor, System.Drawing.Color backColor)
	{
		// Nothing is written unless the passed back color is visible. Without a prefix the
		// keywords get the raw suffix. This node's own visible colors replace the passed ones and
		// drop the suffix; each color is then written only if its alpha is above 0.
		if (!ThemeColor.IsTransparent(backColor))
		{
			string s = (prefix != null && prefix.Length > 0) ? "" : "raw";
			if (this.foregroundColor.A > 0) { foreColor = this.foregroundColor; s = ""; }
			if (foreColor.A > 0) writer.WriteControlWord(prefix + "cfpat" + s, 1 + this.Document.AddColor(foreColor));
			s = (prefix != null && prefix.Length > 0) ? "" : "raw";
			if (this.backgroundColor.A > 0) { backColor = this.backgroundColor; s = ""; }
			if (backColor.A > 0) writer.WriteControlWord(prefix + "cbpat" + s, 1 + this.Document.AddColor(backColor));
		}
	}

	internal bool ReadPatternType(RtfReader reader, string prefix)
	{
		RtfNumberedControlWord word = reader.Current as RtfNumberedControlWord;
		if (word != null)
		{
			// Only numbered words are tested here, so a numbered word never reaches the bg*
			// pattern comparisons below. The unprefixed shading word is accepted for any prefix.
			if (reader.CurrentText == "shading" ||
				reader.CurrentText == prefix + "shdng" ||
				reader.CurrentText == prefix + "shdngraw")
			{
				// Rounds to the nearest multiple of 250: 1234 / 250 = 4.936, which rounds to 5,
				// giving 1250 and Percent12_5. Math.Round rounds halves to even, so 125 becomes 0.
				// Values that round to 0 or past 10000 match no case and leave the pattern
				// unchanged, yet the word is still reported as handled.
				switch ((int)Math.Round(word.Value / 250.0) * 250)
				{
					case 10000: this.patternType = RtfPatternType.Solid; break;
					case 250: this.patternType = RtfPatternType.Percent2_5; break;
					case 500: this.patternType = RtfPatternType.Percent5; break;
					case 750: this.patternType = RtfPatternType.Percent7_5; break;
					case 1000: this.patternType = RtfPatternType.Percent10; break;
					case 1250: this.patternType = RtfPatternType.Percent12_5; break;
					case 1500: this.patternType = RtfPatternType.Percent15; break;
					case 1750: this.patternType = RtfPatternType.Percent17_5; break;
					case 2000: this.patternType = RtfPatternType.Percent20; break;
					case 2250: this.patternType = RtfPatternType.Percent22_5; break;
					case 2500: this.patternType = RtfPatternType.Percent25; break;
					case 2750: this.patternType = RtfPatternType.Percent27_5; break;
					case 3000: this.patternType = RtfPatternType.Percent30; break;
					case 3250: this.patternType = RtfPatternType.Percent32_5; break;
					case 3500: this.patternType = RtfPatternType.Percent35; break;
					case 3750: this.patternType = RtfPatternType.Percent37_5; break;
					case 4000: this.patternType = RtfPatternType.Percent40; break;
					case 4250: this.patternType = RtfPatternType.Percent42_5; break;
					case 4500: this.patternType = RtfPatternType.Percent45; break;
					case 4750: this.patternType = RtfPatternType.Percent47_5; break;
					case 5000: this.patternType = RtfPatternType.Percent50; break;
					case 5250: this.patternType = RtfPatternType.Percent52_5; break;
					case 5500: this.patternType = RtfPatternType.Percent55; break;
					case 5750: this.patternType = RtfPatternType.Percent57_5; break;
					case 6000: this.patternType = RtfPatternType.Percent60; break;
					case 6250: this.patternType = RtfPatternType.Percent62_5; break;
					case 6500: this.patternType = RtfPatternType.Percent65; break;
					case 6750: this.patternType = RtfPatternType.Percent67_5; break;
					case 7000: this.patternType = RtfPatternType.Percent70; break;
					case 7250: this.patternType = RtfPatternType.Percent72_5; break;
					case 7500: this.patternType = RtfPatternType.Percent75; break;
					case 7750: this.patternType = RtfPatternType.Percent77_5; break;
					case 8000: this.patternType = RtfPatternType.Percent80; break;
					case 8250: this.patternType = RtfPatternType.Percent82_5; break;
					case 8500: this.patternType = RtfPatternType.Percent85; break;
					case 8750: this.patternType = RtfPatternType.Percent87_5; break;
					case 9000: this.patternType = RtfPatternType.Percent90; break;
					case 9250: this.patternType = RtfPatternType.Percent92_5; break;
					case 9500: this.patternType = RtfPatternType.Percent95; break;
					case 9750: this.patternType = RtfPatternType.Percent97_5; break;
				}
				return true;
			}
		}
		else if (reader.Current is RtfControlWord)
		{
			// Unnumbered control words select a hatch pattern; each keyword is accepted with or
			// without the raw suffix.
			if (reader.CurrentText == prefix + "bgdkhoriz" ||
				reader.CurrentText == prefix + "bgdkhorizraw")
			{ this.patternType = RtfPatternType.DarkHorizontal; return true; }
			else if (reader.CurrentText == prefix + "bgdkvert" ||
				reader.CurrentText == prefix + "bgdkvertraw")
			{ this.patternType = RtfPatternType.DarkVertical; return true; }
			else if (reader.CurrentText == prefix + "bgdkfdiag" ||
					 reader.CurrentText == prefix + "bgdkfdiagraw")
			{ this.patternType = RtfPatternType.DarkForwardDiagonal; return true; }
			else if (reader.CurrentText == prefix + "bgdkbdiag" ||
					 reader.CurrentText == prefix + "bgdkbdiagraw")
			{ this.patternType = RtfPatternType.DarkBackwardDiagonal; return true; }
			else if (reader.CurrentText == prefix + "bgdkcross" ||
					 reader.CurrentText == prefix + "bgdkcrossraw")
			{ this.patternType = RtfPatternType.DarkCross; return true; }
			else if (reader.CurrentText == prefix + "bgdkdcross" ||
					 reader.CurrentText == prefix + "bgdkdcrossraw")
			{ this.patternType = RtfPatternType.DarkDiagonalCross; return true; }
			else if (reader.CurrentText == prefix + "bghoriz" ||
					 reader.CurrentText == prefix + "bghorizraw")
			{ this.patternType = RtfPatternType.Horizontal; return true; }
			else if (reader.CurrentText == prefix + "bgvert" ||
					 reader.CurrentText == prefix + "bgvertraw")
			{ this.patternType = RtfPatternType.Vertical; return true; }
			else if (reader.CurrentText == prefix + "bgfdiag" ||
					 reader.CurrentText == prefix + "bgfdiagraw")
			{ this.patternType = RtfPatternType.ForwardDiagonal; return true; }
			else if (reader.CurrentText == prefix + "bgbdiag" ||
					 reader.CurrentText == prefix + "bgbdiagraw")
			{ this.patternType = RtfPatternType.BackwardDiagonal; return true; }
			else if (reader.CurrentText == prefix + "bgcross" ||
					 reader.CurrentText == prefix + "bgcrossraw")
			{ this.patternType = RtfPatternType.Cross; return true; }
			else if (reader.CurrentText == prefix + "bgdcross" ||
					 reader.CurrentText == prefix + "bgdcrossraw")
			{ this.patternType = RtfPatternType.DiagonalCross; return true; }
		}
		// false tells the caller the token was not a shading word and is still unhandled.
		return false;
	}

	internal void WriteShading(RtfWriter writer, string prefix)
	{
		this.WritePatternType(writer, prefix, this.PatternType);
	}

	internal void WritePatternType(RtfWriter writer, string prefix, RtfPatternType pattern)
	{
		// An Automatic argument writes nothing. Otherwise this node's own non-Automatic pattern
		// replaces the argument and drops the raw suffix.
		if (pattern != RtfPatternType.Automatic)
		{
			string r = prefix.Length > 0 ? "" : "raw";
			if (this.patternType != RtfPatternType.Automatic) { pattern = this.patternType; r = ""; }
			// With a prefix the percentage keyword is prefix + shdng plus any suffix; without one
			// it is always shading.
			string s = prefix.Length > 0 ? prefix + "shdng" + r : "shading";
			switch (pattern)
			{
				case RtfPatternType.Automatic:	break;
				case RtfPatternType.Solid: writer.WriteControlWord(s, 10000); break;
				case RtfPatternType.Percent2_5:
				case RtfPatternType.Percent5:
				case RtfPatternType.Percent7_5:
				case RtfPatternType.Percent10:
				case RtfPatternType.Percent12_5:
				case RtfPatternType.Percent15:
				case RtfPatternType.Percent17_5:
				case RtfPatternType.Percent20:
				case RtfPatternType.Percent22_5:
				case RtfPatternType.Percent25:
				case RtfPatternType.Percent27_5:
				case RtfPatternType.Percent30:
				case RtfPatternType.Percent32_5:
				case RtfPatternType.Percent35:
				case RtfPatternType.Percent37_5:
				case RtfPatternType.Percent40:
				case RtfPatternType.Percent42_5:
				case RtfPatternType.Percent45:
				case RtfPatternType.Percent47_5:
				case RtfPatternType.Percent50:
				case RtfPatternType.Percent52_5:
				case RtfPatternType.Percent55:
				case RtfPatternType.Percent57_5:
				case RtfPatternType.Percent60:
				case RtfPatternType.Percent62_5:
				case RtfPatternType.Percent65:
				case RtfPatternType.Percent67_5:
				case RtfPatternType.Percent70:
				case RtfPatternType.Percent72_5:
				case RtfPatternType.Percent75:
				case RtfPatternType.Percent77_5:
				case RtfPatternType.Percent80:
				case RtfPatternType.Percent82_5:
				case RtfPatternType.Percent85:
				case RtfPatternType.Percent87_5:
				case RtfPatternType.Percent90:
				case RtfPatternType.Percent92_5:
				case RtfPatternType.Percent95:
				case RtfPatternType.Percent97_5:
					// The enum name carries the percentage: Percent12_5 minus its seven-letter
					// Percent head gives 12_5, which becomes 12.5 and is written as 1250.
					// InvariantCulture keeps '.' as the decimal point. ReadPatternType maps 1250
					// back to the same value.
					float f = Convert.ToSingle(pattern.ToString().Substring(7).Replace('_', '.'), System.Globalization.CultureInfo.InvariantCulture);
					writer.WriteControlWord(s, (int)Math.Round(f * 100)); break;
				case RtfPatternType.DarkHorizontal: writer.WriteControlWord(prefix + "bgdkhoriz" + r); break;
				case RtfPatternType.DarkVertical: writer.WriteControlWord(prefix + "bgdkvert" + r); break;
				case RtfPatternType.DarkForwardDiagonal: writer.WriteControlWord(prefix + "bgdkfdiag" + r); break;
				case RtfPatternType.DarkBackwardDiagonal: writer.WriteControlWord(prefix + "bgdkbdiag" + r); break;
				case RtfPatternType.DarkCross: writer.WriteControlWord(prefix + "bgdkcross" + r); break;
				case RtfPatternType.DarkDiagonalCross: writer.WriteControlWord(prefix + "bgdkdcross" + r); break;
				case RtfPatternType.Horizontal: writer.WriteControlWord(prefix + "bghoriz" + r); break;
				case RtfPatternType.Vertical: writer.WriteControlWord(prefix + "bgvert" + r); break;
				case RtfPatternType.ForwardDiagonal: writer.WriteControlWord(prefix + "bgfdiag" + r); break;
				case RtfPatternType.BackwardDiagonal: writer.WriteControlWord(prefix + "bgbdiag" + r); break;
				case RtfPatternType.Cross: writer.WriteControlWord(prefix + "bgcross" + r); break;
				case RtfPatternType.DiagonalCross: writer.WriteControlWord(prefix + "bgdcross" + r); break;
			}
		}
	}

	internal override void RegisterColors(DocumentContext document)
	{
		// Transparent pattern colors are not added to the table, unlike border colors, which are
		// always added by the base call that follows.
		if (!ThemeColor.IsTransparent(this.foregroundColor)) document.AddColor(this.foregroundColor);
		if (!ThemeColor.IsTransparent(this.backgroundColor)) document.AddColor(this.backgroundColor);
		base.RegisterColors(document);
	}
	#endregion
}
