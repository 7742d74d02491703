/*
 * Adds one field of each special kind to a section of the sample report, renders it, and checks
 * the result in three ways: the render objects the field produces, their fragment bounds, and the
 * ink on a 96-dpi bitmap of the first page. Positions are in twips, 1440 to the inch, so at 96 dpi
 * one pixel is 15 twips. FindFragment walks a page's fragment tree to find the fragment of a given
 * render object, for the tests that check sizes. The last two tests cover the paragraph field: its
 * items join into one text, and clearing its content raises ReportDefinitionChanged.
 */
using System.Drawing;
using System.Linq;
using C1.Chart;
using C1.Win.Document;
using C1.Win.FlexReport;
using C1.Win.FlexReport.FlexChart;
using Xunit;

namespace C1.Win.FlexReport.Tests
{
    /// <summary>The chart, barcode, check-box and paragraph fields.</summary>
    public class FieldTests
    {
        [Fact]
        public void ChartFieldTakesOneValuePerRecord()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            // The detail is hidden and the chart sits in the report header, so the chart appears
            // once and still takes one point from each data record.
            rep.Sections.Detail.Visible = false;
            Section header = rep.Sections.Header;
            header.Visible = true;
            header.Height = 3000;
            var chart = new FlexChartField { Name = "Chart", Left = 0, Top = 0, Width = 6000, Height = 3000 };
            chart.Header.Content = "Prices";
            var series = new Series { Name = "Price" };
            series.XExpression = "Name";
            series.YExpression = "Price";
            chart.Series.Add(series);
            header.Fields.Add(chart);
            rep.Render();

            RenderFlexChart rendered = TestReports.RenderObjects<RenderFlexChart>(rep).Single();
            // Categories come in record order from Products, not sorted, with each record's Name
            // on the X axis and its Price on the Y axis.
            Assert.Equal(new[] { "Apple", "Carrot", "Banana", "Leek", "Cherry" }, rendered.Chart.Categories);
            Assert.Equal(new[] { 1.5, 0.8, 2.0, 1.2, 4.0 }, rendered.Chart.Series[0].Values);
            Assert.Equal("Prices", rendered.Chart.Header.Content);
            // The checked area starts 96 px in (the one-inch margin) and 96 + 400*96/1440 = 122 px
            // down, just below the 400-twip page header.
            using (Bitmap bmp = rep.GetLoadedPage(0).ToBitmap(96))
                Assert.True(TestReports.InkPixels(bmp, new Rectangle(96, 96 + 400 * 96 / 1440, 400, 200)) > 200);
        }

        [Fact]
        public void CopiedChartFieldHasItsOwnClusterSize()
        {
            var chart = new FlexChartField { Name = "Chart" };
            var copy = new FlexChartField();
            // The copy takes the original's settings; setting the copy's ClusterSize to 30 must
            // leave the original at its default of 70, so the two do not share options.
            copy.AssignFrom(chart, true);
            copy.Options.ClusterSize.Value = 30;
            Assert.Equal(70, chart.Options.ClusterSize.Value);
        }

        [Fact]
        public void BarCodeFieldDrawsItsSymbol()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            var code = new BarCodeField { Name = "Code", Left = 5000, Top = 0, Width = 2500, Height = 300, BarCode = BarCodeEnum.Code_128auto };
            // The expression appends "-1" to each Name, so the codes read Apple-1, Carrot-1 and so
            // on in record order.
            code.Text.Expression = "Name & \"-1\"";
            rep.Sections.Detail.Fields.Add(code);
            rep.Render();
            var codes = TestReports.RenderObjects<RenderBarCode>(rep);
            Assert.Equal(new[] { "Apple-1", "Carrot-1", "Banana-1", "Leek-1", "Cherry-1" }, codes.Select(c => c.Text).ToArray());
            using (Bitmap bmp = rep.GetLoadedPage(0).ToBitmap(96))
            {
                // top = 1840*96/1440 = 122 px (margin plus page header) and left = 6440*96/1440 =
                // 429 px (margin plus the field's Left of 5000).
                int top = (1440 + 400) * 96 / 1440, left = (1440 + 5000) * 96 / 1440;
                // 2500 twips is 166 px wide; the strip covers the top 15 px of the first row's bar
                // code.
                Assert.True(TestReports.InkPixels(bmp, new Rectangle(left, top, 2500 * 96 / 1440, 15)) > 100);
            }
        }

        [Fact]
        public void CheckBoxFieldShowsTheStateOfItsValue()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            var check = new CheckBoxField { Name = "Cheap", Left = 5000, Top = 0, Width = 1500, Height = 300 };
            // Price < 1.6 is true for Apple (1.5), Carrot (0.8) and Leek (1.2), and false for
            // Banana (2.0) and Cherry (4.0).
            check.Value.Expression = "Price < 1.6";
            check.Text.Value = "cheap";
            check.CheckMark.Style = CheckMarkStyle.CheckBox;
            rep.Sections.Detail.Fields.Add(check);
            rep.Render();
            // The check box symbols: a ticked box for Apple, Carrot and Leek, an empty one for the others.
            var symbols = TestReports.AllTexts(rep).Where(t => t.Length == 1).ToArray();
            Assert.Equal(5, symbols.Length);
            // Each symbol is compared with the first, Apple's ticked one, so the test does not
            // depend on which character draws a tick.
            Assert.Equal(new[] { true, true, false, true, false }, symbols.Select(s => s == symbols[0]).ToArray());
            // The text "cheap" is drawn beside every mark, ticked or not, so it appears five
            // times.
            Assert.Equal(5, TestReports.AllTexts(rep).Count(t => t == "cheap"));
        }

        [Fact]
        public void StandardCheckMarkIsAnImage()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            var check = new CheckBoxField { Name = "Cheap", Left = 5000, Top = 0, Width = 1500, Height = 300 };
            check.Value.Expression = "Price < 1.6";
            check.CheckMark.Style = CheckMarkStyle.Standard;
            rep.Sections.Detail.Fields.Add(check);
            rep.Render();
            // The marks are the embedded images (blank placeholders here), named by state, 13 pixels wide.
            var images = TestReports.RenderObjects<RenderImage>(rep);
            Assert.Equal(new[] { "CheckBoxChecked.png", "CheckBoxChecked.png", "CheckBoxUnchecked.png", "CheckBoxChecked.png", "CheckBoxUnchecked.png" },
                images.Select(i => i.ImageName).ToArray());
            RenderFragment fragment = FindFragment(rep.GetLoadedPage(0).Fragments[0], images[0]);
            // 13 pixels at 15 twips a pixel give 195 twips; the precision argument 0 rounds both
            // values to whole numbers before comparing them.
            Assert.Equal(13 * 15, fragment.Bounds.Width, 0);
        }

        [Fact]
        public void CenteredCheckMarkLeavesTheTextTheWholeField()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            // With the mark centered, the text fragment is expected to span the full 1500 by 300
            // twips of the field, not only the width left beside a mark.
            var check = new CheckBoxField { Name = "Cheap", Left = 5000, Top = 0, Width = 1500, Height = 300, CheckAlign = PictureAlignEnum.CenterMiddle };
            check.Text.Value = "cheap";
            rep.Sections.Detail.Fields.Add(check);
            rep.Render();
            RenderTextBase text = TestReports.RenderObjects<RenderTextBase>(rep).First(t => t.Text == "cheap");
            RenderFragment fragment = FindFragment(rep.GetLoadedPage(0).Fragments[0], text);
            Assert.Equal(1500, fragment.Bounds.Width, 0);
            Assert.Equal(300, fragment.Bounds.Height, 0);
        }

        [Fact]
        public void HiddenDuplicateKeepsTheFieldStyle()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            // The field's value is the constant "same", so every row after the first is a
            // duplicate; each rendered value must still carry a style with parents.
            var field = new Field { Name = "Same", Calculated = true, Text = "\"same\"", HideDuplicates = true, BorderStyle = BorderStyleEnum.Solid };
            field.Left = 6000;
            field.Width = 2000;
            field.Height = 300;
            rep.Sections.Detail.Fields.Add(field);
            rep.Render();
            Assert.All(TestReports.RenderObjects<RenderValue>(rep), v => Assert.NotNull(v.Style.Parents));
        }

        /// <summary>
        /// Depth-first search from f: returns the first fragment whose RenderObject is ro by
        /// reference, or null when no fragment in the subtree holds it.
        /// </summary>
        private static RenderFragment FindFragment(RenderFragment f, RenderObject ro)
        {
            if (f.RenderObject == ro)
                return f;
            foreach (RenderFragment c in f.ChildFragments)
            {
                RenderFragment found = FindFragment(c, ro);
                if (found != null)
                    return found;
            }
            return null;
        }

        [Fact]
        public void ParagraphFieldJoinsItsItems()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            var para = new ParagraphField { Name = "Para", Left = 5000, Top = 0, Width = 3000, Height = 300 };
            var first = new ParagraphText();
            first.Text.Value = "Item: ";
            var second = new ParagraphText();
            second.Text.Expression = "Name";
            second.Font.Font = new Font("Arial", 10, FontStyle.Bold);
            para.Content.Add(first);
            para.Content.Add(second);
            rep.Sections.Detail.Fields.Add(para);
            rep.Render();
            // The constant item and the bold Name item join into one text, which for the last
            // record is "Item: Cherry".
            Assert.Contains("Item: Cherry", TestReports.AllTexts(rep));
        }

        [Fact]
        public void ClearingAParagraphTellsTheReportItChanged()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            var para = new ParagraphField { Name = "Para", Left = 5000, Top = 0, Width = 3000, Height = 300 };
            para.Content.Add("Item");
            rep.Sections.Detail.Fields.Add(para);
            int changes = 0;
            // The handler is attached after the content and the field are added, so only the Clear
            // below can raise the count.
            rep.ReportDefinitionChanged += (s, e) => changes++;
            para.Content.Clear();
            Assert.Equal(0, para.Content.Count);
            Assert.True(changes > 0);
        }
    }
}
