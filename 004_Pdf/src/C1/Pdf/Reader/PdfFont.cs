using System.Collections.Generic;

namespace C1.Pdf.Reader
{
	/// <summary>
	/// The glyph widths of a font of a read page: simple fonts (/Widths, else the standard-14 metrics of
	/// <see cref="Handle"/>) one byte a code, Type0 fonts (/DW and /W of the descendant) two bytes a code.
	/// </summary>
	internal class PdfFont
	{
		public string BaseFont;
		private bool twoByte;
		private double defaultWidth;
		private Dictionary<int, double> widths = new Dictionary<int, double>();

		public static PdfFont Create(PdfDictionary dictionary)
		{
			var font = new PdfFont { BaseFont = dictionary.GetName("/BaseFont")?.TrimStart('/') };
			if (Equals(dictionary.GetValue("/Subtype"), "/Type0"))
			{
				font.twoByte = true;
				var descendant = PdfDictionary.Resolve(dictionary.GetArray("/DescendantFonts")?[0]) as PdfDictionary;
				font.defaultWidth = descendant != null && descendant.TryGetInt("/DW", out var dw) ? dw : 1000;
				List<object> w = descendant?.GetArray("/W");
				for (int i = 0; w != null && i + 1 < w.Count;)
				{
					int first = ObjectConverter.ToInt(w[i]);
					if (PdfDictionary.Resolve(w[i + 1]) is List<object> list)
					{
						for (int k = 0; k < list.Count; k++)
							font.widths[first + k] = ObjectConverter.ToDouble(list[k]);
						i += 2;
					}
					else if (i + 2 < w.Count)
					{
						for (int code = first; code <= ObjectConverter.ToInt(w[i + 1]); code++)
							font.widths[code] = ObjectConverter.ToDouble(w[i + 2]);
						i += 3;
					}
					else
					{
						break;
					}
				}
				return font;
			}
			List<object> widths = dictionary.GetArray("/Widths");
			if (widths != null)
			{
				dictionary.TryGetInt("/FirstChar", out var firstChar);
				for (int i = 0; i < widths.Count; i++)
					font.widths[firstChar + i] = ObjectConverter.ToDouble(widths[i]);
				font.defaultWidth = ObjectConverter.ToDouble(dictionary.GetPdfDictionary("/FontDescriptor")?.GetValue("/MissingWidth"));
			}
			else if (font.BaseFont != null && Handle.FindTable(font.BaseFont) is Handle table)
			{
				foreach (Handle.Member member in table.Members)
					font.widths[member.Code] = member.Width;
			}
			return font;
		}

		/// <summary>
		/// The width of the codes (1000 units per em), the number of codes and of single-byte spaces (code 32).
		/// </summary>
		public void Measure(byte[] text, out double width, out int charCount, out int spaceCount)
		{
			width = 0;
			charCount = 0;
			spaceCount = 0;
			int step = twoByte ? 2 : 1;
			for (int i = 0; i + step <= text.Length; i += step)
			{
				int code = twoByte ? (text[i] << 8) | text[i + 1] : text[i];
				width += widths.TryGetValue(code, out var w) ? w : defaultWidth;
				charCount++;
				if (!twoByte && code == 32)
					spaceCount++;
			}
		}
	}
}
