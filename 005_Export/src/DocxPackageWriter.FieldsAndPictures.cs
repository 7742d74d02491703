/*
 * Writes parts of a WordprocessingML body through an XmlWriter: block-level content controls,
 * complex fields split into begin, instruction, separator, result and end runs, VML pictures, and
 * DrawingML custom geometry. WriteContentControl and WriteFieldRuns both build their runs with
 * WriteRunElement, which reads the current font and culture from this.context. WritePicture
 * registers the image, numbers its shape with the shared nextId counter and finds the image
 * relationship as a position in hyperlinkTargets for currentPartName. WriteRectGeometry and
 * WritePolygonGeometry turn shape sizes into point and segment arrays, and WriteCustomGeometry
 * walks those arrays to write guides, connection sites and a path.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Text;
using System.Xml;

internal partial class DocxPackageWriter
{
  /// <summary>
  /// Emits a w:sdt block: sdtPr with run properties, an optional id and a docPartObj, then
  /// sdtEndPr, then sdtContent filled by WriteContent. Each WriteEndElement closes the innermost
  /// open element, so the nesting depends on the exact order of these calls.
  /// </summary>
  private void WriteContentControl(XmlWriter writer, SectionBreak block)
  {
    writer.WriteStartElement("sdt", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    writer.WriteStartElement("sdtPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    this.WriteRunProperties(writer, block.RunProperties, null, false, false, true);
    // An Id of 0 means no w:id element is written at all.
    if (block.Id != 0)
    {
      writer.WriteStartElement("id", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
      writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", block.Id.ToString());
      writer.WriteEndElement();
    }
    writer.WriteStartElement("docPartObj", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    writer.WriteStartElement("docPartGallery", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    // docPartGallery and docPartUnique are always written; only their w:val attribute is left off
    // when the string is null or empty.
    if (!string.IsNullOrEmpty(block.DocPartGallery))
      writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", block.DocPartGallery);
    writer.WriteEndElement();
    writer.WriteStartElement("docPartUnique", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    if (!string.IsNullOrEmpty(block.DocPartUnique))
      writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", block.DocPartUnique);
    writer.WriteEndElement();
    // These two calls close docPartObj and then sdtPr.
    writer.WriteEndElement();
    writer.WriteEndElement();
    writer.WriteStartElement("sdtEndPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    // Uses EndRunProperties and differs from the sdtPr call only in its last flag.
    this.WriteRunProperties(writer, block.EndRunProperties, null, false, false, false);
    writer.WriteEndElement();
    TocField toc = block.Toc;
    writer.WriteStartElement("sdtContent", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    this.WriteContent(writer, block, false);
    // When the block has a TOC field, one extra paragraph holding only that field's End character
    // is added inside sdtContent, after everything WriteContent wrote.
    if (toc != null)
    {
      writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
      this.WriteRunElement(writer, toc, FieldCharKind.End);
      writer.WriteEndElement();
    }
    // Closes sdtContent and then sdt.
    writer.WriteEndElement();
    writer.WriteEndElement();
  }

  /// <summary>
  /// Writes one w:r for a single piece of a complex field, chosen by kind: a begin, separate or end
  /// fldChar, the instruction text, or the result text. Every run gets an rPr with the same font
  /// choice, so all pieces of one field are formatted alike.
  /// </summary>
  private void WriteRunElement(XmlWriter writer, FieldWithCode field, FieldCharKind kind)
  {
    writer.WriteStartElement("r", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    writer.WriteStartElement("rPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    // The context's current font is used unless the field sits in a paragraph, in which case that
    // paragraph's font is used.
    Font font = this.context.CurrentFontValue;
    if (field.ContainingRow != null)
      font = field.ContainingRow.Font;
    this.WriteFontProperties(writer, font, null, false, false, false);
    // Cultures are compared by reference, so a different CultureInfo instance with the same name
    // still produces w:lang; a blank culture name never does.
    if (!object.ReferenceEquals((object) field.Culture, (object) this.context.Culture) && !string.IsNullOrWhiteSpace(field.Culture.Name))
    {
      writer.WriteStartElement("lang", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
      writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", field.Culture.Name);
      writer.WriteEndElement();
    }
    writer.WriteEndElement();
    switch (kind)
    {
      case FieldCharKind.Begin:
        writer.WriteStartElement("fldChar", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "fldCharType", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "begin");
        writer.WriteEndElement();
        break;
      case FieldCharKind.Separate:
        writer.WriteStartElement("fldChar", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "fldCharType", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "separate");
        writer.WriteEndElement();
        break;
      case FieldCharKind.End:
        writer.WriteStartElement("fldChar", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "fldCharType", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "end");
        writer.WriteEndElement();
        break;
      case FieldCharKind.Instruction:
        writer.WriteStartElement("instrText", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // xml:space=preserve keeps leading and trailing spaces of the field code from being
        // dropped when the document is read.
        writer.WriteAttributeString("xml", "space", (string) null, "preserve");
        writer.WriteValue(field.FieldCode);
        writer.WriteEndElement();
        break;
      case FieldCharKind.Text:
        writer.WriteStartElement("t", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // WriteFieldRuns asks for Text only when Data is non-null, so ToString is not called on
        // null from that path.
        writer.WriteValue(field.Data.ToString());
        writer.WriteEndElement();
        break;
    }
    writer.WriteEndElement();
  }

  /// <summary>
  /// Writes a whole complex field as a sequence of runs, inside a new w:p when the field has no
  /// containing paragraph. A non-paragraph field with Data gives begin, instruction, separate, text
  /// and end; with Data null it gives begin, instruction and end with no result.
  /// </summary>
  private void WriteFieldRuns(XmlWriter writer, FieldWithCode field)
  {
    Paragraph2 paragraph = field.ContainingRow;
    if (paragraph == null)
      writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    // Paragraph fields stop after the separator and are left open: this method writes no End run
    // for them.
    bool isParagraphField = field is ParagraphFieldBase;
    this.WriteRunElement(writer, field, FieldCharKind.Begin);
    this.WriteRunElement(writer, field, FieldCharKind.Instruction);
    if (isParagraphField)
      this.WriteRunElement(writer, field, FieldCharKind.Separate);
    else if (field.Data != null)
    {
      this.WriteRunElement(writer, field, FieldCharKind.Separate);
      this.WriteRunElement(writer, field, FieldCharKind.Text);
    }
    if (!isParagraphField)
      this.WriteRunElement(writer, field, FieldCharKind.End);
    // Only the paragraph opened above is closed here; a field inside an existing paragraph leaves
    // that paragraph for its caller to close.
    if (paragraph != null)
      return;
    writer.WriteEndElement();
  }

  /// <summary>
  /// Writes a picture as a run holding a VML w:pict: an optional shapetype, then a shape whose
  /// style sets size, position and wrapping and whose imagedata points to the registered image.
  /// element may be null; when present it supplies the wrap mode and the z-index.
  /// </summary>
  private void WritePicture(XmlWriter writer, Picture2 picture, Element2 element)
  {
    bool paragraphOpened = false;
    RtfCell cell = ((RtfNode) picture).ContainingCell;
    Paragraph2 paragraph = ((RtfNode) picture).ContainingRow;
    // A picture outside any paragraph but with its own alignment gets a temporary Paragraph2
    // carrying that alignment, whose properties open a new w:p. Because paragraph is then
    // non-null, such a picture no longer counts as standing outside a paragraph in the shapetype
    // test below.
    if (paragraph == null && picture.Alignment != Alignment.Default2)
    {
      paragraph = new Paragraph2();
      paragraph.Alignment = picture.Alignment;
      writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
      this.WriteParagraphProperties(writer, paragraph, null, true, false);
      paragraphOpened = true;
    }
    // w:pict is run content, so the picture goes in a run of its own.
    writer.WriteStartElement("r", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    writer.WriteStartElement("pict", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
    Image image = picture.Image;
    ImageFormat rawFormat = image.RawFormat;
    // RegisterImage returns the key that is later looked up in hyperlinkTargets to build the
    // relationship id.
    string imageKey = this.RegisterImage(image, rawFormat);
    ShapeKind shapeKind = ShapeKind.PictureFrame;
    int coordWidth = 21600;
    int coordHeight = 21600;
    // The shapetype is defined only for a picture outside both paragraph and cell, one with an
    // element, or one scaled on either axis; in every other case the shape below still refers to
    // the same type id without defining it here.
    if (paragraph == null && cell == null || element != null || picture.ScaleX != 100 || picture.ScaleY != 100)
    {
      writer.WriteStartElement("shapetype", "urn:schemas-microsoft-com:vml");
      // The shapetype id is built from shapeKind's integer value, and the shape's type attribute
      // below must use the same value behind a #.
      writer.WriteAttributeString("id", "_x0000_t" + ((int) shapeKind).ToString());
      writer.WriteAttributeString("coordsize", coordWidth.ToString() + "," + coordHeight.ToString());
      writer.WriteAttributeString("o", "spt", "urn:schemas-microsoft-com:office:office", ((int) shapeKind).ToString());
      writer.WriteAttributeString("o", "preferrelative", "urn:schemas-microsoft-com:office:office", "t");
      writer.WriteAttributeString("path", "m@4@5l@4@11@9@11@9@5xe");
      writer.WriteAttributeString("filled", ((RtfShading) picture).HasShading ? "t" : "f");
      writer.WriteAttributeString("stroked", "f");
      writer.WriteStartElement("stroke", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("joinstyle", "miter");
      writer.WriteEndElement();
      // Each f element is referenced by its position as @n, both by later formulas and by the path
      // attribute above, so reordering or dropping one shifts every later reference.
      writer.WriteStartElement("formulas", "urn:schemas-microsoft-com:vml");
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", "if lineDrawn pixelLineWidth 0");
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", "sum @0 1 0");
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", "sum 0 0 @1");
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", "prod @2 1 2");
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", string.Format("prod @3 {0} pixelWidth", (object) coordWidth));
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", string.Format("prod @3 {0} pixelHeight", (object) coordHeight));
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", "sum @0 0 1");
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", "prod @6 1 2");
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", string.Format("prod @7 {0} pixelWidth", (object) coordWidth));
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", string.Format("sum @8 {0} 0", (object) coordWidth));
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", string.Format("prod @7 {0} pixelHeight", (object) coordHeight));
      writer.WriteEndElement();
      writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("eqn", string.Format("sum @10 {0} 0", (object) coordHeight));
      writer.WriteEndElement();
      writer.WriteEndElement();
      writer.WriteStartElement("path", "urn:schemas-microsoft-com:vml");
      writer.WriteAttributeString("o", "extrusionok", "urn:schemas-microsoft-com:office:office", "f");
      writer.WriteAttributeString("gradientshapeok", "t");
      writer.WriteAttributeString("o", "connecttype", "urn:schemas-microsoft-com:office:office", "rect");
      writer.WriteEndElement();
      writer.WriteStartElement("lock", "urn:schemas-microsoft-com:office:office");
      writer.WriteAttributeString("v", "ext", "urn:schemas-microsoft-com:vml", "edit");
      writer.WriteAttributeString("aspectratio", "t");
      writer.WriteEndElement();
      writer.WriteEndElement();
    }
    // Size is scaled by percent and rounded; for example Width 200 with ScaleX 50 gives 200 * 50 /
    // 100 = 100, written as width:100pt.
    int width = (int) Math.Round((double) (picture.Width * picture.ScaleX / 100f));
    int height = (int) Math.Round((double) (picture.Height * picture.ScaleY / 100f));
    writer.WriteStartElement("shape", "urn:schemas-microsoft-com:vml");
    // Shape ids come from the shared nextId counter, which is advanced only after this shape's
    // attributes are written.
    writer.WriteAttributeString("id", string.Format("_x0000_s{0}", (object) this.nextId));
    writer.WriteAttributeString("type", "#_x0000_t" + ((int) shapeKind).ToString());
    StringBuilder style = new StringBuilder();
    // Only a floating picture, one with an element whose wrap is not Inline, gets absolute
    // positioning with fixed small margins.
    if (element != null && element.Fill != WrapType2.Inline)
      style.Append("position:absolute;left:0;text-align:left;margin-left:-.3pt;margin-top:.3pt;");
    style.AppendFormat("width:{0}pt;height:{1}pt;", (object) width, (object) height);
    // The z-index is taken from the integer value of element.DashStyle.
    if (element != null)
      style.AppendFormat("z-index:{0};", (object) (long) (int) element.DashStyle);
    style.Append("mso-position-horizontal:absolute;mso-position-horizontal-relative:text;mso-position-vertical:absolute;mso-position-vertical-relative:text");
    writer.WriteAttributeString("style", style.ToString());
    // These wrap attributes must be written before any child element, because XmlWriter cannot add
    // attributes to an element once its content has started; the None case writes a fill child,
    // which ends the attribute phase.
    if (element != null)
    {
      switch (element.Fill)
      {
        case WrapType2.Square:
          writer.WriteAttributeString("o", "allowoverlap", "urn:schemas-microsoft-com:office:office", "f");
          break;
        case WrapType2.Tight:
          // With coordWidth and coordHeight both 21600 this yields -35 0 -35 21558 21600 21558
          // 21600 0 -35 0.
          writer.WriteAttributeString("wrapcoords", string.Format("-{0} 0 -{0} {1} {2} {1} {3} 0 -{0} 0", (object) 35, (object) (coordWidth - 42), (object) coordWidth, (object) coordHeight));
          writer.WriteAttributeString("o", "allowoverlap", "urn:schemas-microsoft-com:office:office", "f");
          break;
        case WrapType2.None:
          writer.WriteStartElement("fill", "urn:schemas-microsoft-com:vml");
          writer.WriteAttributeString("opacity", "1");
          writer.WriteAttributeString("o", "opacity2", "urn:schemas-microsoft-com:office:office", "1");
          writer.WriteAttributeString("recolor", "f");
          writer.WriteAttributeString("rotate", "f");
          writer.WriteEndElement();
          break;
      }
    }
    ++this.nextId;
    // Relationship ids count from 1 over the keys registered for the current part, so the first
    // key gives rId1; a key not in the list gives IndexOf -1 and so rId0.
    int relationshipIndex = 1 + this.hyperlinkTargets[this.currentPartName].IndexOf(imageKey);
    writer.WriteStartElement("imagedata", "urn:schemas-microsoft-com:vml");
    writer.WriteAttributeString("r", "id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", string.Format("rId{0}", (object) relationshipIndex));
    writer.WriteAttributeString("o", "title", "urn:schemas-microsoft-com:office:office", picture.Description);
    writer.WriteEndElement();
    if (element != null)
    {
      WrapType2 wrap = element.Fill;
      // Only Square and Tight get an office:word wrap child; None and Inline rely on the style and
      // fill written above.
      if (wrap == WrapType2.Square || wrap == WrapType2.Tight)
      {
        writer.WriteStartElement("wrap", "urn:schemas-microsoft-com:office:word");
        writer.WriteAttributeString("type", WrapTypeToXml(element.Fill));
        writer.WriteEndElement();
      }
    }
    // Closes the shape and then pict.
    writer.WriteEndElement();
    writer.WriteEndElement();
    // WriteEndElement closes the innermost open element, so when a paragraph was opened this call
    // ends the run and the last call ends the paragraph; otherwise the last call ends the run
    // alone.
    if (paragraphOpened)
      writer.WriteEndElement();
    writer.WriteEndElement();
  }

  /// <summary>
  /// Turns a drawing's box into four corners, rounded and then scaled by 20, with a segment list
  /// that WriteCustomGeometry reads as moveTo, two one-point lines and a close that takes the
  /// fourth corner. Negative Left or Top are clamped to 0 before scaling, Width and Height are not;
  /// for example Left 10.4, Top -3, Width 50 give corners at x 200 and 1200 and y from 0.
  /// </summary>
  private void WriteRectGeometry(XmlWriter writer, DrawingNode drawing)
  {
    int left = 20 * (int) Math.Max(0.0, Math.Round((double) drawing.Left));
    int top = 20 * (int) Math.Max(0.0, Math.Round((double) drawing.Top));
    int width = 20 * (int) Math.Round((double) drawing.Width);
    int height = 20 * (int) Math.Round((double) drawing.Height);
    int[,] points = new int[4, 2]
    {
      {
        left,
        top
      },
      {
        left,
        top + height
      },
      {
        left + width,
        top + height
      },
      {
        left + width,
        top
      }
    };
    int[] segments = new int[8]
    {
      16384,
      44032,
      1,
      44032,
      1,
      44032,
      24577,
      32768
    };
    // Width and height are passed as 0, so WriteCustomGeometry sizes the path from the points
    // alone.
    this.WriteCustomGeometry(writer, points, segments, 0, 0);
  }

  /// <summary>
  /// Uses the shape's own vertices and segment info when it has them; when both are null it builds
  /// a closed rectangle of five points from (0,0) to the scaled size, the fifth repeating the
  /// first. If only one of them is null, WriteCustomGeometry writes nothing.
  /// </summary>
  private void WritePolygonGeometry(XmlWriter writer, WordShape shape)
  {
    int[,] points = shape.Vertices;
    int[] segments = shape.SegmentInfo;
    int width = 20 * (int) Math.Round((double) shape.Width);
    int height = 20 * (int) Math.Round((double) shape.Height);
    if (points == null && segments == null)
    {
      int left = 0;
      int top = 0;
      int right = width;
      int bottom = height;
      points = new int[5, 2]
      {
        {
          left,
          top
        },
        {
          left,
          bottom
        },
        {
          right,
          bottom
        },
        {
          right,
          top
        },
        {
          left,
          top
        }
      };
      segments = new int[10]
      {
        16384,
        44032,
        1,
        44032,
        1,
        44032,
        1,
        44032,
        24577,
        32768
      };
    }
    // For the default rectangle the points span exactly width and height, so WriteCustomGeometry
    // widens each by 1; Width 50 gives 1000 and a path w of 1001.
    this.WriteCustomGeometry(writer, points, segments, width, height);
  }

  /// <summary>
  /// Walks segments as a small command stream, taking rows of points as the codes ask, and collects
  /// alternating command names and point arrays in pathItems. It then writes a DrawingML custGeom
  /// with a pair of guides and a connection site per collected point, and one path built from the
  /// same items.
  /// </summary>
  private void WriteCustomGeometry(XmlWriter writer, int[,] points, int[] segments, int width = 0, int height = 0)
  {
    if (points == null || segments == null)
      return;
    int pointIndex = 0;
    int minX = int.MaxValue;
    int minY = int.MaxValue;
    int maxX = int.MinValue;
    int maxY = int.MinValue;
    string command = string.Empty;
    List<object> pathItems = new List<object>();
    // The moveTo point is written into this one-element array, the same array object is stored in
    // pathItems, and it is used below to recognise a closing point equal to the start.
    PointF[] startPoint = new PointF[1];
    PointF[] pending = (PointF[]) null;
    for (int segmentIndex = 0; segmentIndex < segments.Length; ++segmentIndex)
    {
      switch (segments[segmentIndex])
      {
        case 0:
          break;
        // 8193 asks for three points, taken under whatever command is current, such as cubicBezTo
        // set by 44288.
        case 8193:
          pending = new PointF[3];
          break;
        case 16384:
          command = "moveTo";
          pending = startPoint;
          break;
        // close takes one more point when unread points remain (24577 & 255 = 1); once the points
        // are used up it relabels the last item as close when that single point equals the start,
        // and otherwise appends close with the start point.
        case 24577:
          command = "close";
          // The last item is inspected only when pathItems already holds more than three entries,
          // that is, at least two command and point pairs.
          PointF[] lastPoints = pathItems.Count > 3 ? (PointF[]) pathItems[pathItems.Count - 1] : new PointF[0];
          if (pointIndex < points.GetLength(0))
          {
            pending = new PointF[segments[segmentIndex] & (int) byte.MaxValue];
            break;
          }
          if (lastPoints.Length == 1 && (double) lastPoints[0].X == (double) startPoint[0].X && (double) lastPoints[0].Y == (double) startPoint[0].Y)
          {
            pathItems[pathItems.Count - 2] = (object) command;
            break;
          }
          pathItems.Add((object) command);
          pathItems.Add((object) startPoint);
          break;
        case 32768:
          break;
        case 44032:
          command = "lnTo";
          break;
        case 44288:
          command = "cubicBezTo";
          break;
        default:
          // Any other code below 8192 is a plain point count for the current command, as with the
          // 1 that follows each 44032 (lnTo); larger unknown codes are ignored.
          if (segments[segmentIndex] < 8192)
          {
            pending = new PointF[segments[segmentIndex]];
            break;
          }
          break;
      }
      // Reads the requested points in order while growing the bounding box, records the command
      // and points as a pair, and clears both, so a following count gets an empty command unless a
      // new one is set.
      if (pending != null)
      {
        for (int p = 0; p < pending.Length; ++p)
        {
          int x = points[pointIndex, 0];
          int y = points[pointIndex, 1];
          minX = Math.Min(x, minX);
          minY = Math.Min(y, minY);
          maxX = Math.Max(x, maxX);
          maxY = Math.Max(y, maxY);
          pending[p].X = (float) x;
          pending[p].Y = (float) y;
          ++pointIndex;
        }
        pathItems.Add((object) command);
        pathItems.Add((object) pending);
        pending = (PointF[]) null;
        command = string.Empty;
      }
    }
    // The path size becomes the span of the points plus one whenever the given size does not
    // exceed that span; points from x 200 to 1200 with width 0 give w = 1001, while a larger given
    // width is kept.
    if (maxX - minX >= width)
      width = maxX - minX + 1;
    if (maxY - minY >= height)
      height = maxY - minY + 1;
    writer.WriteStartElement("custGeom", "http://schemas.openxmlformats.org/drawingml/2006/main");
    writer.WriteStartElement("avLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
    writer.WriteEndElement();
    int guideIndex = 0;
    writer.WriteStartElement("gdLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
    // Each point yields two guides, T(n) scaling its x by w over width and T(n+1) its y by h over
    // height. The 124 limit is checked only before each point array, so an array that starts below
    // it is written in full.
    foreach (object item in pathItems)
    {
      if (guideIndex >= 124)
        break;
      PointF[] itemPoints = item as PointF[];
      if (itemPoints != null && itemPoints.Length != 0)
      {
        for (int p = 0; p < itemPoints.Length; ++p)
        {
          writer.WriteStartElement("gd", "http://schemas.openxmlformats.org/drawingml/2006/main");
          writer.WriteAttributeString("name", string.Format("T{0}", (object) guideIndex));
          writer.WriteAttributeString("fmla", string.Format("*/ {0} w {1}", (object) itemPoints[p].X, (object) width));
          writer.WriteEndElement();
          writer.WriteStartElement("gd", "http://schemas.openxmlformats.org/drawingml/2006/main");
          writer.WriteAttributeString("name", string.Format("T{0}", (object) (guideIndex + 1)));
          writer.WriteAttributeString("fmla", string.Format("*/ {0} h {1}", (object) itemPoints[p].Y, (object) height));
          writer.WriteEndElement();
          guideIndex += 2;
        }
      }
    }
    writer.WriteEndElement();
    writer.WriteStartElement("ahLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
    writer.WriteEndElement();
    // The connection sites repeat the guide walk and numbering, so each pos names the guide pair
    // of the same point; both loops must keep the same order and limit.
    int connectionIndex = 0;
    writer.WriteStartElement("cxnLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
    foreach (object item in pathItems)
    {
      if (connectionIndex >= 124)
        break;
      PointF[] itemPoints = item as PointF[];
      if (itemPoints != null && itemPoints.Length != 0)
      {
        for (int p = 0; p < itemPoints.Length; ++p)
        {
          writer.WriteStartElement("cxn", "http://schemas.openxmlformats.org/drawingml/2006/main");
          writer.WriteAttributeString("ang", "0");
          writer.WriteStartElement("pos", "http://schemas.openxmlformats.org/drawingml/2006/main");
          writer.WriteAttributeString("x", string.Format("T{0}", (object) connectionIndex));
          writer.WriteAttributeString("y", string.Format("T{0}", (object) (connectionIndex + 1)));
          writer.WriteEndElement();
          writer.WriteEndElement();
          connectionIndex += 2;
        }
      }
    }
    writer.WriteEndElement();
    // The text rectangle spans the whole shape, from 0 at left and top to the shape's r and b.
    writer.WriteStartElement("rect", "http://schemas.openxmlformats.org/drawingml/2006/main");
    writer.WriteAttributeString("b", "b");
    writer.WriteAttributeString("r", "r");
    writer.WriteAttributeString("t", "0");
    writer.WriteAttributeString("l", "0");
    writer.WriteEndElement();
    writer.WriteStartElement("pathLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
    writer.WriteStartElement("path", "http://schemas.openxmlformats.org/drawingml/2006/main");
    writer.WriteAttributeString("h", height.ToString());
    writer.WriteAttributeString("w", width.ToString());
    // Each command name becomes a path element of that name holding its points as pt children; a
    // command with no points after it is skipped.
    for (int itemIndex = 0; itemIndex < pathItems.Count; ++itemIndex)
    {
      if (pathItems[itemIndex] is string)
      {
        PointF[] itemPoints = itemIndex + 1 < pathItems.Count ? pathItems[itemIndex + 1] as PointF[] : new PointF[0];
        if (itemPoints != null && itemPoints.Length != 0)
        {
          writer.WriteStartElement(pathItems[itemIndex].ToString(), "http://schemas.openxmlformats.org/drawingml/2006/main");
          // A close whose single point equals the start point is written as an empty element.
          if (pathItems[itemIndex].Equals((object) "close") && itemPoints.Length == startPoint.Length && itemPoints[0].Equals(startPoint[0]))
          {
            writer.WriteEndElement();
          }
          else
          {
            for (int p = 0; p < itemPoints.Length; ++p)
            {
              writer.WriteStartElement("pt", "http://schemas.openxmlformats.org/drawingml/2006/main");
              writer.WriteAttributeString("x", itemPoints[p].X.ToString());
              writer.WriteAttributeString("y", itemPoints[p].Y.ToString());
              writer.WriteEndElement();
            }
            writer.WriteEndElement();
          }
        }
      }
    }
    // Closes path, pathLst and custGeom.
    writer.WriteEndElement();
    writer.WriteEndElement();
    writer.WriteEndElement();
  }
}
