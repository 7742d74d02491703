using System.Collections.Generic;
using System.IO;
using System.Text;
using Xunit;

/// <summary>Rules of the RTF reader and writer, list numbering and shape kinds.</summary>
public class RtfRulesTests
{
	private static string Write(System.Action<RtfWriter> write)
	{
		var ms = new MemoryStream();
		using (var w = new RtfWriter(new DocumentContext(), ms))
			write(w);
		return Encoding.ASCII.GetString(ms.ToArray());
	}

	private static RtfReader Reader(string rtf)
	{
		return new RtfReader(new DocumentContext(), new MemoryStream(Encoding.ASCII.GetBytes(rtf)));
	}

	[Fact]
	public void Writer_EscapesBracesBackslashControlAndNonAscii()
	{
		string rtf = Write(w => w.WriteText("a\\b{c}\t\u00e9\u20ac", true, false));
		Assert.Equal(@"a\\b\{c\}\'09\u233?\u8364?", rtf);
	}

	[Fact]
	public void Writer_SeparatesAWordFromTheTextAfterIt()
	{
		Assert.Equal(@"{\b text}", Write(w => { w.OpenGroup(); w.WriteControl("b"); w.WriteText("text", true, false); w.CloseGroup(); }));
		Assert.Equal(@"\fs24", Write(w => w.WriteControl("fs", 24)));
		Assert.Equal(@"\sl240", Write(w => w.WriteTwips("sl", 12f))); // points are written as twips
	}

	// A brace token carries the depth outside it; the tokens inside carry the depth inside.
	[Fact]
	public void Reader_GivesTokensWithTheirDepth()
	{
		var r = Reader(@"{\rtf1{\*\x y}{\b x}\par}");
		var seen = new List<string>();
		while (r.Read(false, false))
		{
			var group = r.Current as RtfGroup;
			string token = group != null ? (group.IsClosing ? "}" : group is RtfIgnorableGroup ? "{*" : "{")
				: r.CurrentKind == TokenKind.Text ? r.CurrentValue : "\\" + r.CurrentText;
			seen.Add(token + r.Depth);
		}
		Assert.Equal(new[] { "{0", "\\rtf1", "{*1", "\\x2", "y2", "}1", "{1", "\\b2", "x2", "}1", "\\par1", "}0" }, seen);
	}

	[Fact]
	public void Reader_PushBackGivesTheSameTokenAgain()
	{
		var r = Reader(@"\b x");
		Assert.True(r.Read(false, false));
		r.PushBack();
		Assert.True(r.Read(false, false));
		Assert.Equal("b", r.CurrentText);
	}

	[Fact]
	public void Reader_DecodesHexAndUnicodeEscapes()
	{
		var r = Reader(@"{\rtf1\ansi\ansicpg1252 caf\'e9 \uc1\u8364?}");
		var text = new StringBuilder();
		while (r.Read(false, false))
			if (r.CurrentKind == TokenKind.Text)
				text.Append(r.CurrentValue);
		Assert.Equal("caf\u00e9 \u20ac", text.ToString());
	}

	[Fact]
	public void Unicode_RoundTripsThroughRtf()
	{
		var doc = new DocumentContext();
		doc.AddText("Gr\u00fc\u00dfe \u20ac \u4e2d");
		var back = new DocumentContext();
		back.LoadRtfStream(new MemoryStream(TestDocs.Save(doc, DocumentFileType.Rtf)));
		Assert.Contains("Gr\u00fc\u00dfe \u20ac \u4e2d", TestDocs.Text(back));
	}

	// The table's group ends its rows, and what follows the table is read after it, not into the list before it.
	[Fact]
	public void Reader_KeepsWhatFollowsATableAfterIt()
	{
		var doc = new DocumentContext();
		doc.AddListItems(NumberFormat2.Decimal, new KeyValuePair<int, string>(1, "item"));
		var table = new Table2(1, 1);
		doc.Add(table);
		table[0, 0].Paragraphs.Add(new Paragraph2 { new TextRun("cell") });
		doc.AddText("after");
		var back = new DocumentContext();
		back.LoadRtfStream(new MemoryStream(TestDocs.Save(doc, DocumentFileType.Rtf)));
		List<object> items = TopLevel(back);
		int t = items.FindIndex(item => item is Table2);
		Assert.Equal(1, TestDocs.Count<ListItem>(items[t - 1]));
		Assert.Equal(t + 2, items.Count);
		Assert.Contains("after", TextOf(items[t + 1]));

		var read = new DocumentContext();
		read.LoadFromString(@"{\rtf1\ansi\pard B\par{\trowd\cellx1000{\pard\intbl X\cell}\row}\pard C\par}");
		items = TopLevel(read);
		Assert.IsType<Table2>(items[1]);
		Assert.Equal("C", TextOf(items[2]).Trim());
	}

	// A theme colour's \ctint is the share of the colour kept: 255 keeps it, 191 mixes a quarter of white in.
	[Fact]
	public void Reader_TintsThemeColoursByTheShareKept()
	{
		var doc = new DocumentContext();
		doc.LoadFromString(@"{\rtf1\ansi{\colortbl;\ctint255\red255\green0\blue0;\ctint191\red0\green0\blue255;}\pard\cf1 red\cf2  blue\par}");
		string rtf = Encoding.ASCII.GetString(TestDocs.Save(doc, DocumentFileType.Rtf));
		Assert.Contains(@"\red255\green0\blue0", rtf);
		Assert.Contains(@"\red64\green64\blue255", rtf);
	}

	// A cell writes its text direction, which reads back as it was.
	[Fact]
	public void TableCell_KeepsItsTextDirectionInRtf()
	{
		var doc = new DocumentContext();
		var table = new Table2(1, 2);
		doc.Add(table);
		table[0, 1].TextDirection = RtfTextDirection.BottomToTop;
		byte[] saved = TestDocs.Save(doc, DocumentFileType.Rtf);
		Assert.Contains(@"\cltxbtlr", Encoding.ASCII.GetString(saved));
		var back = new DocumentContext();
		back.LoadRtfStream(new MemoryStream(saved));
		var read = (Table2)TopLevel(back).Find(item => item is Table2);
		Assert.Equal(RtfTextDirection.LeftToRight, read[0, 0].TextDirection);
		Assert.Equal(RtfTextDirection.BottomToTop, read[0, 1].TextDirection);
	}

	// A row's stored width reaches to its right edge: the left offset is taken off it once.
	[Fact]
	public void TableRow_WithALeftOffsetSharesTheRestOfItsWidth()
	{
		var doc = new DocumentContext();
		var table = new Table2(1, 2);
		doc.Add(table);
		table.Rows[0].Left = 50f;
		table.Rows[0].MaxWidth = 450f;
		TestDocs.Save(doc, DocumentFileType.Rtf); // lays the row out
		float padding = table.Rows[0].HorizontalPadding;
		Assert.Equal((400f - padding) / 2, table[0, 0].Width);
		Assert.Equal((400f - padding) / 2, table[0, 1].Width);
	}

	// A fixed-pitch font is written in the font table's modern family.
	[Fact]
	public void FontTable_WritesAFixedPitchFontAsModern()
	{
		var doc = new DocumentContext();
		doc.AddTextWithFont("fixed", new System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 10f));
		Assert.Contains(@"\fmodern", Encoding.ASCII.GetString(TestDocs.Save(doc, DocumentFileType.Rtf)));
	}

	// A color table cloned into another document gives that document the same colors.
	[Fact]
	public void ColorTable_ClonesIntoAnotherDocument()
	{
		var source = new DocumentContext();
		source.Content.Colors.Add(new ThemeColor(System.Drawing.Color.Red));
		var target = new DocumentContext();
		var copy = (RtfColorTable)source.Content.Colors.Clone(target.Content);
		Assert.Same(target.Content.Colors, copy);
		Assert.Equal(source.Content.Colors.Count, copy.Count);
		Assert.Equal(System.Drawing.Color.Red, copy[copy.Count - 1].Color);
	}

	private static List<object> TopLevel(DocumentContext doc)
	{
		var items = new List<object>();
		foreach (object item in doc)
			items.Add(item);
		return items;
	}

	private static string TextOf(object node)
	{
		var text = new StringWriter();
		((RtfNode)node).WriteText(text);
		return text.ToString();
	}

	[Theory]
	[InlineData((int)NumberFormat2.Decimal, 0, "decimal")]
	[InlineData((int)NumberFormat2.UpperRoman, 1, "upperRoman")]
	[InlineData((int)NumberFormat2.LowerLetter, 4, "lowerLetter")]
	[InlineData((int)NumberFormat2.Bullet, 23, null)] // DOCX: the writer gives bullets numFmt "none" with the bullet as level text
	public void Numbering_WritesTheLevelFormat(int value, int levelnfc, string docxFormat)
	{
		var format = (NumberFormat2)value; // the test's signature is public, the enum internal
		Assert.Equal(levelnfc, (int)format);
		var doc = new DocumentContext();
		doc.AddListItems(format, new KeyValuePair<int, string>(1, "item"));
		Assert.Contains(@"\levelnfc" + levelnfc, Encoding.ASCII.GetString(TestDocs.Save(doc, DocumentFileType.Rtf)));
		if (docxFormat != null)
			Assert.Contains("w:numFmt w:val=\"" + docxFormat + "\"", TestDocs.Entry(TestDocs.Save(doc, DocumentFileType.Docx), "word/numbering.xml"));
	}

	// Two different lists read with the same \listid are written with a list id each.
	[Fact]
	public void Numbering_GivesListsReadWithTheSameIdAnIdEach()
	{
		var doc = new DocumentContext();
		doc.LoadFromString(@"{\rtf1\ansi{\*\listtable{\list\listtemplateid1{\listlevel\levelnfc0{\leveltext\'02\'00.;}{\levelnumbers\'01;}}\listid5}"
			+ @"{\list\listtemplateid2{\listlevel\levelnfc4{\leveltext\'02\'00.;}{\levelnumbers\'01;}}\listid5}}\pard text\par}");
		string numbering = TestDocs.Entry(TestDocs.Save(doc, DocumentFileType.Docx), "word/numbering.xml");
		var ids = new HashSet<string>();
		foreach (System.Text.RegularExpressions.Match m in System.Text.RegularExpressions.Regex.Matches(numbering, "w:numId=\"(\\d+)\""))
			Assert.True(ids.Add(m.Groups[1].Value), numbering);
		Assert.Equal(2, ids.Count);
	}

	// List items read without a list table (RTF \listtext with no \listtable, DOCX numPr with no numbering part) are written.
	[Fact]
	public void ListItems_WithoutAListTableAreWritten()
	{
		var doc = new DocumentContext();
		doc.LoadFromString(@"{\rtf1\ansi\pard{\listtext 1.\tab}Item\par}");
		Assert.Equal(1, TestDocs.Count<ListItem>(doc));
		Assert.Contains("Item", TestDocs.Text(doc));
		var back = new DocumentContext();
		back.LoadRtfStream(new MemoryStream(TestDocs.Save(doc, DocumentFileType.Rtf)));
		Assert.Contains("Item", TestDocs.Text(back));

		string p = "<w:p><w:pPr><w:numPr><w:ilvl w:val=\"0\"/><w:numId w:val=\"0\"/></w:numPr></w:pPr><w:r><w:t>Item</w:t></w:r></w:p>";
		doc = TestDocs.LoadDocx("<w:document xmlns:w=\"http://schemas.openxmlformats.org/wordprocessingml/2006/main\"><w:body>" + p + p + "</w:body></w:document>");
		Assert.Equal(2, TestDocs.Count<ListItem>(doc));
	}

	// An item at a level that its list does not define (a list of one level here) gets no label and leaves the next item's number alone.
	[Fact]
	public void ListItems_PastTheListsLevelsAreWritten()
	{
		var doc = new DocumentContext();
		doc.LoadFromString(@"{\rtf1\ansi{\*\listtable{\list\listtemplateid1{\listlevel\levelnfc0{\leveltext\'02\'00.;}{\levelnumbers\'01;}}\listid1}}"
			+ @"{\*\listoverridetable{\listoverride\listid1\ls1}}\pard{\listtext 1.\tab}\ls1\ilvl0 first\par\pard{\listtext 1.\tab}\ls1\ilvl1 deep\par\pard{\listtext 2.\tab}\ls1\ilvl0 item\par}");
		Assert.Contains("2.\titem", TestDocs.Text(doc));
	}

	[Fact]
	public void TextRun_PunctuationOnlyRunsJoinRightToLeftRuns()
	{
		Assert.True(TextRun.IsPunctuationOnly(", .!"));
		Assert.False(TextRun.IsPunctuationOnly("a."));
		// a right-to-left run takes a run of the same style that is right-to-left too or only punctuation
		Assert.True(new TextRun("\u05e9\u05dc\u05d5\u05dd").HasSameStyle(new TextRun(", ")));
		Assert.True(new TextRun("\u05e9\u05dc\u05d5\u05dd").HasSameStyle(new TextRun("\u05e2\u05d5\u05dc\u05dd")));
		Assert.False(new TextRun("\u05e9\u05dc\u05d5\u05dd").HasSameStyle(new TextRun("word")));
	}

	[Fact]
	public void ShapeKind_HasTheOfficeShapeTypeNumbers()
	{
		Assert.Equal(1, (int)ShapeKind.Rectangle);
		Assert.Equal(3, (int)ShapeKind.Ellipse);
		Assert.Equal(19, (int)ShapeKind.Arc);
		Assert.Equal(20, (int)ShapeKind.Line);
		Assert.Equal(75, (int)ShapeKind.PictureFrame);
		Assert.Equal(202, (int)ShapeKind.TextBox);
		Assert.Equal(ShapeKind.Arc, new PointPairShape11().Kind);
	}

	// An element of a shape that is no RtfShape, as ElementBase is.
	private sealed class PlainElement : ElementBase
	{
		internal override ShapeKind Kind { get { return ShapeKind.Rectangle; } }
		internal override ElementCategory Category { get { return ElementCategory.Default2; } }
	}

	// A filled shape whose element has no fill settings gives its properties without a fill type.
	[Fact]
	public void Shape_FilledWithAPlainElementGivesItsProperties()
	{
		var shape = new WordShape(new DocumentContext().Content, new PlainElement()) { Filled = true };
		PropertyBag properties = shape.Properties;
		Assert.Equal(true, properties["fFilled"]);
		Assert.False(properties.Contains2("fillType"));
	}

	[Fact]
	public void DrawnShapes_KeepTheirShapeTypeInRtf()
	{
		var doc = new DocumentContext();
		doc.AddFrame(new System.Drawing.RectangleF(0, 0, 100, 100));
		doc.DrawEllipse(System.Drawing.Pens.Black, 10, 10, 50, 50);
		byte[] saved = TestDocs.Save(doc, DocumentFileType.Rtf);
		string rtf = Encoding.ASCII.GetString(saved);
		Assert.Contains(@"{\sn shapeType}{\sv 3}", rtf);
		Assert.Contains(@"{\shp{\*\shpinst\shplid", rtf);
		// the drawing group is read back (as \shpgrp) with its shapes
		var back = new DocumentContext();
		back.LoadRtfStream(new MemoryStream(saved));
		Assert.Equal(1, TestDocs.Count<DrawingNode>(back));
		Assert.Contains(@"{\sn shapeType}{\sv 3}", Encoding.ASCII.GetString(TestDocs.Save(back, DocumentFileType.Rtf)));
		// a shape type with no element class of its own (119) is read as a not-primitive shape
		back = new DocumentContext();
		back.LoadRtfStream(new MemoryStream(Encoding.ASCII.GetBytes(rtf.Replace(@"{\sv 3}", @"{\sv 119}"))));
		Assert.Equal(1, TestDocs.Count<DrawingNode>(back));
		Assert.Contains(@"{\sn shapeType}{\sv 0}", Encoding.ASCII.GetString(TestDocs.Save(back, DocumentFileType.Rtf)));
	}

	// A drawing placed across from its column keeps that anchor in DOCX (its canvas anchor, not wrapped).
	[Fact]
	public void Drawing_KeepsItsColumnAnchorInDocx()
	{
		var doc = new DocumentContext { Wrapped = false };
		doc.AddFrame(new System.Drawing.RectangleF(0, 0, 100, 100)).PositionRelH = RelativePosition.Column;
		doc.DrawEllipse(System.Drawing.Pens.Black, 10, 10, 50, 50);
		Assert.Contains("<wp:positionH relativeFrom=\"column\">", TestDocs.Entry(TestDocs.Save(doc, DocumentFileType.Docx), "word/document.xml"));
	}
}
