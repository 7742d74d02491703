/*
 * Builds the sample documents the tests use and turns saved output back into bytes, strings and
 * counts they can assert on. Every save goes through an in-memory stream, so no helper touches the
 * disk; TempFile only builds a path. LoadDocx builds on Save: it saves an empty document as DOCX,
 * swaps in the given document.xml inside the zip and loads the result. That lets a test feed raw
 * WordprocessingML without writing a whole package.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Text;

/// <summary>Documents and readers shared by the tests.</summary>
internal static class TestDocs
{
	/// <summary>A small JPEG (RTF keeps JPEG pictures as \jpegblip).</summary>
	public static Image Jpeg(Color color)
	{
		using (var bmp = new Bitmap(40, 20))
		{
			using (var g = Graphics.FromImage(bmp))
				g.Clear(color);
			var ms = new MemoryStream();
			bmp.Save(ms, ImageFormat.Jpeg);
			// The stream is rewound so Image.FromStream decodes from the start, and it is not
			// disposed because GDI+ needs it open for as long as the image lives.
			ms.Position = 0;
			return Image.FromStream(ms);
		}
	}

	/// <summary>Paragraphs, styled runs, a list, a table, an image, a hyperlink, a bookmark, a page break and shapes.</summary>
	public static DocumentContext Full()
	{
		var doc = new DocumentContext();
		doc.AddTextWithFont("Heading", new Font("Arial", 18f, FontStyle.Bold));
		var para = doc.AddText("Plain text, ");
		para.Add(new TextRun("bold run", new Font("Arial", 12f, FontStyle.Bold)) { ForeColor = Color.Red });
		doc.AddListItems(NumberFormat2.Decimal, new KeyValuePair<int, string>(1, "first"), new KeyValuePair<int, string>(1, "second"));
		var table = new Table2(2, 2);
		doc.Add(table);
		for (int r = 0; r < 2; r++)
			for (int c = 0; c < 2; c++)
				table[r, c].Paragraphs.Add(new Paragraph2 { new TextRun("cell" + r + c) });
		doc.AddImage(Jpeg(Color.Red));
		var link = doc.AddLine("http://example.com/");
		link.Content.Add(new TextRun("a link"));
		doc.AddBookmark("mark1");
		doc.Add(new PageBreak());
		doc.AddText("After the break");
		doc.AddFrame(new RectangleF(72, 72, 200, 100));
		doc.DrawRectangle(Pens.Blue, 10, 10, 50, 30);
		doc.FillEllipse(Color.Green, 80, 10, 40, 40);
		return doc;
	}

	public static byte[] Save(DocumentContext doc, DocumentFileType type)
	{
		var ms = new MemoryStream();
		doc.SaveToStream(ms, type);
		return ms.ToArray();
	}

	public static string Text(DocumentContext doc)
	{
		var ms = new MemoryStream();
		doc.SaveTextStream(ms);
		return Encoding.UTF8.GetString(ms.ToArray());
	}

	/// <summary>An empty document saved as DOCX with its document.xml replaced, loaded back.</summary>
	public static DocumentContext LoadDocx(string documentXml)
	{
		byte[] saved = Save(new DocumentContext(), DocumentFileType.Docx);
		var docx = new MemoryStream();
		// The bytes are copied into a growable MemoryStream because ZipArchive in Update mode
		// needs a seekable, writable stream that can change length.
		docx.Write(saved, 0, saved.Length);
		// leaveOpen is true, so disposing the archive writes its changes into docx but leaves the
		// stream open for loading.
		using (var zip = new ZipArchive(docx, ZipArchiveMode.Update, true))
		{
			zip.GetEntry("word/document.xml").Delete();
			using (var w = new StreamWriter(zip.CreateEntry("word/document.xml").Open()))
				w.Write(documentXml);
		}
		var doc = new DocumentContext();
		// The stream is rewound after the archive wrote to it, so the loader reads the package
		// from its first byte.
		docx.Position = 0;
		doc.LoadDocxStream(docx);
		return doc;
	}

	public static string Entry(byte[] docx, string name)
	{
		using (var zip = new ZipArchive(new MemoryStream(docx), ZipArchiveMode.Read))
		{
			var e = zip.GetEntry(name);
			// A missing part gives null rather than an exception, so a test can assert that a part
			// is absent.
			if (e == null)
				return null;
			using (var r = new StreamReader(e.Open()))
				return r.ReadToEnd();
		}
	}

	/// <summary>The nodes of type T in the document tree.</summary>
	public static int Count<T>(object node)
	{
		// The node counts itself, then adds its children's counts. For example, a document holding
		// one list item in one paragraph gives Count<ListItem> = 1.
		int n = node is T ? 1 : 0;
		var children = node as System.Collections.IEnumerable;
		// Strings are IEnumerable of chars, so they are excluded; otherwise text would be walked
		// one character at a time.
		if (children != null && !(node is string))
			foreach (object child in children)
				n += Count<T>(child);
		return n;
	}

	public static string TempFile(string ext)
	{
		return Path.Combine(Path.GetTempPath(), "export_test_" + Path.GetRandomFileName() + ext);
	}
}
