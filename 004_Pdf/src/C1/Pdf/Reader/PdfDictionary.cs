using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using C1.Win.Interop;

namespace C1.Pdf.Reader
{
	/// <summary>
	/// A PDF dictionary read from a file or a content stream, with its stream data when it is a stream.
	/// Values: names and keywords as strings ("/Name", "true"), numbers as double, strings as byte[],
	/// arrays as List&lt;object&gt;, dictionaries as PdfDictionary.
	/// </summary>
	internal class PdfDictionary
	{
		public Dictionary<string, object> Entries = new Dictionary<string, object>();

		/// <summary>
		/// Where entries not found here are looked up: the parent page tree node, or the page of a form.
		/// </summary>
		public PdfDictionary Parent;

		// the raw (still encoded) stream data, or null
		internal byte[] StreamData;

		public static object Resolve(object value)
		{
			var reference = value as PdfReference;
			return reference != null ? reference.Target : value;
		}

		public object GetValue(string key)
		{
			return Entries.TryGetValue(key, out var value) ? Resolve(value) : null;
		}

		public string GetName(string key)
		{
			object value = GetValue(key);
			return value is double d ? d.ToString(CultureInfo.InvariantCulture) : value as string;
		}

		public bool TryGetInt(string key, out int value)
		{
			value = 0;
			object v = GetValue(key);
			if (v == null)
				return false;
			value = ObjectConverter.ToInt(v);
			return true;
		}

		public List<object> GetArray(string key)
		{
			return GetValue(key) as List<object>;
		}

		public PdfDictionary GetPdfDictionary(string key)
		{
			return GetValue(key) as PdfDictionary;
		}

		/// <summary>
		/// A resource dictionary (such as /Font or /XObject): from this dictionary, its /Resources, or its parent's.
		/// </summary>
		public Dictionary<string, object> GetDictionary(string key)
		{
			if (GetValue(key) is PdfDictionary own)
				return own.Entries;
			if (GetPdfDictionary("/Resources")?.GetValue(key) is PdfDictionary resource)
				return resource.Entries;
			return Parent?.GetDictionary(key);
		}

		/// <summary>
		/// The decoded stream data (no filter, or FlateDecode).
		/// </summary>
		public byte[] GetStreamBytes()
		{
			if (StreamData == null)
				return null;
			object filter = GetValue("/Filter") ?? GetValue("/F");
			if (filter is List<object> filters)
				filter = filters.Count > 0 ? filters[0] : null;
			if (Equals(filter, "/FlateDecode") || Equals(filter, "/Fl"))
				return Inflate(StreamData);
			return StreamData;
		}

		private static byte[] Inflate(byte[] data)
		{
			using (var input = new MemoryStream(data, 2, Math.Max(0, data.Length - 2)))
			using (var deflate = new DeflateStream(input, CompressionMode.Decompress))
			using (var output = new MemoryStream())
			{
				try
				{
					deflate.CopyTo(output);
				}
				catch (InvalidDataException)
				{
					// a damaged or cut stream keeps what was read
				}
				return output.ToArray();
			}
		}
	}

	/// <summary>
	/// An indirect reference "n g R", resolved once the file is read.
	/// </summary>
	internal class PdfReference
	{
		public int Number;
		public object Target;
	}

	internal static class ObjectConverter
	{
		public static bool TryGetDouble(object value, out double result)
		{
			value = PdfDictionary.Resolve(value);
			if (value is double d)
			{
				result = d;
				return true;
			}
			if (value is int i)
			{
				result = i;
				return true;
			}
			return double.TryParse(value as string, NumberStyles.Float, CultureInfo.InvariantCulture, out result);
		}

		public static double ToDouble(object value)
		{
			TryGetDouble(value, out var result);
			return result;
		}

		public static int ToInt(object value)
		{
			return (int)ToDouble(value);
		}

		/// <summary>The rectangle of a PDF rectangle array [x1 y1 x2 y2] (any two opposite corners).</summary>
		public static Rect ToRect(List<object> box)
		{
			double x1 = ToDouble(box[0]), y1 = ToDouble(box[1]);
			double x2 = ToDouble(box[2]), y2 = ToDouble(box[3]);
			return new Rect(Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1));
		}
	}
}
