/*
 * Collects the extended graphics states (blend mode plus stroke and fill transparency) of a PDF
 * document and writes them out. Each GraphicsState2 writes itself as an /ExtGState object through
 * WriteTo, which records its object number. The list then writes a resource dictionary that names
 * each active state /GS plus its index and points to that number. Opacities are kept as
 * transparency percents until written.
 */
using System;

internal class GraphicsStateList : System.Collections.ObjectModel.Collection<GraphicsState2>
{
  internal C1.Pdf.C1PdfDocumentBase Document;

  internal GraphicsStateList(C1.Pdf.C1PdfDocumentBase pdf)
  {
    Document = pdf;
  }

  internal void WriteResources()
  {
    // An empty list writes nothing, so no /ExtGState key appears.
    if (Count > 0)
    {
      Document.Write("/ExtGState <<");
      int gsType;
      Document.Write(BuildResourceEntries(out gsType));
      Document.Write(">>\r\n");
    }
  }

  internal string BuildResourceEntries(out int gsType)
  {
    // After the loop, gsType holds the object number of the last active state, or stays -1 when
    // none is active.
    gsType = -1;
    System.Text.StringBuilder sb = new System.Text.StringBuilder();
    foreach (GraphicsState2 gs in this)
    {
      if (gs.IsActive) // generate reference
      {
        gsType = gs.ObjectNumber;
        // IndexOf compares by value through Equals, so the index comes from the first equal state;
        // index 0 with ObjectNumber 12 gives "/GS0 12 0 R".
        sb.AppendFormat("/GS{0} {1} 0 R", IndexOf(gs), gsType);
      }
    }
    return sb.ToString();
  }
}
internal class GraphicsState2
{
  internal int ObjectNumber;
  internal bool IsActive = true;

  // blend mode values
  BlendMode blendMode = BlendMode.Normal;
  // alpha value of stroke operation in percents
  float strokeOpacity = 0f;
  // alpha value of fill operation in percents
  float fillOpacity = 0f;

  // Blend mode
  internal BlendMode BlendMode
  {
    get
    {
      return blendMode;
    }
    set
    {
      blendMode = value;
    }
  }

  // --- stroke alpha
  internal float StrokeOpacity
  {
    get
    {
      return strokeOpacity;
    }
    set
    {
      // Clamps to 0..100, so 150 becomes 100 and -5 becomes 0; 0 means fully opaque.
      strokeOpacity = Math.Max(0f, Math.Min(100f, value));
    }
  }

  // --- fill alpha
  internal float FillOpacity
  {
    get
    {
      return fillOpacity;
    }
    set
    {
      fillOpacity = Math.Max(0f, Math.Min(100f, value));
    }
  }

  // is default settings ?
  internal bool IsDefault
  {
    get
    {
      // Normal blend with both transparencies at 0 counts as default.
      if (blendMode != BlendMode.Normal)
      {
        return false;
      }
      if (strokeOpacity != 0f)
      {
        return false;
      }
      if (fillOpacity != 0f)
      {
        return false;
      }
      return true;
    }
  }

  public override int GetHashCode()
  {
    return base.GetHashCode() + (int)BlendMode + (int)(100 * StrokeOpacity) + (int)(100 * FillOpacity);
  }

  public override bool Equals(object obj)
  {
    if (obj is GraphicsState2)
    {
      GraphicsState2 ps = (GraphicsState2)obj;
      // Compares only the three settings, not ObjectNumber or IsActive.
      return (ps.BlendMode == BlendMode && ps.StrokeOpacity == StrokeOpacity && ps.FillOpacity == FillOpacity);
    }
    return false;
  }

  internal string BlendModeName(BlendMode mode)
  {
    switch (mode)
    {
      case BlendMode.ColorBurn:
        return "ColorBurn";
      case BlendMode.ColorDodge:
        return "ColorDodge";
      case BlendMode.Darken:
        return "Darken";
      case BlendMode.Difference:
        return "Difference";
      case BlendMode.Exclusion:
        return "Exclusion";
      case BlendMode.HardLight:
        return "HardLight";
      case BlendMode.Lighten:
        return "Lighten";
      case BlendMode.Multiply:
        return "Multiply";
      case BlendMode.Overlay:
        return "Overlay";
      case BlendMode.Screen:
        return "Screen";
      case BlendMode.SoftLight:
        return "SoftLight";
      case BlendMode.Normal:
      default:
        return "Normal";
    }
  }

  internal void WriteTo(C1.Pdf.C1PdfDocumentBase pdf)
  {
    // BuildResourceEntries references this number, so WriteTo has to run before the entries are
    // built.
    ObjectNumber = pdf.BeginNewObject("Graphics state");
    pdf.BeginDictionary();
    pdf.WriteEntry("Type", "/ExtGState");
    pdf.WriteEntry("BM", string.Format("/{0}", BlendModeName(BlendMode)));
    // A Multiply state with zero fill transparency and no conformance level gets no ca entry.
    if (IsDefault || FillOpacity != 0f ||
              pdf.ConformanceLevel != C1.Pdf.ConformanceLevel.None)
    {
      // 25 percent transparency gives (100 - 25) / 100 = 0.75, written as "0.75" in invariant
      // culture.
      pdf.WriteEntry("ca", ((100f - FillOpacity) / 100f).ToString("F", System.Globalization.CultureInfo.InvariantCulture));
    }
    if (IsDefault || StrokeOpacity != 0f ||
              pdf.ConformanceLevel != C1.Pdf.ConformanceLevel.None)
    {
      pdf.WriteEntry("CA", ((100f - StrokeOpacity) / 100f).ToString("F", System.Globalization.CultureInfo.InvariantCulture));
    }
    pdf.EndDictionary();
    pdf.EndObject();
  }
}
