using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;

namespace C1.Pdf
{
	/// <summary>
	/// Represents a PDF document: pages with text, filled areas, images and notes, saved as a PDF file.
	/// </summary>
	/// <remarks>
	/// Coordinates are in points from the top left corner of the page.
	/// </remarks>
	public class C1PdfDocument : C1PdfDocumentBase, IDisposable
	{
		#region ** fields

		private class PageData
		{
			internal StringBuilder Content = new StringBuilder();
			internal ImageResourceList Images;
			internal List<KeyValuePair<PdfNoteBase, RectangleF>> Notes = new List<KeyValuePair<PdfNoteBase, RectangleF>>();
		}

		private List<PageData> _pages = new List<PageData>();
		private List<FontBase> _fonts = new List<FontBase>();
		// transparency states of the pages' fills, written once and listed in every page's resources
		internal GraphicsStateList States;

		#endregion

		#region ** ctor

		/// <summary>
		/// Initializes a new instance of the <see cref="C1PdfDocument" /> class with one Letter size page.
		/// </summary>
		public C1PdfDocument()
			: this(new SizeF(612, 792))
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="C1PdfDocument" /> class with one page of the given size (in points).
		/// </summary>
		public C1PdfDocument(SizeF pageSize)
		{
			PageSize = pageSize;
			States = new GraphicsStateList(this);
			NewPage();
		}

		#endregion

		#region ** properties

		/// <summary>
		/// Gets or sets the size of the pages (in points).
		/// </summary>
		public SizeF PageSize { get; set; }

		private PageData Page
		{
			get { return _pages[_pages.Count - 1]; }
		}

		#endregion

		#region ** drawing

		/// <summary>
		/// Adds a page; later drawing goes to it.
		/// </summary>
		public void NewPage()
		{
			_pages.Add(new PageData { Images = new ImageResourceList(this) });
		}

		/// <summary>
		/// Draws a line of text with the standard PDF font nearest to <paramref name="font"/>; the point is its top left corner.
		/// </summary>
		public void DrawString(string text, Font font, Color color, PointF point)
		{
			FontBase pdfFont = GetFont(font);
			float size = font.SizeInPoints;
			PointF baseline = PdfPointFromPoint(new PointF(point.X, point.Y + size * FontBase.AscentRatio));
			var sb = Page.Content;
			sb.AppendFormat("BT\r\n/{0} {1} Tf\r\n", pdfFont.ResourceName, FormatNumber(size));
			sb.Append(Capture(() => SetColor(color, false)));
			sb.AppendFormat("{0} {1} Td\r\n{2} Tj\r\nET\r\n", FormatNumber(baseline.X), FormatNumber(baseline.Y), LiteralString(pdfFont.Encode(text)));
		}

		/// <summary>
		/// Fills a rectangle; the alpha of <paramref name="color"/> makes the fill transparent.
		/// </summary>
		public void FillRectangle(Color color, RectangleF rect)
		{
			var sb = Page.Content;
			sb.Append("q\r\n");
			if (color.A < 255)
			{
				var gs = new GraphicsState2 { FillOpacity = (255 - color.A) * 100f / 255f };
				int index = States.IndexOf(gs);
				if (index < 0)
				{
					States.Add(gs);
					index = States.Count - 1;
				}
				sb.AppendFormat("/GS{0} gs\r\n", index);
			}
			PointF pt = PdfPointFromPoint(new PointF(rect.Left, rect.Bottom));
			sb.Append(Capture(() => SetColor(color, false)));
			sb.AppendFormat("{0} {1} {2} {3} re\r\nf\r\nQ\r\n", FormatNumber(pt.X), FormatNumber(pt.Y), FormatNumber(rect.Width), FormatNumber(rect.Height));
		}

		/// <summary>
		/// Draws an image stretched into a rectangle.
		/// </summary>
		public void DrawImage(Image image, RectangleF rect)
		{
			var item = new ImageItem((Image)image.Clone());
			Page.Images.Add(item);
			PointF pt = PdfPointFromPoint(new PointF(rect.Left, rect.Bottom));
			Page.Content.AppendFormat("q\r\n{0} 0 0 {1} {2} {3} cm\r\n/I{4} Do\r\nQ\r\n", FormatNumber(rect.Width), FormatNumber(rect.Height), FormatNumber(pt.X), FormatNumber(pt.Y), Page.Images.Count - 1);
		}

		/// <summary>
		/// Adds a rectangular note (such as a <see cref="PdfTextNote"/>) to the current page.
		/// </summary>
		public void AddNote(PdfRectNote note, RectangleF rect)
		{
			Page.Notes.Add(new KeyValuePair<PdfNoteBase, RectangleF>(note, rect));
		}

		/// <summary>
		/// Adds a line note to the current page.
		/// </summary>
		public void AddNote(PdfLineNote note)
		{
			Page.Notes.Add(new KeyValuePair<PdfNoteBase, RectangleF>(note, note.Rectangle));
		}

		// converts a point from the top left of the page to PDF space (origin at the bottom left)
		internal PointF PdfPointFromPoint(PointF pt)
		{
			return new PointF(pt.X, PageSize.Height - pt.Y);
		}

		internal FontBase GetFont(Font font)
		{
			string name = FontBase.StandardName(font);
			foreach (FontBase f in _fonts)
			{
				if (f.FontName == "/" + name)
					return f;
			}
			var pdfFont = new FontBase(name, name == "Symbol" || name == "ZapfDingbats", Handle.FindTable(name));
			pdfFont.ResourceName = "F" + _fonts.Count;
			_fonts.Add(pdfFont);
			return pdfFont;
		}

		/// <summary>
		/// Releases the copies of the images drawn on the pages.
		/// </summary>
		public void Dispose()
		{
			foreach (PageData page in _pages)
				page.Images.DisposeItems();
		}

		#endregion

		#region ** save

		/// <summary>
		/// Saves the document to a file.
		/// </summary>
		public void Save(string fileName)
		{
			using (var stream = File.Create(fileName))
				Save(stream);
		}

		/// <summary>
		/// Saves the document to a stream.
		/// </summary>
		public void Save(Stream stream)
		{
			WriteFile(stream);
		}

		internal override int WriteBody()
		{
			int pagesNumber = Reserve();
			foreach (PageData page in _pages)
			{
				foreach (var note in page.Notes)
				{
					if (note.Key is PdfTextNote textNote)
						GetFont(textNote.Font ?? NoteRenderer.DefaultFont);
				}
			}
			foreach (FontBase font in _fonts)
				font.WriteTo(this);
			foreach (GraphicsState2 gs in States)
				gs.WriteTo(this);

			var kids = new StringBuilder();
			foreach (PageData page in _pages)
			{
				foreach (ImageItem item in page.Images)
					item.WriteTo(this);
				var annots = new StringBuilder();
				foreach (var note in page.Notes)
					annots.AppendFormat("{0} 0 R ", WriteNote(note.Key, note.Value));
				int content = WriteStream("Page content", null, page.Content.ToString());
				int n = BeginNewObject("Page");
				BeginDictionary();
				WriteEntry("Type", "/Page");
				WriteEntry("Parent", pagesNumber + " 0 R");
				WriteEntry("MediaBox", string.Format("[0 0 {0} {1}]", FormatNumber(PageSize.Width), FormatNumber(PageSize.Height)));
				WriteEntry("Contents", content + " 0 R");
				if (annots.Length > 0)
					WriteEntry("Annots", "[" + annots.ToString().TrimEnd() + "]");
				Write("/Resources <<\r\n");
				WriteFontResources();
				States.WriteResources();
				if (page.Images.Count > 0)
				{
					Write("/XObject <<");
					page.Images.WriteReferences();
					Write(">>\r\n");
				}
				EndDictionary();
				EndDictionary();
				EndObject();
				kids.AppendFormat("{0} 0 R ", n);
			}
			BeginObject(pagesNumber, "Pages");
			BeginDictionary();
			WriteEntry("Type", "/Pages");
			WriteEntry("Kids", "[" + kids.ToString().TrimEnd() + "]");
			WriteEntry("Count", _pages.Count.ToString(CultureInfo.InvariantCulture));
			EndDictionary();
			EndObject();
			int root = BeginNewObject("Catalog");
			BeginDictionary();
			WriteEntry("Type", "/Catalog");
			WriteEntry("Pages", pagesNumber + " 0 R");
			EndDictionary();
			EndObject();
			return root;
		}

		private void WriteFontResources()
		{
			if (_fonts.Count == 0)
				return;
			Write("/Font <<");
			foreach (FontBase font in _fonts)
				Write(" /{0} {1} 0 R", font.ResourceName, font.ObjectNumber);
			Write(">>\r\n");
		}

		// writes a note's opacity state, its appearance stream and the annotation; returns the annotation's number
		private int WriteNote(PdfNoteBase note, RectangleF rect)
		{
			RectangleF pdfRect, bbox;
			NoteRenderer renderer;
			var line = note as PdfLineNote;
			if (line != null)
			{
				pdfRect = NoteRenderer.GetPointRect(PdfPointFromPoint(line.Begin), PdfPointFromPoint(line.End));
				pdfRect.Inflate(note.Thickness + 1, note.Thickness + 1);
				bbox = pdfRect;
				renderer = new NoteRenderer(note);
			}
			else
			{
				PointF pt = PdfPointFromPoint(new PointF(rect.Left, rect.Bottom));
				pdfRect = new RectangleF(pt.X, pt.Y, rect.Width, rect.Height);
				bbox = new RectangleF(0, 0, rect.Width, rect.Height);
				renderer = new NoteBounds(note, bbox);
			}

			NoteAlpha = 255;
			note.ApplyColors(this);
			float transparency = 100f - note.Opacity * NoteAlpha / 255f;
			var state = new GraphicsState2 { FillOpacity = transparency, StrokeOpacity = transparency };
			string appearance = Capture(() => note.WriteAppearance(this, renderer));
			state.WriteTo(this);

			var entries = new StringBuilder();
			entries.Append("/Type /XObject\r\n/Subtype /Form\r\n");
			entries.AppendFormat("/BBox [{0}]\r\n", FormatRect(bbox));
			entries.Append(Capture(() =>
			{
				Write("/Resources <<\r\n");
				WriteFontResources();
				Write("/ExtGState << /R0 {0} 0 R >>\r\n>>\r\n", state.ObjectNumber);
			}));
			int ap = WriteStream("Note appearance", entries.ToString(), appearance);

			int n = BeginNewObject("Note");
			BeginDictionary();
			WriteEntry("Type", "/Annot");
			WriteEntry("Subtype", "/" + note.SubtypeName);
			WriteEntry("Rect", "[" + FormatRect(pdfRect) + "]");
			WriteEntry("Contents", TextString(note.Contents));
			WriteEntry("Subj", TextString(note.DisplayName));
			WriteEntry("F", "4");
			WriteEntry("AP", string.Format("<< /N {0} 0 R >>", ap));
			if (line != null)
			{
				PointF b = PdfPointFromPoint(line.Begin), e = PdfPointFromPoint(line.End);
				WriteEntry("L", string.Format("[{0} {1} {2} {3}]", FormatNumber(b.X), FormatNumber(b.Y), FormatNumber(e.X), FormatNumber(e.Y)));
				WriteEntry("C", string.Format("[{0} {1} {2}]", FormatNumber(line.ForeColor.R / 255f), FormatNumber(line.ForeColor.G / 255f), FormatNumber(line.ForeColor.B / 255f)));
				WriteEntry("BS", string.Format("<< /W {0} >>", note.Thickness));
			}
			else if (note is PdfTextNote textNote)
			{
				Font font = textNote.Font ?? NoteRenderer.DefaultFont;
				WriteEntry("DA", LiteralString(string.Format("/{0} {1} Tf 0 g", GetFont(font).ResourceName, FormatNumber(font.SizeInPoints))));
			}
			EndDictionary();
			EndObject();
			return n;
		}

		private string FormatRect(RectangleF r)
		{
			return string.Format("{0} {1} {2} {3}", FormatNumber(r.Left), FormatNumber(r.Top), FormatNumber(r.Right), FormatNumber(r.Bottom));
		}

		#endregion
	}
}
