using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;

namespace C1.Pdf.Reader
{
	/// <summary>
	/// Decodes the samples of image XObjects and inline images into bitmaps: DeviceGray, DeviceRGB, DeviceCMYK,
	/// ICC-based and Indexed spaces at 1, 2, 4 or 8 bits, stencil masks, and JPEG (DCTDecode) data.
	/// </summary>
	internal static class ImageDataReader
	{
		/// <summary>
		/// Decodes the image's data into <paramref name="image"/> (a Bitmap of the image's size).
		/// </summary>
		public static bool Decode(Image image, Dictionary<string, object> colorSpaces, PdfDictionary dictionary)
		{
			object filter = dictionary.GetValue("/Filter") ?? dictionary.GetValue("/F");
			if (Equals(filter, "/DCTDecode") || Equals(filter, "/DCT"))
			{
				try
				{
					using (var jpeg = new Bitmap(new MemoryStream(dictionary.StreamData)))
					using (var g = Graphics.FromImage(image))
						g.DrawImage(jpeg, 0, 0, image.Width, image.Height);
					return true;
				}
				catch (ArgumentException)
				{
					return false;
				}
			}
			byte[] data = dictionary.GetStreamBytes();
			if (data == null || image.Width <= 0 || image.Height <= 0)
				return false;
			object space = dictionary.GetValue("/ColorSpace") ?? dictionary.GetValue("/CS");
			if (space is string name && colorSpaces != null && colorSpaces.TryGetValue(name, out var resource))
				space = PdfDictionary.Resolve(resource);
			bool invert = dictionary.GetValue("/Decode") is List<object> decode && decode.Count == 2 && ObjectConverter.ToInt(decode[0]) == 1;
			using (var stream = new MemoryStream(data))
				return DecodeStream(image, dictionary, image.Width, image.Height, stream, false, invert, space);
		}

		/// <summary>
		/// Decodes width x height samples from the stream: a stencil mask (/ImageMask: 1-bit, 0 keeps the pixel's colour
		/// opaque, 1 makes it transparent, <paramref name="invert"/> swaps them), gray levels with <paramref name="gray"/>
		/// (a soft mask), else colours of the dictionary's colour space.
		/// </summary>
		public static bool DecodeStream(Image image, PdfDictionary dictionary, int width, int height, Stream data, bool gray, bool invert)
		{
			return DecodeStream(image, dictionary, width, height, data, gray, invert, dictionary.GetValue("/ColorSpace") ?? dictionary.GetValue("/CS"));
		}

		private static bool DecodeStream(Image image, PdfDictionary dictionary, int width, int height, Stream data, bool gray, bool invert, object space)
		{
			var bitmap = image as Bitmap;
			bool stencil = !gray && Equals(dictionary.GetValue("/ImageMask") ?? dictionary.GetValue("/IM"), "true");
			if (bitmap == null)
				return false;
			int bits = stencil ? 1 : dictionary.TryGetInt("/BitsPerComponent", out var bpc) || dictionary.TryGetInt("/BPC", out bpc) ? bpc : 8;
			byte[] palette = null;
			int components = 1;
			if (!stencil)
			{
				if (space is List<object> indexed && indexed.Count >= 4 && (Equals(indexed[0], "/Indexed") || Equals(indexed[0], "/I")))
				{
					components = Components(PdfDictionary.Resolve(indexed[1]));
					palette = PdfDictionary.Resolve(indexed[3]) as byte[] ?? (PdfDictionary.Resolve(indexed[3]) as PdfDictionary)?.GetStreamBytes();
					if (palette == null)
						return false;
				}
				else if (!gray)
				{
					components = Components(space);
				}
			}
			int samples = palette != null ? 1 : components;
			int rowBytes = (width * samples * bits + 7) / 8;
			var row = new byte[rowBytes];
			int max = (1 << bits) - 1;
			var values = new int[4];
			for (int y = 0; y < height; y++)
			{
				if (data.Read(row, 0, rowBytes) < rowBytes)
					return y > 0;
				for (int x = 0; x < width; x++)
				{
					for (int k = 0; k < samples; k++)
					{
						int bit = (x * samples + k) * bits;
						int value = bits == 8 ? row[bit >> 3] : (row[bit >> 3] >> (8 - bits - (bit & 7))) & max;
						values[k] = palette != null ? value : value * 255 / max;
					}
					Color color;
					if (stencil)
					{
						Color old = bitmap.GetPixel(x, y);
						color = Color.FromArgb((values[0] == 0) != invert ? 255 : 0, old.R, old.G, old.B);
					}
					else
					{
						if (palette != null)
						{
							int index = values[0];
							for (int k = 0; k < components; k++)
								values[k] = index * components + k < palette.Length ? palette[index * components + k] : 0;
						}
						color = ToColor(values, components);
					}
					bitmap.SetPixel(x, y, color);
				}
			}
			return true;
		}

		private static int Components(object space)
		{
			if (space is List<object> list && list.Count > 1 && Equals(list[0], "/ICCBased"))
				return ObjectConverter.ToInt((PdfDictionary.Resolve(list[1]) as PdfDictionary)?.GetValue("/N"));
			switch (space as string)
			{
				case "/DeviceRGB":
				case "/RGB":
					return 3;
				case "/DeviceCMYK":
				case "/CMYK":
					return 4;
			}
			return 1;
		}

		private static Color ToColor(int[] v, int components)
		{
			switch (components)
			{
				case 3:
					return Color.FromArgb(v[0], v[1], v[2]);
				case 4:
					return Color.FromArgb((255 - v[0]) * (255 - v[3]) / 255, (255 - v[1]) * (255 - v[3]) / 255, (255 - v[2]) * (255 - v[3]) / 255);
				default:
					return Color.FromArgb(v[0], v[0], v[0]);
			}
		}
	}

	internal static class ImageExtensions
	{
		/// <summary>
		/// Inverts the colours of a bitmap.
		/// </summary>
		public static void Invert(this Image image)
		{
			var bitmap = (Bitmap)image;
			for (int y = 0; y < bitmap.Height; y++)
			{
				for (int x = 0; x < bitmap.Width; x++)
				{
					Color c = bitmap.GetPixel(x, y);
					bitmap.SetPixel(x, y, Color.FromArgb(c.A, 255 - c.R, 255 - c.G, 255 - c.B));
				}
			}
		}

		/// <summary>
		/// Multiplies the alpha of the bitmap by the mask's (stretched to its size): its alpha times its gray level.
		/// </summary>
		public static void ApplyMask(this Image image, Image mask)
		{
			var bitmap = (Bitmap)image;
			var maskBitmap = (Bitmap)mask;
			for (int y = 0; y < bitmap.Height; y++)
			{
				for (int x = 0; x < bitmap.Width; x++)
				{
					Color m = maskBitmap.GetPixel(x * maskBitmap.Width / bitmap.Width, y * maskBitmap.Height / bitmap.Height);
					Color c = bitmap.GetPixel(x, y);
					bitmap.SetPixel(x, y, Color.FromArgb(c.A * m.A / 255 * m.R / 255, c.R, c.G, c.B));
				}
			}
		}
	}
}
