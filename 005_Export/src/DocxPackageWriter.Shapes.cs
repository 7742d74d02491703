/*
 * Writes one WordShape into an XML part as either a DrawingML word-processing shape (wsp, followed
 * by a pic element when the shape carries a picture) or a legacy VML element. The choice depends
 * on this.context.Wrapped. Both paths share per-writer state: partIndexByKey numbers shapes of
 * each kind for their display names, and hyperlinkTargets[currentPartName] turns each image
 * returned by RegisterImage into a 1-based rId. RegisterImage must therefore run before that
 * lookup. Text inside a shape is written through WriteContent, which hands paragraphs, hyperlinks
 * or loose nodes to WriteParagraph, WriteHyperlink or WriteItem.
 */
using C1.C1Word.Objects;
using C1.Win.DX;
using DD = System.Drawing.Drawing2D;
using SD = System.Drawing;
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using W = C1.C1Word.Objects;
using C1.C1Word.Canvas;

internal partial class DocxPackageWriter
{
	#region dml: shapes
	/// <summary>
	/// Writes the DrawingML form when context.Wrapped is false and the VML form when it is true;
	/// writeShapeType matters only on the VML path, where it allows a shapetype definition to be
	/// written first. A TextBox with no text in either its RtfShape content or shape.TextContent
	/// returns before any XML is written.
	/// </summary>
	private void WriteShape(XmlWriter writer, WordShape shape, bool writeShapeType)
	{
		IRtfContent textContent = null;
		bool wrapText = false;
		bool roundJoin = false;
		string presetGeometry = string.Empty;
		string shapeName = string.Empty;
		// Element is dereferenced later without a null check (element.Pattern, element.Thickness,
		// the casts for TextBox), so the shape must carry an element on those paths.
		Element2 element = shape.Element;
		int shapeIndex = 1;
		// PictureFrame is counted under Freeform, so pictures and freeforms share one numbering
		// sequence for their names.
		ShapeKind kindKey = shape.ShapeType;
		if (kindKey == ShapeKind.PictureFrame)
		{
			kindKey = ShapeKind.Freeform;
		}
		if (this.partIndexByKey.ContainsKey(kindKey))
		{
			shapeIndex = 1 + this.partIndexByKey[kindKey];
		}
		else
		{
			this.partIndexByKey.Add(kindKey, shapeIndex);
		}
		// Text held by an RtfShape is preferred; only the TextBox case falls back to
		// shape.TextContent when this content is empty.
		if (element is RtfShape)
		{
			textContent = ((RtfShape)element).Content;
		}
		// Sets three things per kind: the display name (DrawingML path only), the preset geometry
		// name, and whether the outline uses round joins. Kinds without a preset (Arc, Kind34,
		// Freeform, PictureFrame) are written later through WritePolygonGeometry.
		// IsoscelesTriangle gets a preset but keeps an empty name.
		switch (shape.ShapeType)
		{
			case ShapeKind.Arc:
			case ShapeKind.Kind34:
				if (!this.context.Wrapped)
				{
					shapeName = string.Format("Arc {0}", shapeIndex);
				}
				roundJoin = true;
				break;
			case ShapeKind.Line:
				if (!this.context.Wrapped)
				{
					shapeName = string.Format("Line {0}", shapeIndex);
				}
				presetGeometry = "line";
				break;
			case ShapeKind.IsoscelesTriangle:
				presetGeometry = "triangle";
				break;
			case ShapeKind.RightTriangle:
				if (!this.context.Wrapped)
				{
					shapeName = string.Format("Triangle {0}", shapeIndex);
				}
				presetGeometry = "rtTriangle";
				break;
			case ShapeKind.Rectangle:
			case ShapeKind.RoundRectangle:
				if (!this.context.Wrapped)
				{
					shapeName = string.Format("Rectangle {0}", shapeIndex);
				}
				presetGeometry = "rect";
				break;
			case ShapeKind.Ellipse:
				if (!this.context.Wrapped)
				{
					shapeName = string.Format("Oval {0}", shapeIndex);
				}
				presetGeometry = "ellipse";
				roundJoin = true;
				break;
			case ShapeKind.TextBox:
				if (textContent == null || textContent.Count == 0)
				{
					textContent = shape.TextContent;
					if (textContent == null)
					{
						return;
					}
				}
				if (!this.context.Wrapped)
				{
					shapeName = string.Format("Text Box {0}", shapeIndex);
				}
				// Only the first Paragraph2 decides wrapping: it is true when the shape is
				// Reversed or that paragraph has WordWrap set. With no paragraph in the content,
				// wrapText stays false and bodyPr gets wrap="none".
				foreach (object item in textContent)
				{
					if (item is Paragraph2)
					{
						wrapText = shape.Reversed || ((Paragraph2)item).WordWrap;
						break;
					}
				}
				presetGeometry = "rect";
				break;
			case ShapeKind.Freeform:
			case ShapeKind.PictureFrame:
				if (!this.context.Wrapped)
				{
					shapeName = string.Format("Freeform {0}", shapeIndex);
				}
				roundJoin = true;
				break;
		}
		this.partIndexByKey[kindKey] = shapeIndex;
		if (!this.context.Wrapped)
		{
			// The rotation is scaled by a fixed factor and truncated to an int; the rot attribute
			// is written only when the result is nonzero.
			int rotation = (int)(18.31055 * shape.Rotation);
			// GroupLeft and GroupTop are read from this ancestor without a null check, so a shape
			// on this path must sit under a DrawingNode.
			DrawingNode drawing = (DrawingNode)shape.FindAncestor(typeof(DrawingNode));
			#region wps
			writer.WriteStartElement("wsp", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape");
			writer.WriteStartElement("cNvPr", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape");
			writer.WriteAttributeString("id", shape.ShapeId.ToString());
			writer.WriteAttributeString("name", shapeName);
			writer.WriteEndElement();
			writer.WriteStartElement("cNvSpPr", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape");
			// txBox is set for any shape whose RtfShape content object exists, even an empty one,
			// not only for text boxes.
			if (textContent != null)
			{
				writer.WriteAttributeString("txBox", "1");
			}
			writer.WriteStartElement("spLocks", "http://schemas.openxmlformats.org/drawingml/2006/main");
			writer.WriteAttributeString("noChangeArrowheads", "1");
			writer.WriteEndElement();
			writer.WriteEndElement();
			writer.WriteStartElement("spPr", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape");
			writer.WriteAttributeString("bwMode", "auto");
			writer.WriteStartElement("xfrm", "http://schemas.openxmlformats.org/drawingml/2006/main");
			if (rotation != 0)
			{
				writer.WriteAttributeString("rot", rotation.ToString());
			}

			bool flipH = shape.FlipH;
			bool flipV = shape.FlipV;
			// For a point-pair element whose start point lies right of or below the shape's
			// top-left corner, the line runs backwards, so the matching flip is forced on in
			// addition to the shape's own FlipH/FlipV.
			if (element is PointPairShape12) // hack to support flip
			{
				SD.Point start = ((PointPairShape12)element).StartPoint;
				if (start.X > shape.Left)
					flipH = true;
				if (start.Y > shape.Top)
					flipV = true;
			}
			if (flipH)
			{
				writer.WriteAttributeString("flipH", "1");
			}
			if (flipV)
			{
				writer.WriteAttributeString("flipV", "1");
			}
			writer.WriteStartElement("off", "http://schemas.openxmlformats.org/drawingml/2006/main");
			writer.WriteAttributeString("x", ToTwips(635f * (shape.Left - drawing.GroupLeft)));
			writer.WriteAttributeString("y", ToTwips(635f * (shape.Top - drawing.GroupTop)));
			writer.WriteEndElement();
			writer.WriteStartElement("ext", "http://schemas.openxmlformats.org/drawingml/2006/main");
			writer.WriteAttributeString("cx", ToTwips(635f * shape.Width));
			writer.WriteAttributeString("cy", ToTwips(635f * shape.Height));
			writer.WriteEndElement();
			writer.WriteEndElement();
			// An empty preset means no preset exists for this kind, so a custom polygon geometry
			// is written instead of prstGeom.
			if (!string.IsNullOrEmpty(presetGeometry))
			{
				writer.WriteStartElement("prstGeom", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteAttributeString("prst", presetGeometry);
				writer.WriteStartElement("avLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
				// Only the isosceles triangle gets an adjustment guide; every other preset writes
				// an empty avLst.
				if (shape.ShapeType == ShapeKind.IsoscelesTriangle)
				{
					writer.WriteStartElement("gd", "http://schemas.openxmlformats.org/drawingml/2006/main");
					writer.WriteAttributeString("name", "adj");
					writer.WriteAttributeString("fmla", "val 50000");
					writer.WriteEndElement();
				}
				writer.WriteEndElement();
				writer.WriteEndElement();
			}
			else
			{
				WritePolygonGeometry(writer, shape);
			}
			if (shape.Filled) // filled
			{
				writer.WriteStartElement("solidFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteStartElement("srgbClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteAttributeString("val", DocumentContext.ColorToHex(shape.FillColor));
				writer.WriteEndElement();
				writer.WriteEndElement();
			}
			else
			{
				writer.WriteStartElement("noFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteEndElement();
			}

			// The outline block is skipped entirely when the shape has no line or its line color
			// is transparent, so neither miter nor round is written then.
			if (shape.HasLine && !ThemeColor.IsTransparent(shape.LineColor))
			{
				writer.WriteStartElement("ln", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteAttributeString("w", shape.LineWidth.ToString()); // EMU
				// A compound type is written only when it differs from Single, and a dash preset
				// only when element.Gradient differs from Solid, so the default single solid line
				// produces neither attribute.
				if (element.Pattern != CompoundBorderType.Single)
				{
					writer.WriteAttributeString("cmpd", CompoundTypeToXml(element.Pattern));
				}
				if (!ThemeColor.IsTransparent(shape.LineColor))
				{
					writer.WriteStartElement("solidFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
					writer.WriteStartElement("srgbClr", "http://schemas.openxmlformats.org/drawingml/2006/main");
					writer.WriteAttributeString("val", DocumentContext.ColorToHex(shape.LineColor));
					writer.WriteEndElement();
					writer.WriteEndElement();
				}
				if (element != null && element.Gradient != DashStyle2.Solid)
				{
					writer.WriteStartElement("prstDash", "http://schemas.openxmlformats.org/drawingml/2006/main");
					writer.WriteAttributeString("val", DashStyleToXml(element.Gradient));
					writer.WriteEndElement();
				}
				// Arcs, ellipses and freeforms get round joins; every other kind gets a miter join
				// with limit 800000.
				if (roundJoin)
				{
					writer.WriteStartElement("round", "http://schemas.openxmlformats.org/drawingml/2006/main");
					writer.WriteEndElement();
				}
				else
				{
					writer.WriteStartElement("miter", "http://schemas.openxmlformats.org/drawingml/2006/main");
					writer.WriteAttributeString("lim", "800000");
					writer.WriteEndElement();

				}
				writer.WriteStartElement("headEnd", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteEndElement();
				writer.WriteStartElement("tailEnd", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteEndElement();
				writer.WriteEndElement(); // ln
			}
			writer.WriteEndElement(); // spPr

			// text
			if (textContent != null && textContent.Count > 0)
			{
				writer.WriteStartElement("txbx", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape");
				writer.WriteStartElement("txbxContent", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
				bool isCollection = textContent is ContentCollection;
				this.WriteContent(writer, textContent, isCollection);
				writer.WriteEndElement();
				writer.WriteEndElement();
			}
			// bodyPr is always written, but for lines it stays empty. TextFlow maps Horizontal to
			// horz and Vertical to eaVert; any other value maps to vert270.
			writer.WriteStartElement("bodyPr", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape");
			if (shape.ShapeType != ShapeKind.Line)
			{
				writer.WriteAttributeString("rot", "0");
				writer.WriteAttributeString("vert", shape.TextFlow == RtfTextDirection.Horizontal ? "horz" : shape.TextFlow == RtfTextDirection.Vertical ? "eaVert" : "vert270");
				writer.WriteAttributeString("wrap", wrapText ? "square" : "none"); // square | none
				writer.WriteAttributeString("lIns", ToTwips(shape.TextLeft));
				writer.WriteAttributeString("tIns", ToTwips(shape.TextTop));
				writer.WriteAttributeString("rIns", ToTwips(shape.TextRight));
				writer.WriteAttributeString("bIns", ToTwips(shape.TextBottom));
				writer.WriteAttributeString("anchor", "t"); // t | ctr | b
				writer.WriteAttributeString("anchorCtr", "0");
				writer.WriteAttributeString("upright", "1");
				writer.WriteStartElement(shape.FitShapeToText ? "spAutoFit" : "noAutofit", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape");
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
			writer.WriteEndElement(); // wps
			#endregion
			#region pic
			// The picture is written as a sibling pic element after the closed wsp.
			if (shape.Picture != null)
			{
				string link = this.RegisterImage(shape.Picture.Image, shape.Picture.ImageFormat);
				// The relationship number is the image link's 1-based position in the current
				// part's target list; for example, the third registered target gives "rId3". This
				// needs RegisterImage to have placed the link in that list.
				int relationshipId = 1 + this.hyperlinkTargets[this.currentPartName].IndexOf(link);
				float pictureWidth = shape.Width;
				float pictureHeight = shape.Height;
				writer.WriteStartElement("pic", "pic", "http://schemas.openxmlformats.org/drawingml/2006/picture");
				writer.WriteAttributeString("xmlns", "pic", null, "http://schemas.openxmlformats.org/drawingml/2006/picture");
				writer.WriteStartElement("nvPicPr", "http://schemas.openxmlformats.org/drawingml/2006/picture");
				writer.WriteStartElement("cNvPr", "http://schemas.openxmlformats.org/drawingml/2006/picture");
				writer.WriteAttributeString("id", relationshipId.ToString());
				writer.WriteAttributeString("name", string.Format("Picture {0}", relationshipId));
				writer.WriteEndElement();
				writer.WriteStartElement("cNvPicPr", "http://schemas.openxmlformats.org/drawingml/2006/picture");
				writer.WriteStartElement("picLocks", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteAttributeString("noChangeAspect", "1");
				writer.WriteAttributeString("noChangeArrowheads", "1");
				writer.WriteEndElement();
				writer.WriteEndElement();
				writer.WriteEndElement(); // nvPicPr
				writer.WriteStartElement("blipFill", "http://schemas.openxmlformats.org/drawingml/2006/picture");
				writer.WriteStartElement("blip", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteAttributeString("r", "embed", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", string.Format("rId{0}", relationshipId));
				writer.WriteStartElement("extLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteEndElement();
				writer.WriteEndElement();
				writer.WriteStartElement("srcRect", "http://schemas.openxmlformats.org/drawingml/2006/main");
				// Each nonzero crop edge is written scaled by 6.5 horizontally or 8.25 vertically
				// and also subtracted from the frame size. For example, Width 100 with CropLeft 10
				// and CropRight 5 gives l from 65, r from 32.5, and an ext width from 85.
				float cropScaleX = 6.5f;
				float cropScaleY = 8.25f;
				if (shape.Picture.CropLeft != 0f)
				{
					writer.WriteAttributeString("l", ToTwips(cropScaleX * shape.Picture.CropLeft));
					pictureWidth -= shape.Picture.CropLeft;
				}
				if (shape.Picture.CropRight != 0f)
				{
					writer.WriteAttributeString("r", ToTwips(cropScaleX * shape.Picture.CropRight));
					pictureWidth -= shape.Picture.CropRight;
				}
				if (shape.Picture.CropTop != 0f)
				{
					writer.WriteAttributeString("t", ToTwips(cropScaleY * shape.Picture.CropTop));
					pictureHeight -= shape.Picture.CropTop;
				}
				if (shape.Picture.CropBottom != 0f)
				{
					writer.WriteAttributeString("b", ToTwips(cropScaleY * shape.Picture.CropBottom));
					pictureHeight -= shape.Picture.CropBottom;
				}
				writer.WriteEndElement(); // srcRect
				writer.WriteStartElement("stretch", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteStartElement("fillRect", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteEndElement();
				writer.WriteEndElement();
				writer.WriteEndElement(); // blipFill
				writer.WriteStartElement("spPr", "http://schemas.openxmlformats.org/drawingml/2006/picture");
				writer.WriteAttributeString("bwMode", "auto");
				writer.WriteStartElement("xfrm", "http://schemas.openxmlformats.org/drawingml/2006/main");
				// This rotation comes from element.Thickness times 60000, unlike the wps rotation
				// above.
				if (element.Thickness != 0f)
				{
					writer.WriteAttributeString("rot", (60000f * element.Thickness).ToString());
				}
				// Unlike the wps offset, this offset is not relative to the drawing group.
				writer.WriteStartElement("off", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteAttributeString("x", ToTwips(635f * shape.Left));
				writer.WriteAttributeString("y", ToTwips(635f * shape.Top));
				writer.WriteEndElement();
				writer.WriteStartElement("ext", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteAttributeString("cx", ToTwips(635f * pictureWidth));
				writer.WriteAttributeString("cy", ToTwips(635f * pictureHeight));
				writer.WriteEndElement();
				writer.WriteEndElement(); // xfrm
				writer.WriteStartElement("prstGeom", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteAttributeString("prst", "rect");
				writer.WriteStartElement("avLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteEndElement();
				writer.WriteEndElement();
				writer.WriteStartElement("noFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteEndElement();
				writer.WriteStartElement("ln", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteStartElement("noFill", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteEndElement();
				writer.WriteEndElement();
				writer.WriteStartElement("extLst", "http://schemas.openxmlformats.org/drawingml/2006/main");
				writer.WriteEndElement();
				writer.WriteEndElement(); // spPr
				writer.WriteEndElement(); // pic
			}
			#endregion
		}
		else
		{
			// VML path. A shapetype definition is written only for TextBox and Arc, and only when
			// the caller asks for it; the shape element refers to it through type="#_x0000_t{n}",
			// where n is the numeric ShapeType.
			if (writeShapeType)
			{
				if (shape.ShapeType == ShapeKind.TextBox || shape.ShapeType == ShapeKind.Arc)
				{
					#region vml: shapetype
					writer.WriteStartElement("shapetype", "urn:schemas-microsoft-com:vml");
					writer.WriteAttributeString("id", string.Format("_x0000_t{0}", (int)shape.ShapeType));
					// Both definitions use a 21600 by 21600 coordinate space, which the path
					// strings below are expressed in.
					writer.WriteAttributeString("coordsize", string.Format("{0},{1}", 21600, 21600));
					writer.WriteAttributeString("o", "spt", "urn:schemas-microsoft-com:office:office", ((int)shape.ShapeType).ToString());
					if (shape.ShapeType == ShapeKind.TextBox)
					{
						writer.WriteAttributeString("o", "preferrelative", "urn:schemas-microsoft-com:office:office", "t");
						writer.WriteAttributeString("path", string.Format("m,l,{0}r{0},l{0},xe", 21600)); // m0,0l21600,0,21600,21600,0,21600xe
						if (!shape.Filled)
						{
							writer.WriteAttributeString("filled", "f");
						}
						writer.WriteStartElement("stroke", "urn:schemas-microsoft-com:vml");
						writer.WriteAttributeString("joinstyle", "miter");
						writer.WriteEndElement();
					}
					else if (shape.ShapeType == ShapeKind.Arc)
					{
						// arc
						writer.WriteAttributeString("adj", string.Format("{0},,,{1},{1}", -5898240, 21600));
						// The path string is assembled from the 21600 and 43200 constants; the
						// trailing comment shows the resulting text.
						writer.WriteAttributeString("path", string.Format("wr-{0},,{0},{1},,,{0},{0}nfewr-{0},,{0},{1},,,{0},{0}l,{0}nsxe", 21600, 43200)); //wr-21600,0,21600,43200,0,0,21600,21600nfewr-21600,0,21600,43200,0,0,21600,21600l,21600nsxe
						if (!shape.Filled) // filled
						{
							writer.WriteAttributeString("filled", "f");
						}
						writer.WriteStartElement("formulas", "urn:schemas-microsoft-com:vml");
						writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
						writer.WriteAttributeString("eqn", "val #2");
						writer.WriteEndElement();
						writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
						writer.WriteAttributeString("eqn", "val #3");
						writer.WriteEndElement();
						writer.WriteStartElement("f", "urn:schemas-microsoft-com:vml");
						writer.WriteAttributeString("eqn", "val #4");
						writer.WriteEndElement();
						writer.WriteEndElement(); // formulas
						writer.WriteStartElement("path", "urn:schemas-microsoft-com:vml");
						writer.WriteAttributeString("arrowok", "t");
						writer.WriteAttributeString("o", "extrusionok", "urn:schemas-microsoft-com:office:office", "t");
						writer.WriteAttributeString("gradientshapeok", "t");
						writer.WriteAttributeString("o", "connecttype", "urn:schemas-microsoft-com:office:office", "custom");
						writer.WriteAttributeString("o", "connectlocs", "urn:schemas-microsoft-com:office:office", string.Format("0,0;{0},{0};0,{0}", 21600));
						writer.WriteEndElement();
						writer.WriteStartElement("handles", "urn:schemas-microsoft-com:vml");
						writer.WriteStartElement("h", "urn:schemas-microsoft-com:vml");
						writer.WriteAttributeString("position", "@2,#0");
						writer.WriteAttributeString("polar", "@0,@1");
						writer.WriteEndElement();
						writer.WriteStartElement("h", "urn:schemas-microsoft-com:vml");
						writer.WriteAttributeString("position", "@2,#1");
						writer.WriteAttributeString("polar", "@0,@1");
						writer.WriteEndElement();
						writer.WriteEndElement();
					}
					writer.WriteEndElement();
					#endregion
				}
			}
			// Positions and sizes are multiplied by 20 and rounded, and the width gains 5 extra
			// units. For example, Left 10.26 becomes 205 and Width 50 becomes 1005.
			int left = (int)System.Math.Round((double)shape.Left * 20);
			int top = (int)System.Math.Round((double)shape.Top * 20);
			int shapeWidth = 5 + (int)System.Math.Round((double)shape.Width * 20);
			int shapeHeight = (int)System.Math.Round((double)shape.Height * 20);

			List<string[]> attributeParts;
			string elementName = "shape";
			Dictionary<string, string> attributes = new Dictionary<string, string>();
			Dictionary<string, List<string[]>> elements = new Dictionary<string, List<string[]>>();
			StringBuilder style = new StringBuilder();
			// The style string is shared by most VML kinds; the Line case ignores it and writes
			// only position:absolute.
			style.AppendFormat("position:{0}", "absolute");
			if (left != 0)
				style.AppendFormat(";left:{0}", left);
			if (top != 0)
				style.AppendFormat(";top:{0}", top);
			style.AppendFormat(";width:{0}", shapeWidth);
			style.AppendFormat(";height:{0}", shapeHeight);
			// The rotation is converted to whole degrees. For example, Rotation 163840 gives
			// 163840 / 187746.8 × 180 / π ≈ 50, so ";rotation:50" is written.
			if ((int)System.Math.Round((double)shape.Rotation) != 0)
			{
				float angle = (float)(shape.Rotation / 187746.8f * 180f / System.Math.PI);
				style.AppendFormat(";rotation:{0}", (int)System.Math.Round(angle));
			}
			if (shape.FlipH && shape.FlipV)
				style.Append(";flip:x y");
			else if (shape.FlipH)
				style.Append(";flip:x");
			else if (shape.FlipV)
				style.Append(";flip:y");
			// The attribute is appended only when Hidden is true, so its value here is always
			// "hidden".
			if (shape.Hidden)
				style.AppendFormat(";visibility:{0}", shape.Hidden ? "hidden" : "visible");
			switch (shape.ShapeType)
			{
				case ShapeKind.Freeform: // freeform
					#region VML: freeform
					attributes.Add("style", style.ToString());
					// The coordinate space is one unit smaller than the style size in each
					// direction; for example, width 1005 and height 600 give coordsize "1004,599".
					attributes.Add("coordsize", string.Format("{0},{1}", shapeWidth - 1, shapeHeight - 1));
					StringBuilder path = new StringBuilder();
					// Turns the vertex array and segment codes into a compact VML path. A command
					// letter is written only when it changes; otherwise a comma continues the
					// previous command. Zero coordinates are left empty. For example, vertices
					// (0,0),(100,0),(100,50) with segments 0x4000, 0xAC00, 2, 0x6001, 0x8000 yield
					// "m,l100,,100,50xe".
					int[,] vertices = shape.Vertices;
					int[] segments = shape.SegmentInfo;
					if (vertices != null && segments != null)
					{
						int pointIndex = 0;
						string command = string.Empty;
						string lastCommand = string.Empty;
						for (int segment = 0; segment < segments.Length; segment++)
						{
							int pointCount = 0;
							// The first point of each segment is preloaded here; reads past the
							// end of the vertex array fall back to 0 rather than throwing.
							int pointX = pointIndex < vertices.GetLength(0) ? vertices[pointIndex, 0] : 0;
							int pointY = pointIndex < vertices.GetLength(0) ? vertices[pointIndex, 1] : 0;
							switch (segments[segment])
							{
								case 0x4000: // moveto
									command = "m";
									pointCount = 1;
									break;
								case 0x6001: // close
									// A trailing comma is dropped before the close mark so that
									// "x" follows the last coordinate directly.
									if (path.Length > 0 && path[path.Length - 1] == ',')
										path.Remove(path.Length - 1, 1);
									path.Append('x');
									break;
								case 0x8000: // end
									if (command.Equals("l") || command.Equals("c"))
									{
										if (path[path.Length - 1] == ',')
											path.Length--;
									}
									path.Append('e');
									break;
								case 0xAC00: // lineto
									// Lineto and curveto consume a point themselves only when the
									// current vertex is the last one; otherwise they just set the
									// command, and a following count segment supplies the points.
									pointCount = (pointIndex == vertices.GetLength(0) - 1) ? 1 : 0;
									command = "l";
									break;
								case 0xAD00: // curveto
									pointCount = (pointIndex == vertices.GetLength(0) - 1) ? 1 : 0;
									command = "c";
									break;
								case 1: // continuing current command
									pointCount = segments[segment];
									break;
								case 0x2001:
									pointCount = 3;
									break;
								case 0:
									break;
								// Any other code below 0x2000 is read as a point count; codes at
								// or above 0x2000 that are not listed add nothing to the path.
								default:
									if (segments[segment] < 0x2000)
										pointCount = segments[segment];
									break;
							}
							for (int point = 0; point < pointCount; point++)
							{
								// Points after the first in a segment are read here and separated
								// by a comma; the first point uses the values preloaded above.
								if (point > 0 && pointIndex < vertices.GetLength(0))
								{
									pointX = vertices[pointIndex, 0];
									pointY = vertices[pointIndex, 1];
									path.Append(',');
								}
								if (command.Length > 0)
								{
									// Only write out commands if they have changed from the last command
									if (command.Equals(lastCommand))
										path.Append(',');
									else
										path.Append(command);
									lastCommand = command;
									command = string.Empty;
								}
								// Zero coordinates are omitted, leaving an empty slot between
								// commas, so (0,0) is written as ",".
								if (pointX != 0)
									path.Append(pointX);
								path.Append(',');
								if (pointY != 0)
									path.Append(pointY);
								pointIndex++;
							}
						}
					}
					attributes.Add("path", path.ToString());
					if (!shape.HasLine)
					{
						attributes.Add("stroked", "f");
					}
					// An empty list is skipped when children are written, so this key produces no
					// path child element.
					attributeParts = new List<string[]>();
					elements.Add("path", attributeParts);
					#endregion
					break;
				case ShapeKind.Line: // line
					#region VML: line
					elementName = "line";
					// The endpoints come straight from the element without the ×20 scaling applied
					// to the other kinds.
					SD.Point from = shape.Element.StartPoint;
					SD.Point to = shape.Element.EndPoint;
					attributes.Add("style", string.Format("position:{0}", "absolute"));
					attributes.Add("from", string.Format("{0},{1}", from.X, from.Y));
					attributes.Add("to", string.Format("{0},{1}", to.X, to.Y));
					#endregion
					break;
				case ShapeKind.Rectangle: // rectangle
					#region VML: rectangle
					elementName = "rect";
					attributes.Add("style", style.ToString());
					attributeParts = new List<string[]>();
					elements.Add("path", attributeParts);
					#endregion
					break;
				case ShapeKind.Ellipse: // ellipse/oval
					#region VML: ellipse
					elementName = "oval";
					attributes.Add("style", style.ToString());
					attributeParts = new List<string[]>();
					elements.Add("path", attributeParts);
					#endregion
					break;
				case ShapeKind.PictureFrame: // image as freeform
					#region VML: image as freeform
					attributes.Add("style", style.ToString());
					// Clearing the name makes the id fall back to the _x0000_s form built from
					// ShapeId.
					shapeName = string.Empty;
					if (shape.Picture != null && shape.Picture.Image != null)
					{
						string link = this.RegisterImage(shape.Picture.Image, shape.Picture.ImageFormat);
						// Backslashes become forward slashes before the lookup, so the index is
						// found against the link in that form.
						link = link.Replace('\\', '/');
						int relationshipId = 1 + this.hyperlinkTargets[this.currentPartName].IndexOf(link);
						attributeParts = new List<string[]>();
						attributeParts.Add(new string[] { "r", "id", string.Format("rId{0}", relationshipId) });
						attributeParts.Add(new string[] { "o", "title", shape.Picture.Description });
						elements.Add("imagedata", attributeParts);
					}
					else
					{
						attributeParts = new List<string[]>();
						attributeParts.Add(new string[] { "o", "detectmouseclick", "t" });
						elements.Add("fill", attributeParts);
					}
					// A picture frame always gets connecttype="none", plus extrusionok when it has
					// no picture at all.
					attributeParts = new List<string[]>();
					if (shape.Picture == null)
						attributeParts.Add(new string[] { "o", "extrusionok", "t" });
					attributeParts.Add(new string[] { "o", "connecttype", "none" });
					elements.Add("path", attributeParts);
					#endregion
					break;
				case ShapeKind.TextBox: // textbox
					#region VML: textbox
					// Reversed suppresses mso-wrap-style entirely. Otherwise fit-to-text shapes
					// get "none" and the rest get "tight".
					if (!shape.Reversed)// wrap text
					{
						if (shape.FitShapeToText)// resize to fit
						{
							style.AppendFormat(";mso-wrap-style:{0}", "none");
						}
						else
						{
							style.AppendFormat(";mso-wrap-style:{0}", "tight");
						}
					}
					attributes.Add("style", style.ToString());
					// This cast requires a VML text box's element to be an RtfShape; when its
					// content is empty, shape.TextContent is used instead.
					textContent = ((RtfShape)element).Content;
					if (textContent == null || textContent.Count == 0)
					{
						textContent = shape.TextContent;
					}
					#endregion
					break;
				default:
					attributes.Add("style", style.ToString());
					break;
			}
			// Fill and stroke attributes are built for every kind except PictureFrame, whose fill
			// child, if any, was set in its case above.
			if (shape.ShapeType != ShapeKind.PictureFrame)
			{ // filled.  v:fill element is tied to the filled attribute.
				// The cast to RtfShape also runs when only IsStrokeOnly is true, so element must
				// be an RtfShape whenever IsStrokeOnly is set.
				if (shape.IsStrokeOnly || element is RtfShape && ThemeColor.IsTransparent(shape.FillColor))
				{
					RtfShape fillShape = (RtfShape)element;
					// A stroke-only or transparent fill becomes filled="f" unless the RtfShape
					// carries a fill image.
					if (fillShape.Fill2 == null || fillShape.Fill2.Image == null)
					{
						attributes.Add("filled", "f");
					}
				}
				// A visible, non-white fill overrides any earlier "f" with "t" and adds fillcolor;
				// a white fill writes no fillcolor attribute.
				if (shape.Filled && !ThemeColor.IsWhite(shape.FillColor) && !ThemeColor.IsTransparent(shape.FillColor))
				{
					if (attributes.ContainsKey("filled"))
					{
						attributes["filled"] = "t";
					}
					else
					{
						attributes.Add("filled", "t");
					}
					attributes.Add("fillcolor", DocumentContext.ColorToName(shape.FillColor, true));
				}
				// The stroke is described when the line color is visible and either the shape has
				// a line of width 0 or the width is positive.
				if (!ThemeColor.IsTransparent(shape.LineColor) && ((shape.HasLine && shape.LineWidth == 0) || shape.LineWidth > 0))
				{
					if (!shape.HasLine && !attributes.ContainsKey("stroked"))
					{
						attributes.Add("stroked", "f");
					}
					// Black strokes write no strokecolor attribute.
					if (!ThemeColor.IsBlack(shape.LineColor))
					{
						attributes.Add("strokecolor", DocumentContext.ColorToName(shape.LineColor, true));
					}
					// LineWidth is divided by 12700 EMU per point. A width of 0 writes "0", and
					// 9525 (0.75pt) writes no weight; for example, 19050 writes "1.5pt".
					if (shape.LineWidth == 0)
					{
						attributes.Add("strokeweight", "0");
					}
					else if (shape.LineWidth != 9525)
					{
						attributes.Add("strokeweight", string.Format("{0}pt", FormatFloatNoLeadingZero(shape.LineWidth / 12700f)));
					}
					// LineDashing is reinterpreted as DashStyle2; a stroke child is added only
					// when the mapped pattern is non-empty.
					string dashStyle = DashStyleToPattern((DashStyle2)shape.LineDashing);
					if (!string.IsNullOrEmpty(dashStyle))
					{
						attributeParts = new List<string[]>();
						attributeParts.Add(new string[] { string.Empty, "dashstyle", dashStyle });
						elements.Add("stroke", attributeParts);
					}
				}
				else
				{
					// Shapes without a visible stroke are marked stroked="f" unless the freeform
					// case already set it.
					if (!attributes.ContainsKey("stroked"))
					{
						attributes.Add("stroked", "f");
					}
				}
				// FillOpacity is on a 65536 scale, so 32768 writes opacity 0.5; a full 65536
				// writes nothing.
				if (shape.Filled && shape.FillOpacity != 65536) // 100% opacity
				{
					attributeParts = new List<string[]>();
					float opacity = ((float)shape.FillOpacity) / 65536;
					attributeParts.Add(new string[] { string.Empty, "opacity", FormatFloatNoLeadingZero(opacity) });
					elements.Add("fill", attributeParts);
				}
			}
			writer.WriteStartElement(elementName, "urn:schemas-microsoft-com:vml");
			if (string.IsNullOrEmpty(shapeName))
			{
				// The id is ShapeId as four uppercase hex digits; for example, ShapeId 1025 gives
				// "_x0000_s0401".
				writer.WriteAttributeString("id", string.Format("_x0000_s{0}", shape.ShapeId.ToString("X4")));
			}
			else
			{
				writer.WriteAttributeString("id", shapeName);
				writer.WriteAttributeString("spid", string.Format("_x0000_s{0}", shape.ShapeId.ToString("X4")));
			}
			writer.WriteAttributeString("type", string.Format("#_x0000_t{0}", (int)shape.ShapeType));
			foreach (string attributeName in attributes.Keys)
			{
				writer.WriteAttributeString(attributeName, attributes[attributeName]);
			}
			// Each attribute triple is routed by its prefix: "r" goes to the relationships
			// namespace, "o" to the Office namespace, and "" to no namespace. Triples with any
			// other prefix are not written.
			foreach (string elementKey in elements.Keys)
			{
				attributeParts = elements[elementKey];
				if (attributeParts.Count > 0)
				{
					writer.WriteStartElement(elementKey, "urn:schemas-microsoft-com:vml");
					foreach (string[] part in attributeParts)
					{
						switch (part[0])
						{
							case "r":
								writer.WriteAttributeString(part[0], part[1], "http://schemas.openxmlformats.org/officeDocument/2006/relationships", part[2]);
								break;
							case "o":
								writer.WriteAttributeString(part[0], part[1], "urn:schemas-microsoft-com:office:office", part[2]);
								break;
							case "":
								writer.WriteAttributeString(part[1], part[2]);
								break;
						}
					}
					writer.WriteEndElement();
				}
			}
			// An RtfShape's own fill is written only when no fill child was already emitted, and
			// only when it has an image or a non-solid fill mode.
			if (element is RtfShape && ((RtfShape)element).HasFill && !elements.ContainsKey("fill"))
			{
				System.Drawing.Image fillImage = (element as RtfShape).Fill2.Image;
				FillType fillType = (element as RtfShape).Fill2.FillMode;
				if (fillImage != null || fillType != FillType.Solid)
				{
					writer.WriteStartElement("fill", "urn:schemas-microsoft-com:vml");
					if (fillImage != null)
					{
						// The fill image is registered first so that its link can be found in the
						// current part's target list to build the r:id.
						string link = this.RegisterImage(fillImage, Picture2.GetFormat(fillImage));
						int relationshipId = 1 + this.hyperlinkTargets[this.currentPartName].IndexOf(link);
						writer.WriteAttributeString("r", "id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", string.Format("rId{0}", relationshipId));
					}
					if (fillType != FillType.Solid)
					{
						writer.WriteAttributeString("type", FillTypeToXml(fillType));
					}
					writer.WriteEndElement();
				}
			}
			if (textContent != null)
			{
				// Picture frames get a textbox only when they have actual text; other kinds get
				// one whenever content exists, even if it is empty.
				if (shape.ShapeType != ShapeKind.PictureFrame || textContent.Count > 0)
				{
					writer.WriteStartElement("textbox", "urn:schemas-microsoft-com:vml");
					// The textbox style combines text direction with fit-to-text. Horizontal text
					// without fit-to-text gets no style attribute.
					if (shape.TextFlow == RtfTextDirection.Vertical)
					{
						if (shape.FitShapeToText)// resize to fit
						{
							writer.WriteAttributeString("style", "mso-fit-shape-to-text:t;layout-flow:vertical-ideographic");
						}
						else
						{
							writer.WriteAttributeString("style", "layout-flow:vertical-ideographic");
						}
					}
					else if (shape.TextFlow == RtfTextDirection.Vertical270)// vert270degree
					{
						if (shape.FitShapeToText)// resize to fit
						{
							writer.WriteAttributeString("style", "mso-fit-shape-to-text:t;layout-flow:vertical;mso-layout-flow-alt:bottom-to-top");
						}
						else
						{
							writer.WriteAttributeString("style", "layout-flow:vertical;mso-layout-flow-alt:bottom-to-top");
						}
					}
					else if (shape.FitShapeToText)// resize to fit
					{
						writer.WriteAttributeString("style", "mso-fit-shape-to-text:t");
					}
					bool isCollection = textContent is ContentCollection;
					TextElement textElement = shape.Element as TextElement;
					if (textElement != null)
					{
						// Insets come from the text element's indents divided by 635 and formatted
						// by FormatPoints; elements that are not TextElement get "0,0,0,0".
						writer.WriteAttributeString("inset", string.Format("{0},{1},{2},{3}", FormatPoints(textElement.LeftIndent / 635f), FormatPoints(textElement.TopIndent / 635f), FormatPoints(textElement.RightIndent / 635f), FormatPoints(textElement.BottomIndent / 635f)));
					}
					else
					{
						writer.WriteAttributeString("inset", string.Format("{0},{1},{2},{3}", 0, 0, 0, 0));
					}
					// Empty content still writes the textbox element with its style and inset, but
					// no txbxContent.
					if (textContent.Count > 0)
					{
						writer.WriteStartElement("txbxContent", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
						this.WriteContent(writer, textContent, isCollection);
						writer.WriteEndElement();
					}
					writer.WriteEndElement();
				}
			}
			writer.WriteEndElement();
		}
	}
	/// <summary>
	/// Writes shape text. A single Paragraph2 or HyperlinkField goes to its own writer, and those
	/// checks come first, so a paragraph is never wrapped. Any other content is written node by
	/// node through WriteItem, inside one w:p when wrapInParagraph is true; callers pass true for a
	/// ContentCollection.
	/// </summary>
	private void WriteContent(System.Xml.XmlWriter writer, IRtfContent content, bool wrapInParagraph)
	{
		if (content is Paragraph2)
		{
			this.WriteParagraph(writer, (Paragraph2)content);
		}
		else if (content is HyperlinkField)
		{
			this.WriteHyperlink(writer, (HyperlinkField)content);
		}
		else
		{
			if (wrapInParagraph)
			{
				// start paragraph
				writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
			}
			foreach (RtfNode node in content)
			{
				this.WriteItem(writer, node);
			}
			if (wrapInParagraph)
			{
				// end paragraph
				writer.WriteEndElement();
			}
		}
	}
	#endregion
}
