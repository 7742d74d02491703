using System;
using System.Drawing;
using System.Text;
using C1.Pdf;
using C1.Util;
using C1.Util.Win;

/// <summary>
/// A font of the PDF writer: one of the 14 standard PDF fonts (metrics from <see cref="Handle"/>), or a font
/// whose widths and metrics were read from GDI (<see cref="EudcFont"/>).
/// </summary>
internal class FontBase
{
  // top of the glyphs and distance between lines, as parts of the font size
  internal const float AscentRatio = 0.8f;
  internal const float LineSpacingRatio = 1.2f;

  // the GDI font
  internal Font GdiFont;
  // the PDF font name, with its leading slash
  internal string FontName;
  // outline text metrics read from GDI
  internal Win32.OUTLINETEXTMETRIC OutlineMetrics;
  // the raw font data to embed, and whether it was asked for
  internal RawFontSubSet RawFont;
  internal bool EmbedRequested;

  internal string ResourceName;
  internal int ObjectNumber;

  private Handle table;
  private bool symbolic;
  private int firstChar;
  private int[] widths;

  internal FontBase(string name, bool symbolic, Handle table)
  {
    this.symbolic = symbolic;
    this.table = table;
    FontName = string.IsNullOrEmpty(name) ? string.Empty : "/" + ToPdfName(name);
  }

  internal virtual string BuildFontName()
  {
    return FontName;
  }

  // sets the glyph widths (1000 units per em) of the characters from the first char of OutlineMetrics on
  internal void SetWidths(int[] charWidths)
  {
    firstChar = OutlineMetrics.otmTextMetrics.tmFirstChar;
    widths = charWidths;
  }

  // a GDI font handle for the font; the caller deletes it
  internal static IntPtr CreateHfont(Font font)
  {
    return font.ToHfont();
  }

  // a PDF name from a family name: no spaces, other delimiters as #xx
  internal static string ToPdfName(string name)
  {
    var sb = new StringBuilder();
    foreach (char ch in name)
    {
      if (ch == ' ')
        continue;
      if (ch < 33 || ch > 126 || "()<>[]{}/%#".IndexOf(ch) >= 0)
        sb.AppendFormat("#{0:X2}", (int)ch & 0xFF);
      else
        sb.Append(ch);
    }
    return sb.ToString();
  }

  /// <summary>
  /// The standard PDF font nearest to a GDI font: fixed pitch families go to Courier, serif ones to Times,
  /// Symbol and Wingdings/Dingbats to their own, the rest to Helvetica; bold and italic pick the face.
  /// </summary>
  internal static string StandardName(Font font)
  {
    string family = font.FontFamily.Name.ToLowerInvariant();
    if (family.Contains("symbol"))
      return "Symbol";
    if (family.Contains("dingbat") || family.Contains("wingding"))
      return "ZapfDingbats";
    string style = font.Bold ? (font.Italic ? "BoldOblique" : "Bold") : (font.Italic ? "Oblique" : null);
    if (family.Contains("courier") || family.Contains("mono") || family.Contains("consol"))
      return style == null ? "Courier" : "Courier-" + style;
    if (family.Contains("times") || family.Contains("serif") && !family.Contains("sans") || family.Contains("roman") || family.Contains("georgia"))
    {
      if (style == null)
        return "Times-Roman";
      return "Times-" + style.Replace("Oblique", "Italic");
    }
    return style == null ? "Helvetica" : "Helvetica-" + style;
  }

  /// <summary>
  /// The character codes of the text in the font's encoding; characters the font lacks become '?'.
  /// </summary>
  internal string Encode(string text)
  {
    var sb = new StringBuilder(text.Length);
    foreach (char ch in text)
    {
      if (table != null)
      {
        Handle.Member m = table.FindMember(ch.ToString()) ?? table.FindMember("?");
        sb.Append(m != null ? (char)m.Code : ' ');
      }
      else
      {
        sb.Append(ch < 256 ? ch : '?');
      }
    }
    return sb.ToString();
  }

  /// <summary>
  /// The width of the text in points at the given size.
  /// </summary>
  internal float Measure(string text, float size)
  {
    int total = 0;
    foreach (char ch in text)
    {
      if (table != null)
      {
        Handle.Member m = table.FindMember(ch.ToString()) ?? table.FindMember("?");
        total += m != null ? m.Width : 0;
      }
      else if (widths != null && ch >= firstChar && ch - firstChar < widths.Length)
      {
        total += widths[ch - firstChar];
      }
    }
    return total * size / 1000f;
  }

  /// <summary>
  /// Writes the font dictionary of a standard font.
  /// </summary>
  internal void WriteTo(C1PdfDocumentBase pdf)
  {
    ObjectNumber = pdf.BeginNewObject("Font");
    pdf.BeginDictionary();
    pdf.WriteEntry("Type", "/Font");
    pdf.WriteEntry("Subtype", "/Type1");
    pdf.WriteEntry("BaseFont", BuildFontName());
    if (!symbolic)
      pdf.WriteEntry("Encoding", "/WinAnsiEncoding");
    pdf.EndDictionary();
    pdf.EndObject();
  }
}
