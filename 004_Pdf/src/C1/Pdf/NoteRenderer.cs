using System;
using System.Collections.Generic;
using System.Drawing;

namespace C1.Pdf
{
	/// <summary>
	/// Writes the parts of a note's appearance stream that depend on the note's text and geometry.
	/// </summary>
	internal class NoteRenderer
	{
		// the font of a text note that has none
		internal static readonly Font DefaultFont = new Font(FontFamily.GenericSansSerif, 10f);

		internal PdfNoteBase Note;

		internal NoteRenderer(PdfNoteBase note)
		{
			Note = note;
		}

		/// <summary>
		/// Returns the rectangle spanned by two points.
		/// </summary>
		internal static RectangleF GetPointRect(PointF pt1, PointF pt2)
		{
			return RectangleF.FromLTRB(Math.Min(pt1.X, pt2.X), Math.Min(pt1.Y, pt2.Y), Math.Max(pt1.X, pt2.X), Math.Max(pt1.Y, pt2.Y));
		}

		/// <summary>
		/// Writes the text operators (inside BT/ET) that show <paramref name="text"/> in <paramref name="rect"/>
		/// (appearance space, y up) with the note's font and alignment, broken into lines at new lines and,
		/// when <paramref name="wordWrap"/> is set, where a word would pass the right edge.
		/// </summary>
		internal void SetupAppearanceText(C1PdfDocument pdf, RectangleF rect, string text, bool wordWrap)
		{
			var textNote = Note as PdfTextNote;
			Font font = (textNote != null ? textNote.Font : null) ?? DefaultFont;
			StringAlignment alignment = textNote != null ? textNote.Alignment : StringAlignment.Near;
			FontBase pdfFont = pdf.GetFont(font);
			float size = font.SizeInPoints;
			const float padding = 2f;
			float width = rect.Width - 2 * padding;
			pdf.Write("/{0} {1} Tf\r\n", pdfFont.ResourceName, pdf.FormatNumber(size));
			float y = rect.Bottom - padding - size * FontBase.AscentRatio;
			foreach (string line in BreakLines(pdfFont, size, text, wordWrap ? width : float.MaxValue))
			{
				float lineWidth = pdfFont.Measure(line, size);
				float x = rect.Left + padding;
				if (alignment == StringAlignment.Center)
					x += (width - lineWidth) / 2;
				else if (alignment == StringAlignment.Far)
					x += width - lineWidth;
				pdf.Write("1 0 0 1 {0} {1} Tm\r\n", pdf.FormatNumber(x), pdf.FormatNumber(y));
				pdf.Write("{0} Tj\r\n", C1PdfDocumentBase.LiteralString(pdfFont.Encode(line)));
				y -= size * FontBase.LineSpacingRatio;
			}
		}

		private static IEnumerable<string> BreakLines(FontBase font, float size, string text, float width)
		{
			foreach (string paragraph in text.Replace("\r\n", "\n").Split('\n'))
			{
				string line = null;
				foreach (string word in paragraph.Split(' '))
				{
					string candidate = line == null ? word : line + " " + word;
					if (line != null && font.Measure(candidate, size) > width)
					{
						yield return line;
						candidate = word;
					}
					line = candidate;
				}
				yield return line ?? string.Empty;
			}
		}
	}

	/// <summary>
	/// The renderer of a rectangular note, with the note's rectangle in appearance space.
	/// </summary>
	internal class NoteBounds : NoteRenderer
	{
		internal RectangleF Rect;

		internal NoteBounds(PdfNoteBase note, RectangleF rect)
			: base(note)
		{
			Rect = rect;
		}
	}
}
