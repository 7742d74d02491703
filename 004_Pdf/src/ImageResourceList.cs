/*
 * Holds a PDF document's image items, writes their resource references and disposes them.
 */
using System.Collections.Generic;
using C1.Framework.Html;
using C1.Pdf;

internal class ImageResourceList : System.Collections.Generic.List<ImageItem>
{
  private C1PdfDocumentBase pdf;

  public ImageResourceList(C1PdfDocumentBase pdf)
  {
    this.pdf = pdf;
  }

  /// <summary>
  /// Write resources of PDF Html images.
  /// </summary>
  public void WriteReferences()
  {
    for (int i = 0; i < Count; i++)
    {
      ImageItem info = this[i];
      if (info.ObjectNumber != 0)
      {
        // Items without an object number are skipped; index 2 with object 40 gives " /I2 40 0 R".
        pdf.Write(" /I{0} {1} 0 R", IndexOf(info), info.ObjectNumber);
      }
    }
  }

  public void DisposeItems()
  {
    for (int i = 0; i < Count; i++)
    {
      this[i].Dispose();
    }
    Clear();
  }
}
