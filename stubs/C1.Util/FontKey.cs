// Stand-in for C1.Util.FontSubSet and FontKey: the facts of an installed font that an RTF/DOCX font table needs (PANOSE, family class, pitch, symbol encoding) and text widths.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace C1.Util
{
	/// <summary>A font family with its bold and italic flags.</summary>
	public class FontKey
	{
		public FontKey(string name, bool bold, bool italic)
		{
			Name = name;
			Bold = bold;
			Italic = italic;
		}

		public string Name { get; private set; }

		public bool Bold { get; private set; }

		public bool Italic { get; private set; }

		public FontStyle Style
		{
			get { return (Bold ? FontStyle.Bold : FontStyle.Regular) | (Italic ? FontStyle.Italic : FontStyle.Regular); }
		}
	}

	/// <summary>
	/// An installed font. The PANOSE numbers, family class, pitch and symbol encoding come from the
	/// font file's OS/2, post and cmap tables where the system hands the file out (RawFontSubSet);
	/// otherwise the pitch is measured and the rest is unknown. Widths are measured with GDI+.
	/// </summary>
	public class FontSubSet
	{
		private static readonly Dictionary<string, FontSubSet> cache = new Dictionary<string, FontSubSet>();
		private static readonly string[] builtInFamilies = { "Courier", "Helvetica", "Times" };

		private readonly FontKey key;
		private readonly byte[] data;

		private FontSubSet(FontKey key, byte[] data)
		{
			this.key = key;
			this.data = data;
		}

		/// <summary>The font of the key, read once and kept.</summary>
		public static FontSubSet GetFontSubSet(FontKey key)
		{
			string id = key.Name + "|" + key.Bold + "|" + key.Italic;
			lock (cache)
			{
				FontSubSet subSet;
				if (!cache.TryGetValue(id, out subSet))
				{
					byte[] data = null;
					// Only Windows hands the font file out (GDI); elsewhere the call fails after
					// taking the bitmap's device context, and the Graphics then fails when finalized.
					if (Environment.OSVersion.Platform == PlatformID.Win32NT)
					try
					{
						RawFontSubSet raw = RawFontSubSet.GetFontSubSet(key.Name);
						if (!raw.IsInvalid)
							data = raw.Data;
					}
					catch (Exception)
					{
						// No GDI font data on this system.
					}
					subSet = new FontSubSet(key, data);
					cache[id] = subSet;
				}
				return subSet;
			}
		}

		/// <summary>
		/// The index of the font among the 14 standard fonts (Courier, Helvetica and Times in
		/// regular, bold, italic and bold italic, then Symbol and ZapfDingbats), or -1.
		/// Arial stands for Helvetica and Times New Roman and Courier New for their families.
		/// </summary>
		public static int GetBuiltInIndex(string name, bool bold, bool italic, bool b1, bool b2, bool b3)
		{
			string family = (name ?? string.Empty).Replace(" ", string.Empty).ToLowerInvariant();
			if (family == "symbol")
				return 12;
			if (family == "zapfdingbats" || family == "dingbats")
				return 13;
			if (family == "arial")
				family = "helvetica";
			else if (family == "timesnewroman")
				family = "times";
			else if (family == "couriernew")
				family = "courier";
			for (int i = 0; i < builtInFamilies.Length; i++)
			{
				if (family == builtInFamilies[i].ToLowerInvariant())
					return 4 * i + (bold ? 1 : 0) + (italic ? 2 : 0);
			}
			return -1;
		}

		public bool IsFixedPitch
		{
			get
			{
				int post = RawFontSubSet.FindTable(data, "post");
				if (post >= 0 && post + 16 <= data.Length)
					return ReadInt32(post + 12) != 0;
				int narrow, wide, height;
				Measure("i", false, out narrow, out height, 1000);
				Measure("W", false, out wide, out height, 1000);
				return narrow == wide;
			}
		}

		/// <summary>The sFamilyClass of the OS/2 table, 0 when unknown.</summary>
		public int FamilyClass
		{
			get
			{
				int os2 = RawFontSubSet.FindTable(data, "OS/2");
				return os2 >= 0 && os2 + 32 <= data.Length ? (short)((data[os2 + 30] << 8) | data[os2 + 31]) : 0;
			}
		}

		/// <summary>True when the font maps symbols (a Windows symbol cmap, platform 3 encoding 0).</summary>
		public bool IsFontSpecific
		{
			get
			{
				int cmap = RawFontSubSet.FindTable(data, "cmap");
				if (cmap < 0 || cmap + 4 > data.Length)
					return false;
				int count = (data[cmap + 2] << 8) | data[cmap + 3];
				for (int i = 0; i < count && cmap + 4 + i * 8 + 4 <= data.Length; i++)
				{
					int entry = cmap + 4 + i * 8;
					if (((data[entry] << 8) | data[entry + 1]) == 3 && ((data[entry + 2] << 8) | data[entry + 3]) == 0)
						return true;
				}
				return false;
			}
		}

		/// <summary>The ten PANOSE bytes of the OS/2 table, or null when unknown.</summary>
		public byte[] Panose
		{
			get
			{
				int os2 = RawFontSubSet.FindTable(data, "OS/2");
				if (os2 < 0 || os2 + 42 > data.Length)
					return null;
				byte[] panose = new byte[10];
				Array.Copy(data, os2 + 32, panose, 0, 10);
				return panose;
			}
		}

		/// <summary>
		/// Measures a single line of text: its width and the line height, in units of the em
		/// divided by <paramref name="unitsPerEm"/> (1000 gives thousandths of the font size).
		/// </summary>
		public void MeasureText(string text, bool vertical, ref int width, ref int height, int unitsPerEm)
		{
			int w, h;
			Measure(text, vertical, out w, out h, unitsPerEm);
			width = w;
			height = h;
		}

		private void Measure(string text, bool vertical, out int width, out int height, int unitsPerEm)
		{
			using (Font font = new Font(key.Name, unitsPerEm, key.Style, GraphicsUnit.Pixel))
			using (Bitmap bitmap = new Bitmap(1, 1))
			using (Graphics graphics = Graphics.FromImage(bitmap))
			using (StringFormat format = new StringFormat(StringFormat.GenericTypographic))
			{
				format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
				if (vertical)
					format.FormatFlags |= StringFormatFlags.DirectionVertical;
				graphics.PageUnit = GraphicsUnit.Pixel;
				SizeF size = string.IsNullOrEmpty(text) ? SizeF.Empty : graphics.MeasureString(text, font, PointF.Empty, format);
				width = (int)Math.Round(vertical ? size.Height : size.Width);
				height = (int)Math.Round(font.GetHeight(graphics));
			}
		}

		private int ReadInt32(int offset)
		{
			return (data[offset] << 24) | (data[offset + 1] << 16) | (data[offset + 2] << 8) | data[offset + 3];
		}
	}
}
