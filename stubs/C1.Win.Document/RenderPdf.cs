// Stand-in for the document engine's RenderPdf (C1.Win.Document): a render object showing the pages of a
// PDF document. The RTF/DOCX export filter of 005_Export reads the size of its first page.
using System.Collections.Generic;
using System.Drawing;

namespace C1.Win.Document
{
    public class RenderPdf : RenderObject
    {
        /// <summary>The shown PDF, or null.</summary>
        public RenderPdfSource Pdf { get; set; }
    }

    /// <summary>The pages of a PDF shown by a <see cref="RenderPdf"/>.</summary>
    public class RenderPdfSource
    {
        public List<RenderPdfPage> Pages { get; } = new List<RenderPdfPage>();
    }

    /// <summary>One PDF page; Size is in points.</summary>
    public class RenderPdfPage
    {
        public RenderPdfPage(SizeF size)
        {
            Size = size;
        }

        public SizeF Size { get; }
    }
}
