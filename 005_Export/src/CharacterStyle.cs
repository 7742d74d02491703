/*
 * Represents a character style whose only formatting is one TextRun, stored as an RTF style-sheet
 * entry or as a WordprocessingML 2003 style element. ReadRtf consumes tokens until the entry's
 * group closes, keeping the number of the first matching control word as Id and the text before a
 * separator as Name. WriteRtf writes those two back with fixed additive and ssemihidden flags.
 * Reading XML and reading or writing plain text do nothing.
 */
using System.IO;
using System.Xml;

internal class CharacterStyle : Style2 {
	/// <summary>
	/// Created with this style as its parent; Reset and RegisterColors pass through to it, and
	/// WriteXml emits it as the run properties.
	/// </summary>
	private TextRun formatting;

	public CharacterStyle() {
		this.formatting = new TextRun(this);
	}

	internal CharacterStyle(RtfNode parent)
		: base(parent) {
		this.formatting = new TextRun(this);
	}

	public TextRun Formatting => this.formatting;

	internal override string StyleKind => "cs";

	internal override void ReadRtf(RtfReader reader) {
		string name = "";

		while (reader.Read(false, false)) {
			switch (reader.CurrentKind) {
			case TokenKind.ControlWord:
				switch (reader.CurrentText) {
				case "additive":
					break;
				case "ssemihidden":
					break;
				default:
					break;
				}
				break;
			case TokenKind.Integer:
				RtfNumberedControlWord word = (RtfNumberedControlWord)reader.Current;
				// Only the first number is kept: once Id is no longer -1, later matches are
				// ignored.
				if (this.Id == -1 && ((RtfControlWord)word).Value == this.StyleKind) {
					this.Id = word.Value;
				}
				break;
			case TokenKind.Group:
			case TokenKind.IgnorableGroup:
				if (((RtfGroup)reader.Current).IsClosing) {
					return;
				}

				// A nested group is not skipped, as ListStyle and TableStyle do, but handed to
				// ThrowIfNotRtf with false.
				DocumentContext.ThrowIfNotRtf(false);
				break;
			case TokenKind.Text:
				name = reader.CurrentValue;
				break;
			case TokenKind.Separator:
				// The last text token becomes Name only when a separator follows it and it is
				// non-empty; text with no separator after it is dropped.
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
		writer.WriteControlWord(this.StyleKind, this.Id);
		writer.WriteSeparator();
		writer.WriteControlWord("additive");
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
		writer.WriteAttributeString("w", "type", ns, "character");
		writer.WriteAttributeString("w", "styleId", ns, this.Id.ToString());
		writer.WriteStartElement("w", "name", ns);
		writer.WriteAttributeString("w", "val", ns, this.Name);
		writer.WriteEndElement();
		TextRun.WriteRunProperties(writer, this.Document, new TextRun[] { this.Formatting });
		writer.WriteEndElement();
	}

	internal override void ReadText(TextReader reader) {
	}

	internal override void WriteText(TextWriter writer) {
	}

	internal override void Reset() {
		base.Reset();
		this.Formatting.Reset();
	}

	internal override void RegisterColors(DocumentContext context) {
		this.Formatting.RegisterColors(context);
	}
}
