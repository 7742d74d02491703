/*
 * Serializes one drawing canvas and its child shapes into WordprocessingML, choosing between two
 * markups on the writer's context: a DrawingML anchor holding a word-processing canvas inside an
 * mc:AlternateContent choice, or a legacy VML pict group. Both branches give the child shapes
 * consecutive ids after the drawing's own Id and hand each one to WriteShape. WriteShape is told
 * whether the shape is the first of its ShapeType in this drawing. The DrawingML branch also
 * records ShapeKind.NotPrimitive in the writer-wide partIndexByKey map.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

internal partial class DocxPackageWriter {
    /// <summary>
    /// Every element this method opens is closed again before it returns. The elements opened in
    /// the DrawingML branch depend on hasContainer, so the closing calls must match the opening
    /// calls one for one.
    /// </summary>
    private void WriteDrawing(XmlWriter writer, DrawingNode drawing) {
        // Scales the size by 20 and rounds it, for the VML group's coordsize. For example, Width
        // 100.4 gives 2008 and Height 50 gives 1000. The DrawingML branch does not read these
        // values.
        int coordWidth = (int)Math.Round((double)(drawing.Width * 20f));
        int coordHeight = (int)Math.Round((double)(drawing.Height * 20f));
        // A drawing inside a table row is written into markup the caller already has open. A
        // drawing outside one must supply its own paragraph.
        bool hasContainer = ((RtfNode)drawing).ContainingRow != null;
        // When the context is not wrapped, the DrawingML anchor form is written. Otherwise the VML
        // pict form is written.
        if (!this.context.Wrapped) {
            // The standalone paragraph takes its properties from the drawing's Parent node. It is
            // closed at the very end of this branch, after the run.
            if (!hasContainer) {
                writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                this.WriteParagraphProperties(writer, new Paragraph2(((RtfNode)drawing).Parent), null, true, false);
            }
            // The run is marked noProof, and the canvas is written inside it. The AlternateContent
            // has one Choice requiring the wpc namespace and no Fallback element.
            writer.WriteStartElement("r", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteStartElement("rPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteElementString("noProof", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", string.Empty);
            writer.WriteEndElement();
            writer.WriteStartElement("AlternateContent", "http://schemas.openxmlformats.org/markup-compatibility/2006");
            writer.WriteStartElement("Choice", "http://schemas.openxmlformats.org/markup-compatibility/2006");
            writer.WriteAttributeString("Requires", "wpc");
            writer.WriteStartElement("drawing", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            // The anchor attributes are fixed values, apart from the four flags below. Those flags
            // are mapped from booleans on the drawing to "1" or "0".
            writer.WriteStartElement("anchor", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            writer.WriteAttributeString("distT", "0");
            writer.WriteAttributeString("distB", "0");
            writer.WriteAttributeString("distL", "114300");
            writer.WriteAttributeString("distR", "114300");
            writer.WriteAttributeString("simplePos", "0");
            writer.WriteAttributeString("relativeHeight", "251660288");
            writer.WriteAttributeString("behindDoc", drawing.DocumentBackground ? "1" : "0");
            writer.WriteAttributeString("locked", ((FieldBase)drawing).IsLocked ? "1" : "0");
            writer.WriteAttributeString("layoutInCell", drawing.LayoutInCell ? "1" : "0");
            writer.WriteAttributeString("allowOverlap", drawing.AllowOverlap ? "1" : "0");
            writer.WriteStartElement("simplePos", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            writer.WriteAttributeString("x", "0");
            writer.WriteAttributeString("y", "0");
            writer.WriteEndElement();
            // Margin-relative placement also adds drawing.Left. Every other relativeFrom writes
            // PositionH unchanged.
            float offsetX = drawing.PositionH;
            writer.WriteStartElement("positionH", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            switch (drawing.PositionRelH) {
            case RelativePosition.Margin:
                writer.WriteAttributeString("relativeFrom", "margin");
                // With margin-relative positioning, drawing.ContainingRow is added to the
                // horizontal offset. Page, column and character positions use the offset alone.
                offsetX += drawing.Left;
                break;
            case RelativePosition.Page:
                writer.WriteAttributeString("relativeFrom", "page");
                break;
            case RelativePosition.Column:
                writer.WriteAttributeString("relativeFrom", "column");
                break;
            default:
                writer.WriteAttributeString("relativeFrom", "character");
                break;
            }
            // The offset is multiplied by 630 and passed through ToTwips before it is written. The
            // vertical offset and the extent are converted the same way, so all three stay in one
            // unit.
            writer.WriteStartElement("posOffset", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            writer.WriteValue(ToTwips(630f*offsetX));
            writer.WriteEndElement();
            writer.WriteEndElement();
            float offsetY = drawing.PositionV;
            writer.WriteStartElement("positionV", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            // The vertical switch has no Column case. A Column value falls to the default and is
            // written as line-relative, while the VML branch maps it to column.
            switch (drawing.PositionRelV) {
            case RelativePosition.Margin:
                writer.WriteAttributeString("relativeFrom", "margin");
                // Only margin-relative vertical placement adds drawing.Top. Page and line use
                // PositionV alone.
                offsetY += drawing.Top;
                break;
            case RelativePosition.Page:
                writer.WriteAttributeString("relativeFrom", "page");
                break;
            default:
                writer.WriteAttributeString("relativeFrom", "line");
                break;
            }
            writer.WriteStartElement("posOffset", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            writer.WriteValue(ToTwips(630f*offsetY));
            writer.WriteEndElement();
            writer.WriteEndElement();
            // The extent uses the same 630-and-ToTwips conversion as the offsets. No scaling by 20
            // is applied here.
            writer.WriteStartElement("extent", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            writer.WriteAttributeString("cx", ToTwips(630f * drawing.Width));
            writer.WriteAttributeString("cy", ToTwips(630f * drawing.Height));
            writer.WriteEndElement();
            writer.WriteStartElement("effectExtent", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            writer.WriteAttributeString("l", "0");
            writer.WriteAttributeString("t", "0");
            writer.WriteAttributeString("r", "0");
            writer.WriteAttributeString("b", "0");
            writer.WriteEndElement();
            // wrapNone is written unconditionally, so text never wraps around the canvas. Whether
            // the canvas sits behind the text depends only on behindDoc above.
            writer.WriteStartElement("wrapNone", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            writer.WriteEndElement();
            // The docPr id reuses drawing.Id. The child shapes take the ids after it, so they do
            // not clash with this one within the drawing.
            writer.WriteStartElement("docPr", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            writer.WriteAttributeString("id", drawing.Id.ToString());
            writer.WriteAttributeString("name", "Canvas 2");
            writer.WriteEndElement();
            // The frame locks stop aspect, move and resize changes. The a prefix is declared
            // explicitly on this element and on graphic, so the DrawingML main namespace is bound
            // there.
            writer.WriteStartElement("cNvGraphicFramePr", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
            writer.WriteStartElement("graphicFrameLocks", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("xmlns", "a", null, "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("noChangeAspect", "1");
            writer.WriteAttributeString("noMove", "1");
            writer.WriteAttributeString("noResize", "1");
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteStartElement("graphic", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("xmlns", "a", null, "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteStartElement("graphicData", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteAttributeString("uri", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas");
            // The canvas background and the whole-canvas outline are both written with noFill, so
            // only the child shapes are visible.
            writer.WriteStartElement("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas");
            writer.WriteStartElement("bg", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas");
            writer.WriteStartElement("noFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteStartElement("whole", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas");
            writer.WriteStartElement("ln", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteStartElement("noFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndElement();
            int canvasIndex = 1;
            // If no drawing has registered NotPrimitive yet, the first one stores 1 under that
            // key. Later drawings find the key and leave the map unchanged.
            if (this.partIndexByKey.ContainsKey(ShapeKind.NotPrimitive)) {
                canvasIndex = 1 + this.partIndexByKey[ShapeKind.NotPrimitive];
            } else {
                this.partIndexByKey.Add(ShapeKind.NotPrimitive, canvasIndex);
            }
            // Shape ids continue from the drawing's Id. For example, Id 5 with three shapes
            // assigns Index 6, 7 and 8.
            int shapeId = drawing.Id;
            List<ShapeKind> writtenKinds = new List<ShapeKind>();
            foreach (WordShape shape in drawing.Shapes) {
                shape.Index = shapeId = shapeId + 1;
                // writtenKinds is local to this call, so the first shape of each ShapeType is
                // flagged again in every drawing. For kinds A, B, A the flags are true, true,
                // false.
                bool firstOfKind = !writtenKinds.Contains(shape.ShapeType);
                this.WriteShape(writer, shape, firstOfKind);
                if (firstOfKind) {
                    writtenKinds.Add(shape.ShapeType);
                }
            }
            // These three calls close wpc, graphicData and graphic, in that order. sizeRelH and
            // sizeRelV then follow as children of the anchor.
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndElement();
            // Relative width and height are written as 0 against the page. The absolute extent
            // above is what sizes the canvas.
            writer.WriteStartElement("sizeRelH", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing");
            writer.WriteAttributeString("relativeFrom", "page");
            writer.WriteStartElement("pctWidth", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing");
            writer.WriteValue(0);
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteStartElement("sizeRelV", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing");
            writer.WriteAttributeString("relativeFrom", "page");
            writer.WriteStartElement("pctHeight", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing");
            writer.WriteValue(0);
            writer.WriteEndElement();
            writer.WriteEndElement();
            // These five calls close anchor, drawing, Choice, AlternateContent and the run, in
            // that order.
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndElement();
            // This closes the paragraph, and only when one was opened at the start of the branch.
            if (!hasContainer) {
                writer.WriteEndElement();
            }
        } else {
            // The VML branch writes no paragraph or run of its own. The pict element goes into
            // whatever element the caller has open.
            writer.WriteStartElement("pict", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            string relativeH;
            // Column, margin and page are mapped. Any other value leaves the string empty, so
            // no mso-position relative property is emitted.
            switch (drawing.PositionRelH) {
            case RelativePosition.Column:
                relativeH = "column";
                break;
            case RelativePosition.Margin:
                relativeH = "margin";
                break;
            case RelativePosition.Page:
                relativeH = "page";
                break;
            default:
                relativeH = string.Empty;
                break;
            }
            // Vertical placement maps the same three values as horizontal placement. Any other
            // value leaves the vertical relative property out of the style.
            string relativeV;
            switch (drawing.PositionRelV) {
            case RelativePosition.Column:
                relativeV = "column";
                break;
            case RelativePosition.Margin:
                relativeV = "margin";
                break;
            case RelativePosition.Page:
                relativeV = "page";
                break;
            default:
                relativeV = string.Empty;
                break;
            }
            // Unlike the DrawingML branch, this branch adds Left and Top to the offsets for every
            // relative mode, not only for margin.
            float offsetX = drawing.PositionH;
            float offsetY = drawing.PositionV;
            StringBuilder style = new StringBuilder();
            // The style is a semicolon-separated list. z-index has no trailing semicolon, so each
            // optional property is added with a leading one. An example result is
            // "...;z-index:2;mso-position-horizontal-relative:page".
            style.AppendFormat("position:{0};", "absolute");
            style.AppendFormat("margin-left:{0};", FormatPoints(drawing.Left + offsetX));
            style.AppendFormat("margin-top:{0};", FormatPoints(drawing.Top + offsetY));
            style.AppendFormat("width:{0};", FormatPoints(drawing.Width));
            style.AppendFormat("height:{0};", FormatPoints(drawing.Height));
            // The layer value is cast to int and written as the z-index.
            style.AppendFormat("z-index:{0}", (int)drawing.Layer);
            if (relativeH != string.Empty) {
                style.AppendFormat(";mso-position-horizontal-relative:{0}", relativeH);
            }
            if (relativeV != string.Empty) {
                style.AppendFormat(";mso-position-vertical-relative:{0}", relativeV);
            }
            writer.WriteStartElement("group", "urn:schemas-microsoft-com:vml");
            // The id is the drawing's Id as four uppercase hex digits after the prefix. For
            // example, Id 26 gives "_x0000_s001A".
            writer.WriteAttributeString("id", "_x0000_s" + drawing.Id.ToString("X4"));
            writer.WriteAttributeString("editas", "canvas");
            writer.WriteAttributeString("style", style.ToString());
            // This uses the size scaled by 20 from the start of the method. Width 100 and Height
            // 50 give "2000,1000".
            writer.WriteAttributeString("coordsize", string.Format("{0},{1}", coordWidth, coordHeight));
            writer.WriteStartElement("lock", "urn:schemas-microsoft-com:office:office");
            writer.WriteAttributeString("v", "ext", "urn:schemas-microsoft-com:vml", "edit");
            writer.WriteAttributeString("rotation", "t");
            writer.WriteAttributeString("aspectratio", "t");
            writer.WriteAttributeString("position", "t");
            writer.WriteEndElement();
            // The group's coordsize has already been written. From here these variables hold the
            // 21600 square used by the shapetype and its formulas.
            coordWidth = 21600;
            coordHeight = 21600;
            // One shapetype for PictureFrame is defined inside the group. Its id and spt attribute
            // are both taken from that enum value.
            ShapeKind kind = ShapeKind.PictureFrame;
            writer.WriteStartElement("shapetype", "urn:schemas-microsoft-com:vml");
            writer.WriteAttributeString("id", "_x0000_t" + ((int)kind).ToString());
            writer.WriteAttributeString("coordsize", coordWidth.ToString() + "," + coordHeight.ToString());
            writer.WriteAttributeString("o", "spt", "urn:schemas-microsoft-com:office:office", ((int)kind).ToString());
            writer.WriteAttributeString("o", "preferrelative", "urn:schemas-microsoft-com:office:office", "t");
            // The path refers to formula results @4, @5, @9 and @11. A VML @n names the nth f
            // element, counting from zero, so the order of the formulas below must not change.
            writer.WriteAttributeString("path", "m@4@5l@4@11@9@11@9@5xe");
            writer.WriteAttributeString("filled", "f");
            writer.WriteAttributeString("stroked", "f");
            writer.WriteStartElement("stroke", "urn:schemas-microsoft-com:vml");
            writer.WriteAttributeString("joinstyle", "miter");
            writer.WriteEndElement();
            // Each formula can use the results of earlier ones by index. For example, @1 adds 1 to
            // @0, and @3 halves @2.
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
            // coordWidth and coordHeight are 21600 at this point. This formula therefore reads
            // "prod @3 21600 pixelWidth".
            writer.WriteAttributeString("eqn", string.Format("prod @3 {0} pixelWidth", coordWidth));
            writer.WriteEndElement();
            writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
            writer.WriteAttributeString("eqn", string.Format("prod @3 {0} pixelHeight", coordHeight));
            writer.WriteEndElement();
            writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
            writer.WriteAttributeString("eqn", "sum @0 0 1");
            writer.WriteEndElement();
            writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
            writer.WriteAttributeString("eqn", "prod @6 1 2");
            writer.WriteEndElement();
            writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
            writer.WriteAttributeString("eqn", string.Format("prod @7 {0} pixelWidth", coordWidth));
            writer.WriteEndElement();
            writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
            // This adds the full coordinate width to @8, giving @9, the right edge used by the
            // path.
            writer.WriteAttributeString("eqn", string.Format("sum @8 {0} 0", coordWidth));
            writer.WriteEndElement();
            writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
            writer.WriteAttributeString("eqn", string.Format("prod @7 {0} pixelHeight", coordHeight));
            writer.WriteEndElement();
            writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
            // This adds the full coordinate height to @10, giving @11, the bottom edge used by the
            // path.
            writer.WriteAttributeString("eqn", string.Format("sum @10 {0} 0", coordHeight));
            writer.WriteEndElement();
            writer.WriteEndElement();
            // The shapetype path turns off extrusion, allows gradients and sets rectangular
            // connection points.
            writer.WriteStartElement("path", "urn:schemas-microsoft-com:vml");
            writer.WriteAttributeString("o", "extrusionok", "urn:schemas-microsoft-com:office:office", "f");
            writer.WriteAttributeString("gradientshapeok", "t");
            writer.WriteAttributeString("o", "connecttype", "urn:schemas-microsoft-com:office:office", "rect");
            writer.WriteEndElement();
            // This lock keeps the aspect ratio of shapes using this type. The shapetype element is
            // closed right after it, before any shapes are written.
            writer.WriteStartElement("lock", "urn:schemas-microsoft-com:office:office");
            writer.WriteAttributeString("v", "ext", "urn:schemas-microsoft-com:vml", "edit");
            writer.WriteAttributeString("aspectratio", "t");
            writer.WriteEndElement();
            writer.WriteEndElement();
            // Shapes are numbered and flagged as in the DrawingML branch. The same drawing gives
            // the same Index values and first-of-kind flags in both branches.
            int shapeId = drawing.Id;
            List<ShapeKind> writtenKinds = new List<ShapeKind>();
            foreach (WordShape shape in drawing.Shapes) {
                shape.Index = shapeId = shapeId + 1;
                bool firstOfKind = !writtenKinds.Contains(shape.ShapeType);
                this.WriteShape(writer, shape, firstOfKind);
                if (firstOfKind) {
                    writtenKinds.Add(shape.ShapeType);
                }
            }
            // These two calls close the group and then the pict element.
            writer.WriteEndElement();
            writer.WriteEndElement();
        }
    }
}
