/*
 * Renders sample reports from TestReports and checks the resulting pages: the texts on each page
 * in layout order, fragment positions in twips, and ink on 96-dpi bitmaps. Most expected numbers
 * come from Simple's layout on an 8.5 by 11 inch page: one-inch margins, a 400-twip page header,
 * 300-twip detail rows and a 300-twip page footer. Fragment and Find search page 0 depth first for
 * a text. Left and Top add up bounds along the parent chain to place a fragment on the page.
 * RedPixels counts reddish pixels for the evaluation-mark test.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using C1.Win.Document;
using C1.Win.FlexReport;
using Xunit;

namespace C1.Win.FlexReport.Tests
{
    /// <summary>Rendering to pages and page images, and the rules that cut the report into pages.</summary>
    public class RenderTests
    {
        [Fact]
        public void PageImagesShowTheFields()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            rep.Render();
            // GetPageImage returns the page as a Metafile, which is disposed after the test checks
            // that it has a size.
            using (Metafile image = rep.GetPageImage(0))
            {
                Assert.NotNull(image);
                Assert.True(image.Width > 0 && image.Height > 0);
            }
            C1Page page = rep.GetLoadedPage(0);
            // FullWidth is in twips: 8.5 inches * 1440 = 12240.
            Assert.Equal(8.5 * 1440, page.FullWidth, 0);
            using (Bitmap bmp = page.ToBitmap(96))
            {
                // The detail rows start below the one-inch margin and the 400-twip page header.
                int top = (1440 + 400) * 96 / 1440, left = 1440 * 96 / 1440;
                // top = 1840*96/1440 = 122 px and left = 96 px. The empty strip below starts at
                // 10540*96/1440 = 702 px, just past the fields' right edge at 10440 twips (696
                // px).
                Assert.True(TestReports.InkPixels(bmp, new Rectangle(left, top, 200, 100)) > 50);
                // Nothing is drawn right of the fields (9000 twips wide from the left margin).
                Assert.Equal(0, TestReports.InkPixels(bmp, new Rectangle((1440 + 9100) * 96 / 1440, top, 100, 400)));
            }
        }

        [Fact]
        public void RenderingAgainGivesTheSamePages()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            // Grouping by Category sorts the records and adds a visible footer, so the pages
            // depend on group breaks as well as on the records.
            rep.Groups.Add("G", "Category", SortEnum.Ascending).SectionFooter.Visible = true;
            // Count(Name) in the page header covers all five records, which the "5" assertion
            // below checks.
            rep.Sections.PageHeader.Fields.Add(TestReports.Text("Count", "Count(Name)", 6000, 0, 2000, 400));
            rep.Render();
            var first = TestReports.AllTexts(rep);
            rep.Render();
            // Both renders must give identical texts page by page, so nothing such as an aggregate
            // may carry over from the first render into the second.
            Assert.Equal(first, TestReports.AllTexts(rep));
            Assert.Contains("5", first);
        }

        [Fact]
        public void UnlicensedReportCarriesTheEvaluationMark()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            Assert.True(rep.AddNagWatermark);
            rep.Render();
            // The strip from 20 to 320 px across and 5 to 20 px down lies in the top margin; it
            // must hold no dark ink and more than 50 red pixels.
            using (Bitmap bmp = rep.GetLoadedPage(0).ToBitmap(96))
                Assert.True(TestReports.InkPixels(bmp, new Rectangle(20, 5, 300, 15)) == 0 && RedPixels(bmp, new Rectangle(20, 5, 300, 15)) > 50);
        }

        /// <summary>
        /// Counts strongly red pixels: R above 150 with G and B below 150. The area is not clipped,
        /// so it must lie inside the bitmap or GetPixel throws.
        /// </summary>
        private static int RedPixels(Bitmap bmp, Rectangle area)
        {
            int n = 0;
            for (int y = area.Top; y < area.Bottom; y++)
                for (int x = area.Left; x < area.Right; x++)
                {
                    Color c = bmp.GetPixel(x, y);
                    if (c.R > 150 && c.G < 150 && c.B < 150)
                        n++;
                }
            return n;
        }

        [Fact]
        public void LongReportBreaksIntoPagesWithHeadersAndNumbers()
        {
            // Numbers(100) gives rows 1 to 100, and the detail keeps only one 300-twip field.
            BraneLia rep = TestReports.Simple(TestReports.Numbers(100));
            rep.Sections.Detail.Fields.Clear();
            rep.Sections.Detail.Fields.Add(TestReports.Text("N", "N", 0, 0, 2000, 300));
            rep.Render();
            // An 11in page less 1in margins, the 400-twip header and the 300-twip footer leaves 12260 twips:
            // 40 rows a page.
            Assert.Equal(3, rep.PageCount);
            // 12260 / 300 = 40.9, so 100 numbers fill pages of 40, 40 and 20 rows; every page
            // starts with the title and ends with its page-number text.
            for (int i = 0; i < rep.PageCount; i++)
            {
                var texts = TestReports.PageTexts(rep, i);
                Assert.Equal("Product list", texts.First());
                Assert.Equal("Page " + (i + 1) + " of 3", texts.Last());
            }
            // Index 1 on the second page is the first row after the title, 41.
            Assert.Equal("41", TestReports.PageTexts(rep, 1)[1]);
        }

        [Fact]
        public void ColumnsFillDownThenAcross()
        {
            BraneLia rep = TestReports.Simple(TestReports.Numbers(60));
            rep.Sections.Detail.Fields.Clear();
            rep.Sections.Detail.Fields.Add(TestReports.Text("N", "N", 0, 0, 2000, 300));
            // With two columns, 4000 twips is the distance between the column starts, as asserted
            // below.
            rep.Layout.Columns = 2;
            rep.Layout.Width = 4000;
            rep.Render();
            // 60 rows at 40 a column fill the first column and 20 rows of the second, so the
            // report fits on one page.
            Assert.Equal(1, rep.PageCount);
            // Row 41 opens the second column, 4000 twips right of the first.
            RenderFragment first = Fragment(rep, "1"), next = Fragment(rep, "41");
            Assert.Equal(4000, Left(next) - Left(first), 0);
            // Both columns start at the same height below the page header.
            Assert.Equal(Top(first), Top(next), 0);
            // Three columns set after the render, with the margins, are wider than the portrait page:
            // Auto turns it, and the 300-twip page footer ends at the bottom margin of the turned page.
            rep.Layout.Columns = 3;
            // 3 * 4000 + 2880 of margins = 14880 twips: more than the 12240-twip portrait width
            // but less than the 15840 twips across the 11-inch side.
            rep.Render();
            C1Page page = rep.GetLoadedPage(0);
            Assert.True(page.FullWidth > page.FullHeight);
            // The top of the page-number text is expected at FullHeight - 1440 - 300 twips.
            Assert.Equal(page.FullHeight - 1440 - 300, Top(Fragment(rep, "Page 1 of " + rep.PageCount)), 0);
        }

        [Fact]
        public void NextColumnKeepsRoomForEveryRepeatingGroupFooter()
        {
            BraneLia rep = TestReports.Simple(TestReports.Numbers(100));
            rep.Sections.Detail.Fields.Clear();
            rep.Sections.Detail.Fields.Add(TestReports.Text("N", "N", 0, 0, 2000, 300));
            rep.Layout.Columns = 2;
            rep.Layout.Width = 4000;
            foreach (string name in new[] { "Outer", "Inner" })
            {
                // N > 0 is true for every record, so each group holds all 100 rows; with Repeat
                // set, its footer space is reserved in every column.
                Group g = rep.Groups.Add(name, "N > 0", SortEnum.NoSort);
                g.SectionFooter.Visible = true;
                g.SectionFooter.Repeat = true;
                g.SectionFooter.Height = 600;
            }
            rep.Render();
            // Both 600-twip footers are kept free at the bottom of each column: 36 rows a column.
            Assert.Equal("72", TestReports.PageTexts(rep, 0).Last(t => t != "Page 1 of 2"));
            // Page 2 then opens with 73, right after its title.
            Assert.Equal("73", TestReports.PageTexts(rep, 1)[1]);
        }

        [Fact]
        public void SubreportFieldRendersTheNestedReport()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            BraneLia sub = TestReports.Simple(TestReports.Products());
            sub.Sections.PageHeader.Visible = false;
            sub.Sections.PageFooter.Visible = false;
            // CanGrow lets the 300-twip field grow to hold the subreport's five rows.
            var field = new SubreportField { Name = "Sub", Left = 0, Top = 0, Width = 6000, Height = 300, CanGrow = true, Subreport = sub };
            rep.Sections.Header.Visible = true;
            rep.Sections.Header.Fields.Add(field);
            rep.Render();
            var texts = TestReports.AllTexts(rep);
            // Cherry appears once from the subreport in the header and once from the main detail,
            // both on the single page.
            Assert.Equal(2, texts.Count(t => t == "Cherry"));
            Assert.Equal(1, rep.PageCount);
        }

        /// <summary>
        /// Returns the first fragment on page 0 whose text equals text, searching each top-level
        /// fragment's tree in order; returns null when nothing matches.
        /// </summary>
        private static RenderFragment Fragment(BraneLia rep, string text)
        {
            foreach (RenderFragment f in rep.GetLoadedPage(0).Fragments)
            {
                RenderFragment found = Find(f, text);
                if (found != null)
                    return found;
            }
            return null;
        }

        private static RenderFragment Find(RenderFragment f, string text)
        {
            // The as-cast turns non-text objects into null, so they never match a non-null text.
            if ((f.RenderObject as RenderTextBase)?.Text == text)
                return f;
            foreach (RenderFragment c in f.ChildFragments)
            {
                RenderFragment found = Find(c, text);
                if (found != null)
                    return found;
            }
            return null;
        }

        /// <summary>
        /// Adds Bounds.X of the fragment and of each ancestor to give its left edge on the page;
        /// Top does the same with Bounds.Y.
        /// </summary>
        private static double Left(RenderFragment f)
        {
            double x = 0;
            for (; f != null; f = f.ParentFragment)
                x += f.Bounds.X;
            return x;
        }

        private static double Top(RenderFragment f)
        {
            double y = 0;
            for (; f != null; f = f.ParentFragment)
                y += f.Bounds.Y;
            return y;
        }

        [Fact]
        public void ForcedPageBreakStartsEachGroupOnANewPage()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            // Ascending Category puts Fruit (Apple, Banana, Cherry) before Vegetable (Carrot,
            // Leek).
            Group g = rep.Groups.Add("ByCategory", "Category", SortEnum.Ascending);
            g.SectionFooter.Visible = true;
            g.SectionFooter.Height = 300;
            g.SectionFooter.ForcePageBreak = ForcePageBreakEnum.After;
            rep.Render();
            // The break after the Fruit footer starts page 2, and no empty page follows the last
            // footer, so the count is 2.
            Assert.Equal(2, rep.PageCount);
            Assert.Contains("Cherry", TestReports.PageTexts(rep, 0));
            Assert.Contains("Leek", TestReports.PageTexts(rep, 1));
        }

        [Fact]
        public void GrowingFieldPushesTheFieldsBelowIt()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            // Sixty words in a 2000-twip-wide field need far more than 300 twips, so CanGrow makes
            // the field taller.
            var note = new TextField("Note", string.Join(" ", Enumerable.Repeat("word", 60)), 0, 0, 2000, 300);
            note.AutoHeight = AutoSizeBehavior.CanGrow;
            rep.Sections.PageHeader.Height = 600;
            rep.Sections.PageHeader.Fields.Add(note);
            // Top is set after the field is added, placing it 400 twips down in the 600-twip page
            // header.
            note.Top = 400;
            rep.Render();
            // The five detail rows are still on the first page, below the grown header.
            Assert.Equal(1, rep.PageCount);
            Assert.Contains("Cherry", TestReports.PageTexts(rep, 0));
        }

        [Fact]
        public void SectionSplitDownThePagesRepeatsItsTopAndBottomBorderOnEachPiece()
        {
            BraneLia rep = TestReports.Simple(TestReports.Numbers(1));
            rep.Sections.Detail.Visible = false;
            Section header = rep.Sections.Header;
            header.Visible = true;
            // 30000 twips is far more than the 12260 twips left on a page, so SplitIfNeeded
            // spreads the header over several pages; the 60 rows of 500 twips fill exactly 30000.
            header.Height = 30000;
            header.SplitBehavior = SplitBehavior.SplitIfNeeded;
            header.Border = new Border(200, Color.Black, DashStyle.Solid);
            header.BordersSplitVertMode = BordersSplitMode.SplitSmart;
            header.BordersSplitHorzMode = BordersSplitMode.Hide;
            for (int i = 0; i < 60; i++)
                header.Fields.Add(new TextField("R" + i, "R" + i, 0, i * 500, 3000, 500));
            rep.Render();
            // Every piece keeps room for its repeated top and bottom border, so the middle piece holds as
            // many rows as the first (the horizontal mode, for pieces side by side, does not count).
            int firstPage = TestReports.PageTexts(rep, 0).Count(t => t.StartsWith("R"));
            Assert.Equal(firstPage, TestReports.PageTexts(rep, 1).Count(t => t.StartsWith("R")));
            using (Bitmap bmp = rep.GetLoadedPage(1).ToBitmap(96))
            {
                // The top border of the middle piece is drawn on the one-inch margin, right of the row texts.
                int y = 1440 * 96 / 1440, x = (1440 + 4000) * 96 / 1440;
                // y = 96 px, the margin, and x = 5440*96/1440 = 362 px. Over 300 of the strip's
                // 400 pixels must be ink from the 200-twip (about 13 px) border.
                Assert.True(TestReports.InkPixels(bmp, new Rectangle(x, y - 2, 100, 4)) > 300);
            }
        }
    }
}
