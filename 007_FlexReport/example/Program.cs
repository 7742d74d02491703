using System;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using C1.Win.Document;
using C1.Win.FlexReport;
using C1.Win.FlexReport.Chart;
using C1.Win.Document.Export;

/// <summary>
/// Defines a report over a few rows (page header, a bar chart of the prices by category in the report header, a
/// group by category with its header and footer, a detail of text fields, page numbers in the page footer), saves its definition as XML and loads it into a new report,
/// renders the pages, writes each page as a PNG image and exports the report to RTF.
/// Usage: C1.Win.FlexReport.Example [output folder]
/// </summary>
internal static class Program
{
    private static int Main(string[] args)
    {
        string folder = args.Length > 0 ? args[0] : ".";
        Directory.CreateDirectory(folder);

        BraneLia report = Define(Products());
        string xml = Path.Combine(folder, "products.flxr");
        report.Save(xml);
        Console.WriteLine("saved " + xml);

        var loaded = new BraneLia();
        loaded.Load(xml, "Products");
        loaded.DataSource.Recordset = Products();
        loaded.Render();
        Console.WriteLine("pages: " + loaded.PageCount);

        for (int i = 0; i < loaded.PageCount; i++)
        {
            C1Page page = loaded.GetLoadedPage(i);
            string png = Path.Combine(folder, "page" + (i + 1) + ".png");
            using (Bitmap bmp = page.ToBitmap(96))
                bmp.Save(png, ImageFormat.Png);
            Console.WriteLine("wrote " + png);
        }

        string rtf = Path.Combine(folder, "products.rtf");
        // As flowing text: word processors show it (the paged form sets each page as a group of placed text boxes).
        loaded.Export(new RtfFilter { FileName = rtf, Paged = false });
        Console.WriteLine("exported " + rtf + " (" + new FileInfo(rtf).Length + " bytes)");
        return 0;
    }

    private static DataTable Products()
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
        t.Rows.Add("Spinach", "Vegetable", 2.4);
        return t;
    }

    private static BraneLia Define(DataTable data)
    {
        var report = new BraneLia();
        report.ReportName = "Products";
        report.DataSource.Recordset = data;
        report.Layout.Width = 9000;

        Section pageHeader = report.Sections.PageHeader;
        pageHeader.Height = 600;
        pageHeader.Visible = true;
        var title = new TextField("Title", "Products by category", 0, 0, 9000, 500);
        title.Font.Font = new Font("Arial", 16, FontStyle.Bold);
        pageHeader.Fields.Add(title);

        Section header = report.Sections.Header;
        header.Height = 3000;
        header.Visible = true;
        var chart = new ChartField { Name = "PriceChart", Left = 0, Top = 0, Width = 6000, Height = 2900 };
        chart.ChartGroup2D.ChartType = Chart2DType.Bar;
        chart.ChartData.CategoryGroups.AddNewValue("Category");
        chart.ChartData.SeriesValues.AddNewSeries("Price");
        chart.Header.Text = "Prices by category";
        header.Fields.Add(chart);

        Group byCategory = report.Groups.Add("ByCategory", "Category", SortEnum.Ascending);
        Section groupHeader = byCategory.SectionHeader;
        groupHeader.Height = 400;
        groupHeader.Visible = true;
        var category = new TextField("CategoryField", null, 0, 50, 6000, 350);
        category.Text.Expression = "\"Category: \" & Category";
        category.Font.Font = new Font("Arial", 10, FontStyle.Bold);
        groupHeader.Fields.Add(category);
        Section groupFooter = byCategory.SectionFooter;
        groupFooter.Height = 400;
        groupFooter.Visible = true;
        var total = new TextField("TotalField", null, 3000, 0, 3000, 350);
        total.Text.Expression = "\"Total: \" & Format(Sum(Price), \"0.00\")";
        groupFooter.Fields.Add(total);

        Section detail = report.Sections.Detail;
        detail.Height = 300;
        detail.Visible = true;
        var name = new TextField("NameField", null, 300, 0, 2700, 300);
        name.Text.Expression = "Name";
        detail.Fields.Add(name);
        var price = new TextField("PriceField", null, 3000, 0, 1500, 300);
        price.Text.Expression = "Price";
        price.Format = "0.00";
        price.Align = FieldAlignEnum.RightTop;
        detail.Fields.Add(price);

        Section pageFooter = report.Sections.PageFooter;
        pageFooter.Height = 400;
        pageFooter.Visible = true;
        var pageNo = new TextField("PageNumber", null, 0, 50, 9000, 300);
        pageNo.Text.Expression = "\"Page \" & [Page] & \" of \" & [Pages]";
        pageNo.Align = FieldAlignEnum.CenterTop;
        pageFooter.Fields.Add(pageNo);
        return report;
    }
}
