using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;

namespace C1.Pdf
{
	/// <summary>
	/// PDF/A conformance of a written document; only plain PDF is written.
	/// </summary>
	internal enum ConformanceLevel
	{
		None,
	}

	/// <summary>
	/// Represents the low-level PDF writer: numbered objects, dictionaries, streams and the cross-reference table.
	/// </summary>
	public abstract class C1PdfDocumentBase
	{
		#region ** fields

		// the whole file as Latin-1 characters (one char per byte)
		private StringBuilder _file = new StringBuilder();
		// where Write goes: the file, a page's content or an appearance stream
		private StringBuilder _target;
		// file offset of each object (index = object number, 0 is the free head)
		private List<int> _offsets = new List<int> { -1 };
		// lowest alpha among the colours of the note being written (see ApplyColor)
		internal byte NoteAlpha = 255;

		#endregion

		#region ** properties

		internal ConformanceLevel ConformanceLevel { get; set; }

		#endregion

		#region ** objects

		// reserves an object number that is written later
		internal int Reserve()
		{
			_offsets.Add(-1);
			return _offsets.Count - 1;
		}

		// begins an object with a new number (the comment goes before it)
		internal int BeginNewObject(string comment)
		{
			int n = Reserve();
			BeginObject(n, comment);
			return n;
		}

		internal void BeginObject(int n, string comment)
		{
			if (!string.IsNullOrEmpty(comment))
				Write("% {0}\r\n", comment);
			_offsets[n] = _target.Length;
			Write("{0} 0 obj\r\n", n);
		}

		// ends the object
		internal void EndObject()
		{
			Write("endobj\r\n");
		}

		// begins a dictionary
		internal void BeginDictionary()
		{
			Write("<<\r\n");
		}

		// writes one dictionary entry
		internal void WriteEntry(string key, string value)
		{
			Write("/{0} {1}\r\n", key, value);
		}

		// ends a dictionary
		internal void EndDictionary()
		{
			Write(">>\r\n");
		}

		// writes a whole stream object: the entries go into its dictionary before /Length
		internal int WriteStream(string comment, string entries, string data)
		{
			int n = BeginNewObject(comment);
			BeginDictionary();
			if (!string.IsNullOrEmpty(entries))
				Write(entries);
			WriteEntry("Length", data.Length.ToString(CultureInfo.InvariantCulture));
			EndDictionary();
			Write("stream\r\n");
			Write(data);
			Write("\r\nendstream\r\n");
			EndObject();
			return n;
		}

		#endregion

		#region ** output

		internal void Write(string text)
		{
			_target.Append(text);
		}

		internal void Write(string format, params object[] args)
		{
			_target.Append(string.Format(CultureInfo.InvariantCulture, format, args));
		}

		// runs the action with Write going into a new buffer, and returns that buffer
		internal string Capture(Action action)
		{
			StringBuilder saved = _target;
			_target = new StringBuilder();
			try
			{
				action();
				return _target.ToString();
			}
			finally
			{
				_target = saved;
			}
		}

		internal string FormatNumber(float value)
		{
			return Math.Round(value, 4).ToString("0.####", CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Returns true when the text holds characters beyond 7-bit ASCII (it needs Unicode).
		/// </summary>
		internal static bool NeedsUnicode(string text)
		{
			if (text != null)
			{
				foreach (char ch in text)
				{
					if (ch > 126)
						return true;
				}
			}
			return false;
		}

		// a PDF text string: literal when ASCII, else UTF-16BE with a byte order mark in hex
		internal static string TextString(string text)
		{
			if (NeedsUnicode(text))
			{
				var sb = new StringBuilder("<FEFF");
				foreach (char ch in text)
					sb.Append(((int)ch).ToString("X4"));
				return sb.Append('>').ToString();
			}
			return LiteralString(text);
		}

		// a literal string of Latin-1 codes with ( ) \ escaped
		internal static string LiteralString(string codes)
		{
			var sb = new StringBuilder("(");
			foreach (char ch in codes)
			{
				if (ch == '(' || ch == ')' || ch == '\\')
					sb.Append('\\');
				if (ch == '\r')
					sb.Append("\\r");
				else if (ch == '\n')
					sb.Append("\\n");
				else
					sb.Append(ch);
			}
			return sb.Append(')').ToString();
		}

		// the colour operator; stateName selects the appearance's state /R{stateName} with it
		internal void SetColor(Color color, bool stroke, string stateName = null)
		{
			Write("{0} {1} {2} {3}\r\n", FormatNumber(color.R / 255f), FormatNumber(color.G / 255f), FormatNumber(color.B / 255f), stroke ? "RG" : "rg");
			if (stateName != null)
				Write("/R{0} gs\r\n", stateName);
		}

		// folds a translucent colour of a note into its appearance state R0; a colour with no alpha at all does not count
		internal void ApplyColor(Color color)
		{
			if (color.A > 0)
				NoteAlpha = Math.Min(NoteAlpha, color.A);
		}

		#endregion

		#region ** file

		// writes the header, lets WriteBody write the objects, then the cross-reference table and the trailer
		internal void WriteFile(Stream stream)
		{
			_file = new StringBuilder();
			_offsets = new List<int> { -1 };
			_target = _file;
			Write("%PDF-1.4\r\n%\u00e2\u00e3\u00cf\u00d3\r\n");
			int root = WriteBody();
			int xref = _file.Length;
			Write("xref\r\n0 {0}\r\n0000000000 65535 f\r\n", _offsets.Count);
			for (int i = 1; i < _offsets.Count; i++)
				Write("{0:D10} 00000 n\r\n", _offsets[i]);
			Write("trailer\r\n<<\r\n/Size {0}\r\n/Root {1} 0 R\r\n>>\r\nstartxref\r\n{2}\r\n%%EOF\r\n", _offsets.Count, root, xref);
			byte[] bytes = new byte[_file.Length];
			for (int i = 0; i < bytes.Length; i++)
				bytes[i] = (byte)_file[i];
			stream.Write(bytes, 0, bytes.Length);
		}

		// writes every object and returns the catalog's number
		internal abstract int WriteBody();

		#endregion
	}
}
