/*
 * Saves a report definition to a stream and loads it into a new BraneLia. The test then checks
 * groups, fields, expressions and formats, and renders the loaded copy with data. Another test
 * reads the report names back from a saved stream. OlderFormatIsRead parses a hand-written XML
 * document in the older layout through the Load overload that takes an XmlDocument, and checks its
 * out flag.
 */
using System.IO;
using System.Linq;
using System.Xml;
using C1.Win.FlexReport;
using Xunit;

namespace C1.Win.FlexReport.Tests
{
    /// <summary>Report definitions saved as XML and loaded back, in the current and the older format.</summary>
    public class XmlTests
    {
        [Fact]
        public void SavedDefinitionLoadsBackTheSameReport()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            Group g = rep.Groups.Add("ByCategory", "Category", SortEnum.Ascending);
            g.SectionFooter.Visible = true;
            g.SectionFooter.Fields.Add(TestReports.Text("Total", "Sum(Price)", 0, 0, 2000, 300));
            var stream = new MemoryStream();
            rep.Save(stream, false, false);

            var loaded = new BraneLia();
            // A new MemoryStream over the saved bytes starts at position 0, and the report is
            // picked out by its name, "Simple".
            loaded.Load(new MemoryStream(stream.ToArray()), "Simple");
            Assert.Equal("Simple", loaded.ReportName);
            Assert.Equal(1, loaded.Groups.Count);
            Assert.Equal("Category", loaded.Groups[0].GroupBy);
            // Both counts cover Title, NameField, PriceField, PageField and Total.
            Assert.Equal(rep.Fields.Count, loaded.Fields.Count);
            var total = (TextField)loaded.Fields.FindByName("Total");
            Assert.Equal("Sum(Price)", total.Text.Expression);
            // The footer of the first group comes back as GroupFooter1.
            Assert.Equal(SectionTypeEnum.GroupFooter1, total.Section);
            Assert.Equal("0.00", ((TextField)loaded.Fields.FindByName("PriceField")).Format);

            // Data is attached again before rendering; Sum(Price) for the Fruit group gives 7.5.
            loaded.DataSource.Recordset = TestReports.Products();
            loaded.Render();
            Assert.Contains("7.5", TestReports.AllTexts(loaded));
        }

        [Fact]
        public void ReportListNamesEveryReportOfTheFile()
        {
            var stream = new MemoryStream();
            TestReports.Simple(TestReports.Products()).Save(stream, false, false);
            // The saved stream holds one report, so the list holds only its name.
            Assert.Equal(new[] { "Simple" }, BraneLia.GetReportList(new MemoryStream(stream.ToArray())));
        }

        /// <summary>A definition written by the older designer: no FormatVersion, fields as flat elements.</summary>
        private const string LegacyXml = @"<Reports>
  <Report version='2.6.20093.53207'>
    <Name>Old</Name>
    <DataSource><RecordSource>Products</RecordSource></DataSource>
    <Layout><Width>8000</Width><Orientation>1</Orientation></Layout>
    <Font><Name>Arial</Name><Size>9</Size></Font>
    <Groups/>
    <Sections>
      <Section><Name>Detail</Name><Type>0</Type><Height>300</Height></Section>
      <Section><Name>Header</Name><Type>1</Type><Height>500</Height></Section>
      <Section><Name>Footer</Name><Type>2</Type><Visible>0</Visible></Section>
      <Section><Name>PageHeader</Name><Type>3</Type><Visible>0</Visible></Section>
      <Section><Name>PageFooter</Name><Type>4</Type><Visible>0</Visible></Section>
    </Sections>
    <Fields>
      <Field><Name>Heading</Name><Section>1</Section><Text>Old report</Text><Left>0</Left><Top>0</Top><Width>4000</Width><Height>400</Height></Field>
      <Field><Name>NameField</Name><Section>0</Section><Text>Name</Text><Calculated>-1</Calculated><Left>0</Left><Top>0</Top><Width>3000</Width><Height>300</Height></Field>
    </Fields>
  </Report>
</Reports>";

        [Fact]
        public void OlderFormatIsRead()
        {
            var doc = new XmlDocument();
            doc.LoadXml(LegacyXml);
            var rep = new BraneLia();
            bool converted;
            // The test expects converted to be true for this older definition.
            rep.Load(doc, "Old", out converted);
            Assert.True(converted);
            Assert.Equal(8000, rep.Layout.Width);
            Assert.Equal(2, rep.Fields.Count);
            Assert.False(rep.Sections.Footer.Visible);
            rep.DataSource.Recordset = TestReports.Products();
            rep.Render();
            var texts = TestReports.AllTexts(rep);
            // The visible Header prints Heading first; then NameField, marked Calculated, shows
            // each record's Name in data order.
            Assert.Equal("Old report", texts[0]);
            Assert.Equal(new[] { "Apple", "Carrot", "Banana", "Leek", "Cherry" }, texts.Skip(1).ToArray());
        }
    }
}
