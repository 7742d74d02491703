/*
 * Turns a drawing image into an 8-bit RGB PDF image XObject. WriteTo paints the image onto a white
 * 24-bit bitmap, reads its pixels row by row and zlib-compresses them with Compress. It passes the
 * bytes as Latin-1 characters to WriteStream and keeps the object number it returns.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace C1.Pdf
{
	/// <summary>
	/// An image drawn on a page, written as an image XObject (8-bit RGB, Flate compressed).
	/// </summary>
	internal class ImageItem : IDisposable
	{
		internal Image Image;
		// the object number of the written image, 0 until it is written
		internal int ObjectNumber;

		internal ImageItem(Image image)
		{
			Image = image;
		}

		internal void WriteTo(C1PdfDocumentBase pdf)
		{
			int width = Image.Width, height = Image.Height;
			var rgb = new byte[width * height * 3];
			using (var bmp = new Bitmap(width, height, PixelFormat.Format24bppRgb))
			{
				using (var g = Graphics.FromImage(bmp))
				{
					// The bitmap has no alpha, so transparent pixels come out white.
					g.Clear(Color.White);
					g.DrawImage(Image, 0, 0, width, height);
				}
				// Pixels are read top row first at three bytes each, so a 2x2 image gives 12
				// bytes.
				for (int y = 0, i = 0; y < height; y++)
				{
					for (int x = 0; x < width; x++)
					{
						Color c = bmp.GetPixel(x, y);
						rgb[i++] = c.R;
						rgb[i++] = c.G;
						rgb[i++] = c.B;
					}
				}
			}
			string entries = string.Format("/Type /XObject\r\n/Subtype /Image\r\n/Width {0}\r\n/Height {1}\r\n/ColorSpace /DeviceRGB\r\n/BitsPerComponent 8\r\n/Filter /FlateDecode\r\n", width, height);
			ObjectNumber = pdf.WriteStream("Image", entries, Latin1(Compress(rgb)));
		}

		// zlib format: header, deflate data, Adler-32 checksum
		internal static byte[] Compress(byte[] data)
		{
			using (var ms = new MemoryStream())
			{
				// DeflateStream writes raw deflate data, so the zlib header here and the checksum
				// below are added by hand.
				ms.WriteByte(0x78);
				ms.WriteByte(0x9C);
				// leaveOpen keeps ms usable after the deflate stream is disposed, which flushes
				// its last data before the checksum.
				using (var deflate = new DeflateStream(ms, CompressionMode.Compress, true))
					deflate.Write(data, 0, data.Length);
				// Adler-32 of the uncompressed bytes, written big-endian. For data {1,2}, a goes 2
				// then 4 and b goes 2 then 6, giving 0x00060004.
				uint a = 1, b = 0;
				foreach (byte d in data)
				{
					a = (a + d) % 65521;
					b = (b + a) % 65521;
				}
				uint adler = (b << 16) | a;
				ms.WriteByte((byte)(adler >> 24));
				ms.WriteByte((byte)(adler >> 16));
				ms.WriteByte((byte)(adler >> 8));
				ms.WriteByte((byte)adler);
				return ms.ToArray();
			}
		}

		/// <summary>
		/// Each char holds one byte, which WriteFile's byte cast writes back unchanged.
		/// </summary>
		private static string Latin1(byte[] bytes)
		{
			var sb = new StringBuilder(bytes.Length);
			foreach (byte b in bytes)
				sb.Append((char)b);
			return sb.ToString();
		}

		public void Dispose()
		{
			if (Image != null)
				Image.Dispose();
			Image = null;
		}
	}
}
