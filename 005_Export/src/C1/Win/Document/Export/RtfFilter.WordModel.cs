// The piece of RtfFilter that writes to an outside Word object model (no package serves it; nothing calls it): left out of the build.
using System;
using System.Collections.Generic;
using System.Text;
using System.Drawing;
using C1.C1Word;
using C1.C1Word.Objects;
using C1.Win.Interop;
using GcWord = GrapeCity.Documents.Word;
using GapeSoftware = GrapeCity.Documents.Word.Paragraph;

namespace C1.Win.Document.Export
{
    public partial class RtfFilter
    {
        /// <summary>
        /// Parses RTF text and adds each body item to a Word range, recursively.
        /// </summary>
        internal static void AddDrawnItems2(
            string rtfText,
            GcWord.Range range,
            Style style,
            UnitTypeEnum unit)
        {
            // A separate DocumentContext parses the RTF, so nested RTF never mixes into the
            // caller's document.
            var dColl = new DocumentContext();
            dColl.LoadFromString(rtfText);

            // Each item is mapped into the same range, in order, so the items follow one another
            // in the Word output.
            foreach (object item in dColl.CurrentSectionBody.IsInline)
            {
                AddDrawnItem(item, range, style, unit);
            }
        }

        /// <summary>
        /// Maps one model node to Word objects: runs, inline pictures, paragraphs, tables, or
        /// nested RTF. Any other object is written as its string in a new paragraph. A list item
        /// returns the range of its own paragraph, so its later siblings go into it.
        /// </summary>
        private static GcWord.Range AddDrawnItem(
            object obj,
            GcWord.Range documentRange,
            Style defStyle,
            UnitTypeEnum scale)
        {
            // Branches are tested in order and only the first match runs. A node that is neither a
            // run, a picture, a paragraph nor a table falls through to the string case at the end.
            if (obj is TextRun)
            {
                var text = obj as TextRun;
                // The run is created from text.Parent, then its font fields are copied one by one
                // from the run's Font.
                GcWord.Run run = documentRange.Runs.Add(text.Parent);
                run.Font.Name = text.Font.Name;
                run.Font.Size = text.Font.Size;
                run.Font.Italic = text.Font.Italic;
                run.Font.Bold = text.Font.Bold;
                run.Font.Underline = GetWordUnderline(text.ContainingCell);
                run.Font.StrikeThrough = text.Font.Strikeout;
                // An empty fore color is skipped, so the run keeps the color Word gives it.
                if (!StructureFilter.IsEmptyColor(text.ForeColor))
                    run.Font.Color.RGB = text.ForeColor;
            }
            else if (obj is Picture2)
            {
                var e = obj as Picture2;
                System.Drawing.Image pict = e.Parent;
                // The image's width and height are handed to Pictures.Add, and the size is then
                // overwritten from e.ContainingParagraph and e.ContainingRow.
                int w = pict.Width, h = pict.Height;
                byte[] jpegBytes;
                // The MIME type is built from the format's ToString. This only gives a proper type
                // for known formats.
                string fmt = pict.RawFormat.ToString().ToLower();
                using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
                {
                    // The image is saved in its own RawFormat, so the bytes keep the source
                    // encoding and match the MIME type built above; jpegBytes holds any format,
                    // not only JPEG.
                    pict.Save(ms, pict.RawFormat);
                    ms.Flush();
                    jpegBytes = ms.ToArray();
                }
                var gp = documentRange.Pictures.Add(jpegBytes, "image/" + fmt, w, h);
                // The picture is set inline, so it flows with the text of the range it was added
                // to.
                gp.WrapFormat.Type = GcWord.WrapType.Inline;
                gp.Size.Width.Value = e.ContainingParagraph;
                gp.Size.Height.Value = e.ContainingRow;
            }
            else if (obj is Paragraph2)
            {
                var e = obj as Paragraph2;

                GapeSoftware paragraph;
                // When the range already has text frames and paragraphs, content is added to the
                // last paragraph instead of a new one.
                if (documentRange.TextFrames.Count > 0 && documentRange.Paragraphs.Count > 0)
                    paragraph = documentRange.Paragraphs.Last;
                else
                    paragraph = documentRange.Paragraphs.Add();

                // The style is applied before the list indent, because ApplyParagraphStyle sets
                // FirstLineIndent outright. Done the other way round, it would wipe out the
                // addition on the next line.
                ApplyParagraphStyle(e, paragraph, defStyle, scale);
                var listItem = obj as ListItem;
                // Only a node that is both a Paragraph2 and a ListItem gets here. Its first-line
                // indent grows by LeftWidth times 20: a LeftWidth of 18 adds 360.
                if (listItem != null) paragraph.Format.Indentation.FirstLineIndent += listItem.LeftWidth * 20;
                GcWord.Range paragraphRange = paragraph.GetRange();
                // Child runs and pictures go into this paragraph's range. A child list item is
                // mapped into the outer range and returns its own paragraph range. Later children
                // then go into that paragraph instead of this one.
                foreach (object item in e.ContainingSpan)
                {
                    if (item is ListItem)
                    {
                        paragraphRange = AddDrawnItem(item, documentRange, defStyle, scale);
                    }
                    else
                    {
                        AddDrawnItem(item, paragraphRange, defStyle, scale);
                    }
                }
                // Returning the list item's range is what lets the caller at the loop above switch
                // to it; any other paragraph returns documentRange below.
                if (listItem != null) return paragraphRange;
            }
            else if (obj is Table2)
            {
                var table = obj as Table2;

                var columns = table.ContainingRow.Count;
                var rows = table.ContainingParagraph;
                // The Word table is created at full size before any cell is filled, so every cell
                // index below is expected to exist already.
                var t = documentRange.Tables.Add(rows, columns);

                // The table-level borders go through ApplyBookBorders, which also sets the inside
                // borders when the target is a table border collection.
                ApplyBookBorders(table, t.Format.Borders);

                // This loop runs up to the column count while indexing rows, so it only covers
                // every row when the table has as many rows as columns.
                for (int r = 0; r < columns; r++)
                {
                    var dr = table.ContainingRow[r];
                    var wr = t.Rows[r];

                    // Cells are taken from the source row's ContainingSection, and wr.Cells[c] is
                    // indexed with the same c, so the Word row needs at least as many cells.
                    for (int c = 0; c < dr.ContainingSection.Count; c++)
                    {
                        var dc = dr.ContainingSection[c];
                        var wrc = wr.Cells[c];

                        // The width type is set to points before the value, so dc.TopStyle is read
                        // as a width in points.
                        wrc.Format.PreferredWidth.Type = GcWord.PreferredWidthType.Points;
                        wrc.Format.PreferredWidth.Value = dc.TopStyle;

                        ApplyBookBackground(dc, wrc.Format.Shading);

                        // The Word cell's border collection is passed here. A source cell that is
                        // a BorderedFrame can therefore also get its diagonal borders.
                        ApplyBookBorders(dc, wrc.Format.Borders);

                        GcWord.Range wr2 = wrc.GetRange();
                        // Each content item is mapped recursively into the cell's own range, so
                        // paragraphs, runs, pictures and nested tables land inside the cell.
                        foreach (object contentItem in dc.HorizontalColor)
                        {
                            AddDrawnItem(contentItem, wr2, defStyle, scale);
                        }
                    }
                }
            }
            else
            {
                string s = obj.ToString();
                // A string that begins with an RTF header is parsed and mapped item by item,
                // through AddDrawnItems2, into the same range. Any other string becomes one plain
                // paragraph.
                if (s.StartsWith("{\\rtf"))
                {
                    AddDrawnItems2(s, documentRange, defStyle, scale);
                }
                else
                {
                    GapeSoftware pp = documentRange.Paragraphs.Add(s);
                    GsWordFilter.ApplyParagraphFormat(scale, defStyle, pp, false);
                }
            }
            // Every case but a list item hands back the range it was given, so a caller that
            // stores the result keeps writing where it was.
            return documentRange;
        }

        private static void ApplyParagraphStyle(Paragraph2 p, GapeSoftware documentParagraph, Style defStyle, UnitTypeEnum scale)
        {
            // Only TopToBottom and BottomToTop change the flow direction; any other value leaves
            // the paragraph's existing direction as it is.
            var rRightToLeft = p.BottomStyle;
            if (rRightToLeft == RtfTextDirection.TopToBottom)
            {
                documentParagraph.Format.TextFlowDirection = GcWord.TextFlowDirection.LeftToRightTopToBottom;
            }
            else if (rRightToLeft == RtfTextDirection.BottomToTop)
            {
                documentParagraph.Format.TextFlowDirection = GcWord.TextFlowDirection.BottomToTopLeftToRight;
            }

            // Alignment values not listed here leave the Word paragraph's alignment unchanged;
            // None2 is written as left alignment.
            switch (p.BottomColor)
            {
                case Alignment.Center2:
                    documentParagraph.Format.Alignment = GcWord.ParagraphAlignment.Center;
                    break;
                case Alignment.Justified:
                    documentParagraph.Format.Alignment = GcWord.ParagraphAlignment.Both;
                    break;
                case Alignment.None2:
                    documentParagraph.Format.Alignment = GcWord.ParagraphAlignment.Left;
                    break;
                case Alignment.Right2:
                    documentParagraph.Format.Alignment = GcWord.ParagraphAlignment.Right;
                    break;
            }

            // The three indents are assigned outright, replacing whatever the Word paragraph had;
            // AddDrawnItem adds the list indent only after this.
            documentParagraph.Format.Indentation.FirstLineIndent = p.Parent;
            documentParagraph.Format.Indentation.LeftIndent = p.IsBlockContainer;
            documentParagraph.Format.Indentation.RightIndent = p.ContainingCell;

            // 12 is treated as the default line spacing and is left to Word. Any other value
            // becomes an exact spacing.
            if (p.ContainingSection != 12f)
            {
                // For example, a value of 14 becomes an exact line spacing of 14, while exactly 12
                // leaves Word's own spacing in place.
                documentParagraph.Format.Spacing.LineSpacing = p.ContainingSection;
                documentParagraph.Format.Spacing.LineSpacingRule = GcWord.LineSpacingRule.Exact;
            }
            // Spacing of 0.1 or less is ignored, so rounding noise does not override the automatic
            // spacing.
            if (p.ContainingParagraph > .1)
            {
                // For example, 6 before the paragraph sets SpaceBefore to 6, while 0.05 is
                // skipped; the auto flag is cleared together with the value so the value set here
                // is the one used.
                documentParagraph.Format.Spacing.SpaceBefore = p.ContainingParagraph;
                documentParagraph.Format.Spacing.SpaceBeforeAuto = false;
            }
            if (p.ContainingRow > .1)
            {
                documentParagraph.Format.Spacing.SpaceAfter = p.ContainingRow;
                documentParagraph.Format.Spacing.SpaceAfterAuto = false;
            }

            // Shading is applied before the borders; the two are independent settings on the Word
            // format.
            ApplyBookBackground(p, documentParagraph.Format.Shading);

            documentParagraph.Format.WordWrap = p.TopStyle;

            ApplyBookBorders(p, documentParagraph.Format.Borders);
        }

        private static void ApplyBookBackground(RtfShading p, GcWord.Shading paragraphShading)
        {
            // A color with alpha 0, such as Color.Empty or Transparent, is skipped, so Word keeps
            // its default shading color.
            if (p.BackgroundColor.A > 0)
            {
                paragraphShading.BackgroundPatternColor.RGB = p.BackgroundColor;
            }
            if (p.ForegroundColor.A > 0)
            {
                paragraphShading.ForegroundPatternColor.RGB = p.ForegroundColor;
            }
            // A Background pattern sets no texture, which leaves Word's texture as it was; every
            // other pattern goes through ToWordPattern.
            if (p.PatternType != RtfPatternType.Background)
            {
                paragraphShading.Texture = ToWordPattern(p.PatternType);
            }
        }

        private static void ApplyBookBorders(RtfBorders r, GcWord.BorderCollection rBorder)
        {
            // Each side is written only when its style is not None, and then color, line style and
            // width are set together. A side with style None keeps Word's existing border.
            if (r.LeftStyle != BorderStyle.None)
            {
                rBorder.Left.Color.RGB = r.LeftColor;
                rBorder.Left.LineStyle = ToWordBorderStyle(r.LeftStyle);
                rBorder.Left.LineWidth = r.LeftWidth;
            }
            if (r.TopStyle != BorderStyle.None)
            {
                rBorder.Top.Color.RGB = r.TopColor;
                rBorder.Top.LineStyle = ToWordBorderStyle(r.TopStyle);
                // The widths of the four sides come from LeftWidth, Parent, IsBlockContainer and
                // ContainingCell, as these names stand on RtfBorders.
                rBorder.Top.LineWidth = r.Parent;
            }
            if (r.RightStyle != BorderStyle.None)
            {
                rBorder.Right.Color.RGB = r.RightColor;
                rBorder.Right.LineStyle = ToWordBorderStyle(r.RightStyle);
                rBorder.Right.LineWidth = r.IsBlockContainer;
            }
            if (r.BottomStyle != BorderStyle.None)
            {
                rBorder.Bottom.Color.RGB = r.BottomColor;
                rBorder.Bottom.LineStyle = ToWordBorderStyle(r.BottomStyle);
                rBorder.Bottom.LineWidth = r.ContainingCell;
            }

            // Inside horizontal and vertical borders exist only on a table border collection, so
            // they are set only when the target is one.
            if (rBorder is GcWord.TableBorderCollection)
            {
                var tblBorder = rBorder as GcWord.TableBorderCollection;
                if (r.HorizontalStyle != BorderStyle.None)
                {
                    tblBorder.InsideHorizontal.Color.RGB = r.HorizontalColor;
                    tblBorder.InsideHorizontal.LineStyle = ToWordBorderStyle(r.HorizontalStyle);
                    tblBorder.InsideHorizontal.LineWidth = r.ContainingParagraph;
                }
                if (r.VerticalStyle != BorderStyle.None)
                {
                    tblBorder.InsideVertical.Color.RGB = r.VerticalColor;
                    tblBorder.InsideVertical.LineStyle = ToWordBorderStyle(r.VerticalStyle);
                    tblBorder.InsideVertical.LineWidth = r.ContainingRow;
                }
            }

            // Diagonal borders are only set on Word cells from bordered frames.
            if (r is BorderedFrame && rBorder is GcWord.CellBorderCollection)
            {
                var cellBorder = rBorder as GcWord.CellBorderCollection;
                var frame = (BorderedFrame)r;
                if (frame.ContainingRow != BorderStyle.None)
                {
                    // The frame's ContainingRow and ContainingParagraph are compared with
                    // BorderStyle.None, so they hold the diagonal line styles.
                    cellBorder.TopRightToBottomLeft.Color.RGB = frame.ContainingCell;
                    cellBorder.TopRightToBottomLeft.LineStyle = ToWordBorderStyle(frame.ContainingRow);
                    cellBorder.TopRightToBottomLeft.LineWidth = frame.LeftWidth;
                }
                if (frame.ContainingParagraph != BorderStyle.None)
                {
                    cellBorder.TopLeftToBottomRight.Color.RGB = frame.IsBlockContainer;
                    cellBorder.TopLeftToBottomRight.LineStyle = ToWordBorderStyle(frame.ContainingParagraph);
                    cellBorder.TopLeftToBottomRight.LineWidth = frame.Parent;
                }
            }
        }

        private static GcWord.TexturePattern ToWordPattern(RtfPatternType p)
        {
            // When Word has no exact level for a half-step percentage, the half step takes the
            // next Word level up. For example, 7.5 gives Percent10 and 97.5 gives Solid. 12.5,
            // 37.5, 62.5 and 87.5 map to Word's own Percent12, 37, 62 and 87.
            switch (p)
            {
                case RtfPatternType.BackwardDiagonal:
                    return GcWord.TexturePattern.DiagonalStripe;
                case RtfPatternType.Cross:
                    return GcWord.TexturePattern.DiagonalCross;
                case RtfPatternType.DarkBackwardDiagonal:
                    return GcWord.TexturePattern.DiagonalStripe;
                case RtfPatternType.DarkCross:
                    return GcWord.TexturePattern.ThinDiagonalCross;
                case RtfPatternType.DarkForwardDiagonal:
                    return GcWord.TexturePattern.ThinDiagonalStripe;
                case RtfPatternType.DarkHorizontal:
                    return GcWord.TexturePattern.ThinHorizontalStripe;
                case RtfPatternType.DarkVertical:
                    return GcWord.TexturePattern.ThinVerticalStripe;
                case RtfPatternType.DiagonalCross:
                    return GcWord.TexturePattern.DiagonalCross;
                case RtfPatternType.ForwardDiagonal:
                    return GcWord.TexturePattern.DiagonalCross;
                case RtfPatternType.Horizontal:
                    return GcWord.TexturePattern.HorizontalCross;
                case RtfPatternType.Percent5:
                case RtfPatternType.Percent2_5:
                    return GcWord.TexturePattern.Percent5;
                case RtfPatternType.Percent10:
                case RtfPatternType.Percent7_5:
                    return GcWord.TexturePattern.Percent10;
                case RtfPatternType.Percent12_5:
                    return GcWord.TexturePattern.Percent12;
                case RtfPatternType.Percent15:
                    return GcWord.TexturePattern.Percent15;
                case RtfPatternType.Percent20:
                case RtfPatternType.Percent17_5:
                    return GcWord.TexturePattern.Percent20;
                case RtfPatternType.Percent25:
                case RtfPatternType.Percent22_5:
                    return GcWord.TexturePattern.Percent25;
                case RtfPatternType.Percent30:
                case RtfPatternType.Percent27_5:
                    return GcWord.TexturePattern.Percent30;
                case RtfPatternType.Percent32_5:
                case RtfPatternType.Percent35:
                    return GcWord.TexturePattern.Percent35;
                case RtfPatternType.Percent37_5:
                    return GcWord.TexturePattern.Percent37;
                case RtfPatternType.Percent40:
                    return GcWord.TexturePattern.Percent40;
                case RtfPatternType.Percent42_5:
                case RtfPatternType.Percent45:
                    return GcWord.TexturePattern.Percent45;
                case RtfPatternType.Percent50:
                case RtfPatternType.Percent47_5:
                    return GcWord.TexturePattern.Percent50;
                case RtfPatternType.Percent52_5:
                case RtfPatternType.Percent55:
                    return GcWord.TexturePattern.Percent55;
                case RtfPatternType.Percent60:
                case RtfPatternType.Percent57_5:
                    return GcWord.TexturePattern.Percent60;
                case RtfPatternType.Percent62_5:
                    return GcWord.TexturePattern.Percent62;
                case RtfPatternType.Percent65:
                    return GcWord.TexturePattern.Percent65;
                case RtfPatternType.Percent70:
                case RtfPatternType.Percent67_5:
                    return GcWord.TexturePattern.Percent70;
                case RtfPatternType.Percent75:
                case RtfPatternType.Percent72_5:
                    return GcWord.TexturePattern.Percent75;
                case RtfPatternType.Percent80:
                case RtfPatternType.Percent77_5:
                    return GcWord.TexturePattern.Percent80;
                case RtfPatternType.Percent82_5:
                case RtfPatternType.Percent85:
                    return GcWord.TexturePattern.Percent85;
                case RtfPatternType.Percent87_5:
                    return GcWord.TexturePattern.Percent87;
                case RtfPatternType.Percent90:
                    return GcWord.TexturePattern.Percent90;
                case RtfPatternType.Percent92_5:
                case RtfPatternType.Percent95:
                    return GcWord.TexturePattern.Percent95;
                case RtfPatternType.Solid:
                case RtfPatternType.Percent97_5:
                    return GcWord.TexturePattern.Solid;
                case RtfPatternType.Vertical:
                    return GcWord.TexturePattern.VerticalStripe;
                default:
                    // Background and any pattern not listed give Clear, so no texture is drawn.
                    return GcWord.TexturePattern.Clear;
            }
        }

        private static GcWord.LineStyle ToWordBorderStyle(BorderStyle id)
        {
            switch (id)
            {
                case BorderStyle.Striped:
                    return GcWord.LineStyle.DashDotStroked;
                case BorderStyle.Dashed:
                    return GcWord.LineStyle.Dashed;
                case BorderStyle.DashedSmall:
                    return GcWord.LineStyle.DashSmallGap;
                case BorderStyle.DotDash:
                    return GcWord.LineStyle.DotDash;
                case BorderStyle.DotDotDash:
                    return GcWord.LineStyle.DotDotDash;
                case BorderStyle.Dotted:
                    return GcWord.LineStyle.Dotted;
                case BorderStyle.Double:
                    return GcWord.LineStyle.Double;
                case BorderStyle.Thick:
                    return GcWord.LineStyle.DoubleD;
                case BorderStyle.DoubleWavy:
                    return GcWord.LineStyle.DoubleWave;
                case BorderStyle.Embossed:
                    return GcWord.LineStyle.ThreeDEmboss;
                case BorderStyle.Engraved:
                    return GcWord.LineStyle.ThreeDEngrave;
                case BorderStyle.Hairline:
                    return GcWord.LineStyle.BasicThinLines;
                case BorderStyle.Single:
                // Shadowed has no separate line style here and is written as a single line.
                case BorderStyle.Shadowed:
                    return GcWord.LineStyle.Single;
                case BorderStyle.ThinThickSmall:
                    return GcWord.LineStyle.ThickThinSmallGap;
                case BorderStyle.ThinThickLarge:
                    return GcWord.LineStyle.ThickThinLargeGap;
                case BorderStyle.ThinThickMedium:
                    return GcWord.LineStyle.ThickThinMediumGap;
                case BorderStyle.ThickThinSmall:
                    return GcWord.LineStyle.ThinThickSmallGap;
                case BorderStyle.ThickThinLarge:
                    return GcWord.LineStyle.ThinThickThinLargeGap;
                case BorderStyle.ThickThinMedium:
                    return GcWord.LineStyle.DashDotStroked;
                case BorderStyle.ThinThickThinSmall:
                    return GcWord.LineStyle.ThinThickThinSmallGap;
                case BorderStyle.ThinThickThinLarge:
                    return GcWord.LineStyle.ThinThickThinLargeGap;
                case BorderStyle.ThinThickThinMedium:
                    return GcWord.LineStyle.ThinThickThinMediumGap;
                case BorderStyle.Triple:
                    return GcWord.LineStyle.Triple;
                case BorderStyle.Wavy:
                    return GcWord.LineStyle.Wave;
                default:
                    // A style not listed, including None, gives None, so the border is not drawn.
                    return GcWord.LineStyle.None;
            }
        }

        private static GcWord.Underline GetWordUnderline(UnderlineStyle p)
        {
            // Hairline and Dotted both give a dotted underline.
            switch (p)
            {
                case UnderlineStyle.Words:
                    return GcWord.Underline.Words;
                case UnderlineStyle.Dash:
                    return GcWord.Underline.Dash;
                case UnderlineStyle.DashHeavy:
                    return GcWord.Underline.DashHeavy;
                case UnderlineStyle.DashLong:
                    return GcWord.Underline.DashLong;
                case UnderlineStyle.DashLongHeavy:
                    return GcWord.Underline.DashLongHeavy;
                case UnderlineStyle.Hairline:
                    return GcWord.Underline.Dotted;
                case UnderlineStyle.DotDash:
                    return GcWord.Underline.DotDash;
                case UnderlineStyle.DotDashHeavy:
                    return GcWord.Underline.DotDashHeavy;
                case UnderlineStyle.DotDotDash:
                    return GcWord.Underline.DotDotDash;
                case UnderlineStyle.DotDotDashHeavy:
                    return GcWord.Underline.DottedHeavy;
                case UnderlineStyle.Dotted:
                    return GcWord.Underline.Dotted;
                case UnderlineStyle.DottedHeavy:
                    return GcWord.Underline.DottedHeavy;
                case UnderlineStyle.Double:
                    return GcWord.Underline.Double;
                case UnderlineStyle.Single:
                    return GcWord.Underline.Single;
                case UnderlineStyle.Thick:
                    return GcWord.Underline.Thick;
                case UnderlineStyle.Wave:
                    return GcWord.Underline.Wavy;
                case UnderlineStyle.WaveDouble:
                    return GcWord.Underline.WavyDouble;
                case UnderlineStyle.WaveHeavy:
                    return GcWord.Underline.WavyHeavy;
                default:
                    // Any underline style not listed, including none, gives no underline.
                    return GcWord.Underline.None;
            }
        }

    }
}
