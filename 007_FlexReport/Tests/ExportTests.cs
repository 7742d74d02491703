/*
 * Exports the sample report through RtfFilter into a memory stream and checks the bytes that come
 * out. With OpenXml off the output is plain RTF text; with it on, it is a zip package that holds
 * word/document.xml. Each test builds its own report with TestReports.Simple, so the tests share
 * no state. The second test renders both paginated and non-paginated output before editing the
 * title, then checks that the export shows the edited text.
 */
using System.IO;
using System.IO.Compression;
using System.Text;
using C1.Win.FlexReport;
using C1.Win.Document.Export;
using Xunit;

namespace C1.Win.FlexReport.Tests
{
    /// <summary>Export through 005_Export's RTF/DOCX filter.</summary>
    public class ExportTests
    {
        [Fact]
        public void RtfExportCarriesTheReportText()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            var stream = new MemoryStream();
            // Not rendered first: the export lays the report out itself.
            rep.Export(new RtfFilter { OutputStream = stream });
            // The bytes are read as ASCII, and the C# literal "{\\rtf1" is the plain {\rtf1
            // header.
            string rtf = Encoding.ASCII.GetString(stream.ToArray());
            Assert.StartsWith("{\\rtf1", rtf);
            Assert.Contains("Product list", rtf);
            Assert.Contains("Cherry", rtf);
            Assert.Contains("Page 1 of 1", rtf);
        }

        [Fact]
        public void ExportAfterAnEditCarriesTheNewTextAlsoWhenTheOtherModeWasRenderedLast()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            rep.Render();
            rep.Paginated = false;
            rep.Render();
            ((TextField)rep.Fields.FindByName("Title")).Text.Value = "Price list";
            // The title was changed after both renders, so the export has to lay the report out
            // again from the current definition.
            var stream = new MemoryStream();
            rep.Export(new RtfFilter { OutputStream = stream });
            string rtf = Encoding.ASCII.GetString(stream.ToArray());
            Assert.Contains("Price list", rtf);
            Assert.DoesNotContain("Product list", rtf);
        }

        [Fact]
        public void DocxExportIsAWordPackage()
        {
            BraneLia rep = TestReports.Simple(TestReports.Products());
            rep.Render();
            var stream = new MemoryStream();
            rep.Export(new RtfFilter { OutputStream = stream, OpenXml = true });
            // With OpenXml set, the same filter writes a DOCX, which is opened here as a zip
            // archive over a copy of the written bytes.
            using (var zip = new ZipArchive(new MemoryStream(stream.ToArray())))
            {
                ZipArchiveEntry doc = zip.GetEntry("word/document.xml");
                Assert.NotNull(doc);
                using (var reader = new StreamReader(doc.Open()))
                {
                    string xml = reader.ReadToEnd();
                    Assert.Contains("Banana", xml);
                    Assert.Contains("Page 1 of 1", xml);
                }
            }
        }
    }
}
