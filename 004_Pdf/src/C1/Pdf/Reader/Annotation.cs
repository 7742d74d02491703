using System.Collections.Generic;
using System.Text;
using C1.Win.Interop;

namespace C1.Pdf.Reader
{
	/// <summary>
	/// An annotation (note) of a read page.
	/// </summary>
	internal class Annotation
	{
		public string Subtype;
		public Rect Rect;
		public string Contents;

		/// <summary>
		/// The annotation of an /Annot dictionary with a /Rect; null for anything else.
		/// </summary>
		public static Annotation Create(PdfDictionary dictionary)
		{
			List<object> rect = dictionary.GetArray("/Rect");
			if (rect == null || rect.Count < 4 || dictionary.GetName("/Subtype") == null)
				return null;
			return new Annotation
			{
				Subtype = dictionary.GetName("/Subtype").TrimStart('/'),
				Rect = ObjectConverter.ToRect(rect),
				Contents = Text(dictionary.GetValue("/Contents") as byte[]),
			};
		}

		// a PDF text string: UTF-16BE after a byte order mark, else one byte a character
		private static string Text(byte[] bytes)
		{
			if (bytes == null)
				return null;
			if (bytes.Length >= 2 && bytes[0] == 0xFE && bytes[1] == 0xFF)
				return Encoding.BigEndianUnicode.GetString(bytes, 2, bytes.Length - 2);
			var sb = new StringBuilder();
			foreach (byte b in bytes)
				sb.Append((char)b);
			return sb.ToString();
		}
	}

	internal class AnnotationList : List<Annotation>
	{
	}
}
