/*
 * Turns the library's border, number, colour and image settings into OpenXML WordprocessingML
 * attribute text for the docx package writer. WriteBorders is the main routine. For each edge it
 * picks which object supplies the border, falling back from a cell to its row and then to its
 * table, and writes w:val, w:sz, w:space and w:color using the converters below. Those converters
 * are lookups from enum values to schema strings, each with a fallback result for unmatched
 * values. Formatters turn point values into trimmed invariant text, twips or UTC timestamps. The
 * remaining helpers copy streams into zip entries and derive part names and image extensions.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Globalization;

using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

using System.IO;
using System.IO.Compression;

using System.Xml;

using C1.C1Word;
using C1.C1Word.Canvas;

// writes the document as an OpenXML (docx) package.
internal partial class DocxPackageWriter
{
	/// <summary>
	/// Writes one border container element named by tag. It holds top, bottom, left, right,
	/// insideH, insideV and, for a BorderedFrame, the two diagonals. When full is true every outer
	/// edge is written, as w:val nil if it has no width and a default style. When full is false,
	/// only edges with a width or a non-default style appear. For an RtfCell, an edge with no width
	/// of its own is taken from the row. For outer edges it comes from the table only where the
	/// cell lies on that table edge.
	/// </summary>
	private void WriteBorders(XmlWriter writer, string tag, RtfBorders item, bool full)
	{
		const string openXmlNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main";

		RtfCell cell = item as RtfCell;
		// When full is false, nothing is written, not even the container, if the item has no
		// positive width on any side and is not a cell. The same holds for a cell whose row and
		// table also have no positive widths. A cell with a styled but zero-width edge therefore
		// produces nothing when its row and table are bare.
		if (!full)
		{
			if (item.TopWidth <= 0 && item.BottomWidth <= 0 && item.LeftWidth <= 0 && item.RightWidth <= 0)
			{
				if (cell == null)
				{
					return;
				}
				if (full == false)
				{
					if ((cell.Row.TopWidth <= 0 && cell.Row.BottomWidth <= 0 && ((RtfBorders)cell.Row).LeftWidth <= 0 && cell.Row.RightWidth <= 0) && (cell.Table.TopWidth <= 0 && cell.Table.BottomWidth <= 0 && ((RtfBorders)cell.Table).LeftWidth <= 0 && cell.Table.RightWidth <= 0))
					{
						return;
					}
				}
			}
		}

		// Past the early exit the container is always opened and closed, so it can end up with no
		// children when no edge qualifies.
		writer.WriteStartElement(tag, openXmlNamespace);

		float w;

		//top 
		RtfBorders borderInstance = item;
		// Top fallback triggers only on a width of exactly zero. The row's top border is used if
		// it has one. Otherwise the table's is used, but only for the first row (Index 0), so
		// inner rows never inherit the table's outer top edge.
		if (borderInstance.TopWidth == 0 && cell != null)
		{
			if (cell.Row.TopWidth > 0)
			{
				borderInstance = cell.Row;
			}
			else
			{
				borderInstance = (cell.Row.Index == 0) ? cell.Table : borderInstance;
			}
		}

		// An edge is written when full is set, when it has a width, or when its style is
		// non-default. A zero-width edge with a non-default style is written with its style and sz
		// 0.
		if (full || borderInstance.TopWidth > 0 || borderInstance.TopStyle != default(BorderStyle))
		{
			writer.WriteStartElement("top", openXmlNamespace);
			if (borderInstance.TopWidth > 0 || borderInstance.TopStyle != default(BorderStyle))
			{
				// OpenXML measures w:sz in eighths of a point, so a width of 0.75 becomes 6 and
				// 0.5 becomes 4.
				w = 8F * borderInstance.TopWidth;
				writer.WriteAttributeString("w", "val", openXmlNamespace, BorderStyleToXml(borderInstance.TopStyle));
				writer.WriteAttributeString("w", "sz", openXmlNamespace, w.ToString(CultureInfo.InvariantCulture));
				// Spacing is scaled by the same factor of 8 and trimmed: 0.5 becomes 4.00, written
				// as "4".
				writer.WriteAttributeString("w", "space", openXmlNamespace, FormatFloatTrimmed(8F * borderInstance.TopSpacing));
				// Opaque black is the comparison colour, so a fully opaque black border is written
				// as auto instead of a hex value.
				writer.WriteAttributeString("w", "color", openXmlNamespace, ColorToXml(borderInstance.TopColor, Color.FromArgb(255, 0, 0, 0)));
			}
			else
			{
				writer.WriteAttributeString("w", "val", openXmlNamespace, "nil");
			}
			writer.WriteEndElement(); // top
		}

		//bottom
		borderInstance = item;
		// Mirrors the top rule: the row's bottom border first, then the table's only for the last
		// row, where Index equals Rows.Count - 1. In a three-row table only row 2 inherits it.
		if (borderInstance.BottomWidth == 0 && cell != null)
		{
			if (cell.Row.BottomWidth > 0)
			{
				borderInstance = cell.Row;
			}
			else
			{
				borderInstance = (cell.Row.Index == cell.Table.Rows.Count - 1) ? cell.Table : borderInstance;
			}
		}

		if (full || borderInstance.BottomWidth > 0 || borderInstance.BottomStyle != default(BorderStyle))
		{
			writer.WriteStartElement("bottom", openXmlNamespace);
			if (borderInstance.BottomWidth > 0 || borderInstance.BottomStyle != default(BorderStyle))
			{
				w = 8F * borderInstance.BottomWidth;
				writer.WriteAttributeString("w", "val", openXmlNamespace, BorderStyleToXml(borderInstance.BottomStyle));
				writer.WriteAttributeString("w", "sz", openXmlNamespace, w.ToString(CultureInfo.InvariantCulture));
				writer.WriteAttributeString("w", "space", openXmlNamespace, FormatFloatTrimmed(8F * borderInstance.BottomSpacing));
				writer.WriteAttributeString("w", "color", openXmlNamespace, ColorToXml(borderInstance.BottomColor, Color.FromArgb(255, 0, 0, 0)));
			}
			else
			{
				writer.WriteAttributeString("w", "val", openXmlNamespace, "nil");
			}
			writer.WriteEndElement(); // bottom
		}

		//left 
		borderInstance = item;
		// Left fallback applies only to the first cell of a row. When the row has no left width it
		// goes to the table without further checks; other cells keep their own zero-width edge.
		if (borderInstance.LeftWidth == 0 && cell != null && cell.Index == 0)
		{
			if (((RtfBorders)cell.Row).LeftWidth > 0)
			{
				borderInstance = cell.Row;
			}
			else
			{
				borderInstance = cell.Table;
			}
		}

		if (full || borderInstance.LeftWidth > 0 || borderInstance.LeftStyle != default(BorderStyle))
		{
			writer.WriteStartElement("left", openXmlNamespace);
			if (borderInstance.LeftWidth > 0 || borderInstance.LeftStyle != default(BorderStyle))
			{
				w = 8F * borderInstance.LeftWidth;
				writer.WriteAttributeString("w", "val", openXmlNamespace, BorderStyleToXml(borderInstance.LeftStyle));
				writer.WriteAttributeString("w", "sz", openXmlNamespace, w.ToString(CultureInfo.InvariantCulture));
				writer.WriteAttributeString("w", "space", openXmlNamespace, FormatFloatTrimmed(8F * borderInstance.LeftSpacing));
				writer.WriteAttributeString("w", "color", openXmlNamespace, ColorToXml(borderInstance.LeftColor, Color.FromArgb(255, 0, 0, 0)));
			}
			else
			{
				writer.WriteAttributeString("w", "val", openXmlNamespace, "nil");
			}
			writer.WriteEndElement(); // left
		}

		// right 
		borderInstance = item;
		// Right fallback is limited to the last cell, where Index equals Cells.Count - 1, with the
		// same row-then-table order.
		if (borderInstance.RightWidth == 0 && cell != null && cell.Index == cell.Row.Cells.Count - 1)
		{
			if (cell.Row.RightWidth > 0)
			{
				borderInstance = cell.Row;
			}
			else
			{
				borderInstance = cell.Table;
			}
		}

		if (full || borderInstance.RightWidth > 0 || borderInstance.RightStyle != default(BorderStyle))
		{
			writer.WriteStartElement("right", openXmlNamespace);
			if (borderInstance.RightWidth > 0 || borderInstance.RightStyle != default(BorderStyle))
			{
				w = 8F * borderInstance.RightWidth;
				writer.WriteAttributeString("w", "val", openXmlNamespace, BorderStyleToXml(borderInstance.RightStyle));
				writer.WriteAttributeString("w", "sz", openXmlNamespace, w.ToString(CultureInfo.InvariantCulture));
				writer.WriteAttributeString("w", "space", openXmlNamespace, FormatFloatTrimmed(8F * borderInstance.RightSpacing));
				writer.WriteAttributeString("w", "color", openXmlNamespace, ColorToXml(borderInstance.RightColor, Color.FromArgb(255, 0, 0, 0)));
			}
			else
			{
				writer.WriteAttributeString("w", "val", openXmlNamespace, "nil");
			}
			writer.WriteEndElement(); // right
		}

		// inside horizontal 
		borderInstance = item;
		// Inside borders fall back on any non-positive width, not only zero. For a cell they go to
		// the row and then to the table whatever the cell's position. They are never forced by
		// full, and are always written with w:space 0.
		if (borderInstance.HorizontalWidth <= 0)
		{
			if (cell == null)
			{
				borderInstance = item;
			}
			else if (cell.Row.HorizontalWidth > 0)
			{
				borderInstance = cell.Row;
			}
			else
			{
				borderInstance = cell.Table;
			}
		}
		if (borderInstance.HorizontalWidth > 0 || borderInstance.HorizontalStyle != default(BorderStyle))
		{
			writer.WriteStartElement("insideH", openXmlNamespace);
			w = 8F * borderInstance.HorizontalWidth;
			writer.WriteAttributeString("w", "val", openXmlNamespace, BorderStyleToXml(borderInstance.HorizontalStyle));
			writer.WriteAttributeString("w", "sz", openXmlNamespace, w.ToString(CultureInfo.InvariantCulture));
			writer.WriteAttributeString("w", "space", openXmlNamespace, "0");
			writer.WriteAttributeString("w", "color", openXmlNamespace, ColorToXml(borderInstance.HorizontalColor, Color.FromArgb(255, 0, 0, 0)));
			writer.WriteEndElement();
		}

		// inside vertical 
		borderInstance = item;
		if (borderInstance.VerticalWidth <= 0)
		{
			if (cell == null)
			{
				borderInstance = item;
			}
			else if (cell.Row.VerticalWidth > 0)
			{
				borderInstance = cell.Row;
			}
			else
			{
				borderInstance = cell.Table;
			}
		}
		if (borderInstance.VerticalWidth > 0 || borderInstance.VerticalStyle != default(BorderStyle))
		{
			writer.WriteStartElement("insideV", openXmlNamespace);
			w = 8F * borderInstance.VerticalWidth;
			writer.WriteAttributeString("w", "val", openXmlNamespace, BorderStyleToXml(borderInstance.VerticalStyle));
			writer.WriteAttributeString("w", "sz", openXmlNamespace, w.ToString(CultureInfo.InvariantCulture));
			writer.WriteAttributeString("w", "space", openXmlNamespace, "0");
			writer.WriteAttributeString("w", "color", openXmlNamespace, ColorToXml(borderInstance.VerticalColor, Color.FromArgb(255, 0, 0, 0)));
			writer.WriteEndElement();
		}

		// diagonal borders
		if (item is BorderedFrame)
		{
			// Diagonals are written only for BorderedFrame items. The Gr width, style and colour
			// become tr2bl and the Gl ones become tl2br, each with the same row-then-table
			// fallback as the inside borders.
			BorderedFrame ci = (BorderedFrame)item;

			// tr2bl
			BorderedFrame diagonalInstance = ci;
			if (diagonalInstance.GrBorderWidth <= 0)
			{
				if (cell == null)
				{
					diagonalInstance = ci;
				}
				else if (cell.Row.GrBorderWidth > 0)
				{
					diagonalInstance = cell.Row;
				}
				else
				{
					diagonalInstance = cell.Table;
				}
			}
			if (diagonalInstance.GrBorderWidth > 0 || diagonalInstance.GrBorderStyle != default(BorderStyle))
			{
				writer.WriteStartElement("tr2bl", openXmlNamespace);
				w = 8F * diagonalInstance.GrBorderWidth;
				writer.WriteAttributeString("w", "val", openXmlNamespace, BorderStyleToXml(diagonalInstance.GrBorderStyle));
				writer.WriteAttributeString("w", "sz", openXmlNamespace, w.ToString(CultureInfo.InvariantCulture));
				writer.WriteAttributeString("w", "space", openXmlNamespace, "0");
				writer.WriteAttributeString("w", "color", openXmlNamespace, ColorToXml(diagonalInstance.GrBorderColor, Color.FromArgb(255, 0, 0, 0)));
				writer.WriteEndElement();
			}

			// tl2br
			diagonalInstance = ci;
			if (diagonalInstance.GlBorderWidth <= 0)
			{
				if (cell == null)
				{
					diagonalInstance = ci;
				}
				else if (cell.Row.GlBorderWidth > 0)
				{
					diagonalInstance = cell.Row;
				}
				else
				{
					diagonalInstance = cell.Table;
				}
			}
			if (diagonalInstance.GlBorderWidth > 0 || diagonalInstance.GlBorderStyle != default(BorderStyle))
			{
				writer.WriteStartElement("tl2br", openXmlNamespace);
				w = 8F * diagonalInstance.GlBorderWidth;
				writer.WriteAttributeString("w", "val", openXmlNamespace, BorderStyleToXml(diagonalInstance.GlBorderStyle));
				writer.WriteAttributeString("w", "sz", openXmlNamespace, w.ToString(CultureInfo.InvariantCulture));
				writer.WriteAttributeString("w", "space", openXmlNamespace, "0");
				writer.WriteAttributeString("w", "color", openXmlNamespace, ColorToXml(diagonalInstance.GlBorderColor, Color.FromArgb(255, 0, 0, 0)));
				writer.WriteEndElement();
			}
		}
		writer.WriteEndElement();
	}

	/// <summary>
	/// Creates a new entry at path and copies the stream from startPos to its end, so the bytes
	/// before startPos (three by default) are left out. The stream must allow seeking because its
	/// Position is set before the copy.
	/// </summary>
	private static void CopyStreamToZipEntry(ZipArchive zip, Stream stream, string path, int startPos = 3)
	{
		ZipArchiveEntry easyEntry = zip.CreateEntry(path);
		stream.Position = startPos;
		using (Stream outStr = easyEntry.Open())
			stream.CopyTo(outStr);
	}

	//-------------------------------------------------------------------------------------
	#region conversion
	private static string CompoundTypeToXml(CompoundBorderType border)
	{
		// Unmatched compound types yield an empty string rather than a fallback keyword.
		switch (border)
		{
			case CompoundBorderType.Single:
				return "sng";
			case CompoundBorderType.Double:
				return "dbl";
			case CompoundBorderType.ThickThin:
				return "thickThin";
			case CompoundBorderType.ThinThick:
				return "thinThick";
			case CompoundBorderType.Triple:
				return "tri";
		}
		return "";
	}

	/// <summary>
	/// The plain Dash, Dot, DashDot and DashDotDot styles map to the sys-prefixed preset names. The
	/// Thin, Med and Bold variants map to the unprefixed ones. Unmatched values give an empty
	/// string.
	/// </summary>
	private static string DashStyleToXml(DashStyle2 borderStyle)
	{
		switch (borderStyle)
		{
			case DashStyle2.Solid:
				return "solid";
			case DashStyle2.Dash:
				return "sysDash";
			case DashStyle2.Dot:
				return "sysDot";
			case DashStyle2.DashDot:
				return "sysDashDot";
			case DashStyle2.DashDotDot:
				return "sysDashDotDot";
			case DashStyle2.Dot_Thin:
				return "dot";
			case DashStyle2.Dash_Med:
				return "dash";
			case DashStyle2.LongDash_Bold:
				return "lgDash";
			case DashStyle2.DashDot_Thin:
				return "dashDot";
			case DashStyle2.LongDashDot_Bold:
				return "lgDashDot";
			case DashStyle2.LongDashDotDot_Bold:
				return "lgDashDotDot";

			default:
				return "";
		}
	}

	/// <summary>
	/// Returns the same styles as space-separated number sequences, e.g. DashDot gives "3 1 1 1".
	/// Solid and unmatched values both return an empty string, so the result alone does not tell
	/// them apart.
	/// </summary>
	private static string DashStyleToPattern(DashStyle2 borderStyle)
	{
		switch (borderStyle)
		{
			case DashStyle2.Solid:
				return "";
			case DashStyle2.Dash:
				return "3 1";

			case DashStyle2.Dot:
				return "1 1";

			case DashStyle2.DashDot:
				return "3 1 1 1";

			case DashStyle2.DashDotDot:
				return "3 1 1 1 1 1";

			case DashStyle2.Dot_Thin:
				return "2 2";

			case DashStyle2.Dash_Med:
				return "2 1";

			case DashStyle2.LongDash_Bold:
				return "4 1";

			case DashStyle2.DashDot_Thin:
				return "2 1 1 1";

			case DashStyle2.LongDashDot_Bold:
				return "4 1 1 1";

			case DashStyle2.LongDashDotDot_Bold:
				return "4 1 1 1 1 1";

			default:
				return "";
		}
	}

	/// <summary>
	/// Formats with two decimals in the invariant culture, then trims. 0.5 becomes ".50", -0.25
	/// becomes "-.25" and 2 becomes "2". 1.5 stays "1.50" because only a whole ".00" suffix is
	/// removed. Exactly zero short-circuits to "0".
	/// </summary>
	private static string FormatFloatTrimmed(float value)
	{
		if (value == 0F)
			return "0";

		string val = value.ToString("F2", CultureInfo.InvariantCulture);
		if (val.StartsWith("0."))
			val = val.Substring(1);
		else if (val.StartsWith("-0."))
			val = "-" + val.Substring(2);
		else if (val.EndsWith(".00"))
			val = val.Substring(0, val.Length - 3);

		return val;
	}

	/// <summary>
	/// Appends a pt unit to the trimmed number, e.g. 12 gives "12pt" and 0.75 gives ".75pt". Zero
	/// is returned bare as "0".
	/// </summary>
	private static string FormatPoints(float val)
	{
		if (val == 0F)
			return "0";

		return string.Format("{0}pt", FormatFloatTrimmed(val));
	}

	/// <summary>
	/// Converts points to twentieths of a point and rounds to the nearest integer: 12.34 gives
	/// 246.8, written as "247".
	/// </summary>
	private static string ToTwips(float val)
	{
		return ((int)Math.Round(val * 20F)).ToString();
	}

	private static string NumberFormatToXml(NumberFormat2 value)
	{
		switch (value)
		{
			case NumberFormat2.Decimal: return "decimal";
			case NumberFormat2.BulletHollow: return "bullet";
			case NumberFormat2.AlphabeticLower: return "lowerLetter";
			case NumberFormat2.AlphabeticUpper: return "upperLetter";
			case NumberFormat2.RomanLower: return "lowerRoman";
			case NumberFormat2.RomanUpper: return "upperRoman";
			case NumberFormat2.EncloseCircle: return "decimalEnclosedCircle";
			case NumberFormat2.AiueoFullWidth: return "aiueoFullWidth";
			case NumberFormat2.Ordinal: return "ordinal";
			case NumberFormat2.OrdinalText: return "ordinalText";
			case NumberFormat2.CardinalText: return "cardinalText";
			// These four formats all collapse to decimalZero.
			case NumberFormat2.KanjiNumberingWithoutTenthousands:
			case NumberFormat2.AiueoHalfWidth:
			case NumberFormat2.IrohaFullWidth:
			case NumberFormat2.IrohaHalfWidth:
				return "decimalZero";
			// Bullet shares the default branch, so it maps to none, while BulletHollow maps to
			// bullet.
			case NumberFormat2.Bullet:
			default:
				return "none";
		}
	}

	private static string AlignmentToXml(Alignment value)
	{
		switch (value)
		{
			// Default2 maps to none and None2 maps to left. Values not listed also give none.
			case Alignment.Default2: return "none";
			case Alignment.None2: return "left";
			case Alignment.Right2: return "right";
			case Alignment.Center2: return "center";
			case Alignment.Justified: return "both";
			default:
				return "none";
		}
	}

	private static string UnderlineToXml(UnderlineStyle value)
	{
		switch (value)
		{
			case UnderlineStyle.None:
				return "none";
			case UnderlineStyle.Single: 
				return "single";
			case UnderlineStyle.Word: 
				return "words";
			case UnderlineStyle.Double: 
				return "double";
			case UnderlineStyle.Dotted:
				return "dotted";
			case UnderlineStyle.Hidden:
				return "hidden";
			case UnderlineStyle.ThickSingle:
				return "thick";
			case UnderlineStyle.Dash:
				return "dash";
			case UnderlineStyle.DashHeavy:
				return "dashedHeavy";
			case UnderlineStyle.DashLong:
				return "dashLong";
			case UnderlineStyle.DashLongHeavy:
				return "dashLongHeavy";
			case UnderlineStyle.DotHeavy:
				return "dottedHeavy";
			case UnderlineStyle.DotDash:
				return "dotDash";
			case UnderlineStyle.DotDashHeavy:
				return "dashDotHeavy";
			case UnderlineStyle.DotDotDash:
				return "dotDotDash";
			case UnderlineStyle.DotDotDashHeavy:
				return "dashDotDotHeavy";
			case UnderlineStyle.Wave:
				return "wave";
			case UnderlineStyle.WaveDouble:
				return "wavyDouble";
			case UnderlineStyle.WaveHeavy:
				return "wavyHeavy";
			default:
				return "none";
		}
	}

	private static string BorderStyleToXml(BorderStyle value)
	{
		switch (value)
		{
			case BorderStyle.None:
				return "none";
			case BorderStyle.Single: 
			// Single and SingleHeavy both map to single, so in the output only the width written
			// into w:sz separates them.
			case BorderStyle.SingleHeavy: 
				return "single";
			case BorderStyle.DoubleThick: 
				return "doubleThick";
			case BorderStyle.Shadowed: 
				return "shadowed";
			case BorderStyle.Dotted: 
				return "dotted";
			case BorderStyle.Dashed: 
				return "dashed";
			case BorderStyle.DashSmallGap: 
				return "dashSmallGap";
			case BorderStyle.Hairline: 
				return "hairline";
			case BorderStyle.Triple: 
				return "triple";
			case BorderStyle.Double: 
				return "double";
			case BorderStyle.DotDash:
				return "dotDash";
			case BorderStyle.DotDotDash:
				return "dotDotDash";
			case BorderStyle.ThickThinSmallGap:
				return "thickThinSmallGap";
			case BorderStyle.ThinThickSmallGap:
				return "thinThickSmallGap";
			case BorderStyle.ThinThickThinSmallGap:
				return "thinThickThinSmallGap";
			case BorderStyle.ThickThinMediumGap:
				return "thickThinMediumGap";
			case BorderStyle.ThinThickMediumGap:
				return "thinThickMediumGap";
			case BorderStyle.ThinThickThinMediumGap:
				return "thinThickThinMediumGap";
			case BorderStyle.ThickThinLargeGap:
				return "thickThinLargeGap";
			case BorderStyle.ThinThickLargeGap:
				return "thinThickLargeGap";
			case BorderStyle.ThinThickThinLargeGap:
				return "thinThickThinLargeGap";
			case BorderStyle.Wavy:
				return "wave";
			case BorderStyle.DoubleWavy:
				return "doubleWave";
			case BorderStyle.Striped:
				return "dashDotStroked";
			case BorderStyle.Emboss:
				return "threeDEmboss";
			case BorderStyle.Engrave:
				return "threeDEngrave";
			// Unlisted styles fall back to none, the same result as BorderStyle.None.
			default:
				return "none";
		}
	}

	private static string PatternToXml(RtfPatternType value)
	{
		// Half-percent shades drop their fraction, e.g. Percent12_5 gives pct12 and Percent97_5
		// gives pct97. Automatic and unmatched values give clear.
		switch (value)
		{
			case RtfPatternType.Automatic:
				return "clear";
			case RtfPatternType.Solid:
				return "solid";
			case RtfPatternType.DarkHorizontal:
				return "horzStripe";
			case RtfPatternType.DarkVertical:
				return "vertStripe";
			// Forward diagonals map to reverseDiagStripe and backward ones to diagStripe, in both
			// the dark and the thin variants.
			case RtfPatternType.DarkForwardDiagonal:
				return "reverseDiagStripe";
			case RtfPatternType.DarkBackwardDiagonal:
				return "diagStripe";
			case RtfPatternType.DarkCross:
				return "horzCross";
			case RtfPatternType.DarkDiagonalCross:
				return "diagCross";
			case RtfPatternType.Horizontal:
				return "thinHorzStripe";
			case RtfPatternType.Vertical:
				return "thinVertStripe";
			case RtfPatternType.ForwardDiagonal:
				return "thinReverseDiagStripe";
			case RtfPatternType.BackwardDiagonal:
				return "thinDiagStripe";
			case RtfPatternType.Cross:
				return "thinHorzCross";
			case RtfPatternType.DiagonalCross:
				return "thinDiagCross";
			case RtfPatternType.Percent10:
				return "pct10";
			case RtfPatternType.Percent12_5:
				return "pct12";
			case RtfPatternType.Percent15:
				return "pct15";
			case RtfPatternType.Percent17_5:
				return "pct17";
			case RtfPatternType.Percent2_5:
				return "pct2";
			case RtfPatternType.Percent20:
				return "pct20";
			case RtfPatternType.Percent22_5:
				return "pct22";
			case RtfPatternType.Percent25:
				return "pct25";
			case RtfPatternType.Percent27_5:
				return "pct27";
			case RtfPatternType.Percent30:
				return "pct30";
			case RtfPatternType.Percent32_5:
				return "pct32";
			case RtfPatternType.Percent35:
				return "pct35";
			case RtfPatternType.Percent37_5:
				return "pct37";
			case RtfPatternType.Percent40:
				return "pct40";
			case RtfPatternType.Percent42_5:
				return "pct42";
			case RtfPatternType.Percent45:
				return "pct45";
			case RtfPatternType.Percent47_5:
				return "pct47";
			case RtfPatternType.Percent5:
				return "pct5";
			case RtfPatternType.Percent50:
				return "pct50";
			case RtfPatternType.Percent52_5:
				return "pct52";
			case RtfPatternType.Percent55:
				return "pct55";
			case RtfPatternType.Percent57_5:
				return "pct57";
			case RtfPatternType.Percent60:
				return "pct60";
			case RtfPatternType.Percent62_5:
				return "pct62";
			case RtfPatternType.Percent65:
				return "pct65";
			case RtfPatternType.Percent67_5:
				return "pct67";
			case RtfPatternType.Percent7_5:
				return "pct7";
			case RtfPatternType.Percent70:
				return "pct70";
			case RtfPatternType.Percent72_5:
				return "pct72";
			case RtfPatternType.Percent75:
				return "pct75";
			case RtfPatternType.Percent77_5:
				return "pct77";
			case RtfPatternType.Percent80:
				return "pct80";
			case RtfPatternType.Percent82_5:
				return "pct82";
			case RtfPatternType.Percent85:
				return "pct85";
			case RtfPatternType.Percent87_5:
				return "pct87";
			case RtfPatternType.Percent90:
				return "pct90";
			case RtfPatternType.Percent92_5:
				return "pct92";
			case RtfPatternType.Percent95:
				return "pct95";
			case RtfPatternType.Percent97_5:
				return "pct97";
			default:
				return "clear";
		}
	}

	private static string WrapTypeToXml(WrapType2 value)
	{
		switch (value)
		{
			case WrapType2.Square:  return "square";
			case WrapType2.Through: return "through";
			case WrapType2.Tight:   return "tight";
			default:
				// Any wrap type other than the three listed is written as "default".
				return "default";
		}
	}

	private static string FillTypeToXml(FillType value)
	{
		switch (value)
		{
			case FillType.Picture: return "frame";
			case FillType.ShadeScale: return "gradient";
			case FillType.Solid: return "solid";
			case FillType.Background:
			default:
				// Other fill types use their enum name in lower case, so Background becomes
				// background.
				return value.ToString().ToLower();
		}
	}

	private static string ColorToXml(Color color, Color compareWith)
	{
		// Returns auto only when all four channels, alpha included, equal compareWith; otherwise
		// it returns the hex text from DocumentContext.ColorToHex. Black with alpha 128 is
		// therefore not auto.
		if (color.A == compareWith.A && color.B == compareWith.B && color.G == compareWith.G && color.R == compareWith.R)
			return "auto";

		return DocumentContext.ColorToHex(color);
	}

	private static string FormatFloatNoLeadingZero(float val)
	{
		// Uses the default invariant float text and drops only a leading zero: 0.25 gives ".25",
		// while -0.25 and 1.25 are returned unchanged.
		string v = val.ToString(CultureInfo.InvariantCulture);
		if (v.StartsWith("0."))
			return v.Substring(1);

		return v;
	}
	#endregion

	private static string ExtractPartName(string url)
	{
		// Paths starting with media or ending in .xml are reduced to the leading letters of their
		// last segment. Any other value is named hyperlink.
		if (url.StartsWith("media") || url.EndsWith(".xml"))
		{
			StringBuilder sb = new StringBuilder();
			foreach (char c in url)
			{		
				// A slash or backslash discards what was collected, so only the last segment
				// counts. The first digit or dot ends the scan, so media/image12.png gives image
				// and word/styles.xml gives styles. A segment that starts with a digit yields an
				// empty string.
				if (c == '/' || c == '\\')
					sb.Remove(0, sb.Length);
				else if (char.IsDigit(c) || c == '.')
					break;
				else
					sb.Append(c);
			}

			return sb.ToString();
		}

		return "hyperlink";
	}

	private static string FormatIsoDateTime(DateTime date)
	{
		// ToUniversalTime comes first because the "u" pattern formats the value as is, with a
		// space between date and time and a trailing Z. Replacing the space with T gives the ISO
		// 8601 form.
		StringBuilder sb = new StringBuilder(date.ToUniversalTime().ToString("u"));
		sb.Replace(' ', 'T');
		return sb.ToString();
	}

	private static string GetImageExtension(ImageFormat format)
	{
		// Comparisons use the format returned by Picture2.NormalizeFormat. Jpeg gives jpeg, not
		// jpg, and any format matching none of the eight listed falls back to png.
		format = Picture2.NormalizeFormat(format);

		if (format == ImageFormat.Emf)
			return "emf";
		else if (format == ImageFormat.Wmf)
			return "wmf";
		else if (format == ImageFormat.Tiff)
			return "tif";
		else if (format == ImageFormat.Icon)
			return "ico";
		else if (format == ImageFormat.Jpeg)
			return "jpeg";
		else if (format == ImageFormat.Png)
			return "png";
		else if (format == ImageFormat.Gif)
			return "gif";
		else if (format == ImageFormat.Bmp)
			return "bmp";

		return "png";
	}

	/// <summary>
	/// Bit flags: each named single member is a distinct bit and the Option members are unions of
	/// them. Option16 combines every single bit except SchemaLibrary, which only Option15 includes.
	/// </summary>
	[Flags]
	private enum BorderFlags
	{
		Office = 0x0001,
		ChartEx = 0x0004,
		Math2 = 0x0008,
		Vml = 0x0010,
		Word2 = 0x0020,
		WordGroup = 0x0040,
		WordInk = 0x0080,
		WordWne = 0x0100,
		WordShape = 0x0200,
		Canvas2 = 0x0400,
		MarkupCompatibility = 0x0800,
		SchemaLibrary = 0x1000,
		Relationships = 0x2000,
		Option14 = Relationships | MarkupCompatibility | Word2,
		Option15 = Relationships | SchemaLibrary | MarkupCompatibility | Word2 | Math2 | Office,
		Option16 = Relationships | MarkupCompatibility | Canvas2 | WordShape | WordWne | WordInk | WordGroup | Word2 | Vml | Math2 | ChartEx | Office
	}
}
