using System;
using System.Drawing;

/// <summary>
/// A device context to measure and format text with, taken from a 1 x 1 bitmap's Graphics.
/// </summary>
internal class ReferenceDC : IDisposable
{
  private Bitmap bitmap;
  private Graphics graphics;
  private IntPtr hdc;

  /// <summary>
  /// With <paramref name="create"/> the DC is taken at once, else on the first use of <see cref="Hdc"/>.
  /// </summary>
  internal ReferenceDC(bool create)
  {
    if (create)
    {
      Open();
    }
  }

  internal IntPtr Hdc
  {
    get
    {
      if (hdc == IntPtr.Zero)
      {
        Open();
      }
      return hdc;
    }
  }

  private void Open()
  {
    bitmap = new Bitmap(1, 1);
    graphics = Graphics.FromImage(bitmap);
    hdc = graphics.GetHdc();
  }

  public void Dispose()
  {
    if (hdc != IntPtr.Zero)
    {
      graphics.ReleaseHdc(hdc);
      hdc = IntPtr.Zero;
    }
    if (graphics != null)
    {
      graphics.Dispose();
      bitmap.Dispose();
      graphics = null;
    }
  }
}
