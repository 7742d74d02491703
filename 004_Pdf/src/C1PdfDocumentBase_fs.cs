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
    // The dictionary is written whenever the list has items, even if none is active, which gives
    // an empty "<<>>".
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
    // gsType ends as the object number of the last active state, or -1 when none is active.
    gsType = -1;
    System.Text.StringBuilder sb = new System.Text.StringBuilder();
    foreach (GraphicsState2 gs in this)
    {
      if (gs.IsActive) // generate reference
      {
        gsType = gs.ObjectNumber;
        // IndexOf uses the overridden Equals, so equal states resolve to the index of the first
        // equal entry.
        sb.AppendFormat("/GS{0} {1} 0 R", IndexOf(gs), gsType);
      }
    }
    return sb.ToString();
  }
}
internal class GraphicsState2
{
  // TFS 278163, $PDF-2017-09-08 #2: PdfA 3b validation failure (2/2).
  internal int ObjectNumber;
  internal bool IsActive = true;

  // blend mode values
  BlendMode c = BlendMode.a;
  // alpha value of stroke operation in percents
  float d = 0f;
  // alpha value of fill operation in percents
  float e = 0f;

  // Blend mode
  internal BlendMode BlendMode
  {
    get
    {
      return c;
    }
    set
    {
      c = value;
    }
  }

  // --- stroke alpha
  internal float StrokeOpacity
  {
    get
    {
      return d;
    }
    set
    {
      // Opacity is a transparency percentage: 0 is opaque and 100 is fully transparent.
      d = Math.Max(0f, Math.Min(100f, value));
    }
  }

  // --- fill alpha
  internal float FillOpacity
  {
    get
    {
      return e;
    }
    set
    {
      e = Math.Max(0f, Math.Min(100f, value));
    }
  }

  // is default settings ?
  internal bool IsDefault
  {
    get
    {
      if (c != BlendMode.a)
      {
        return false;
      }
      if (d != 0f)
      {
        return false;
      }
      if (e != 0f)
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
      return (ps.BlendMode == BlendMode && ps.StrokeOpacity == StrokeOpacity && ps.FillOpacity == FillOpacity);
    }
    return false;
  }

  /// <summary>
  /// Any value not listed falls back to "Normal".
  /// </summary>
  internal string BlendModeName(BlendMode mode)
  {
    switch (mode)
    {
      case BlendMode.h:
        return "ColorBurn";
      case BlendMode.g:
        return "ColorDodge";
      case BlendMode.e:
        return "Darken";
      case BlendMode.k:
        return "Difference";
      case BlendMode.l:
        return "Exclusion";
      case BlendMode.i:
        return "HardLight";
      case BlendMode.f:
        return "Lighten";
      case BlendMode.b:
        return "Multiply";
      case BlendMode.d:
        return "Overlay";
      case BlendMode.c:
        return "Screen";
      case BlendMode.j:
        return "SoftLight";
      case BlendMode.a:
      default:
        return "Normal";
    }
  }

  internal void WriteTo(C1.Pdf.C1PdfDocumentBase pdf)
  {
    // ObjectNumber is only assigned here, so BuildResourceEntries must run after WriteTo, or the
    // references point to object 0.
    ObjectNumber = pdf.BeginNewObject("Graphics state");
    pdf.BeginDictionary();
    pdf.WriteEntry("Type", "/ExtGState");
    pdf.WriteEntry("BM", string.Format("/{0}", BlendModeName(BlendMode)));
    // If the document has a conformance level, ca is always written. Otherwise it is left out when
    // only the blend mode or stroke differs from the default.
    if (IsDefault || FillOpacity != 0f ||
              pdf.ConformanceLevel != C1.Pdf.ConformanceLevel.None)
    {
      // This converts transparency to PDF alpha: FillOpacity 25 gives "0.75", with two decimals in
      // the invariant culture.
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
