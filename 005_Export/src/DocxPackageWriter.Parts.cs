/*
 * Builds the XML parts of a WordprocessingML package: settings, web settings, font table,
 * numbering, header and footer stories, and the main document. Each Write method takes an
 * XmlWriter, writes a standalone declaration and a line break, opens a root element in the main
 * namespace, adds namespace declarations through WriteNamespaceDeclarations, and ends with
 * WriteEndDocument. The methods share the instance fields context, archive, hyperlinkTargets and
 * currentPartName. AddStoryPart is the only method here that writes to the archive itself. It
 * buffers a header or footer in memory, stores it under word/, and points currentPartName at the
 * new part while its content is written.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Xml;

internal partial class DocxPackageWriter
{
	/// <summary>
	/// Writes the settings part from fixed values. Only the compat block depends on
	/// context.Wrapped, and only themeFontLang depends on the environment.
	/// </summary>
	private void WriteSettingsPart(XmlWriter writer)
	{
		// The true argument gives the declaration standalone="yes". The raw line break that
		// follows puts the root element on its own line.
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		// The root has to be open before WriteNamespaceDeclarations runs, so that the declarations
		// land on w:settings itself and not on a child.
		writer.WriteStartElement("w", "settings", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		WriteNamespaceDeclarations(writer, BorderFlags.Option15);
		// The children follow the schema's fixed sequence for settings, from zoom through
		// shapeDefaults. Moving a block out of this order can make the part invalid even if every
		// element is well formed.
		writer.WriteStartElement("zoom", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "percent", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "100");
		writer.WriteEndElement();
		writer.WriteStartElement("bordersDoNotSurroundHeader", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("bordersDoNotSurroundFooter", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("defaultTabStop", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "720");
		writer.WriteEndElement();
		writer.WriteStartElement("characterSpacingControl", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		// The value is the same whatever the Wrapped flag, while the compat block below branches
		// on that flag.
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "doNotCompress");
		writer.WriteEndElement();
		// Every child of compat is an empty flag element, so its presence alone turns the option
		// on.
		writer.WriteStartElement("compat", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteStartElement("spaceForUL", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("balanceSingleByteDoubleByteWidth", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("doNotLeaveBackslashAlone", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("ulTrailSpace", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("doNotExpandShiftReturn", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("adjustLineHeightInTable", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("doNotUseHTMLParagraphAutoSpacing", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("splitPgBreakAndParaMark", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		// Wrapped chooses one of two compat endings. If true, only useWord97LineBreakRules is
		// written. If false, two compatSetting entries are written, each with a val, uri and name
		// attribute.
		if (context.Wrapped)
		{
			writer.WriteStartElement("useWord97LineBreakRules", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteEndElement();
		}
		else
		{
			writer.WriteStartElement("compatSetting", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "15");
			writer.WriteAttributeString("w", "uri", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "http://schemas.microsoft.com/office/word");
			writer.WriteAttributeString("w", "name", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "compatibilityMode");
			writer.WriteEndElement();
			writer.WriteStartElement("compatSetting", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "1");
			writer.WriteAttributeString("w", "uri", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "http://schemas.microsoft.com/office/word");
			writer.WriteAttributeString("w", "name", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "enableOpenTypeFeatures");
			writer.WriteEndElement();
		}
		// Closes compat, which was opened before the flag elements.
		writer.WriteEndElement();
		// The rsid values are written in list order, one rsid element each, after rsidRoot. The
		// rsidRoot value is also the second entry in the list, so it appears twice in the output.
		List<string> list = new List<string>();
		list.Add("00000000");
		list.Add("0001323F");
		list.Add("00C96063");
		writer.WriteStartElement("rsids", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteStartElement("rsidRoot", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "0001323F");
		writer.WriteEndElement();
		// Each string is written unchanged. The ToString call returns the same string.
		for (int i = 0; i < list.Count; i++)
		{
			writer.WriteStartElement("rsid", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", list[i].ToString());
			writer.WriteEndElement();
		}
		writer.WriteEndElement();
		// The mathPr block is fixed. The same seven children with the same values are written on
		// every export.
		writer.WriteStartElement("mathPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteStartElement("mathFont", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "Cambria Math");
		writer.WriteEndElement();
		writer.WriteStartElement("brkBin", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "before");
		writer.WriteEndElement();
		writer.WriteStartElement("brkBinSub", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "--");
		writer.WriteEndElement();
		writer.WriteStartElement("smallFrac", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "off");
		writer.WriteEndElement();
		writer.WriteStartElement("dispDef", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("lMargin", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "0");
		writer.WriteEndElement();
		writer.WriteStartElement("rMargin", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "0");
		writer.WriteEndElement();
		writer.WriteStartElement("defJc", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "centerGroup");
		writer.WriteEndElement();
		writer.WriteStartElement("wrapIndent", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "1440");
		writer.WriteEndElement();
		writer.WriteStartElement("intLim", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "subSup");
		writer.WriteEndElement();
		writer.WriteStartElement("naryLim", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "undOvr");
		writer.WriteEndElement();
		// Closes mathPr. The next element, themeFontLang, is a sibling inside settings again.
		writer.WriteEndElement();
		writer.WriteStartElement("themeFontLang", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		// The language comes from CurrentUICulture of the exporting process, so the same document
		// can produce different settings on different machines, for example "en-US" on one and
		// "de-DE" on another.
		writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", global::System.Globalization.CultureInfo.CurrentUICulture.Name);
		writer.WriteEndElement();
		writer.WriteStartElement("clrSchemeMapping", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteAttributeString("w", "bg1", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "light1");
		writer.WriteAttributeString("w", "t1", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dark1");
		writer.WriteAttributeString("w", "bg2", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "light2");
		writer.WriteAttributeString("w", "t2", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dark2");
		writer.WriteAttributeString("w", "accent1", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "accent1");
		writer.WriteAttributeString("w", "accent2", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "accent2");
		writer.WriteAttributeString("w", "accent3", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "accent3");
		writer.WriteAttributeString("w", "accent4", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "accent4");
		writer.WriteAttributeString("w", "accent5", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "accent5");
		writer.WriteAttributeString("w", "accent6", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "accent6");
		writer.WriteAttributeString("w", "hyperlink", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "hyperlink");
		writer.WriteAttributeString("w", "followedHyperlink", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "followedHyperlink");
		writer.WriteEndElement();
		// shapeDefaults holds elements from the office namespace with v:ext attributes from the
		// VML namespace. spidmax and data are written without a namespace, as plain attributes.
		writer.WriteStartElement("shapeDefaults", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteStartElement("shapedefaults", "urn:schemas-microsoft-com:office:office");
		writer.WriteAttributeString("v", "ext", "urn:schemas-microsoft-com:vml", "edit");
		writer.WriteAttributeString("spidmax", "2050");
		writer.WriteEndElement();
		writer.WriteStartElement("shapelayout", "urn:schemas-microsoft-com:office:office");
		writer.WriteAttributeString("v", "ext", "urn:schemas-microsoft-com:vml", "edit");
		writer.WriteStartElement("idmap", "urn:schemas-microsoft-com:office:office");
		writer.WriteAttributeString("v", "ext", "urn:schemas-microsoft-com:vml", "edit");
		writer.WriteAttributeString("data", "1");
		writer.WriteEndElement();
		// These three closes end, in order, shapelayout, shapeDefaults and the w:settings root.
		// idmap was already closed just above.
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
	/// <summary>
	/// Writes a fixed web settings part with two empty flag elements and no input from context.
	/// </summary>
	private void WriteWebSettingsPart(XmlWriter writer)
	{
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement("w", "webSettings", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		WriteNamespaceDeclarations(writer, BorderFlags.Option14);
		writer.WriteStartElement("optimizeForBrowser", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteStartElement("allowPNG", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
	/// <summary>
	/// Writes one font entry for each font in context.Content.Fonts, in the collection's order, and
	/// then one allowPNG element. An empty font collection gives a table that holds only allowPNG.
	/// </summary>
	private void WriteFontTablePart(XmlWriter writer)
	{
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement("w", "fonts", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		WriteNamespaceDeclarations(writer, BorderFlags.Option14);
		foreach (RtfFont item in context.Content.Fonts)
		{
			// The stored name goes into the XML. The source Font is used only to look up the
			// signature, which is matched on Font.Name, so the two names can differ.
			Font font = item.SourceFont;
			string name = item.StoredName;
			writer.WriteStartElement("font", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "name", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", name);
			writer.WriteStartElement("panose1", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", item.Panose);
			writer.WriteEndElement();
			writer.WriteStartElement("charset", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			// CharSet is written as two uppercase hex digits: 0 becomes "00" and 128 becomes "80".
			writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", item.CharSet.ToString("X2"));
			writer.WriteEndElement();
			writer.WriteStartElement("family", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			string family = item.Family;
			// A family of exactly "nil" is written as "auto". Every other value is written as it
			// is.
			writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", family.Equals("nil") ? "auto" : family);
			writer.WriteEndElement();
			writer.WriteStartElement("pitch", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", item.IsFixedPitch ? "fixed" : "variable");
			writer.WriteEndElement();
			// The six values map in order to usb0, usb1, usb2, usb3, csb0 and csb1. Each is
			// written as eight uppercase hex digits, so 8 becomes "00000008" and 0 becomes
			// "00000000".
			uint[] array = GetFontSignature(font);
			writer.WriteStartElement("sig", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "usb0", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", array[0].ToString("X8"));
			writer.WriteAttributeString("w", "usb1", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", array[1].ToString("X8"));
			writer.WriteAttributeString("w", "usb2", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", array[2].ToString("X8"));
			writer.WriteAttributeString("w", "usb3", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", array[3].ToString("X8"));
			writer.WriteAttributeString("w", "csb0", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", array[4].ToString("X8"));
			writer.WriteAttributeString("w", "csb1", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", array[5].ToString("X8"));
			writer.WriteEndElement();
			writer.WriteEndElement();
		}
		// allowPNG comes after the last font entry, inside the fonts root.
		writer.WriteStartElement("allowPNG", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
	/// <summary>
	/// Returns six values for the sig element, chosen from a fixed table keyed by font name. Slots
	/// a case does not set stay zero. No case sets slot 3, so usb3 is always zero.
	/// </summary>
	private static uint[] GetFontSignature(Font font)
	{
		uint[] array = new uint[6];
		// C# string switches compare ordinally and are case-sensitive. A name like "arial", or one
		// with extra spaces, matches no case and falls through to default.
		switch (font.Name)
		{
		case "Arial":
			array[0] = 536881799u;
			array[1] = 2147483648u;
			array[2] = 8u;
			array[4] = 511u;
			break;
		// Every name in this group gets the same two values. Adding a name here gives it this
		// signature without needing a new branch.
		case "Arial Black":
		case "Arial Narrow":
		case "Book Antiqua":
		case "Trebuchet MS":
		case "Bookman Old Style":
		case "Century":
		case "Georgia":
		case "Mistral":
		case "Century Gothic":
		case "Century Schoolbook":
		case "Comic Sans MS":
		case "Franklin Gothic Book":
		case "Franklin Gothic Demi":
		case "Franklin Gothic Demi Cond":
		case "Franklin Gothic Heavy":
		case "Franklin Gothic Medium":
		case "Franklin Gothic Medium Cond":
		case "Garamond":
		case "Haettenschweiler":
		case "Monotype Corsiva":
		case "Impact":
		case "Nina":
			array[0] = 647u;
			array[4] = 159u;
			break;
		case "Arial Unicode MS":
			array[0] = 4160729087u;
			array[1] = 3923771391u;
			array[2] = 8u;
			array[4] = 4129279u;
			break;
		case "Batang":
			array[0] = 2952790703u;
			array[1] = 1775729915u;
			array[2] = 48u;
			array[4] = 524447u;
			break;
		case "Bodoni MT Poster Compressed":
			array[0] = 7u;
			array[4] = 17u;
			break;
		case "Bookshelf Symbol 7":
			array[0] = 268435456u;
			array[4] = 2147483648u;
			break;
		case "Calibri":
		case "Candara":
		case "Consolas":
		case "Corbel":
		case "Constantia":
			array[0] = 2684355311u;
			array[1] = 1073750091u;
			array[4] = 524447u;
			break;
		case "Cambria":
			array[0] = 2684355311u;
			array[1] = 1073741899u;
			array[4] = 524447u;
			break;
		case "Cambria Math":
			array[0] = 2684355311u;
			array[1] = 1107304683u;
			array[4] = 524447u;
			break;
		case "Courier New":
			array[0] = 536881799u;
			array[1] = 2147483648u;
			array[2] = 8u;
			array[4] = 511u;
			break;
		case "Estrangelo Edessa":
			array[0] = 2147491907u;
			array[2] = 128u;
			array[4] = 1u;
			break;
		case "Gautami":
			array[0] = 2097155u;
			array[4] = 1u;
			break;
		case "Gill Sans MT":
		case "Gill Sans Ultra Bold":
		case "Gill Sans MT Condensed":
		case "Rockwell":
		case "Gill Sans MT Ext Condensed Bold":
		case "Gill Sans Ultra Bold Condensed":
		case "Tw Cen MT Condensed Extra Bold":
		case "Tw Cen MT":
		case "Tw Cen MT Condensed":
			array[0] = 7u;
			array[4] = 3u;
			break;
		case "Kartika":
			array[0] = 8388611u;
			array[4] = 1u;
			break;
		case "Latha":
			array[0] = 1048579u;
			array[4] = 1u;
			break;
		case "Lucida Console":
			array[0] = 2147484303u;
			array[1] = 6144u;
			array[4] = 31u;
			break;
		case "Lucida Sans Unicode":
			array[0] = 2147486463u;
			array[1] = 14699u;
			array[4] = 63u;
			break;
		case "Marlett":
			array[1] = 268435456u;
			array[4] = 2147483648u;
			break;
		case "Microsoft Sans Serif":
			array[0] = 1627401183u;
			array[1] = 8u;
			array[4] = 1u;
			break;
		case "MS Mincho":
			array[0] = 2684355263u;
			array[1] = 1757936891u;
			array[2] = 16u;
			array[4] = 131231u;
			break;
		case "MS Reference Specialty":
		case "MT Extra":
		case "Symbol":
		case "MS Outlook":
			array[1] = 268435456u;
			array[4] = 2147483648u;
			break;
		case "MS Reference Sans Serif":
			array[0] = 647u;
			array[4] = 415u;
			break;
		case "MV Boli":
			array[0] = 3u;
			array[2] = 256u;
			array[4] = 1u;
			break;
		case "Palatino Linotype":
			array[0] = 3758097287u;
			array[1] = 1073741843u;
			array[4] = 415u;
			break;
		case "Segoe UI":
			array[0] = 3758097151u;
			array[1] = 1073750107u;
			array[2] = 1u;
			array[4] = 415u;
			break;
		case "Shruti":
			array[0] = 262147u;
			array[4] = 1u;
			break;
		case "SimSun":
			array[0] = 3u;
			array[1] = 135135232u;
			array[2] = 16u;
			array[4] = 262145u;
			break;
		case "Sylfaen":
			array[0] = 67110535u;
			array[4] = 159u;
			break;
		case "Tahoma":
			array[0] = 1627400839u;
			array[1] = 2147483648u;
			array[2] = 8u;
			array[4] = 66047u;
			break;
		case "Times New Roman":
			array[0] = 536881799u;
			array[1] = 2147483648u;
			array[2] = 8u;
			array[4] = 511u;
			break;
		case "Tunga":
			array[0] = 4194307u;
			array[4] = 1u;
			break;
		case "Verdana":
			array[0] = 536871559u;
			array[4] = 1u;
			break;
		case "Vrinda":
			array[0] = 65539u;
			array[4] = 415u;
			break;
		case "Webdings":
		case "Webdings 2":
		case "Webdings 3":
			array[1] = 268435456u;
			array[4] = 2147483648u;
			break;
		// Any name not listed gets nonzero values only in slots 0 and 5. No named case sets slot
		// 5.
		default:
			array[0] = 3u;
			array[5] = 1u;
			break;
		}
		return array;
	}
	/// <summary>
	/// Writes the numbering part. All abstractNum definitions come first, then the num instances
	/// that refer to them, which is the order the numbering schema requires.
	/// </summary>
	private void WriteNumberingPart(XmlWriter writer, ListTable listTable)
	{
		SortedDictionary<int, ListDefinition> entries;
		// ResolveEntries returns the definitions to write as abstractNum elements. Through its out
		// parameter it also returns the num entries, sorted by their int key.
		ICollection<ListDefinition> collection = listTable.ResolveEntries(out entries);
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement("w", "numbering", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		WriteNamespaceDeclarations(writer, BorderFlags.Option16);
		// The counter is incremented before use, so the first template is "00000001" and the third
		// is "00000003" (format D8 pads to eight digits).
		int templateIndex = 0;
		foreach (ListDefinition definition in collection)
		{
			templateIndex++;
			writer.WriteStartElement("abstractNum", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "abstractNumId", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", definition.AbstractNumId.ToString());
			writer.WriteStartElement("multiLevelType", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			// A Style from 1 to 8 is written as a levelCount attribute. Any other value, including
			// 0 and 9, writes a val attribute instead, whose value depends on listTable.IsNested.
			if (definition.Style > 0 && definition.Style < 9)
			{
				writer.WriteAttributeString("w", "levelCount", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", definition.Style.ToString());
			}
			else
			{
				writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", listTable.IsNested ? "hybridMultilevel" : "multilevel");
			}
			writer.WriteEndElement();
			writer.WriteStartElement("tmpl", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", templateIndex.ToString("D8"));
			writer.WriteEndElement();
			// The levels are copied into a list and then padded with fresh ListLevel objects until
			// there are nine, so ilvl always runs at least from 0 to 8. For a definition with 2
			// levels, 7 defaults are added. A definition with more than nine levels is written in
			// full, because nothing trims it.
			List<ListLevel> list = new List<ListLevel>();
			foreach (ListLevel existing in definition)
			{
				list.Add(existing);
			}
			while (list.Count < 9)
			{
				list.Add(new ListLevel(definition));
			}
			// ilvl is the level's position in the padded list, not a value stored on the level.
			int levelIndex = 0;
			foreach (ListLevel level in list)
			{
				writer.WriteStartElement("lvl", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
				writer.WriteAttributeString("w", "ilvl", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", levelIndex.ToString());
				// start is left out when StartAt is 0 or negative, so only positive start values
				// appear.
				if (level.StartAt > 0)
				{
					writer.WriteStartElement("start", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
					writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", level.StartAt.ToString());
					writer.WriteEndElement();
				}
				writer.WriteStartElement("numFmt", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
				writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", NumberFormatToXml(level.NumberFormat));
				writer.WriteEndElement();
				writer.WriteStartElement("lvlText", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
				writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", level.LevelText);
				writer.WriteEndElement();
				writer.WriteStartElement("lvlJc", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
				writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", AlignmentToXml(level.Alignment));
				writer.WriteEndElement();
				// Paragraph and run properties are written after lvlJc and inside the lvl element,
				// through the same helpers used for body text, with flag arguments that differ
				// from the body's.
				WriteParagraphProperties(writer, level.ParagraphProperties, null, false, true);
				WriteRunProperties(writer, level.RunProperties, null, false, false, true);
				writer.WriteEndElement();
				levelIndex++;
			}
			writer.WriteEndElement();
		}
		// Entries come in ascending key order. The numId written is the definition's ListIdValue,
		// not the dictionary key.
		foreach (KeyValuePair<int, ListDefinition> entry in entries)
		{
			writer.WriteStartElement("num", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "numId", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", entry.Value.ListIdValue.ToString());
			writer.WriteStartElement("abstractNumId", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", entry.Value.AbstractNumId.ToString());
			writer.WriteEndElement();
			writer.WriteEndElement();
		}
		writer.WriteEndDocument();
	}
	/// <summary>
	/// Creates a header or footer part, stores it in the archive, and returns its file name, for
	/// example "header2.xml". The caller's part list gains this file name, and a new empty list is
	/// registered for the new part.
	/// </summary>
	private string AddStoryPart(ContentBlock block)
	{
		int count = 0;
		// Counts header or footer files already listed for the current part. For a header, the
		// names starting with "header" are counted. For a footer, the names starting with
		// "footer". If the list holds "header1.xml" and "footer1.xml", a new header gets count 1
		// and becomes "header2".
		foreach (string item in hyperlinkTargets[currentPartName])
		{
			if (block is HeaderSection && item.StartsWith("header"))
			{
				count++;
			}
			if (block is FooterSection && item.StartsWith("footer"))
			{
				count++;
			}
		}
		// Any block that is not a HeaderSection is named "footer". A block that is neither type
		// counts nothing, so it gets "footer1".
		string partName = ((block is HeaderSection) ? "header" : "footer") + (1 + count).ToString();
		string fileName = partName + ".xml";
		hyperlinkTargets[currentPartName].Add(fileName);
		// The new part gets its own empty list so that targets added while writing its content are
		// recorded against it and not against the caller.
		hyperlinkTargets.Add(partName, new List<string>());
		// currentPartName is swapped for the duration of the write so that code reached from
		// WriteStoryContent files its entries under the new part. The finally block restores the
		// caller's name even if writing or copying throws.
		string previousPartName = currentPartName;
		currentPartName = partName;
		try
		{
			using (MemoryStream memoryStream = new MemoryStream())
			{
				using (XmlWriter xmlWriter = XmlWriter.Create(memoryStream))
				{
					WriteStoryContent(xmlWriter, block);
					// Flush must come before the copy. Otherwise buffered XML may not have reached
					// the MemoryStream yet, and the zip entry would be cut short.
					xmlWriter.Flush();
					CopyStreamToZipEntry(archive, memoryStream, "word/" + fileName, 3);
				}
			}
		}
		finally
		{
			currentPartName = previousPartName;
		}
		return fileName;
	}
	/// <summary>
	/// Writes a header or footer root (hdr for HeaderSection, ftr otherwise) with the block's nodes
	/// as its content. Runs of consecutive inline nodes are gathered into one Paragraph2.
	/// </summary>
	private void WriteStoryContent(XmlWriter writer, ContentBlock block)
	{
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement("w", (block is HeaderSection) ? "hdr" : "ftr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		WriteNamespaceDeclarations(writer, BorderFlags.Option16);
		// This holds the paragraph being built from inline nodes. It is null when no inline run is
		// open.
		Paragraph2 paragraph = null;
		foreach (RtfNode item in block.Paragraphs)
		{
			// Empty nodes are skipped entirely. They neither join an open paragraph nor close it.
			if (!item.IsEmpty)
			{
				if (item.IsInline)
				{
					if (paragraph == null)
					{
						paragraph = new Paragraph2(block);
					}
					// Each Picture2 in the run overwrites the paragraph's alignment, so the last
					// picture in the run decides it.
					if (item is Picture2)
					{
						paragraph.Alignment = ((Picture2)item).Alignment;
					}
					paragraph.Add(item);
					continue;
				}
				// A non-inline node first flushes any open paragraph. If that node is a
				// TextWrapBreak, it is used up as the end of the run and not written. A
				// TextWrapBreak with no open paragraph before it is dispatched like any other
				// node.
				if (paragraph != null)
				{
					WriteItem(writer, paragraph);
					paragraph = null;
					if (item is TextWrapBreak)
					{
						continue;
					}
				}
				WriteItemDispatch(writer, item, true);
			}
		}
		// An inline run that reaches the end of the block is written here. Without this step,
		// trailing inline content would be lost.
		if (paragraph != null)
		{
			WriteItem(writer, paragraph);
		}
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
	/// <summary>
	/// Writes the main document part. The body content comes entirely from WriteSection applied to
	/// context.CurrentSectionBody.
	/// </summary>
	private void WriteDocumentPart(XmlWriter writer)
	{
		writer.WriteStartDocument(true);
		writer.WriteRaw(Environment.NewLine);
		writer.WriteStartElement("w", "document", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		WriteNamespaceDeclarations(writer, BorderFlags.Option16);
		writer.WriteStartElement("body", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		WriteSection(writer, context.CurrentSectionBody, true);
		// The two closes end body and then the w:document root, in that order.
		writer.WriteEndElement();
		writer.WriteEndElement();
		writer.WriteEndDocument();
	}
}
