// Stand-in for C1.Util.RawFontSubSet: the raw data of an installed font, read through GDI (Windows only), to embed in a PDF.
using System;
using System.Drawing;
using C1.Util.Win;

namespace C1.Util
{
	public class RawFontSubSet
	{
		/// <summary>The whole font file, or null when GDI gave none.</summary>
		public byte[] Data;

		private RawFontSubSet(byte[] data)
		{
			Data = data;
		}

		public bool IsInvalid
		{
			get { return Data == null || Data.Length < 12; }
		}

		/// <summary>
		/// False when the font's licence (the OS/2 table's fsType) forbids embedding (restricted licence, bit 1 alone).
		/// </summary>
		public bool CanEmbed
		{
			get
			{
				int os2 = FindTable(Data, "OS/2");
				if (os2 < 0 || os2 + 10 > Data.Length)
					return true;
				int fsType = (Data[os2 + 8] << 8) | Data[os2 + 9];
				return (fsType & 0x000F) != 0x0002;
			}
		}

		// the offset of a table of the font file's directory, or -1
		internal static int FindTable(byte[] data, string tag)
		{
			if (data == null || data.Length < 12)
				return -1;
			int count = (data[4] << 8) | data[5];
			for (int i = 0; i < count && 12 + i * 16 + 16 <= data.Length; i++)
			{
				int entry = 12 + i * 16;
				if (data[entry] == tag[0] && data[entry + 1] == tag[1] && data[entry + 2] == tag[2] && data[entry + 3] == tag[3])
					return (data[entry + 8] << 24) | (data[entry + 9] << 16) | (data[entry + 10] << 8) | data[entry + 11];
			}
			return -1;
		}

		/// <summary>
		/// Reads the font file of the installed font family <paramref name="name"/>.
		/// </summary>
		public static RawFontSubSet GetFontSubSet(string name)
		{
			using (var font = new Font(name, 10f))
			using (var bmp = new Bitmap(1, 1))
			using (var g = Graphics.FromImage(bmp))
			{
				IntPtr hdc = g.GetHdc();
				IntPtr hfont = font.ToHfont();
				IntPtr old = Win32.SelectObject(hdc, hfont);
				try
				{
					uint size = Win32.GetFontData(hdc, 0, 0, null, 0);
					if (size == 0 || size == uint.MaxValue)
						return new RawFontSubSet(null);
					var data = new byte[size];
					Win32.GetFontData(hdc, 0, 0, data, size);
					return new RawFontSubSet(data);
				}
				finally
				{
					Win32.SelectObject(hdc, old);
					Win32.DeleteObject(hfont);
					g.ReleaseHdc(hdc);
				}
			}
		}
	}
}
