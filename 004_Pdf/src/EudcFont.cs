using System;
using System.Drawing;
using C1.Util;
using C1.Util.Win;

internal class EudcFont : FontBase
{

  internal EudcFont(Font font, string name)
    : base(string.Empty, false, null)
  {
    // The outline text metrics are sizeof() == 212 bytes on x64.
    GdiFont = font;
    FontName = BuildFontName();
    OutlineMetrics.otmSize = 212;
    using (Bitmap bmp = new Bitmap(1, 1))
    {
      using (Graphics gfx = Graphics.FromImage(bmp))
      {
        // At 96 DPI this is 72000/96 = 750 pt, so the em is 1000 pixels and GDI widths come back
        // in the 1000-units-per-em space that PDF glyph widths use.
        float sizeGdi = 72 * 1000 / gfx.DpiX;
        Font fontGdi = new Font(font.Name, sizeGdi, font.Style, GraphicsUnit.Point, font.GdiCharSet, font.GdiVerticalFont);
        // When GDI+ substitutes another family for the scaled font, a clone of the original font
        // is measured instead, at the original size.
        if (font.Name != fontGdi.Name)
        {
          fontGdi = (Font)font.Clone();
        }

        IntPtr hdc = gfx.GetHdc();
        IntPtr hfont = FontBase.CreateHfont(fontGdi);
        IntPtr oldFont = Win32.SelectObject(hdc, hfont);

        // Get metrics
        if (Win32.GetOutlineTextMetrics(hdc, 212, ref OutlineMetrics) != 0)
        {
          Win32.TEXTMETRIC tm = OutlineMetrics.otmTextMetrics;
          // Widths cover only single-byte codes, so a range of 32..0xFFFF shrinks to 32..255 and
          // gives 224 entries.
          tm.tmLastChar = (char)Math.Min(255, tm.tmLastChar);

          int[] charWidths = new int[tm.tmLastChar - tm.tmFirstChar + 1];
          if (Environment.OSVersion.Platform >= PlatformID.Win32NT)
          {
            Win32.GetCharWidth32(hdc, tm.tmFirstChar, tm.tmLastChar, charWidths);
          }
          else
          {
            // Get glyph widths one character at a time
            Size size = Size.Empty;
            for (int i = 0; i < charWidths.Length; i++)
            {
              string ch = ((char)(tm.tmFirstChar + i)).ToString();
              Win32.GetTextExtentPoint32(hdc, ch, 1, ref size);
              charWidths[i] = size.Width;
            }
          }

          SetWidths(charWidths);
        }

        // Attempt to embed raw wrapper
        if (OutlineMetrics.otmfsType != 2 &&
            (OutlineMetrics.otmfsType & (1 << 9)) == 0)
        {
          // EmbedRequested is set even when the subset is then dropped as invalid or not embeddable.
          RawFont = RawFontSubSet.GetFontSubSet(name);
          EmbedRequested = true;
          if (RawFont.IsInvalid || !RawFont.CanEmbed)
          {
            RawFont = null;
          }
        }

        // The old font goes back into the DC before hfont is deleted, because a font still
        // selected into a DC must not be deleted.
        Win32.SelectObject(hdc, oldFont);
        gfx.ReleaseHdc(hdc);
        fontGdi.Dispose();
        Win32.DeleteObject(hfont);

      }
    }
  }

  // per PDF Reference Guide / 9.6.4
  // Instead of using the Name portion of the concrete field in 9.6.3, user Family name.

  internal override string BuildFontName()
  {
    var buf = new System.Text.StringBuilder("/");
    buf.Append(FontBase.ToPdfName(GdiFont.Name));
    buf.Append("-EUDC");
    if (GdiFont.Bold && GdiFont.Italic)
    {
      buf.Append(",BoldItalic");
    }
    else if (GdiFont.Bold)
    {
      buf.Append(",Bold");
    }
    else if (GdiFont.Italic)
    {
      buf.Append(",Italic");
    }
    return buf.ToString();
  }

}
