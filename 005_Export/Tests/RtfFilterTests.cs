/*
 * Exports one rendered page through RtfFilter and checks the output. Export builds a document,
 * fills the filter's pages from a page factory (ReportPage by default, or PageOf for a single
 * fragment) and collects the bytes. RTF tests look for text and control words, while the OpenXml
 * output is loaded back through DocumentContext. The flow and paged modes are compared on
 * bookmarks, links and shapes, and OutputRange is checked for both orders of its bounds.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using C1.Win.Document;
using C1.Win.Document.Export;
using Xunit;
using Rect = C1.Win.Interop.Rect;

/// <summary>Exporting a rendered report page through RtfFilter.</summary>
public class RtfFilterTests
{
	// One page (twips) with a title value, a paragraph of two runs, a linked value and a picture.
	private static C1Page ReportPage(C1Document document)
	{
		// The page size is in twips, 1440 to the inch, so 12240 x 15840 is an 8.5 x 11 inch page.
		var page = new C1Page(document) { FullWidth = 12240, FullHeight = 15840 };
		// The flow output writes this bookmark as \bkmkstart top, which the non-paged test checks
		// for.
		var title = new RenderValue { Bookmark = "top" };
		title.SetValue("Report title", "Report title", null);
		title.Style.FontSize = 16;
		// Fragment bounds are in twips too: this box starts one inch (1440) from the left and top
		// edges.
		page.Fragments.Add(new RenderValueFragment(title) { Bounds = new Rect(1440, 1440, 6000, 500) });

		var para = new RenderParagraph();
		para.Content.Add(new RenderParagraphText("First run, "));
		var bold = new RenderParagraphText("second run");
		bold.Style.FontWeight = C1FontWeight.Bold;
		para.Content.Add(bold);
		page.Fragments.Add(new RenderParagraphFragment(para) { Bounds = new Rect(1440, 2200, 6000, 400) });

		// In flow output the link comes out as a HYPERLINK field.
		var link = new RenderValue { Hyperlink = new C1Hyperlink(new C1LinkTargetFile("http://example.com/")) };
		link.SetValue("Linked", "Linked", null);
		page.Fragments.Add(new RenderValueFragment(link) { Bounds = new Rect(1440, 2800, 6000, 400) });

		var image = new RenderImage { Image = new C1Image(TestDocs.Jpeg(Color.Blue)) };
		page.Fragments.Add(new RenderImageFragment(image) { Bounds = new Rect(1440, 3400, 1440, 720) });
		return page;
	}

	// A page (twips) holding one fragment.
	private static Func<C1Document, C1Page> PageOf(RenderFragment fragment)
	{
		return document =>
		{
			var page = new C1Page(document) { FullWidth = 12240, FullHeight = 15840 };
			page.Fragments.Add(fragment);
			return page;
		};
	}

	/// <summary>
	/// A null page factory falls back to ReportPage; the page is built against the same document
	/// given to the filter.
	/// </summary>
	private static byte[] Export(bool paged, bool openXml, Func<C1Document, C1Page> page = null)
	{
		var document = new C1Document();
		var filter = new RtfFilter { Paged = paged, OpenXml = openXml };
		filter.Document = document;
		filter.Pages = new List<C1Page> { (page ?? ReportPage)(document) };
		var output = new MemoryStream();
		filter.OutputStream = output;
		filter.Export(null);
		// A closed MemoryStream reports CanWrite as false, so this shows the filter left the
		// stream open.
		Assert.True(output.CanWrite); // the filter leaves the stream open
		return output.ToArray();
	}

	[Theory]
	[InlineData(false)]
	[InlineData(true)]
	public void Export_Rtf_WritesTheReportText(bool paged)
	{
		string rtf = Encoding.ASCII.GetString(Export(paged, false));
		Assert.StartsWith(@"{\rtf1", rtf);
		Assert.Contains("Report title", rtf);
		Assert.Contains("second run", rtf);
		Assert.Contains("Linked", rtf);
		Assert.Contains(@"\pict", rtf);
		// Bookmarks and HYPERLINK fields are checked only in flow output, while paged output is
		// checked for placed shapes.
		if (!paged)
		{
			Assert.Contains(@"\bkmkstart top", rtf);
			Assert.Contains("HYPERLINK", rtf);
		}
		else
			Assert.Contains(@"\shpinst", rtf); // paged output places each fragment as a shape
	}

	[Theory]
	[InlineData(false)]
	[InlineData(true)]
	public void Export_Docx_LoadsBack(bool paged)
	{
		var doc = new DocumentContext();
		// With OpenXml set the filter writes a DOCX, which is loaded back to read its text.
		doc.LoadDocxStream(new MemoryStream(Export(paged, true)));
		string text = TestDocs.Text(doc);
		Assert.Contains("Report title", text);
		Assert.Contains("second run", text);
		Assert.Contains("Linked", text);
	}

	// A text box of paged output takes the direction of its turned text (txflTextFlow 2: bottom to top,
	// 1: top to bottom). A value's text angle turns counterclockwise, so 270 degrees reads top to bottom.
	[Fact]
	public void Export_Paged_TurnsTheTextOfARotatedBox()
	{
		var para = new RenderParagraph();
		para.Content.Add(new RenderParagraphText("turned"));
		// A paragraph turned by Rotation 270 gives text flow 2, bottom to top.
		para.Style.Rotation = 270;
		string rtf = Encoding.ASCII.GetString(Export(true, false, PageOf(new RenderParagraphFragment(para) { Bounds = new Rect(1440, 1440, 500, 3000) })));
		Assert.Contains(@"{\sn txflTextFlow}{\sv 2}", rtf);

		var value = new RenderValue();
		value.SetValue("down", "down", null);
		// A value turned by TextAngle 270 gives text flow 1, top to bottom, the reverse of the
		// paragraph case.
		value.Style.TextAngle = 270;
		rtf = Encoding.ASCII.GetString(Export(true, false, PageOf(new RenderValueFragment(value) { Bounds = new Rect(1440, 1440, 500, 3000) })));
		Assert.Contains(@"{\sn txflTextFlow}{\sv 1}", rtf);
	}

	[Fact]
	public void OutputRange_ContainsItsPagesBothWays()
	{
		Assert.True(new OutputRange(2, 4).Contains(3));
		Assert.False(new OutputRange(2, 4).Contains(5));
		// Bounds given high to low give a range marked Inverted, and it still contains page 2.
		Assert.True(new OutputRange(4, 2).Inverted);
		Assert.True(new OutputRange(4, 2).Contains(2));
	}
}
