/*
 * Reads and writes a list style entry. ReadRtf takes the first ls number as Id, the snext number
 * as NextStyleId, and a langnp locale as Culture when it differs from the document's. It skips
 * every other control word and all nested groups. WriteRtf writes only Id and Name, and WriteXml
 * writes a list-type style with just its name. The other read and text methods do nothing.
 */
using System.IO;
using System.Xml;

internal class ListStyle : Style2 {
	public ListStyle() {
	}

	internal ListStyle(RtfNode parent)
		: base(parent) {
	}

	internal override string StyleKind => "ls";

	internal override void ReadRtf(RtfReader reader) {
		string name = "";

		while (reader.Read(false, false)) {
			switch (reader.CurrentKind) {
			case TokenKind.ControlWord:
				// The ssemihidden flag is accepted and dropped; any other flag word goes to
				// SkipUnknown.
				if (reader.CurrentText != "ssemihidden") {
					WordDocument.SkipUnknown(reader);
				}
				break;
			case TokenKind.Integer:
				RtfNumberedControlWord word = (RtfNumberedControlWord)reader.Current;
				switch (reader.CurrentText) {
				case "langfenp":
					break;
				case "ls":
					if (this.Id == -1) {
						this.Id = word.Value;
					}
					break;
				case "langnp":
					// Culture is set only when it differs from the document culture, so a matching
					// locale leaves Culture unchanged.
					var culture = DocumentContext.GetCultureByLcid(word.Value);
					if (culture != this.Document.Culture) {
						this.Culture = culture;
					}
					break;
				case "snext":
					this.NextStyleId = word.Value;
					break;
				default:
					WordDocument.SkipUnknown(reader);
					break;
				}
				break;
			case TokenKind.Group:
			case TokenKind.IgnorableGroup:
				if (((RtfGroup)reader.Current).IsClosing) {
					return;
				}

				WordDocument.SkipUnknown(reader);
				break;
			case TokenKind.Text:
				name = reader.CurrentValue;
				// A text token ending in a semicolon sets Name at once, trimmed of spaces and
				// semicolons at both ends: " List 1;" gives "List 1".
				if (name.EndsWith(";")) {
					this.Name = name.Trim(' ', ';');
				}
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
		// Unlike ReadRtf, this writes no snext or language word, so NextStyleId and Culture are
		// not carried into the RTF output.
		writer.WriteControlWord(this.StyleKind, this.Id);
		writer.WriteSeparator();
		writer.WriteText(this.Name, true, false);
		writer.WriteDelimiter();
		writer.CloseGroup();
	}

	internal override void ReadXml(XmlReader reader) {
	}

	internal override void WriteXml(XmlWriter writer) {
		string ns = "http://schemas.microsoft.com/office/word/2003/wordml";
		writer.WriteStartElement("w", "style", ns);
		writer.WriteAttributeString("w", "type", ns, "list");
		writer.WriteAttributeString("w", "styleId", ns, this.Id.ToString());
		writer.WriteStartElement("w", "name", ns);
		writer.WriteAttributeString("w", "val", ns, this.Name);
		writer.WriteEndElement();
		writer.WriteEndElement();
	}

	internal override void ReadText(TextReader reader) {
	}

	internal override void WriteText(TextWriter writer) {
	}

	internal override void Reset() {
		base.Reset();
	}

	internal override void RegisterColors(DocumentContext context) {
	}
}
