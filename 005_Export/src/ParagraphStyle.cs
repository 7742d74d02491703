/*
 * Represents a paragraph style as a Paragraph2 that holds paragraph-level properties
 * (ChildStyles), whose first TextRun holds character formatting (Formatting). ReadRtf offers each
 * control word first to the paragraph, then to the run, and skips it if neither accepts it.
 * WriteRtf writes the number, both property sets via WriteBody, the next-style number and the
 * name. ChildStyles and Formatting are virtual so TableStyle can point them at its own paragraph
 * while the read and write code here stays the same.
 */
using System.IO;
using System.Xml;

internal class ParagraphStyle : Style2 {
	internal Paragraph2 Paragraph { get; private set; }

	public ParagraphStyle() {
		this.Initialize();
	}

	internal ParagraphStyle(RtfNode parent)
		: base(parent) {
		this.Initialize();
	}

	/// <summary>
	/// Paragraph is created only the first time, but every call appends a new run, including the
	/// call from Reset. Formatting always reads whichever run sits at Contents[0].
	/// </summary>
	private void Initialize() {
		if (this.Paragraph == null) {
			this.Paragraph = new Paragraph2(this);
		}

		TextRun run = new TextRun(this.Paragraph);
		this.Paragraph.Add(run);
	}

	public virtual Paragraph2 ChildStyles => this.Paragraph;

	public virtual TextRun Formatting => (TextRun)this.Paragraph.Contents[0];

	internal override string StyleKind => "s";

	internal override void ReadRtf(RtfReader reader) {
		string name = string.Empty;
		// Depth at entry: a nested group is passed to ThrowIfNotRtf with the test that the reader
		// has not gone deeper than this.
		int depth = reader.Depth;

		while (reader.Read(false, false)) {
			switch (reader.CurrentKind) {
			case TokenKind.ControlWord:
				if (!this.ChildStyles.ReadProperty(reader) && !this.Formatting.TryApplyProperty(reader)) {
					WordDocument.SkipUnknown(reader);
				}
				break;
			case TokenKind.Integer:
				RtfNumberedControlWord word = (RtfNumberedControlWord)reader.Current;
				switch (reader.CurrentText) {
				case "langfenp":
					break;
				case "s":
					if (this.Id == -1) {
						this.Id = word.Value;
					}
					break;
				case "langnp":
					var culture = DocumentContext.GetCultureByLcid(word.Value);
					if (culture != this.Document.Culture) {
						this.Culture = culture;
					}
					break;
				case "snext":
					this.NextStyleId = word.Value;
					break;
				default:
					if (!this.ChildStyles.ReadProperty(reader) && !this.Formatting.TryApplyProperty(reader)) {
						WordDocument.SkipUnknown(reader);
					}
					break;
				}
				break;
			case TokenKind.Group:
			case TokenKind.IgnorableGroup:
				if (((RtfGroup)reader.Current).IsClosing) {
					return;
				}

				DocumentContext.ThrowIfNotRtf(depth >= reader.Depth);
				break;
			case TokenKind.Text:
				name = reader.CurrentValue;
				break;
			case TokenKind.Separator:
				if (name.Length > 0) {
					base.Name = name;
				}
				break;
			case TokenKind.LineBreak:
				break;
			default:
				WordDocument.SkipUnknown(reader);
				break;
			}
		}
	}

	internal override void WriteRtf(RtfWriter writer) {
		writer.OpenGroup();
		// An Id of 0 or below, including the -1 of an unnumbered style, writes no s control word.
		if (this.Id > 0) {
			writer.WriteControlWord(this.StyleKind, this.Id);
		}

		this.WriteBody(writer);
		writer.WriteSeparator();
		writer.WriteControlWord("snext", this.NextStyleId);
		writer.WriteText(base.Name, true, false);
		writer.WriteDelimiter();
		writer.CloseGroup();
	}

	/// <summary>
	/// Shared by WriteRtf, WriteCommon and TableStyle.WriteRtf: paragraph properties come before a
	/// separator, and the run's character, extra and language formatting come after it.
	/// </summary>
	internal void WriteBody(RtfWriter writer) {
		this.ChildStyles.WriteFormatting(writer);
		writer.WriteSeparator();
		this.Formatting.WriteCharFormat(writer);
		this.Formatting.WriteExtraFormat(writer, false);
		this.Formatting.WriteLanguage(writer);
	}

	internal void WriteCommon(RtfWriter writer) {
		if (this.Id > 0) {
			writer.WriteControlWord(this.StyleKind, this.Id);
		}

		this.WriteBody(writer);
	}

	internal override void ReadXml(XmlReader reader) {
	}

	internal override void WriteXml(XmlWriter writer) {
		string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
		writer.WriteStartElement("w", "style", ns);
		writer.WriteAttributeString("w", "type", ns, "paragraph");
		writer.WriteAttributeString("w", "styleId", ns, this.Id.ToString());
		writer.WriteStartElement("w", "name", ns);
		writer.WriteAttributeString("w", "val", ns, this.Name);
		writer.WriteEndElement();
		// Only the run's properties are written; the paragraph-level properties in ChildStyles do
		// not appear in the XML.
		TextRun.WriteRunProperties(writer, this.Document, new TextRun[] { this.Formatting });
		writer.WriteEndElement();
	}

	internal override void ReadText(TextReader reader) {
	}

	internal override void WriteText(TextWriter writer) {
	}

	/// <summary>
	/// ChildStyles is virtual, so in a TableStyle this resets the grid cell's paragraph, not
	/// Paragraph.
	/// </summary>
	internal override void Reset() {
		base.Reset();
		this.ChildStyles.Reset();
		this.Initialize();
	}

	/// <summary>
	/// Only ChildStyles is asked for colors; Formatting is not passed separately.
	/// </summary>
	internal override void RegisterColors(DocumentContext context) {
		this.ChildStyles.RegisterColors(context);
	}
}
