/*
 * Writes WordprocessingML markup for tables, table rows, table cells and section properties to an
 * XmlWriter. WriteTable writes the table properties and builds a sorted list of column boundary
 * positions called gridLines. It writes that list as tblGrid and then passes the same list to
 * WriteTableRow and WriteTableCell, so each cell's gridSpan comes from those shared boundaries.
 * Each cell returns its right edge, and the row loop uses it as the next cell's left edge.
 * WriteSection gathers inline items into a paragraph it creates, writes the section properties,
 * and for a WordDocument recurses into nested sections. WriteSectionProperties registers header
 * and footer parts and derives their relationship ids from positions in hyperlinkTargets.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Linq;
using System.Xml;

// Docx export to word open xml format
internal partial class DocxPackageWriter
{
    /// <summary>
    /// Writes one w:tbl element: first tblPr, then tblGrid built from gridLines, then every row.
    /// When ColumnValues is non-empty, the grid is the running sum of its widths; for example,
    /// [100, 50] gives gridLines [0, 100, 150]. Otherwise the grid is collected from the right
    /// edges of merge-owning cells across all rows.
    /// </summary>
    private void WriteTable(XmlWriter writer, Table2 table)
    {
        writer.WriteStartElement("tbl", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteStartElement("tblPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // The style reference is written only when the style is present in the document's styles
        // collection, so tblStyle names only styles that exist in the output.
        if (table.Style != null && context.Content.Styles.Contains(table.Style))
        {
            writer.WriteStartElement("tblStyle", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ((Style2)table.Style).Name);
            writer.WriteEndElement();
        }
        // A negative PreferredWidth leaves out tblW entirely. Zero writes w=0 with type auto, and
        // a positive value is converted through ToTwips.
        if (table.PreferredWidth >= 0f)
        {
            writer.WriteStartElement("tblW", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(table.PreferredWidth));
            if (table.PreferredWidth == 0f)
            {
                writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "auto");
            }
            writer.WriteEndElement();
        }
        // Only the center and right members of ContentAlignment produce a value; left and any
        // other value leave the string empty, and then no jc is written.
        string alignment = string.Empty;
        switch (table.Alignment)
        {
            case ContentAlignment.TopCenter:
            case ContentAlignment.MiddleCenter:
            case ContentAlignment.BottomCenter:
                alignment = "center";
                break;
            case ContentAlignment.TopRight:
            case ContentAlignment.MiddleRight:
            case ContentAlignment.BottomRight:
                alignment = "right";
                break;
        }
        if (!string.IsNullOrEmpty(alignment))
        {
            writer.WriteStartElement("jc", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", alignment);
            writer.WriteEndElement();
        }
        // Every table gets the same indent of 78 in dxa units, whatever its content.
        writer.WriteStartElement("tblInd", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "78");
        writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
        writer.WriteEndElement();
        if (table.HasAnyBorder)
        {
            this.WriteBorders(writer, "tblBorders", table, true);
        }
        // Fixed layout makes the widths given in tblGrid and tcW the ones used, rather than widths
        // worked out from the content.
        writer.WriteStartElement("tblLayout", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "fixed");
        writer.WriteEndElement();
        writer.WriteEndElement();
        // gridLines begins with the table's left edge at 0. Every later entry is a column
        // boundary, and the difference between two neighbouring entries is one grid column's
        // width.
        List<float> gridLines = new List<float>();
        gridLines.Add(0f);
        if (table.ColumnValues.Count > 0)
        {
            float position = 0f;
            for (int columnIndex = 0; columnIndex < table.ColumnValues.Count; columnIndex++)
            {
                position += table.ColumnValues[columnIndex];
                gridLines.Add(position);
            }
        }
        else
        {
            // Fallback grid: for each row, the right edge of each merge-owning cell with positive
            // width is added, unless a boundary within 2 units already exists. For example, row
            // widths 100,100 give 100 and 200, and row widths 150,50 give 150 and 200. The second
            // 200 matches the first, so after sorting the grid is [0,100,150,200], and tblGrid
            // gets columns of 100, 50 and 50.
            for (int rowIndex = 0; rowIndex < table.Rows.Count; rowIndex++)
            {
                float position = 0f;
                for (int columnIndex = 0; columnIndex < table.ColumnCount; columnIndex++)
                {
                    RtfCell cell = table[rowIndex, columnIndex];
                    // Null cells, cells that are not merge owners, and cells with zero or negative
                    // width do not move position forward and add no boundary.
                    if (cell != null && cell.IsMainMerged)
                    {
                        float cellWidth = cell.Width;
                        if (cellWidth > 0f)
                        {
                            int found = -1;
                            position += cellWidth;
                            for (int k = 0; k < gridLines.Count; k++)
                            {
                                // The 2-unit tolerance stops rows whose edges differ only slightly
                                // from adding extra, very thin grid columns.
                                if (Math.Abs(gridLines[k] - position) < 2f)
                                {
                                    found = k;
                                    break;
                                }
                            }
                            if (found < 0)
                            {
                                gridLines.Add(position);
                            }
                        }
                    }
                }
            }
            // Rows add boundaries in visiting order, not left to right, so the list is sorted
            // before widths are taken from neighbouring entries.
            gridLines.Sort();
        }
        writer.WriteStartElement("tblGrid", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // gridLines always holds at least the starting 0, so index 0 exists; if there are no
        // boundaries, tblGrid has no gridCol children.
        float previous = gridLines[0];
        for (int index = 1; index < gridLines.Count; index++)
        {
            float width = gridLines[index] - previous;
            writer.WriteStartElement("gridCol", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(width));
            writer.WriteEndElement();
            previous = gridLines[index];
        }
        writer.WriteEndElement();
        // Every row gets the same gridLines list; WriteTableRow reads the table width from it and
        // WriteTableCell works out spans from it.
        for (int rowIndex = 0; rowIndex < table.Rows.Count; rowIndex++)
        {
            this.WriteTableRow(writer, table.Rows[rowIndex], gridLines);
        }
        writer.WriteEndElement();
    }

    /// <summary>
    /// Writes one w:tr element. tblPrEx repeats the table style and sets the top and bottom cell
    /// margins from the row's spacing. trPr carries the height and any trailing unused width. After
    /// that come an optional jc and then the cells, walked from left to right with a running left
    /// position.
    /// </summary>
    private void WriteTableRow(XmlWriter writer, RtfRow row, List<float> gridLines)
    {
        writer.WriteStartElement("tr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "rsidR", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "00000000");
        writer.WriteAttributeString("w", "rsidRPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "00C871B3");
        writer.WriteStartElement("tblPrEx", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        if (row.Table.Style != null && context.Content.Styles.Contains(row.Table.Style))
        {
            writer.WriteStartElement("tblStyle", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ((Style2)row.Table.Style).Name);
            writer.WriteEndElement();
        }
        writer.WriteStartElement("tblCellMar", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteStartElement("top", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        // The spacing values are written through invariant-culture ToString and not through
        // ToTwips, so they go out unchanged as dxa numbers.
        writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", row.SpacingTop.ToString(CultureInfo.InvariantCulture));
        writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
        writer.WriteEndElement();
        writer.WriteStartElement("bottom", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", row.SpacingBottom.ToString(CultureInfo.InvariantCulture));
        writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
        writer.WriteEndElement();
        writer.WriteEndElement();
        writer.WriteEndElement();
        // The last grid line is the full table width. Cells use it as the row width, reduced below
        // when the row covers less than 100 percent.
        float rowWidth = gridLines[gridLines.Count - 1];
        // trPr is written only when the row has its own height or a width below or above 100
        // percent; otherwise the row carries no row properties.
        if (row.Height != 0f || row.WidthPercent != 100)
        {
            writer.WriteStartElement("trPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            if (row.Height != 0f)
            {
                writer.WriteStartElement("trHeight", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                // Any non-zero height is raised to at least 1 before conversion, so a negative
                // height is written as the twips value of 1.
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(Math.Max(1f, row.Height)));
                writer.WriteEndElement();
            }
            if (row.WidthPercent != 100)
            {
                // The part of the width the row leaves out is given as one trailing grid column
                // with a wAfter width. For example, a width of 400 at 75 percent gives remaining
                // 100 and rowWidth 300.
                float remaining = rowWidth * (1f - (float)row.WidthPercent / 100f);
                rowWidth -= remaining;
                writer.WriteStartElement("gridAfter", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "1");
                writer.WriteEndElement();
                writer.WriteStartElement("wAfter", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(remaining));
                writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }
        string alignment = string.Empty;
        // This uses the same horizontal mapping as the table: center and right members produce jc,
        // and other values produce nothing.
        switch (((AlignedItem)row).Alignment)
        {
            case ContentAlignment.TopCenter:
            case ContentAlignment.MiddleCenter:
            case ContentAlignment.BottomCenter:
                alignment = "center";
                break;
            case ContentAlignment.TopRight:
            case ContentAlignment.MiddleRight:
            case ContentAlignment.BottomRight:
                alignment = "right";
                break;
        }
        if (!string.IsNullOrEmpty(alignment))
        {
            writer.WriteStartElement("jc", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", alignment);
            writer.WriteEndElement();
        }
        // position is the left edge of the next cell, in the same units as gridLines. Each
        // WriteTableCell call returns the new value.
        float position = 0f;
        // At most 63 entries of row.Cells are visited. The index moves forward by the column span,
        // and never by less than 1, so the loop always moves on. For example, a cell with ColSpan
        // 3 at index 0 moves the index to 3.
        for (int cellIndex = 0; cellIndex < Math.Min(63, row.Cells.Count); )
        {
            RtfCell cell = row.Cells[cellIndex];
            position = this.WriteTableCell(writer, cell, position, rowWidth, gridLines);
            // For a cell covered by a merge, the step size comes from the merge's owning cell, so
            // the covered cells it spans are skipped.
            if (!cell.IsMainMerged)
            {
                cell = cell.Merged;
            }
            cellIndex += Math.Max(cell.ColSpan, 1);
        }
        writer.WriteEndElement();
    }

    /// <summary>
    /// Writes one w:tc element, with tcPr first and then the content, and returns the left edge for
    /// the next cell. tcW uses the cell's own width. The span is counted from gridLines, starting
    /// at cell.Index, using the width of the merge owner when there is one.
    /// </summary>
    private float WriteTableCell(XmlWriter writer, RtfCell cell, float left, float rowWidth, List<float> gridLines)
    {
        writer.WriteStartElement("tc", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteStartElement("tcPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        float width = cell.Width;
        writer.WriteStartElement("tcW", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(width));
        writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
        writer.WriteEndElement();
        // From here on, width means the width of the merged block, for span counting and for the
        // fallback return value. The tcW already written keeps the cell's own width.
        if (cell.Merged != null)
        {
            width = cell.Merged.Width;
        }
        // Boundaries at or left of left (within 2 units) are skipped. Each boundary further right
        // adds one to the span, and counting stops at the first boundary that reaches left+width
        // within 2 units. For example, with gridLines [0,100,150,200], Index 0, left 0 and width
        // 150, the boundaries 100 and 150 are counted, so span is 2.
        int span = 0;
        int gridIndex = cell.Index;
        for (int i = gridIndex; i < gridLines.Count; i++)
        {
            if (!(left >= gridLines[i] - 2f))
            {
                span++;
                if (left + width <= gridLines[i] + 2f)
                {
                    break;
                }
            }
        }
        // Merges that start horizontally take ColSpan as given instead of the span counted from
        // the grid.
        if (cell.MergeType == CellMergeType.BothStart || cell.MergeType == CellMergeType.HorizontalStart)
        {
            span = cell.ColSpan;
        }
        if (span > 1)
        {
            writer.WriteStartElement("gridSpan", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", span.ToString());
            writer.WriteEndElement();
        }
        // Both start kinds write vMerge with val restart, and both continue kinds write an empty
        // vMerge. Any other merge type writes no vMerge.
        if (cell.MergeType == CellMergeType.VerticalStart || cell.MergeType == CellMergeType.BothStart || cell.MergeType == CellMergeType.VerticalContinue || cell.MergeType == CellMergeType.BothContinue)
        {
            writer.WriteStartElement("vMerge", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            if (cell.MergeType == CellMergeType.VerticalStart || cell.MergeType == CellMergeType.BothStart)
            {
                writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "restart");
            }
            writer.WriteEndElement();
        }
        // Borders are written when the table has no style, or when the cell has borders of its
        // own. Cell margins are tied to the same condition, and WriteCellMargins writes them only
        // when some padding is positive.
        if (cell.Table.Style == null || !((RtfBorders)cell).HasNoBorders)
        {
            this.WriteBorders(writer, "tcBorders", cell, true);
            this.WriteCellMargins(writer, "tcMar", cell);
        }
        // Shading is taken from the first non-transparent background among cell, row and table, in
        // that order. If all three are transparent, the table is chosen, and the check below then
        // writes no shd.
        RtfShading shadingSource;
        if (!ThemeColor.IsTransparent(cell.BackgroundColor))
        {
            shadingSource = cell;
        }
        else if (!ThemeColor.IsTransparent(cell.Row.BackgroundColor))
        {
            shadingSource = cell.Row;
        }
        else
        {
            shadingSource = cell.Table;
        }
        RtfShading shading = shadingSource;
        if (!ThemeColor.IsTransparent(shading.BackgroundColor))
        {
            writer.WriteStartElement("shd", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", PatternToXml(shading.PatternType));
            writer.WriteAttributeString("w", "color", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ColorToXml(shading.ForegroundColor, Color.FromArgb(0, 255, 255, 255)));
            writer.WriteAttributeString("w", "fill", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ColorToXml(shading.BackgroundColor, Color.FromArgb(0, 255, 255, 255)));
            writer.WriteEndElement();
        }
        string verticalAlignment = string.Empty;
        // Vertical alignment is read from the same ContentAlignment value: Middle members map to
        // center and Bottom members to bottom. Top members produce nothing, so no vAlign is
        // written.
        switch (((AlignedItem)cell).Alignment)
        {
            case ContentAlignment.MiddleLeft:
            case ContentAlignment.MiddleCenter:
            case ContentAlignment.MiddleRight:
                verticalAlignment = "center";
                break;
            case ContentAlignment.BottomLeft:
            case ContentAlignment.BottomCenter:
            case ContentAlignment.BottomRight:
                verticalAlignment = "bottom";
                break;
        }
        if (!string.IsNullOrEmpty(verticalAlignment))
        {
            writer.WriteStartElement("vAlign", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", verticalAlignment);
            writer.WriteEndElement();
        }
        // A non-zero TextDirection writes textDirection: TopToBottom maps to tbRl, and any other
        // non-zero value maps to btLr.
        if (cell.TextDirection != 0)
        {
            writer.WriteStartElement("textDirection", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", (cell.TextDirection == RtfTextDirection.TopToBottom) ? "tbRl" : "btLr");
            writer.WriteEndElement();
        }
        writer.WriteEndElement();
        // Each TextRun item is wrapped in its own paragraph. That paragraph has widow control and
        // automatic spacing switched off, single auto line spacing of 240, zero space after, and
        // the cell's horizontal alignment. Other items are written as they are.
        if (cell.Paragraphs.Count > 0)
        {
            bool endsWithParagraph = false;
            foreach (RtfNode item in cell.Paragraphs)
            {
                if (item is TextRun)
                {
                    writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteStartElement("pPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteStartElement("widowControl", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "0");
                    writer.WriteEndElement();
                    writer.WriteStartElement("autoSpaceDN", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "0");
                    writer.WriteEndElement();
                    writer.WriteStartElement("adjustRightInd", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "0");
                    writer.WriteEndElement();
                    writer.WriteStartElement("spacing", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                    writer.WriteAttributeString("w", "lineRule", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "auto");
                    writer.WriteAttributeString("w", "line", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "240");
                    writer.WriteAttributeString("w", "after", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "0");
                    writer.WriteEndElement();
                    string alignment = string.Empty;
                    switch (((AlignedItem)cell).Alignment)
                    {
                        case ContentAlignment.TopCenter:
                        case ContentAlignment.MiddleCenter:
                        case ContentAlignment.BottomCenter:
                            alignment = "center";
                            break;
                        case ContentAlignment.TopRight:
                        case ContentAlignment.MiddleRight:
                        case ContentAlignment.BottomRight:
                            alignment = "right";
                            break;
                    }
                    if (!string.IsNullOrEmpty(alignment))
                    {
                        writer.WriteStartElement("jc", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                        writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", alignment);
                        writer.WriteEndElement();
                    }
                    writer.WriteEndElement();
                    this.WriteItem(writer, item);
                    writer.WriteEndElement();
                    endsWithParagraph = true;
                }
                else
                {
                    // endsWithParagraph records whether the last item written was a paragraph,
                    // either one made here for a TextRun or a Paragraph2 item.
                    endsWithParagraph = (item is Paragraph2);
                    this.WriteItem(writer, item);
                }
            }
            // A WordprocessingML table cell must end with a paragraph, so an empty p is added when
            // the last item was a table or some other non-paragraph block.
            if (!endsWithParagraph)
            {
                writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                writer.WriteEndElement();
            }
        }
        else
        {
            // A cell with no content still gets one paragraph, made here with the current font and
            // the cell's text colour, so the tc is never empty.
            Paragraph2 paragraph = new Paragraph2(cell);
            paragraph.Font = context.CurrentFontValue;
            paragraph.ForegroundColor = cell.ForegroundColor;
            this.WriteItem(writer, paragraph);
        }
        writer.WriteEndElement();
        // The next left edge is the grid line at cell.Index plus the span, counting at least 1.
        // For example, Index 0 with span 2 returns gridLines[2]. When that index falls past the
        // grid, left plus the merged width is returned instead.
        gridIndex += Math.Max(1, span);
        if (gridIndex >= gridLines.Count)
        {
            return left + width;
        }
        return gridLines[gridIndex];
    }

    /// <summary>
    /// Writes one w:sectPr element with, in order: the break type, header and footer references,
    /// page size, margins, page borders, columns and a fixed document grid. isLast only chooses the
    /// constant written as the rsidR attribute.
    /// </summary>
    private void WriteSectionProperties(XmlWriter writer, SectionProperties section, bool isLast)
    {
        writer.WriteStartElement("sectPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "rsidR", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", isLast ? "003E491C" : "00000000");
        // A BreakType of zero writes no type element. EvenPage, Continuous and OddPage map to
        // evenPage, continuous and oddPage.
        if (section.BreakType != 0)
        {
            writer.WriteStartElement("type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            switch (section.BreakType)
            {
                case RtfBorderSide.EvenPage:
                    writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "evenPage");
                    break;
                case RtfBorderSide.Continuous:
                    writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "continuous");
                    break;
                case RtfBorderSide.OddPage:
                    writer.WriteAttributeString("w", "val", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "oddPage");
                    break;
            }
            writer.WriteEndElement();
        }
        // A header part is added only when the header has paragraphs, so an empty header produces
        // no part and no reference.
        if (section.Header.Paragraphs.Count > 0)
        {
            string headerPart = this.AddStoryPart(section.Header);
            // The relationship id is one plus the part's position in the list for the current
            // part; for example, position 2 gives rId3. This relies on AddStoryPart having put the
            // returned name into that list.
            int headerId = 1 + hyperlinkTargets[currentPartName].IndexOf(headerPart);
            writer.WriteStartElement("headerReference", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "default");
            writer.WriteAttributeString("r", "id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", string.Format("rId{0}", headerId));
            writer.WriteEndElement();
        }
        if (section.Footer.Paragraphs.Count > 0)
        {
            string footerPart = this.AddStoryPart(section.Footer);
            int footerId = 1 + hyperlinkTargets[currentPartName].IndexOf(footerPart);
            writer.WriteStartElement("footerReference", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "default");
            writer.WriteAttributeString("r", "id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", string.Format("rId{0}", footerId));
            writer.WriteEndElement();
        }
        var pageSize = section.PageSize;
        // Page size is multiplied by 20 to get twips, rounded, and capped at 32767. For example,
        // 612 by 792 gives 12240 by 15840. A page wider than it is tall is marked landscape.
        int pageWidth = Math.Min((int)Math.Round((double)(pageSize.Width * 20f)), 32767);
        int pageHeight = Math.Min((int)Math.Round((double)(pageSize.Height * 20f)), 32767);
        writer.WriteStartElement("pgSz", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", pageWidth.ToString());
        writer.WriteAttributeString("w", "h", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", pageHeight.ToString());
        if (pageSize.Width > pageSize.Height)
        {
            writer.WriteAttributeString("w", "orient", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "landscape");
        }
        writer.WriteEndElement();
        writer.WriteStartElement("pgMar", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "top", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(section.TopMargin));
        writer.WriteAttributeString("w", "right", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(section.RightMargin));
        writer.WriteAttributeString("w", "bottom", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(section.BottomMargin));
        writer.WriteAttributeString("w", "left", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(section.LeftMargin));
        writer.WriteAttributeString("w", "header", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(section.HeaderDistance));
        writer.WriteAttributeString("w", "footer", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(section.FooterDistance));
        writer.WriteAttributeString("w", "gutter", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "0");
        writer.WriteEndElement();
        // Page borders are written only when at least one side has a positive width. The
        // three-argument overload passes false as the last argument.
        if (((RtfBorders)section).TopWidth > 0f || ((RtfBorders)section).BottomWidth > 0f || ((RtfBorders)section).LeftWidth > 0f || ((RtfBorders)section).RightWidth > 0f)
        {
            this.WriteBorders(writer, "pgBorders", section);
        }
        // num is written only when Columns is non-empty, while the column spacing is always
        // written. Separate col elements follow only if some column has a width other than -1.
        writer.WriteStartElement("cols", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        int columnCount = section.Columns.Count;
        bool hasWidths = false;
        if (columnCount > 0)
        {
            writer.WriteAttributeString("w", "num", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", section.Columns.Count.ToString());
        }
        writer.WriteAttributeString("w", "space", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(section.ColumnSpacing));
        for (int i = 0; i < columnCount; i++)
        {
            if (section.Columns[i].Width != -1f)
            {
                hasWidths = true;
                break;
            }
        }
        if (hasWidths)
        {
            for (int i = 0; i < columnCount; i++)
            {
                RtfColumn column = section.Columns[i];
                writer.WriteStartElement("col", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
                // A width of -1 means no width attribute for that column. The last column gets no
                // space attribute, because no column follows it.
                if (column.Width != -1f)
                {
                    writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(column.Width));
                }
                if (i < columnCount - 1)
                {
                    writer.WriteAttributeString("w", "space", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(column.Space));
                }
                writer.WriteEndElement();
            }
        }
        writer.WriteEndElement();
        // Every section gets the same docGrid linePitch of 360.
        writer.WriteStartElement("docGrid", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        writer.WriteAttributeString("w", "linePitch", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "360");
        writer.WriteEndElement();
        writer.WriteEndElement();
    }

    /// <summary>
    /// Writes a section's body and then its sectPr. Inline items are gathered into one paragraph
    /// made here, and each block item writes any pending paragraph before itself. Nested
    /// SectionProperties items are collected and, only when this section is a WordDocument, written
    /// afterwards through recursion.
    /// </summary>
    private void WriteSection(XmlWriter writer, SectionProperties section, bool isLast = true)
    {
        Paragraph2 paragraph = null;
        List<SectionProperties> subSections = new List<SectionProperties>();
        TocField tocField = section.Toc;
        // ContentBlock items are skipped, and so are empty items. Nested sections are held back so
        // that they come after this section's sectPr.
        foreach (RtfNode item in section.Paragraphs)
        {
            if (!(item is ContentBlock))
            {
                if (item is SectionProperties)
                {
                    subSections.Add((SectionProperties)item);
                }
                else if (!item.IsEmpty)
                {
                    if (item.IsInline)
                    {
                        if (paragraph == null)
                        {
                            paragraph = new Paragraph2(section);
                        }
                        if (item is Picture2)
                        {
                            // A picture's alignment becomes the paragraph's alignment, so the last
                            // picture gathered sets the alignment for the whole paragraph.
                            paragraph.Alignment = ((Picture2)item).Alignment;
                        }
                        paragraph.Add(item);
                    }
                    else
                    {
                        if (paragraph != null)
                        {
                            this.WriteItem(writer, paragraph);
                            paragraph = null;
                            // A TextWrapBreak that directly follows a pending paragraph is dropped
                            // after that paragraph is written, so it adds no extra break.
                            if (item is TextWrapBreak)
                            {
                                continue;
                            }
                        }
                        this.WriteItem(writer, item);
                    }
                }
            }
        }
        // Inline items left pending at the end of the section are written as a final paragraph
        // before the section properties.
        if (paragraph != null)
        {
            this.WriteItem(writer, paragraph);
        }
        // A section that has nested sections after it is not the last one. Its sectPr is then
        // placed inside a paragraph's pPr, with the section's borders as pBdr, which is where
        // WordprocessingML puts the sectPr of a section that is not final.
        isLast &= subSections.Count == 0;
        if (!isLast)
        {
            writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteStartElement("pPr", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            this.WriteBorders(writer, "pBdr", section);
        }
        this.WriteSectionProperties(writer, section, isLast);
        if (!isLast)
        {
            writer.WriteEndElement();
            writer.WriteEndElement();
        }
        // The table-of-contents field, if there is one, goes in its own paragraph after the
        // section properties and is written as one whole field run.
        if (tocField != null)
        {
            writer.WriteStartElement("p", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            this.WriteRunElement(writer, tocField, FieldCharKind.Whole);
            writer.WriteEndElement();
        }
        // Only the last collected subsection is passed isLast true, so it alone writes its sectPr
        // outside a paragraph.
        if (section is WordDocument)
        {
            for (int i = 0; i < subSections.Count; i++)
            {
                this.WriteSection(writer, subSections[i], i == subSections.Count - 1);
            }
        }
    }

    /// <summary>
    /// Writes tcMar only when at least one padding is positive. In that case all four sides are
    /// written, in the order top, left, bottom, right, each converted with ToTwips in dxa.
    /// </summary>
    private void WriteCellMargins(XmlWriter writer, string elementName, RtfCell cell)
    {
        if (cell.LeftPadding > 0f || cell.RightPadding > 0f || cell.TopPadding > 0f || cell.BottomPadding > 0f)
        {
            writer.WriteStartElement(elementName, "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteStartElement("top", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(cell.TopPadding));
            writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
            writer.WriteEndElement();
            writer.WriteStartElement("left", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(cell.LeftPadding));
            writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
            writer.WriteEndElement();
            writer.WriteStartElement("bottom", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(cell.BottomPadding));
            writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
            writer.WriteEndElement();
            writer.WriteStartElement("right", "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
            writer.WriteAttributeString("w", "w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", ToTwips(cell.RightPadding));
            writer.WriteAttributeString("w", "type", "http://schemas.openxmlformats.org/wordprocessingml/2006/main", "dxa");
            writer.WriteEndElement();
            writer.WriteEndElement();
        }
    }

    /// <summary>
    /// Overload for page and paragraph borders; it passes false where table and cell borders pass
    /// true.
    /// </summary>
    private void WriteBorders(XmlWriter writer, string elementName, RtfBorders borders)
    {
        this.WriteBorders(writer, elementName, borders, false);
    }
}
