using System;
using C1.Framework;
using C1.Framework.Html;
using System.Drawing;
using System.Drawing.Imaging;

/// <summary>
/// Represents a wrapper for creating PDF Html images.
/// </summary>
internal class HtmlTextRenderer
{
  private string text;
  private Font font;
  private Brush brush;
  private float fontSize;
  private HtmlElement el;

  /// <summary>
  /// Initializes the underlying HtmlElement according to the specified parameters.
  /// </summary>
  /// <param name="html">The string that contains Html text to be displayed.</param>
  /// <param name="font">The default font.</param>
  /// <param name="brush">The default brush.</param>
  /// <param name="size">The default font size.</param>
  public void SetContent(string html, System.Drawing.Font font, System.Drawing.Brush brush, float size)
  {
    // Font and brush are compared by reference, so an equal but new Font forces a new layout. A
    // null brush alone never triggers a rebuild.
    if (el == null || html != text || font != this.font || size != fontSize || (brush != null && (brush != this.brush)))
    {
      text = html;
      this.brush = brush;
      this.font = font;
      this.fontSize = size;
      // This converts points to pixels at 96 DPI, rounded: 12 pt gives 16 px. A size of 0 or less
      // passes -1.
      int heightPixel = size > 0 ? (int)((size * 96 / 72) + 0.5) : -1;
      var style = this.CreateDefaultStyle(font, brush);
      // create element
      el = new HtmlElement(style, html, false, heightPixel);
      el.GeneratePdfTags = true;
      // calculate actual size
      using (Bitmap bmp = new Bitmap(5, 5))
      {
        using (Graphics g = Graphics.FromImage(bmp))
        {
          // Layout only needs a Graphics to measure with, so a throwaway 5x5 bitmap is enough.
          el.Layout(g);
        }
      }
    }
  }

  /// <summary>
  /// Gets the image width (in pt).
  /// </summary>
  public float Width
  {
    get
    {
      return el.Width;
    }
  }
  /// <summary>
  /// Gets the image height (in pt).
  /// </summary>
  public float Height
  {
    get
    {
      return el.Height;
    }
  }

  /// <summary>
  /// Creates an image with a part of the underlying HtmlElement.
  /// </summary>
  /// <param name="part">The part of the underlying Html element to be displayed.</param>
  /// <param name="start">The starting line (measured in px).</param>
  /// <param name="nextStart">The line to start with (measured in px).</param>
  /// <returns>Image.</returns>
  public Image RenderMetafile(RectangleF part, int start, out int nextStart)
  {
    // actual image size
    Size sizePixel = new Size((int)((part.Width * 96 / 72) + 0.5), (int)((part.Height * 96 / 72) + 0.5));
    // create image to draw in
    Metafile image = null;
    // This frame starts at the uncut height and shrinks to the break together with the render rectangle.
    Rectangle rectImage = new Rectangle(0, 0, sizePixel.Width, sizePixel.Height);
    using (Bitmap tempBitmap = new Bitmap(5, 5))
    {
      using (Graphics tempGraphics = Graphics.FromImage(tempBitmap))
      {
        // calculate cut off position
        nextStart = start + sizePixel.Height;
        int cut = FindBreakPosition(el, start + sizePixel.Height);
        // If the break equals start, a leaf taller than the page begins there, so the full height
        // is kept to make progress.
        if (cut > start)
        {
          nextStart = cut;
          sizePixel.Height = nextStart - start;
          rectImage.Height = sizePixel.Height;
        }

        IntPtr hdc = tempGraphics.GetHdc();
        image = new Metafile(hdc, rectImage, MetafileFrameUnit.Pixel, EmfType.EmfOnly);
        using (Graphics g = Graphics.FromImage(image))
        {
          // Content is drawn shifted up by start, so the line at start lands at y = 0. The clip
          // keeps later lines out of the frame.
          g.IntersectClip(rectImage);
          // actual rectangle (with scrolling)
          Rectangle rect = new Rectangle(0, -start, sizePixel.Width, sizePixel.Height + start);
          // render html
          el.Render(g, rect);
        }
        // The HDC is released only after the metafile's Graphics is disposed.
        tempGraphics.ReleaseHdc(hdc);
      }
    }
    return image;
  }

  // get better position to cut off html image
  private int FindBreakPosition(C1.Framework.Element el, int nextStart)
  {
    if (el != null)
    {
      if (el.HasChildren)
      {
        foreach (Element e in (System.Collections.ArrayList)el.Children)
        {
          nextStart = Math.Min(nextStart, FindBreakPosition(e, nextStart));
        }
      }
      else // add only leaves
      {
        Rectangle r = el.GetBounds(null);
        // Only leaves that straddle the line count. A leaf ending exactly on the line is not
        // split. With leaves at 90-110 and 95-120 and a line at 100, the result is 90.
        if (r.Top < nextStart && r.Bottom > nextStart)
        {
          nextStart = Math.Min(nextStart, r.Top);
        }
      }
    }
    return nextStart;
  }

  /// <summary>
  /// Creates the style with the default font and brush.
  /// </summary>
  private Style CreateDefaultStyle(Font font, Brush brush)
  {
    return new Style()
    {
      Font = font,
      ForeBrush = brush,
    };
  }
}
