/*
 * Builds small product reports in code through TestReports.Simple and checks the rendered output
 * or the changes to the definition. The cases are the full row list, a descending category group,
 * a price sort, a parameter used by both a filter and an expression, removing a group, and copying
 * the script settings. Each test starts from a new report, so no setting carries over between
 * tests. Most checks read the rendered texts in page order from TestReports.AllTexts.
 */
using System.Linq;
using C1.Win.FlexReport;
using Xunit;

namespace C1.Win.FlexReport.Tests
{
    /// <summary>Reports defined in code: sections, fields, groups, sorting, data and parameters.</summary>
    public class DefinitionTests
    {
        [Fact]
        public void ReportDefinedInCodeShowsEveryRow()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            rep.Render();
            Assert.Equal(1, rep.PageCount);
            var texts = TestReports.AllTexts(rep);
            // Rows print in data order between the title and the page footer, and prices are
            // formatted with two decimals.
            Assert.Equal(new[] { "Product list", "Apple", "1.50", "Carrot", "0.80", "Banana", "2.00", "Leek", "1.20", "Cherry", "4.00", "Page 1 of 1" }, texts);
        }

        [Fact]
        public void GroupAddsHeaderAndFooterSectionsAndSortsTheGroups()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            Group g = rep.Groups.Add("ByCategory", "Category", SortEnum.Descending);
            // The simple report has five sections. Adding a group adds its header and footer,
            // which makes seven, with the group header as the sixth.
            Assert.Equal(7, rep.Sections.Count);
            Assert.Same(rep.Sections[5], g.SectionHeader);
            g.SectionHeader.Visible = true;
            g.SectionHeader.Height = 300;
            g.SectionHeader.Fields.Add(TestReports.Text("Cat", "Category", 0, 0, 3000, 300));
            rep.Render();
            // The filter below keeps only the names. Prices are dropped because they contain a
            // dot, and the title and page text are dropped by their value.
            var texts = TestReports.AllTexts(rep);
            // Descending: the vegetables come first, and each group keeps the data order.
            Assert.Equal(new[] { "Vegetable", "Carrot", "Leek", "Fruit", "Apple", "Banana", "Cherry" },
                texts.Where(t => !t.Contains(".") && t != "Product list" && !t.StartsWith("Page")).ToArray());
        }

        [Fact]
        public void SortDefinitionOrdersTheRecords()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            // Sorting by Price in descending order replaces the data order: Cherry at 4.00 comes
            // first and Carrot at 0.80 comes last.
            rep.DataSource.SortDefinitions.Add(new SortDefinition("Price", SortDirection.Descending));
            rep.Render();
            var prices = TestReports.AllTexts(rep).Where(t => t.Contains(".")).ToArray();
            Assert.Equal(new[] { "4.00", "2.00", "1.50", "1.20", "0.80" }, prices);
        }

        [Fact]
        public void ParameterIsReadByExpressionsAndFilter()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            var p = new ReportParameter { Name = "MinPrice", DataType = C1.Win.Document.ParameterType.Float, Value = 1.4 };
            rep.Parameters.Add(p);
            // With MinPrice at 1.4, the filter keeps Apple (1.50), Banana (2.00) and Cherry (4.00)
            // and drops Carrot (0.80) and Leek (1.20).
            rep.DataSource.Filter = "Price >= [MinPrice]";
            // The same parameter is read by name in a field expression, which prints From 1.4 in
            // the page header.
            rep.Sections.PageHeader.Fields.Add(TestReports.Text("Limit", "\"From \" & MinPrice", 6000, 0, 3000, 400));
            rep.Render();
            var texts = TestReports.AllTexts(rep);
            Assert.Contains("From 1.4", texts);
            Assert.Contains("Apple", texts);
            Assert.DoesNotContain("Carrot", texts);
            Assert.DoesNotContain("Leek", texts);
        }

        [Fact]
        public void RemovingAGroupRemovesItsSectionsAndFields()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            Group g = rep.Groups.Add("G", "Category", SortEnum.Ascending);
            g.SectionFooter.Fields.Add(TestReports.Text("Total", "Sum(Price)", 0, 0, 2000, 300));
            // The count is taken after the footer field is added. Removing the group must
            // therefore remove that field together with both group sections, taking the report
            // back to five sections.
            int fields = rep.Fields.Count;
            rep.Groups.Remove(g);
            Assert.Equal(5, rep.Sections.Count);
            Assert.Equal(fields - 1, rep.Fields.Count);
        }

        [Fact]
        public void CopiedDefinitionKeepsTheScriptSettings()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            rep.IgnoreScriptErrors = false;
            rep.ExposeScriptObjects = true;
            var copy = new BraneLia();
            // The copy is a new report, and the asserts check that both script flags match the
            // source after CopyDefinitionFrom.
            copy.CopyDefinitionFrom(rep);
            Assert.False(copy.IgnoreScriptErrors);
            Assert.True(copy.ExposeScriptObjects);
        }
    }
}
