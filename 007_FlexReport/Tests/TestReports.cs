/*
 * Builds the data tables and the sample report that the test classes render, and reads rendered
 * pages back as texts, render objects or counts of dark pixels. Simple binds a DataTable to a
 * report with three parts: a page header holding a title, a detail row with name and price, and a
 * "Page N of M" page footer. The readers walk each page's fragment tree depth first, so texts come
 * back in layout order. The tests rely on the exact rows, sizes and positions set here.
 */
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using C1.Win.Document;
using C1.Win.FlexReport;

namespace C1.Win.FlexReport.Tests
{
    /// <summary>Small report definitions, data and page readers shared by the tests.</summary>
    internal static class TestReports
    {
        /// <summary>
        /// Five rows in a fixed order across two categories; the tests derive sums and page counts
        /// from these prices (Fruit totals 7.5, Vegetable totals 2).
        /// </summary>
        public static DataTable Products()
        {
            var t = new DataTable("Products");
            t.Columns.Add("Name", typeof(string));
            t.Columns.Add("Category", typeof(string));
            t.Columns.Add("Price", typeof(double));
            t.Rows.Add("Apple", "Fruit", 1.5);
            t.Rows.Add("Carrot", "Vegetable", 0.8);
            t.Rows.Add("Banana", "Fruit", 2.0);
            t.Rows.Add("Leek", "Vegetable", 1.2);
            t.Rows.Add("Cherry", "Fruit", 4.0);
            return t;
        }

        /// <summary>
        /// Rows run from 1 to count; a count of 0 gives a table with the column but no rows.
        /// </summary>
        public static DataTable Numbers(int count)
        {
            var t = new DataTable("Numbers");
            t.Columns.Add("N", typeof(int));
            for (int i = 1; i <= count; i++)
                t.Rows.Add(i);
            return t;
        }

        public static TextField Text(string name, string expression, double left, double top, double width, double height)
        {
            // The field starts with no text and then gets an expression, so its value is worked
            // out for each record.
            var f = new TextField(name, null, left, top, width, height);
            f.Text.Expression = expression;
            return f;
        }

        /// <summary>A report with a page header, a detail of two text fields and a page footer with page numbers.</summary>
        public static BraneLia Simple(DataTable data)
        {
            var rep = new BraneLia();
            rep.ReportName = "Simple";
            rep.DataSource.Recordset = data;
            // The layout is 9000 twips wide, while the fields end at 5000 and the title at 6000.
            rep.Layout.Width = 9000;
            Section header = rep.Sections.PageHeader;
            header.Visible = true;
            header.Height = 400;
            // The text passed to this constructor is shown as it stands, unlike the expressions
            // set through Text.
            header.Fields.Add(new TextField("Title", "Product list", 0, 0, 6000, 400));
            Section detail = rep.Sections.Detail;
            detail.Visible = true;
            detail.Height = 300;
            detail.Fields.Add(Text("NameField", "Name", 0, 0, 3000, 300));
            TextField price = Text("PriceField", "Price", 3000, 0, 2000, 300);
            price.Format = "0.00";
            detail.Fields.Add(price);
            Section footer = rep.Sections.PageFooter;
            footer.Visible = true;
            footer.Height = 300;
            // [Page] and [Pages] give the current page and the total, so the footer reads, for
            // example, "Page 1 of 3".
            footer.Fields.Add(Text("PageField", "\"Page \" & [Page] & \" of \" & [Pages]", 0, 0, 4000, 300));
            return rep;
        }

        /// <summary>The texts of a page, in the order they were laid out.</summary>
        public static List<string> PageTexts(BraneLia report, int pageIndex)
        {
            var texts = new List<string>();
            foreach (RenderFragment f in report.GetLoadedPage(pageIndex).Fragments)
                Collect(f, texts);
            return texts;
        }

        /// <summary>The texts of all pages.</summary>
        public static List<string> AllTexts(BraneLia report)
        {
            var texts = new List<string>();
            for (int i = 0; i < report.PageCount; i++)
                texts.AddRange(PageTexts(report, i));
            return texts;
        }

        /// <summary>The render objects of a kind on all pages.</summary>
        public static List<T> RenderObjects<T>(BraneLia report) where T : RenderObject
        {
            var found = new List<T>();
            for (int i = 0; i < report.PageCount; i++)
                foreach (RenderFragment f in report.GetLoadedPage(i).Fragments)
                    CollectObjects(f, found);
            return found;
        }

        private static void Collect(RenderFragment f, List<string> texts)
        {
            // Objects with no text or empty text are skipped, so the list holds only strings that
            // were drawn.
            if (f.RenderObject is RenderTextBase t && !string.IsNullOrEmpty(t.Text))
                texts.Add(t.Text);
            foreach (RenderFragment c in f.ChildFragments)
                Collect(c, texts);
        }

        private static void CollectObjects<T>(RenderFragment f, List<T> found) where T : RenderObject
        {
            // The Contains check keeps each render object once, even when several fragments refer
            // to it.
            if (f.RenderObject is T t && !found.Contains(t))
                found.Add(t);
            foreach (RenderFragment c in f.ChildFragments)
                CollectObjects(c, found);
        }

        /// <summary>The number of pixels of a bitmap that are not (nearly) white.</summary>
        public static int InkPixels(Bitmap bmp, Rectangle area)
        {
            int n = 0;
            // The loops stop at the bitmap's edges, so an area partly outside the bitmap is
            // clipped instead of failing.
            for (int y = area.Top; y < area.Bottom && y < bmp.Height; y++)
                for (int x = area.Left; x < area.Right && x < bmp.Width; x++)
                {
                    Color c = bmp.GetPixel(x, y);
                    // Dark means all three channels are below 160; a red pixel whose R is 160 or
                    // more is not counted.
                    if (c.R < 160 && c.G < 160 && c.B < 160)
                        n++;
                }
            return n;
        }
    }
}
