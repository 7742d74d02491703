/*
 * Reads a whole PDF into memory and scans it token by token, storing each "n g obj" value by
 * object number and collecting every "n g R" as a PdfReference. Once the scan ends, references get
 * their targets and are replaced inside arrays and dictionaries, so later code sees plain objects.
 * The page tree under the last trailer's /Root is then walked into PdfPage objects, and each
 * node's Parent is set so pages can inherit entries. The same tokenizer also reads page content
 * streams, including inline images, through ReadObject and OpenContentReader.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using C1.Win.Interop;

namespace C1.Pdf.Reader
{
	/// <summary>
	/// A PDF file read into memory: its objects (references resolved) and its pages.
	/// </summary>
	internal class PdfDocument
	{
		/// <summary>
		/// Sentinels that let ReadList stop on its own closing marker by identity; ReadObject turns
		/// them back into "]" and "&gt;&gt;" for callers.
		/// </summary>
		private static readonly object EndArray = new object();
		private static readonly object EndDictionary = new object();

		/// <summary>
		/// Keyed by object number only, with the generation ignored, so a later definition of the
		/// same number replaces an earlier one.
		/// </summary>
		private Dictionary<int, object> objects = new Dictionary<int, object>();
		/// <summary>
		/// Every reference made by ReadList, kept so its Target can be filled in after the whole
		/// file has been read.
		/// </summary>
		private List<PdfReference> references = new List<PdfReference>();

		public List<PdfPage> Pages = new List<PdfPage>();

		/// <summary>
		/// PdfDictionary does not override Equals, so this cache is keyed by dictionary instance.
		/// </summary>
		public Dictionary<PdfDictionary, PdfFont> FontCache = new Dictionary<PdfDictionary, PdfFont>();

		/// <summary>
		/// Reads a PDF file: every "n g obj" in file order (so later updates win), then the pages of the last trailer's /Root.
		/// </summary>
		public static PdfDocument Load(Stream stream)
		{
			var doc = new PdfDocument();
			// The input is copied into a MemoryStream because ReadStreamData needs GetBuffer and
			// seeking.
			var data = new MemoryStream();
			stream.CopyTo(data);
			data.Position = 0;
			var reader = new BinaryReader(data, Encoding.GetEncoding(28591));
			PdfDictionary trailer = null;
			// Holds the two tokens before the current one, so at "12 0 obj" it is [12, 0] and
			// last[Count - 2] is the object number.
			var last = new List<object>();
			object token;
			while ((token = doc.ReadObject(reader)) != null)
			{
				if (Equals(token, "obj") && last.Count >= 2 && last[last.Count - 2] is double number)
				{
					object value = doc.ReadObject(reader);
					// One token is read ahead to check for "stream"; if it is not there, the
					// position is restored so that token is read again.
					long position = data.Position;
					if (value is PdfDictionary dictionary && Equals(doc.ReadObject(reader), "stream"))
						dictionary.StreamData = ReadStreamData(data, dictionary);
					else
						data.Position = position;
					doc.objects[(int)number] = value;
				}
				else if (Equals(token, "trailer"))
				{
					// Each trailer replaces the one before, so the last trailer in the file
					// decides /Root.
					trailer = doc.ReadObject(reader) as PdfDictionary;
				}
				last.Add(token);
				if (last.Count > 2)
					last.RemoveAt(0);
			}
			foreach (PdfReference reference in doc.references)
			{
				// A reference to a number that never appeared as an object keeps a null Target.
				doc.objects.TryGetValue(reference.Number, out reference.Target);
			}
			// references inside arrays and dictionaries are replaced by their objects
			var done = new HashSet<object>();
			// The done set stops the recursion on cycles such as /Parent links, and on objects
			// shared by several parents.
			foreach (object value in doc.objects.Values)
				Replace(value, done);
			Replace(trailer, done);
			PdfDictionary root = trailer?.GetPdfDictionary("/Root");
			doc.AddPages(root?.GetPdfDictionary("/Pages"), null);
			return doc;
		}

		private static void Replace(object value, HashSet<object> done)
		{
			if (value == null || !done.Add(value))
				return;
			if (value is List<object> list)
			{
				for (int i = 0; i < list.Count; i++)
				{
					list[i] = PdfDictionary.Resolve(list[i]);
					Replace(list[i], done);
				}
			}
			else if (value is PdfDictionary dictionary)
			{
				// The keys are copied first, because writing to Entries while enumerating its Keys
				// would throw.
				foreach (string key in new List<string>(dictionary.Entries.Keys))
				{
					dictionary.Entries[key] = PdfDictionary.Resolve(dictionary.Entries[key]);
					Replace(dictionary.Entries[key], done);
				}
			}
		}

		// after "stream": skips the end of line, then reads /Length bytes, or up to "endstream" when the length is wrong
		private static byte[] ReadStreamData(MemoryStream data, PdfDictionary dictionary)
		{
			// Skips one end of line after "stream": CR LF, LF, or a lone CR, which is stepped back
			// over only to the byte after it.
			int b = data.ReadByte();
			if (b == '\r')
				b = data.ReadByte();
			if (b != '\n')
				data.Position--;
			// GetBuffer can be longer than the data, which is why every bound below uses
			// data.Length.
			byte[] buffer = data.GetBuffer();
			int start = (int)data.Position;
			// /Length is taken raw, before references are resolved, so an indirect length is still
			// a PdfReference here and leads to the search for "endstream".
			object lengthValue = dictionary.Entries.TryGetValue("/Length", out var l) ? l : null;
			int length = lengthValue is double d ? (int)d : -1;
			// /Length is trusted only when "endstream" appears within the 20 bytes after it; with
			// /Length 100 that means "endstream" must start between start+100 and start+120.
			if (length < 0 || start + length > data.Length || Encoding.ASCII.GetString(buffer, start + length, (int)Math.Min(20, data.Length - start - length)).IndexOf("endstream", StringComparison.Ordinal) < 0)
			{
				// If "endstream" is missing, IndexOf returns the data length, so the stream runs
				// to the end of the file; the end of line before the keyword is trimmed off.
				length = IndexOf(buffer, (int)data.Length, "endstream", start) - start;
				while (length > 0 && (buffer[start + length - 1] == '\n' || buffer[start + length - 1] == '\r'))
					length--;
			}
			var result = new byte[Math.Max(0, length)];
			Array.Copy(buffer, start, result, 0, result.Length);
			// Leaves the position after the data, so the main loop reads "endstream" as an
			// ordinary token.
			data.Position = start + result.Length;
			return result;
		}

		private static int IndexOf(byte[] buffer, int count, string text, int start)
		{
			for (int i = start; i <= count - text.Length; i++)
			{
				int j = 0;
				while (j < text.Length && buffer[i + j] == text[j])
					j++;
				if (j == text.Length)
					return i;
			}
			// Returns count rather than -1 when the text is not found.
			return count;
		}

		private void AddPages(PdfDictionary node, PdfDictionary parent)
		{
			if (node == null)
				return;
			// Parent is what PdfPage.Inherited and PdfDictionary.GetDictionary follow up the tree.
			node.Parent = parent;
			if (Equals(node.GetValue("/Type"), "/Page"))
			{
				Pages.Add(new PdfPage(this, node));
				return;
			}
			foreach (object kid in node.GetArray("/Kids") ?? new List<object>())
				AddPages(PdfDictionary.Resolve(kid) as PdfDictionary, node);
		}

		#region ** tokens

		/// <summary>
		/// Reads the next object or operator (a bare keyword as a string); null at the end of the data.
		/// </summary>
		public object ReadObject(BinaryReader reader)
		{
			object token = ReadToken(reader.BaseStream);
			if (token == EndArray)
				return "]";
			if (token == EndDictionary)
				return ">>";
			return token;
		}

		private object ReadToken(Stream s)
		{
			int c = SkipSpace(s);
			if (c < 0)
				return null;
			switch (c)
			{
				case '/':
					// After '/' ReadRegular gets -1, so #xx escapes in names are decoded.
					return "/" + ReadRegular(s, -1);
				case '(':
					return ReadLiteral(s);
				case '[':
					return ReadList(s, EndArray);
				case ']':
					return EndArray;
				case '<':
					int next = s.ReadByte();
					if (next == '<')
						return ToDictionary(ReadList(s, EndDictionary));
					s.Position--;
					return ReadHex(s);
				case '>':
					// Consumes the second '>' of ">>".
					s.ReadByte();
					return EndDictionary;
			}
			string word = ReadRegular(s, c);
			if (word.Length == 0)
				return ReadToken(s);
			// Numbers become doubles, so object numbers, generations and operands are double
			// everywhere; keywords such as "obj", "R" and "true" stay strings.
			if (double.TryParse(word, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out var number))
				return number;
			return word;
		}

		private static int SkipSpace(Stream s)
		{
			int c;
			while ((c = s.ReadByte()) >= 0)
			{
				if (c == '%')
				{
					// A '%' comment runs to the end of its line.
					while ((c = s.ReadByte()) >= 0 && c != '\n' && c != '\r')
					{
					}
				}
				else if (!IsSpace(c))
				{
					return c;
				}
			}
			return -1;
		}

		private static bool IsSpace(int c)
		{
			// NUL counts as white space, as PDF defines it.
			return c == ' ' || c == '\n' || c == '\r' || c == '\t' || c == '\f' || c == 0;
		}

		private static bool IsDelimiter(int c)
		{
			return "()<>[]{}/%".IndexOf((char)c) >= 0;
		}

		private static string ReadRegular(Stream s, int first)
		{
			var sb = new StringBuilder();
			if (first >= 0)
			{
				sb.Append((char)first);
				// A bare delimiter such as '{' or ')' is returned as a one-character word.
				if (IsDelimiter(first))
					return sb.ToString();
			}
			int c;
			while ((c = s.ReadByte()) >= 0)
			{
				if (IsSpace(c) || IsDelimiter(c))
				{
					s.Position--;
					break;
				}
				if (c == '#' && first < 0)
				{
					int h1 = s.ReadByte(), h2 = s.ReadByte();
					// Example: "/A#20B" reads as "/A B".
					c = Convert.ToInt32(new string(new[] { (char)h1, (char)h2 }), 16);
				}
				sb.Append((char)c);
			}
			return sb.ToString();
		}

		private static byte[] ReadLiteral(Stream s)
		{
			var bytes = new List<byte>();
			int depth = 1, c;
			while ((c = s.ReadByte()) >= 0)
			{
				// Balanced parentheses inside the string are kept as data and only the ')' closing
				// depth 1 ends it.
				if (c == '(')
				{
					depth++;
				}
				else if (c == ')' && --depth == 0)
				{
					break;
				}
				else if (c == '\\')
				{
					c = s.ReadByte();
					// Escapes that are not listed here, such as \( \) \\, fall through and keep
					// the escaped byte itself.
					int i = "nrtbf".IndexOf((char)c);
					if (i >= 0)
					{
						c = "\n\r\t\b\f"[i];
					}
					else if (c >= '0' && c <= '7')
					{
						// Up to three octal digits: "\101" gives 65, and values above 255 keep
						// only their low byte.
						int value = c - '0';
						for (int k = 0; k < 2; k++)
						{
							c = s.ReadByte();
							if (c < '0' || c > '7')
							{
								s.Position--;
								break;
							}
							value = value * 8 + c - '0';
						}
						c = value & 0xFF;
					}
					else if (c == '\r' || c == '\n')
					{
						// A backslash before an end of line joins lines, so nothing is added.
						if (c == '\r' && s.ReadByte() != '\n')
							s.Position--;
						continue;
					}
				}
				bytes.Add((byte)c);
			}
			return bytes.ToArray();
		}

		private static byte[] ReadHex(Stream s)
		{
			var digits = new StringBuilder();
			int c;
			while ((c = s.ReadByte()) >= 0 && c != '>')
			{
				// Anything that is not a hex digit, such as white space, is skipped.
				if (Uri.IsHexDigit((char)c))
					digits.Append((char)c);
			}
			// An odd digit count is padded with 0, so "<ABC>" gives 0xAB 0xC0.
			if (digits.Length % 2 == 1)
				digits.Append('0');
			var bytes = new byte[digits.Length / 2];
			for (int i = 0; i < bytes.Length; i++)
				bytes[i] = Convert.ToByte(digits.ToString(i * 2, 2), 16);
			return bytes;
		}

		// reads items up to the end marker; "n g R" becomes a PdfReference
		private List<object> ReadList(Stream s, object end)
		{
			var list = new List<object>();
			object token;
			while ((token = ReadToken(s)) != null && token != end)
			{
				// "5 0 R" inside an array or dictionary replaces the two numbers with one
				// PdfReference; an "R" outside a list is not converted.
				if (Equals(token, "R") && list.Count >= 2 && list[list.Count - 1] is double && list[list.Count - 2] is double number)
				{
					list.RemoveRange(list.Count - 2, 2);
					var reference = new PdfReference { Number = (int)number };
					references.Add(reference);
					token = reference;
				}
				list.Add(token);
			}
			return list;
		}

		private static PdfDictionary ToDictionary(List<object> items)
		{
			var dictionary = new PdfDictionary();
			// Items are taken in pairs; a pair whose key is not a name is dropped, and an odd last
			// item is ignored.
			for (int i = 0; i + 1 < items.Count; i += 2)
			{
				if (items[i] is string key)
					dictionary.Entries[key] = items[i + 1];
			}
			return dictionary;
		}

		#endregion

		#region ** content

		/// <summary>
		/// After BI: reads the image's entries up to ID and its data up to EI; returns the image as a stream dictionary.
		/// </summary>
		public PdfDictionary ReadInlineImage(BinaryReader reader, PdfDictionary resources)
		{
			var items = new List<object>();
			object token;
			// Entry keys stay as written, which is why GetStreamBytes also accepts the short /F
			// and /Fl.
			while ((token = ReadObject(reader)) != null && !Equals(token, "ID"))
				items.Add(token);
			PdfDictionary image = ToDictionary(items);
			Stream s = reader.BaseStream;
			// Skips the single white-space byte after ID.
			s.ReadByte();
			var data = new MemoryStream();
			int c, previous = ' ';
			while ((c = s.ReadByte()) >= 0)
			{
				// EI ends the data only with white space before it and white space or the end of
				// data after it; otherwise the two bytes read ahead are stepped back over and kept
				// as data.
				if (c == 'E' && IsSpace(previous))
				{
					int i = s.ReadByte();
					int after = s.ReadByte();
					if (i == 'I' && (after < 0 || IsSpace(after)))
						break;
					s.Position -= after < 0 ? 1 : 2;
				}
				data.WriteByte((byte)c);
				previous = c;
			}
			byte[] bytes = data.ToArray();
			int length = bytes.Length;
			// Trailing white space, including the byte before EI, is cut from the data.
			while (length > 0 && IsSpace(bytes[length - 1]))
				length--;
			image.StreamData = new byte[length];
			Array.Copy(bytes, image.StreamData, length);
			return image;
		}

		/// <summary>
		/// A reader over the page's content: its /Contents stream, or all streams of the array one after another.
		/// </summary>
		public BinaryReader OpenContentReader(PdfDictionary page)
		{
			var data = new MemoryStream();
			object contents = page.GetValue("/Contents");
			// A single stream is wrapped in a list; a missing /Contents becomes [null] and gives
			// an empty reader.
			var streams = contents as List<object> ?? new List<object> { contents };
			foreach (object item in streams)
			{
				byte[] bytes = (PdfDictionary.Resolve(item) as PdfDictionary)?.GetStreamBytes();
				if (bytes != null)
				{
					data.Write(bytes, 0, bytes.Length);
					// The newline keeps the last token of one stream from joining the first token
					// of the next.
					data.WriteByte((byte)'\n');
				}
			}
			data.Position = 0;
			return new BinaryReader(data, Encoding.GetEncoding(28591));
		}

		public static byte[] GetStreamData(PdfDictionary dictionary)
		{
			// Returns an empty array, never null, when there is no stream data.
			return dictionary.GetStreamBytes() ?? new byte[0];
		}

		public static PdfDictionary FindFont(PdfDictionary resources, string name)
		{
			// GetDictionary also searches /Resources and the Parent chain.
			Dictionary<string, object> fonts = resources.GetDictionary("/Font");
			return fonts != null && fonts.TryGetValue(name, out var font) ? PdfDictionary.Resolve(font) as PdfDictionary : null;
		}

		public static void ReportError(string message)
		{
			Trace.TraceError(message);
		}

		#endregion
	}

	/// <summary>
	/// An object of a read document, with the dictionary it stands for.
	/// </summary>
	internal class PdfObjectWrapper
	{
		public PdfDocument Document;

		public PdfDictionary ObjectDictionary;

		public PdfObjectWrapper(PdfDocument document, PdfDictionary dictionary)
		{
			Document = document;
			ObjectDictionary = dictionary;
		}
	}

	/// <summary>
	/// A page of a read document.
	/// </summary>
	internal class PdfPage : PdfObjectWrapper
	{
		private readonly PdfDictionary page;

		public PdfPage(PdfDocument document, PdfDictionary dictionary)
			: base(document, dictionary)
		{
			page = dictionary;
		}

		/// <summary>
		/// The page's /CropBox, else its /MediaBox (both inherited from the page tree), in points.
		/// </summary>
		public Rect Bounds
		{
			get
			{
				List<object> box = Inherited("/CropBox") as List<object> ?? Inherited("/MediaBox") as List<object>;
				// Falls back to 612 x 792 points, Letter size at 72 points per inch.
				if (box == null || box.Count < 4)
					return new Rect(0, 0, 612, 792);
				return ObjectConverter.ToRect(box);
			}
		}

		public double Rotation
		{
			get { return ObjectConverter.ToDouble(Inherited("/Rotate")); }
		}

		private object Inherited(string key)
		{
			// Walks up the Parent chain that AddPages set, returning the nearest value.
			for (PdfDictionary d = page; d != null; d = d.Parent)
			{
				object value = d.GetValue(key);
				if (value != null)
					return value;
			}
			return null;
		}
	}
}
