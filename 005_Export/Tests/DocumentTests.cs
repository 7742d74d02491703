using System;
using System.IO;
using System.Text;
using Xunit;

/// <summary>The jobs of the document model: build, save and load in each format.</summary>
public class DocumentTests
{
	[Fact]
	public void SaveToStream_Rtf_WritesEveryKindOfContent()
	{
		string rtf = Encoding.ASCII.GetString(TestDocs.Save(TestDocs.Full(), DocumentFileType.Rtf));
		Assert.StartsWith(@"{\rtf1", rtf);
		Assert.Contains("Heading", rtf);
		Assert.Contains(@"\b", rtf);             // bold run
		Assert.Contains(@"\ls", rtf);            // list paragraphs
		Assert.Contains(@"\trowd", rtf);         // table rows
		Assert.Contains(@"\cell", rtf);
		Assert.Contains(@"\jpegblip", rtf);      // picture
		Assert.Contains("HYPERLINK", rtf);
		Assert.Contains(@"\bkmkstart mark1", rtf);
		Assert.Contains(@"\page", rtf);
		Assert.Contains(@"\shpinst", rtf);       // drawn shapes
		Assert.Equal(rtf.Split('{').Length, rtf.Split('}').Length);
	}

	[Fact]
	public void SaveToStream_Docx_WritesEveryKindOfContent()
	{
		byte[] docx = TestDocs.Save(TestDocs.Full(), DocumentFileType.Docx);
		string body = TestDocs.Entry(docx, "word/document.xml");
		Assert.Contains("Heading", body);
		Assert.Contains("<w:b", body);
		Assert.Contains("<w:numPr", body);
		Assert.Contains("<w:tbl>", body);
		Assert.Contains("cell11", body);
		Assert.Contains("<w:hyperlink", body);
		Assert.Contains("w:name=\"mark1\"", body);
		Assert.Contains("w:type=\"page\"", body);
		Assert.NotNull(TestDocs.Entry(docx, "word/numbering.xml"));
		using (var zip = new System.IO.Compression.ZipArchive(new MemoryStream(docx)))
			Assert.Contains(zip.Entries, e => e.FullName.StartsWith("word/media/"));
	}

	[Theory]
	[InlineData((int)DocumentFileType.Rtf)]   // LoadRtfStream
	[InlineData((int)DocumentFileType.Docx)]  // LoadDocxStream
	public void LoadStream_ReadsBackWhatWasSaved(int format)
	{
		var type = (DocumentFileType)format; // the test's signature is public, the enum internal
		var doc = new DocumentContext();
		var saved = new MemoryStream(TestDocs.Save(TestDocs.Full(), type));
		if (type == DocumentFileType.Rtf)
			doc.LoadRtfStream(saved);
		else
			doc.LoadDocxStream(saved);
		string text = TestDocs.Text(doc);
		foreach (string part in new[] { "Heading", "bold run", "second", "cell10", "a link", "After the break" })
			Assert.Contains(part, text);
		Assert.Equal(1, TestDocs.Count<Picture2>(doc));
		Assert.Equal(1, TestDocs.Count<Table2>(doc));
	}

	// A shape's text box after its style element (the order Word writes) keeps its paragraphs.
	[Fact]
	public void LoadDocxStream_ReadsTheTextBoxAfterAShapeStyle()
	{
		var doc = TestDocs.LoadDocx("<w:document xmlns:w=\"http://schemas.openxmlformats.org/wordprocessingml/2006/main\" xmlns:wp=\"http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing\""
			+ " xmlns:a=\"http://schemas.openxmlformats.org/drawingml/2006/main\" xmlns:wps=\"http://schemas.microsoft.com/office/word/2010/wordprocessingShape\"><w:body><w:p><w:r><w:drawing>"
			+ "<wp:anchor><wp:extent cx=\"914400\" cy=\"457200\"/><wp:docPr id=\"1\" name=\"Text Box 1\"/><a:graphic><a:graphicData><wps:wsp><wps:cNvSpPr txBox=\"1\"/><wps:spPr/>"
			+ "<wps:style><a:lnRef idx=\"0\"/></wps:style><wps:txbx><w:txbxContent><w:p><w:r><w:t>boxed</w:t></w:r></w:p></w:txbxContent></wps:txbx><wps:bodyPr/></wps:wsp>"
			+ "</a:graphicData></a:graphic></wp:anchor></w:drawing></w:r></w:p></w:body></w:document>");
		Assert.Contains("boxed", Encoding.ASCII.GetString(TestDocs.Save(doc, DocumentFileType.Rtf)));
	}

	// LoadFromFile reads a .docx through LoadDocxFile.
	[Fact]
	public void SaveToFile_And_LoadFromFile_FollowTheExtension()
	{
		foreach (string ext in new[] { ".rtf", ".docx" })
		{
			string path = TestDocs.TempFile(ext);
			try
			{
				var doc = new DocumentContext();
				doc.AddText("Saved as " + ext);
				doc.SaveToFile(path);
				Assert.Equal(ext == ".rtf" ? (byte)'{' : (byte)'P', File.ReadAllBytes(path)[0]);

				var back = new DocumentContext();
				back.LoadFromFile(path);
				Assert.Contains("Saved as " + ext, TestDocs.Text(back));
			}
			finally
			{
				File.Delete(path);
			}
		}
	}

	[Fact]
	public void LoadFromString_ReadsRtfText()
	{
		var doc = new DocumentContext();
		doc.LoadFromString(@"{\rtf1\ansi{\fonttbl{\f0 Arial;}}\pard\f0\fs24 Hello {\b bold}\b0  world\par\pard second line\par}");
		string text = TestDocs.Text(doc);
		Assert.Contains("Hello bold world", text);
		Assert.Contains("second line", text);
		Assert.Contains(@"\b", Encoding.ASCII.GetString(TestDocs.Save(doc, DocumentFileType.Rtf)));
	}

	// A default language the platform does not know leaves the culture unset; the text is still read.
	[Fact]
	public void LoadFromString_ReadsRtfWithAnUnknownDefaultLanguage()
	{
		var doc = new DocumentContext();
		doc.LoadFromString(@"{\rtf1\ansi\deflang12345{\fonttbl{\f0 Arial;}}\pard\f0 Hello\par}");
		Assert.Contains("Hello", TestDocs.Text(doc));
	}

	// A paragraph holding a list label ({\listtext}) ends at its \par: each list item and each plain
	// paragraph after the list reads back as its own paragraph. The label takes the list its paragraph
	// names (\ls after it, \ls before it, or the label before the paragraph's \pard).
	[Fact]
	public void LoadFromString_ListItemsAndTheParagraphsAfterThemStaySeparate()
	{
		var doc = new DocumentContext();
		doc.LoadFromString(@"{\rtf1\ansi{\*\listtable{\list\listtemplateid1{\listlevel\levelnfc0\leveljc0\levelfollow0\levelstartat1{\leveltext\'02\'00.;}{\levelnumbers\'01;}}\listid1}}"
			+ @"{\*\listoverridetable{\listoverride\listid1\listoverridecount0\ls1}}\pard {\listtext 1.\tab}\ls1\ilvl0 one\par"
			+ @"\pard\ls1\ilvl0 {\listtext\pard\plain 2.\tab}two\par{\listtext 3.\tab}\pard\ls1\ilvl0 three\par\pard four\par\pard five\par}");
		string[] lines = TestDocs.Text(doc).Trim('\uFEFF').Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
		Assert.Equal(new[] { "1.\tone", "2.\ttwo", "3.\tthree", "four", "five" }, lines);
	}

	// Word 2003 XML: the document properties and fonts are written; the section is written
	// empty and reading stores nothing (ReadXml only passes over the nodes).
	[Fact]
	public void Word2003Xml_WritesPropertiesAndReadsWithoutContent()
	{
		string path = TestDocs.TempFile(".xml");
		try
		{
			var doc = new DocumentContext();
			doc.ColorPalette.Title = "Xml title";
			doc.AddText("xml text");
			doc.SaveToFile(path);
			string xml = File.ReadAllText(path);
			Assert.Contains("progid=\"Word.Document\"", xml);
			Assert.Contains("<w:wordDocument", xml);
			Assert.Contains("<o:Title>Xml title</o:Title>", xml);
			var back = new DocumentContext();
			back.LoadFromFile(path);
			Assert.DoesNotContain("xml text", TestDocs.Text(back));
		}
		finally
		{
			File.Delete(path);
		}
	}

	// Word 2003 XML styles: each default style is written with its kind, number and name.
	[Fact]
	public void Word2003Xml_WritesEachStyleWithItsKindAndName()
	{
		var doc = new DocumentContext();
		var text = new StringWriter();
		using (var w = System.Xml.XmlWriter.Create(text))
			doc.Content.Styles.WriteXml(w);
		var xml = new System.Xml.XmlDocument();
		xml.LoadXml(text.ToString());
		var ns = new System.Xml.XmlNamespaceManager(xml.NameTable);
		ns.AddNamespace("w", DocumentContext.WordmlNamespace);
		var styles = new StringBuilder();
		foreach (System.Xml.XmlNode style in xml.SelectNodes("//w:style", ns))
			styles.Append(style.SelectSingleNode("@w:type", ns).Value + " " + style.SelectSingleNode("w:name/@w:val", ns).Value + ";");
		Assert.Equal("paragraph Normal;character DefaultParagraphFont;table TableNormal;list NoList;", styles.ToString());
		Assert.Null(xml.SelectSingleNode("//w:style/w:pitch", ns));
		Assert.NotNull(xml.SelectSingleNode("//w:style[@w:type='paragraph']/w:rPr/w:rFonts", ns));
	}

	// Plain text: paragraphs and cells are written one a line, a row's next cell after a tab; reading (ReadText) stores nothing.
	[Fact]
	public void TextStream_WritesLinesAndReadsNothing()
	{
		string text = TestDocs.Text(TestDocs.Full());
		Assert.Contains("Heading" + Environment.NewLine + "Plain text, bold run", text);
		Assert.Contains("cell00" + Environment.NewLine + "\tcell01", text);
		var doc = new DocumentContext();
		doc.AddText("old");
		doc.LoadTextStream(new MemoryStream(Encoding.UTF8.GetBytes("line one\r\n")));
		Assert.Equal("", TestDocs.Text(doc).Trim('\uFEFF', '\r', '\n'));
	}

	// A palette shorter than the default one, or with empty colors, takes the default colors there.
	[Fact]
	public void SetPalette_FillsMissingAndEmptyColorsFromTheDefault()
	{
		var doc = new DocumentContext();
		doc.SetPalette("Office", new[] { System.Drawing.Color.FromArgb(0, 0, 0, 0), System.Drawing.Color.Red });
		System.Drawing.Color[] colors = doc.GetPaletteColors("Office");
		Assert.Equal(DocumentContext.officePalette.Length, colors.Length);
		Assert.Equal(DocumentContext.officePalette[0], colors[0]);
		Assert.Equal(System.Drawing.Color.Red, colors[1]);
		Assert.Equal(DocumentContext.officePalette[2], colors[2]);
	}

	// A TIME field read from a DOCX stays a TIME field.
	[Fact]
	public void LoadDocxStream_ReadsATimeField()
	{
		var doc = TestDocs.LoadDocx("<w:document xmlns:w=\"http://schemas.openxmlformats.org/wordprocessingml/2006/main\"><w:body><w:p><w:r><w:fldChar w:fldCharType=\"begin\"/></w:r>"
			+ "<w:r><w:instrText>TIME \\@ \"HH:mm\"</w:instrText></w:r><w:r><w:fldChar w:fldCharType=\"separate\"/></w:r><w:r><w:t>10:00</w:t></w:r>"
			+ "<w:r><w:fldChar w:fldCharType=\"end\"/></w:r></w:p></w:body></w:document>");
		Assert.Equal(1, TestDocs.Count<TimeField>(doc));
		Assert.Equal(0, TestDocs.Count<PageField>(doc));
	}

	// Setting a theme color of one document leaves the default palette of the others as it was.
	[Fact]
	public void SetPaletteColor_LeavesTheDefaultPalette()
	{
		System.Drawing.Color accent = DocumentContext.officePalette[4];
		new DocumentContext().SetPaletteColor("accent1", "Office", System.Drawing.Color.Red);
		Assert.Equal(accent, new DocumentContext().GetPaletteColors("Office")[4]);
	}

	// The theme colors named window text and followed hyperlink are the first dark color (tx1) and the
	// followed link color (folHlink), as the names are matched in any case.
	[Fact]
	public void GetThemeColorIndex_FindsWindowTextAndFollowedHyperlink()
	{
		Assert.Equal(DocumentContext.GetThemeColorIndex("tx1"), DocumentContext.GetThemeColorIndex("windowText"));
		Assert.Equal(DocumentContext.GetThemeColorIndex("folHlink"), DocumentContext.GetThemeColorIndex("followedHyperlink"));
	}

	// A metafile wider than the printable area is fitted to its width, and its shapes take the scale of
	// that fitted rectangle, not of the page.
	[Fact]
	public void DrawMetafile_ScalesToTheFittedRectangle()
	{
		var doc = new DocumentContext();
		System.Drawing.Imaging.Metafile m;
		using (var bmp = new System.Drawing.Bitmap(1, 1))
		using (var g = System.Drawing.Graphics.FromImage(bmp))
		{
			IntPtr hdc = g.GetHdc();
			m = new System.Drawing.Imaging.Metafile(hdc, new System.Drawing.Rectangle(0, 0, 4000, 100), System.Drawing.Imaging.MetafileFrameUnit.Pixel);
			g.ReleaseHdc(hdc);
		}
		float scale = doc.PrintableArea.Width / Picture2.GetSizeInPoints(m).Width;
		doc.DrawMetafile(m);
		Assert.Equal(scale, doc.ShapeScaleX, 4);
		Assert.Equal(scale, doc.ShapeScaleY, 4);
	}

	// A scaled picture with no shading gets a shape type that is not filled.
	[Fact]
	public void SaveToStream_Docx_WritesAPictureWithoutShadingUnfilled()
	{
		var doc = new DocumentContext();
		doc.AddImage(TestDocs.Jpeg(System.Drawing.Color.Red)).ScaleX = 50;
		string body = TestDocs.Entry(TestDocs.Save(doc, DocumentFileType.Docx), "word/document.xml");
		Assert.Contains("filled=\"f\"", body);
		Assert.DoesNotContain("filled=\"t\"", body);
	}

	// A break in a coloured paragraph: its run holds one w:rPr, and the colour is a w:color in it.
	[Fact]
	public void SaveToStream_Docx_WritesTheColourOfABreakInItsRunProperties()
	{
		var doc = new DocumentContext();
		var para = doc.AddText("before");
		para.Add(new TextWrapBreak());
		para.Add(new TextRun("after"));
		para.ForeColor = System.Drawing.Color.Red;
		var xml = new System.Xml.XmlDocument();
		xml.LoadXml(TestDocs.Entry(TestDocs.Save(doc, DocumentFileType.Docx), "word/document.xml"));
		var ns = new System.Xml.XmlNamespaceManager(xml.NameTable);
		ns.AddNamespace("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		var run = xml.SelectSingleNode("//w:r[w:br]", ns);
		Assert.Equal(1, run.SelectNodes("w:rPr", ns).Count);
		Assert.Equal("FF0000", run.SelectSingleNode("w:rPr/w:color/@w:val", ns).Value);
	}


	// A content control (Add would merge its paragraphs into the section, so it is inserted) is
	// written with its id and gallery inside w:sdtPr.
	[Fact]
	public void SaveToStream_Docx_WritesAContentControlsIdAndGalleryInItsProperties()
	{
		var doc = new DocumentContext();
		var block = new SectionBreak(doc.Section) { Id = 42, DocPartGallery = "Table of Contents" };
		block.Add(new Paragraph2 { new TextRun("inside") });
		doc.Section.Paragraphs.InsertItem(0, block);
		var xml = new System.Xml.XmlDocument();
		xml.LoadXml(TestDocs.Entry(TestDocs.Save(doc, DocumentFileType.Docx), "word/document.xml"));
		var ns = new System.Xml.XmlNamespaceManager(xml.NameTable);
		ns.AddNamespace("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
		Assert.Equal("42", xml.SelectSingleNode("//w:sdt/w:sdtPr/w:id/@w:val", ns).Value);
		Assert.Equal("Table of Contents", xml.SelectSingleNode("//w:sdt/w:sdtPr/w:docPartObj/w:docPartGallery/@w:val", ns).Value);
		Assert.Null(xml.SelectSingleNode("//w:sdt/w:id | //w:sdt/w:docPartObj", ns));
		Assert.Contains("inside", xml.SelectSingleNode("//w:sdt/w:sdtContent", ns).InnerText);
	}

	// A Bezier curve's DrawingML freeform geometry has a guide pair and a connection site for each of its
	// points, with names of their own, in the order of the path's points.
	[Fact]
	public void SaveToStream_Docx_WritesAGuidePairForEachPointOfABezier()
	{
		var doc = new DocumentContext { Wrapped = false }; // a DrawingML canvas, not a VML group
		doc.DrawBeziers(System.Drawing.Pens.Black, new[] { new System.Drawing.PointF(10, 10), new System.Drawing.PointF(20, 60), new System.Drawing.PointF(60, 70), new System.Drawing.PointF(90, 20) });
		var xml = new System.Xml.XmlDocument();
		xml.LoadXml(TestDocs.Entry(TestDocs.Save(doc, DocumentFileType.Docx), "word/document.xml"));
		var ns = new System.Xml.XmlNamespaceManager(xml.NameTable);
		ns.AddNamespace("a", "http://schemas.openxmlformats.org/drawingml/2006/main");
		var geometry = xml.SelectSingleNode("//a:custGeom[a:pathLst/a:path/a:cubicBezTo]", ns);
		var guides = geometry.SelectNodes("a:gdLst/a:gd", ns);
		var points = geometry.SelectNodes("a:pathLst/a:path/*/a:pt", ns);
		Assert.Equal(2 * points.Count, guides.Count);
		for (int i = 0; i < points.Count; i++)
		{
			Assert.Equal("T" + 2 * i, guides[2 * i].Attributes["name"].Value);
			Assert.Equal("T" + (2 * i + 1), guides[2 * i + 1].Attributes["name"].Value);
			Assert.StartsWith("*/ " + points[i].Attributes["x"].Value + " w ", guides[2 * i].Attributes["fmla"].Value);
			Assert.StartsWith("*/ " + points[i].Attributes["y"].Value + " h ", guides[2 * i + 1].Attributes["fmla"].Value);
		}
		Assert.Equal(points.Count, geometry.SelectNodes("a:cxnLst/a:cxn", ns).Count);
		Assert.Equal("T" + (2 * points.Count - 2), geometry.SelectNodes("a:cxnLst/a:cxn/a:pos", ns)[points.Count - 1].Attributes["x"].Value);
	}

	// The section margins set through the document are written on their own sides.
	[Fact]
	public void SaveToStream_Rtf_WritesTheSectionTopAndRightMarginsOnTheirSides()
	{
		var doc = new DocumentContext { SectionTop = 36, SectionRight = 18 };
		doc.AddText("margins");
		string rtf = Encoding.ASCII.GetString(TestDocs.Save(doc, DocumentFileType.Rtf));
		Assert.Contains(@"\margt720", rtf);
		Assert.Contains(@"\margr360", rtf);
	}
}
