/*
 * Converts FlexReport design values into the forms the document layer uses: twip lengths to device
 * units, an image's natural size to twips, picture, field and barcode alignment enums to document
 * or barcode alignment, and color strings to colors. Every method is static and keeps no state, so
 * they can be called in any order. PicturePropsToImageAlign builds its result by combining
 * scale-mode flags with the alignment from PictureAlignToDocAlign. The alignment mappers throw
 * InvalidOperationException for enum values outside their cases, while the color parser reports
 * bad input by returning false.
 */
using System;
using System.ComponentModel;
using System.Data.OleDb;
using System.Data.Odbc;
using System.Drawing;
using System.Drawing.Imaging;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

using C1.Win.FlexReport;
using C1.Win.FlexReport.ScriptEngine;
using C1.Win.Document;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Internal utility functions.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public static class Utils
	{
		#region Document Utils

		/// <summary>
		/// Gets the specified image from document resources.
		/// </summary>
		/// <param name="imageName">The image name.</param>
		public static System.Drawing.Image GetImageEmbeddedResource(string imageName)
		{
			// The full resource name is the image name prefixed with
			// "C1.Win.FlexReport.Resources.", looked up in the assembly that defines BraneLia.
			return Document.
			  Utils.GetImageEmbeddedResource(
			  typeof(BraneLia).Assembly, "C1.Win.FlexReport.Resources." + imageName);
		}
		#endregion

		#region FlexReport Utils
		/// <summary>
		/// A twip is 1/1440 inch, so the value is converted to inches and then scaled by dpi; for
		/// example, 2880 twips at 96 dpi gives 2 * 96 = 192.
		/// </summary>
		public static double FromTwips(double valueTw, double dpi)
		{
			return valueTw / 1440d * dpi;
		}

		/// <summary>
		/// Returns the image's natural size in twips (1440 per inch), taking resolution from the
		/// image itself or, for low-resolution metafiles, from the screen.
		/// </summary>
		public static Interop.Size GetImageSize(System.Drawing.Image image)
		{
			Interop.Size size = new Interop.Size();

			Metafile metafile = image as Metafile;
			if (metafile != null)
			{
				// A metafile whose horizontal and vertical resolutions are both below 200 is
				// measured with the screen's logical dpi and the system scale factors instead of
				// its own resolution.
				if (metafile.HorizontalResolution < 200 && metafile.VerticalResolution < 200) // "Maybe screen-capture" metafile
				{
					float mxLogPix, myLogPix;
					Document.Utils.GetScreenLogicalDpi(out mxLogPix, out myLogPix);
					float horzScale, vertScale;
					Document.Utils.GetSystemResolutionScaleFactors(out horzScale, out vertScale);
					// For example, 192 pixels at a logical dpi of 96 with scale factor 1 is 2
					// inches, which is 2880 twips.
					size.Width = image.Width / mxLogPix * 1440d * horzScale;
					size.Height = image.Height / myLogPix * 1440d * vertScale;
					return size;
				}
			}

			// Bitmaps, and metafiles with either resolution at 200 or more, use their own dpi; for
			// example, 300 pixels at 150 dpi is 2 inches, which is 2880 twips.
			size.Width = image.Width / image.HorizontalResolution * 1440d;
			size.Height = image.Height / image.VerticalResolution * 1440d;
			return size;
		}
		#endregion

		#region Sync for Picture
		/// <summary>
		/// Each of the nine picture positions splits into one horizontal and one vertical document
		/// alignment; any other value throws.
		/// </summary>
		public static void PictureAlignToDocAlign(PictureAlignEnum pa,
  out ImageAlignHorzEnum h, out ImageAlignVertEnum v)
		{
			switch (pa)
			{
				case PictureAlignEnum.LeftTop:
					h = ImageAlignHorzEnum.Left;
					v = ImageAlignVertEnum.Top;
					return;
				case PictureAlignEnum.CenterTop:
					h = ImageAlignHorzEnum.Center;
					v = ImageAlignVertEnum.Top;
					return;
				case PictureAlignEnum.RightTop:
					h = ImageAlignHorzEnum.Right;
					v = ImageAlignVertEnum.Top;
					return;
				case PictureAlignEnum.LeftMiddle:
					h = ImageAlignHorzEnum.Left;
					v = ImageAlignVertEnum.Middle;
					return;
				case PictureAlignEnum.CenterMiddle:
					h = ImageAlignHorzEnum.Center;
					v = ImageAlignVertEnum.Middle;
					return;
				case PictureAlignEnum.RightMiddle:
					h = ImageAlignHorzEnum.Right;
					v = ImageAlignVertEnum.Middle;
					return;
				case PictureAlignEnum.LeftBottom:
					h = ImageAlignHorzEnum.Left;
					v = ImageAlignVertEnum.Bottom;
					return;
				case PictureAlignEnum.CenterBottom:
					h = ImageAlignHorzEnum.Center;
					v = ImageAlignVertEnum.Bottom;
					return;
				case PictureAlignEnum.RightBottom:
					h = ImageAlignHorzEnum.Right;
					v = ImageAlignVertEnum.Bottom;
					return;
				default:
					throw new InvalidOperationException();
			}
		}


		/// <summary>
		/// Every case except General gives a fixed pair. The value argument is read only for
		/// General.
		/// </summary>
		public static void FieldAlignEnumToDocAlign(FieldAlignEnum align, object value,
		  out AlignHorzEnum horz, out AlignVertEnum vert)
		{
			switch (align)
			{
				case FieldAlignEnum.General:
					// General aligns numbers to the right and everything else to the left, as
					// decided by Document.Utils.IsNumber, and always aligns to the top.
					horz = Document.Utils.IsNumber(value) ? AlignHorzEnum.Right : AlignHorzEnum.Left;
					vert = AlignVertEnum.Top;
					return;
				case FieldAlignEnum.CenterBottom:
					horz = AlignHorzEnum.Center;
					vert = AlignVertEnum.Bottom;
					return;
				case FieldAlignEnum.CenterMiddle:
					horz = AlignHorzEnum.Center;
					vert = AlignVertEnum.Middle;
					return;
				case FieldAlignEnum.CenterTop:
					horz = AlignHorzEnum.Center;
					vert = AlignVertEnum.Top;
					return;
				case FieldAlignEnum.JustBottom:
					horz = AlignHorzEnum.Justify;
					vert = AlignVertEnum.Bottom;
					return;
				case FieldAlignEnum.JustMiddle:
					horz = AlignHorzEnum.Justify;
					vert = AlignVertEnum.Middle;
					return;
				case FieldAlignEnum.JustTop:
					horz = AlignHorzEnum.Justify;
					vert = AlignVertEnum.Top;
					return;
				case FieldAlignEnum.LeftBottom:
					horz = AlignHorzEnum.Left;
					vert = AlignVertEnum.Bottom;
					return;
				case FieldAlignEnum.LeftMiddle:
					horz = AlignHorzEnum.Left;
					vert = AlignVertEnum.Middle;
					return;
				case FieldAlignEnum.LeftTop:
					horz = AlignHorzEnum.Left;
					vert = AlignVertEnum.Top;
					return;
				case FieldAlignEnum.RightBottom:
					horz = AlignHorzEnum.Right;
					vert = AlignVertEnum.Bottom;
					return;
				case FieldAlignEnum.RightMiddle:
					horz = AlignHorzEnum.Right;
					vert = AlignVertEnum.Middle;
					return;
				case FieldAlignEnum.RightTop:
					horz = AlignHorzEnum.Right;
					vert = AlignVertEnum.Top;
					return;
				default:
					throw new InvalidOperationException();
			}
		}

		/// <summary>
		/// Uses the same nine positions as PictureAlignToDocAlign, but both outputs share the
		/// single BarcodeAlign type.
		/// </summary>
		public static void PictureAlignToBarCodeAlign(PictureAlignEnum pa,
			out BarcodeAlign h, out BarcodeAlign v)
		{
			switch (pa)
			{
				case PictureAlignEnum.CenterBottom:
					h = BarcodeAlign.Center;
					v = BarcodeAlign.Bottom;
					return;
				case PictureAlignEnum.CenterMiddle:
					h = BarcodeAlign.Center;
					v = BarcodeAlign.Middle;
					return;
				case PictureAlignEnum.CenterTop:
					h = BarcodeAlign.Center;
					v = BarcodeAlign.Top;
					return;
				case PictureAlignEnum.LeftBottom:
					h = BarcodeAlign.Left;
					v = BarcodeAlign.Bottom;
					return;
				case PictureAlignEnum.LeftMiddle:
					h = BarcodeAlign.Left;
					v = BarcodeAlign.Middle;
					return;
				case PictureAlignEnum.LeftTop:
					h = BarcodeAlign.Left;
					v = BarcodeAlign.Top;
					return;
				case PictureAlignEnum.RightBottom:
					h = BarcodeAlign.Right;
					v = BarcodeAlign.Bottom;
					return;
				case PictureAlignEnum.RightMiddle:
					h = BarcodeAlign.Right;
					v = BarcodeAlign.Middle;
					return;
				case PictureAlignEnum.RightTop:
					h = BarcodeAlign.Right;
					v = BarcodeAlign.Top;
					return;
				default:
					throw new InvalidOperationException();
			}
		}

		/// <summary>
		/// Scale differs from Stretch only in keeping the aspect ratio. A scale value outside the
		/// four cases leaves the flags as the ImageAlign constructor set them. An unknown alignment
		/// throws from PictureAlignToDocAlign.
		/// </summary>
		public static ImageAlign PicturePropsToImageAlign(PictureScaleEnum ps, PictureAlignEnum pa)
		{
			ImageAlign ia = new ImageAlign();

			switch (ps)
			{
				case PictureScaleEnum.Clip:
					ia.StretchHorz = false;
					ia.StretchVert = false;
					ia.KeepAspectRatio = true;
					ia.TileHorz = false;
					ia.TileVert = false;
					break;
				case PictureScaleEnum.Stretch:
				case PictureScaleEnum.Scale:
					ia.StretchHorz = true;
					ia.StretchVert = true;
					ia.KeepAspectRatio = ps == PictureScaleEnum.Scale;
					ia.TileHorz = false;
					ia.TileVert = false;
					break;
				case PictureScaleEnum.Tile:
					ia.StretchHorz = false;
					ia.StretchVert = false;
					ia.KeepAspectRatio = true;
					ia.TileHorz = true;
					ia.TileVert = true;
					break;
			}

			C1.Win.Document.ImageAlignHorzEnum h;
			C1.Win.Document.ImageAlignVertEnum v;
			PictureAlignToDocAlign(pa, out h, out v);
			ia.AlignHorz = h;
			ia.AlignVert = v;

			return ia;
		}
		#endregion

		#region Color parsing

		/// <summary>
		/// Returns true with a color for each accepted form, tried in this order: null or empty
		/// input (transparent), a known color name, a list of integers split by the culture's list
		/// separator, a quoted name, then hex with a '#', "0x" or "&amp;h" prefix.
		/// </summary>
		public static bool TryColorFromString(string s, System.Globalization.CultureInfo culture, out Color v)
		{
			if (string.IsNullOrEmpty(s))
			{
				v = Interop.C1Colors.Transparent;
				return true;
			}

			if (Interop.C1Colors.TryGetColorByName(s, out v))
				return true;

			string listSeparator = culture.TextInfo.ListSeparator;
			int nIndex;

			// The separator must come after the first character; a string that begins with it is
			// not parsed as a list and falls through to the later forms.
			if (s.IndexOf(listSeparator) > 0)
			{
				string[] colorItems = s.Split(new string[] { listSeparator }, int.MaxValue, StringSplitOptions.None);
				// Only two to four items are accepted, and every item must parse as an int, or the
				// method returns false.
				if (colorItems.Length < 2 || colorItems.Length > 4)
					return false;

				int[] colors = new int[colorItems.Length];
				for (int nn = 0; nn < colors.Length; nn++)
				{
					if (!int.TryParse(colorItems[nn], out colors[nn]))
						return false;
				}

				// Three items are read as red, green and blue, and four are passed in order to
				// FromArgb. With two items, FromRgb receives just the first integer. In the
				// default unchecked context the byte casts keep only the low 8 bits, so 300
				// becomes 44.
				switch (colors.Length)
				{
					case 3:
						v = Interop.C1Colors.FromRgb((byte)colors[0], (byte)colors[1], (byte)colors[2]);
						break;
					case 4:
						v = Interop.C1Colors.FromArgb((byte)colors[0], (byte)colors[1], (byte)colors[2], (byte)colors[3]);
						break;
					default:
						v = Interop.C1Colors.FromRgb(colors[0]);
						break;
				}

				return true;
			}

			// The first and last characters are dropped without checking that they match, and the
			// rest is looked up as a color name.
			if (s.Length > 2 && (s[0] == '\'' || s[0] == '"'))
				return Interop.C1Colors.TryGetColorByName(s.Substring(1, s.Length - 2), out v);

			// Accepted lengths allow exactly 6 or 8 hex digits after the prefix, for example
			// "#RRGGBB", "#AARRGGBB", "0xRRGGBB" or "&hAARRGGBB".
			if (((s.Length == 7 || s.Length == 9) && s[0] == '#') ||
				((s.Length == 8 || s.Length == 10) && s.StartsWith("0x", StringComparison.OrdinalIgnoreCase)) ||
				((s.Length == 8 || s.Length == 10) && s.StartsWith("&h", StringComparison.OrdinalIgnoreCase)))
			{
				// nIndex now points at the first hex digit: 1 after '#', and 2 after "0x" or "&h".
				nIndex = s[0] == '#' ? 1 : 2;
			}
			else
				return false;

			byte a;
			byte r;
			byte g;
			byte b;

			// Six digits mean the color has no alpha and is fully opaque; for example, "#FF8000"
			// gives a=255, r=0xFF, g=0x80, b=0x00, while "0x80FF0000" reads a=0x80 first.
			if (s.Length - nIndex == 6)
				a = 255;
			else
			{
				if (!byte.TryParse(s.Substring(nIndex, 2), System.Globalization.NumberStyles.HexNumber, culture, out a))
					return false;
				nIndex += 2;
			}

			if (!byte.TryParse(s.Substring(nIndex, 2), System.Globalization.NumberStyles.HexNumber, culture, out r))
				return false;
			nIndex += 2;

			if (!byte.TryParse(s.Substring(nIndex, 2), System.Globalization.NumberStyles.HexNumber, culture, out g))
				return false;
			nIndex += 2;

			if (!byte.TryParse(s.Substring(nIndex, 2), System.Globalization.NumberStyles.HexNumber, culture, out b))
				return false;

			v = Interop.C1Colors.FromArgb(a, r, g, b);
			return true;
		}
		#endregion
	}
}
