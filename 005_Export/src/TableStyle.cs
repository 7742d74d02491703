/*
 * Extends ParagraphStyle with a one-row table, Grid, whose cell [0,0] holds a paragraph and a run.
 * ChildStyles and Formatting point there, so the inherited WriteBody and the property chains work
 * on the cell, not on the base Paragraph. ReadRtf also accepts row properties after tsrowd and the
 * table border words. WriteRtf writes a row definition and eight border sides before the shared
 * body.
 */
using System.Xml;

internal class TableStyle : ParagraphStyle {
	private Table2 grid;

	public TableStyle() {
		// The base constructor has already run ParagraphStyle's own Initialize, so the base
		// Paragraph exists too, but ChildStyles and Formatting no longer reach it.
		this.Initialize();
	}

	internal TableStyle(RtfNode parent)
		: base(parent) {
		this.Initialize();
	}

	/// <summary>
	/// Builds a fresh grid on each call, so Reset discards any row, border and cell formatting read
	/// earlier.
	/// </summary>
	private void Initialize() {
		this.grid = new Table2(this);
		RtfRow row = new RtfRow(this.grid.Rows, 1);
		this.grid.Rows.Add(row);
		Paragraph2 paragraph = new Paragraph2(this.grid);
		TextRun run = new TextRun(paragraph);
		paragraph.Add(run);
		this.grid[0, 0].Paragraphs.Add(paragraph);
	}

	public Table2 Grid => this.grid;

	public RtfRow Row => this.grid.Rows[0];

	public RtfCell Cell => this.grid[0, 0];

	public override Paragraph2 ChildStyles => (Paragraph2)this.grid[0, 0].Paragraphs[0];

	public override TextRun Formatting => (TextRun)((Paragraph2)this.grid[0, 0].Paragraphs[0]).Contents[0];

	internal override string StyleKind => "ts";

	internal override void ReadRtf(RtfReader reader) {
		string name = "";
		bool inRow = false;

		while (reader.Read(false, false)) {
			TokenKind kind = reader.CurrentKind;
			switch (kind) {
			case TokenKind.ControlWord:
				switch (reader.CurrentText) {
				case "tsvertalt":
					break;
				case "ssemihidden":
					break;
				case "tsrowd":
					// From tsrowd until the next text token, control words are offered to the row
					// first; outside that span they go straight to the paragraph and run.
					inRow = true;
					break;
				case "tsbrdrdgl":
				case "tsbrdrdgr":
				case "tsbrdrt":
				case "tsbrdrl":
				case "tsbrdrr":
				case "tsbrdrb":
				case "tsbrdrh":
				case "tsbrdrv":
					// The control word's own name tells Grid which side to read.
					this.Grid.ReadBorderSide(reader, reader.CurrentText);
					break;
				default:
					// Fallback chain: the row (only inside a row definition), then paragraph
					// properties, then run formatting, then skip.
					if ((!inRow || !this.Row.ApplyControlWord(reader)) && !this.ChildStyles.ReadProperty(reader) && !this.Formatting.TryApplyProperty(reader)) {
						WordDocument.SkipUnknown(reader);
					}
					break;
				}
				break;
			case TokenKind.Integer:
				RtfNumberedControlWord word = (RtfNumberedControlWord)reader.Current;
				switch (reader.CurrentText) {
				case "tscellwidthfts":
					break;
				case "langfenp":
					break;
				case "ts":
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
					if ((!inRow || !this.Row.ApplyControlWord(reader)) && !this.ChildStyles.ReadProperty(reader) && !this.Formatting.TryApplyProperty(reader)) {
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

				// Nested groups are skipped whole, not passed to ThrowIfNotRtf as in
				// ParagraphStyle.
				WordDocument.SkipUnknown(reader);
				break;
			case TokenKind.Text:
				name = reader.CurrentValue;
				inRow = false;
				break;
			case TokenKind.Separator:
				if (name.Length > 0) {
					this.Name = name;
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
		writer.OpenIgnorableGroup();
		// Unlike ParagraphStyle, the ts number is written even when Id is 0 or -1.
		writer.WriteControlWord(this.StyleKind, this.Id);
		writer.WriteSeparator();
		writer.WriteControlWord("tsrowd");
		writer.WriteControlWord("", 3);
		this.Row.WriteSpacing(writer);
		writer.WriteControlWord("", 1);
		writer.WriteControlWord("", 1);
		writer.WriteControlWord("", 0);
		writer.WriteControlWord("tsvertalt");
		// Sides are written in this fixed order, while ReadRtf accepts them in any order.
		this.Grid.WriteBorderSide(writer, "tsbrdrt");
		this.Grid.WriteBorderSide(writer, "tsbrdrl");
		this.Grid.WriteBorderSide(writer, "tsbrdrr");
		this.Grid.WriteBorderSide(writer, "tsbrdrb");
		this.Grid.WriteBorderSide(writer, "tsbrdrdgl");
		this.Grid.WriteBorderSide(writer, "tsbrdrdgr");
		this.Grid.WriteBorderSide(writer, "tsbrdrh");
		this.Grid.WriteBorderSide(writer, "tsbrdrv");
		writer.WriteSeparator();
		// WriteBody reads the redirected ChildStyles and Formatting, so this writes the cell
		// paragraph's and run's formatting.
		this.WriteBody(writer);
		writer.WriteSeparator();
		writer.WriteControlWord("snext", this.NextStyleId);
		writer.WriteSeparator();
		writer.WriteControlWord("ssemihidden");
		writer.WriteText(this.Name, true, false);
		writer.WriteDelimiter();
		writer.CloseGroup();
	}

	internal override void ReadXml(XmlReader reader) {
	}

	internal override void WriteXml(XmlWriter writer) {
		string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
		writer.WriteStartElement("w", "style", ns);
		writer.WriteAttributeString("w", "type", ns, "table");
		writer.WriteAttributeString("w", "styleId", ns, this.Id.ToString());
		writer.WriteStartElement("w", "name", ns);
		writer.WriteAttributeString("w", "val", ns, this.Name);
		writer.WriteEndElement();
		TextRun.WriteRunProperties(writer, this.Document, new TextRun[] { this.Formatting });
		writer.WriteEndElement();
	}

	internal override void Reset() {
		// base.Reset resets the current cell paragraph through the virtual ChildStyles and adds a
		// run to the base Paragraph; Initialize then replaces the whole grid.
		base.Reset();
		this.Initialize();
	}

	/// <summary>
	/// Overridden empty, so, unlike ParagraphStyle, no colors from the grid or its paragraph are
	/// registered.
	/// </summary>
	internal override void RegisterColors(DocumentContext context) {
	}
}
