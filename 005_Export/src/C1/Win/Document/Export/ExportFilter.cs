using System.Collections.Generic;
using System.IO;

namespace C1.Win.Document.Export
{
    /// <summary>Which file format a filter writes the built document in.</summary>
    internal enum OutputFormat
    {
        OpenXml,
        Rtf
    }

    /// <summary>
    /// The pages to export: page numbers from FromPage to ToPage (1-based, both included). A range
    /// whose FromPage is above its ToPage runs backwards.
    /// </summary>
    public class OutputRange
    {
        public OutputRange(int fromPage, int toPage)
        {
            FromPage = fromPage;
            ToPage = toPage;
        }

        public int FromPage { get; private set; }

        public int ToPage { get; private set; }

        public bool Inverted
        {
            get { return FromPage > ToPage; }
        }

        public bool Contains(int pageNo)
        {
            return Inverted ? pageNo <= FromPage && pageNo >= ToPage : pageNo >= FromPage && pageNo <= ToPage;
        }
    }

    /// <summary>
    /// Writes a generated document (its pages, or its render objects) to a file or a stream in one
    /// format. A document source hands the filter its pages, document and page settings, then
    /// calls Export.
    /// </summary>
    public abstract class ExportFilter
    {
        private Stream fileStream;

        /// <summary>The file written to when no OutputStream is given.</summary>
        public string FileName { get; set; }

        /// <summary>The stream written to; the filter leaves it open.</summary>
        public Stream OutputStream { get; set; }

        public List<C1Page> Pages { get; set; }

        public C1Document Document { get; set; }

        public C1PageSettings PageSettings { get; set; }

        /// <summary>Document properties that replace the document's own.</summary>
        public DocumentInfo DocumentInfo { get; set; }

        /// <summary>The pages to export; null exports all of them.</summary>
        public OutputRange Range { get; set; }

        /// <summary>The page count of the source, when it is known.</summary>
        public int? MaxPageNumber { get; set; }

        /// <summary>Whether the filter writes laid-out pages (true) or the flowing document.</summary>
        public virtual bool IsPaginated()
        {
            return false;
        }

        /// <summary>Writes the document to OutputStream, or to a new file FileName.</summary>
        public void Export(IExecutionContext context)
        {
            try
            {
                if (OutputStream == null)
                    fileStream = new FileStream(FileName, FileMode.Create, FileAccess.ReadWrite, FileShare.Read);
                GenerateSection(context);
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Dispose();
                    fileStream = null;
                }
            }
        }

        internal Stream GetOutputStream()
        {
            return OutputStream ?? fileStream;
        }

        /// <summary>Builds and writes the whole output.</summary>
        internal abstract void GenerateSection(IExecutionContext context);
    }

    /// <summary>A document format that sources can export to.</summary>
    public class ExportProvider
    {
        public static readonly ExportProvider PdfExportProvider = new ExportProvider();
        public static readonly ExportProvider HtmlExportProvider = new ExportProvider();
        public static readonly ExportProvider DocxExportProvider = new ExportProvider();
        public static readonly ExportProvider RtfExportProvider = new ExportProvider();
        public static readonly ExportProvider XlsxExportProvider = new ExportProvider();
        public static readonly ExportProvider TiffExportProvider = new ExportProvider();
        public static readonly ExportProvider BmpExportProvider = new ExportProvider();
        public static readonly ExportProvider PngExportProvider = new ExportProvider();
        public static readonly ExportProvider JpegExportProvider = new ExportProvider();
        public static readonly ExportProvider GifExportProvider = new ExportProvider();
        public static readonly ExportProvider CsvExportProvider = new ExportProvider();
    }
}
