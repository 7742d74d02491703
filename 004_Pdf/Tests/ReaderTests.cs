/*
 * Runs the PDF reader's page interpreter through a Recorder subclass that logs each path, text,
 * clip and end-of-clip callback as a string, then compares the log with the expected sequence.
 * Pages come either from a file written by C1PdfDocument and loaded back, or from a hand-built
 * dictionary whose content stream is given inline, with colour spaces added for the colour checks.
 * Other facts check the page matrix under rotation and the low-level object reader on a small
 * hand-written file.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using C1.Pdf;
using C1.Pdf.Reader;
using C1.Win.Interop;
using Xunit;

public class ReaderTests
{
    // a caller's subclass that records what the interpreter hands it
    private class Recorder : PageContentInterpreter
    {
        public List<string> Calls = new List<string>();

        /// <summary>
        /// The interpreter runs at 144 dpi on both axes, so one PDF unit is two device units.
        /// </summary>
        public Recorder(PdfPage page) : base(page, 144, 144) { }

        protected override void PaintPath(PathBuilder path, bool stroke, FillRule? fillRule)
        {
            // Logs the figure count, whether the path is stroked, the fill rule (empty when there
            // is no fill) and the fill colour as eight ARGB hex digits.
            Calls.Add(string.Format("path {0} {1} {2} {3}", path.Figures.Count, stroke, fillRule, GraphicsState.FillColor.Color.ToArgb().ToString("X8")));
        }

        protected override void ShowText(byte[] text)
        {
            // Logs the shown bytes and the x offset of the text matrix at the moment the text is
            // shown.
            Calls.Add("text " + Encoding.ASCII.GetString(text) + " " + GetTextMatrix().OffsetX);
        }

        protected override void ApplyClip(PathBuilder path, FillRule fillRule)
        {
            Calls.Add("clip " + fillRule);
        }

        protected override void FinishClipping()
        {
            Calls.Add("end clip");
        }
    }

    /// <summary>
    /// Builds a page without any file: a 200 by 100 media box and a content stream made of the
    /// given operators.
    /// </summary>
    private static PdfPage PageOf(string content)
    {
        var doc = new PdfDocument();
        var stream = new PdfDictionary { StreamData = Encoding.ASCII.GetBytes(content) };
        var page = new PdfDictionary();
        page.Entries["/Type"] = "/Page";
        page.Entries["/MediaBox"] = new List<object> { 0.0, 0.0, 200.0, 100.0 };
        page.Entries["/Contents"] = stream;
        return new PdfPage(doc, page);
    }

    [Fact]
    public void InterpretsAWrittenPageThroughASubclass()
    {
        var output = new MemoryStream();
        using (var pdf = new C1PdfDocument(new SizeF(200, 100)))
        {
            pdf.FillRectangle(Color.FromArgb(128, 0, 0, 255), new RectangleF(10, 10, 50, 20));
            pdf.DrawString("Hi", new Font("Arial", 10), Color.Black, new PointF(10, 50));
            pdf.Save(output);
        }
        PdfDocument doc = PdfDocument.Load(new MemoryStream(output.ToArray()));
        var recorder = new Recorder(doc.Pages[0]);
        recorder.Run();
        // the /ca of the page's ExtGState gives the fill its alpha
        Assert.Equal("path 1 False NonZero 800000FF", recorder.Calls[0]);
        // The text drawn at x = 10 points starts at 20 device units at 144 dpi.
        Assert.Equal("text Hi 20", recorder.Calls[1]);
        // Helvetica widths from the standard-14 metrics: H 722, i 222
        Assert.Equal(0.944, recorder.MeasureTextWidth(Encoding.ASCII.GetBytes("Hi")), 3);
    }

    [Fact]
    public void ClipsAreClosedWithTheirStateAndAtTheEnd()
    {
        // Each clip is ended by the Q that closes its q block, in nesting order. The last clip,
        // which has no Q, is ended when the run finishes. 0 0 0 0 k is CMYK white, and b* closes,
        // fills with even-odd and strokes.
        var recorder = new Recorder(PageOf("q 0 0 10 10 re W n q 0 0 5 5 re W* n Q Q 1 0 0 rg 0 0 1 1 re f 0 0 0 0 k 0 0 1 1 re b* 0 0 2 2 re W n"));
        recorder.Run();
        Assert.Equal(new[] { "clip NonZero", "clip EvenOdd", "end clip", "end clip", "path 1 False NonZero FFFF0000", "path 1 True EvenOdd FFFFFFFF", "clip NonZero", "end clip" }, recorder.Calls);
    }

    [Fact]
    public void TextPositioningOperators()
    {
        var recorder = new Recorder(PageOf("BT 10 TL 5 7 Td (a) Tj T* [(b) 500 (c)] TJ ET"));
        recorder.Run();
        // at 144 dpi every unit is 2 pixels; T* goes down by the leading; TJ numbers move back by thousandths of the font size (0 here)
        Assert.Equal(new[] { "text a 10", "text b 10", "text c 10" }, recorder.Calls);
        // Td put the line at y 7 and T* then moved it down by the leading of 10, giving 7 - 10 =
        // -3 in text space.
        Assert.Equal(-3, recorder.GraphicsState.TextState.LineMatrix.OffsetY);
    }

    // a page with a Separation space /Red and a DeviceN space /Blue of two components, each tinting from black
    private static PdfPage PageWithSpaces(string content)
    {
        PdfPage page = PageOf(content);
        var spaces = new PdfDictionary();
        // Separation takes one tint; a type 2 function with C1 (1, 0, 0) and N 1 maps tint 1 to
        // red.
        spaces.Entries["/Red"] = new List<object> { "/Separation", "/R", "/DeviceRGB", Tint(1, 0, 0) };
        spaces.Entries["/Blue"] = new List<object> { "/DeviceN", new List<object> { "/A", "/B" }, "/DeviceRGB", Tint(0, 0, 1) };
        page.ObjectDictionary.Entries["/ColorSpace"] = spaces;
        return page;
    }

    private static PdfDictionary Tint(double r, double g, double b)
    {
        var function = new PdfDictionary();
        function.Entries["/FunctionType"] = 2.0;
        function.Entries["/C1"] = new List<object> { r, g, b };
        function.Entries["/N"] = 1.0;
        return function;
    }

    [Fact]
    public void StrokeColourTakesTheStrokeSpace()
    {
        // CS selects /Red as the stroke space and cs selects /Blue as the fill space; SCN sets the
        // stroke colour, so its single component must go through /Red's function to come out red.
        var recorder = new Recorder(PageWithSpaces("/Red CS /Blue cs 1 SCN"));
        recorder.Run();
        Assert.Equal(Color.Red.ToArgb(), recorder.GraphicsState.StrokeColor.Color.ToArgb());
    }

    [Fact]
    public void DeviceNComponentsKeepTheirOrder()
    {
        // The first component, 1, has to reach the tint function as its input for the fill to come
        // out blue.
        var recorder = new Recorder(PageWithSpaces("/Blue cs 1 0 scn"));
        recorder.Run();
        Assert.Equal(Color.Blue.ToArgb(), recorder.GraphicsState.FillColor.Color.ToArgb());
    }

    [Fact]
    public void PageMatrixFollowsRotation()
    {
        PdfPage page = PageOf("");
        Matrix upright = PageContentInterpreter.CreatePageMatrix(page, 144, 144);
        // At 144 dpi the scale is 2; the y axis is flipped and moved down by the 100-unit page
        // height times 2, which is 200.
        Assert.Equal(new Matrix(2, 0, 0, -2, 0, 200), upright);
        page.ObjectDictionary.Entries["/Rotate"] = -90.0;
        // A -90 rotation swaps the axes, and the page's 200-unit width times 2 becomes the x
        // offset of 400.
        Assert.Equal(new Matrix(0, -2, -2, 0, 400, 200), PageContentInterpreter.CreatePageMatrix(page, 144, 144));
        page.ObjectDictionary.Entries["/Rotate"] = 180.0;
        Assert.Equal(new Matrix(-2, 0, 0, 2, 400, 0), PageContentInterpreter.CreatePageMatrix(page, 144, 144));
    }

    [Fact]
    public void ReadsStringsNamesAndReferences()
    {
        // Object 4's /Length is an indirect reference to object 5, which holds 28, and the page
        // takes its MediaBox from its /Pages parent.
        byte[] file = Encoding.GetEncoding(28591).GetBytes("%PDF-1.4\n1 0 obj\n<< /Type /Catalog /Pages 2 0 R >>\nendobj\n2 0 obj\n<< /Type /Pages /Kids [3 0 R] /MediaBox [0 0 50 60] >>\nendobj\n" +
            "3 0 obj\n<< /Type /Page /Contents 4 0 R /Annots [<< /Subtype /Text /Rect [1 2 3 4] /Contents <FEFF00E9> >>] >>\nendobj\n4 0 obj\n<< /Length 5 0 R >>\nstream\n(a\\051\\nb) <41 42 4> /N#41me q\nendstream\nendobj\n5 0 obj 28 endobj\ntrailer\n<< /Root 1 0 R >>\n%%EOF\n");
        PdfDocument doc = PdfDocument.Load(new MemoryStream(file));
        PdfPage page = doc.Pages[0];
        Assert.Equal(60, page.Bounds.Height);
        using (BinaryReader reader = doc.OpenContentReader(page.ObjectDictionary))
        {
            // \051 is an octal escape for ')' and \n is a newline.
            Assert.Equal("a)\nb", Encoding.ASCII.GetString((byte[])doc.ReadObject(reader)));
            // A hex string with an odd number of digits gets a 0 after its last digit: <41 42 4>
            // reads as 41 42 40.
            Assert.Equal(new byte[] { 0x41, 0x42, 0x40 }, (byte[])doc.ReadObject(reader));
            // #41 inside a name is a hex escape, read here as 'A'.
            Assert.Equal("/NAme", doc.ReadObject(reader));
            Assert.Equal("q", doc.ReadObject(reader));
            // Past the last object the reader returns null.
            Assert.Null(doc.ReadObject(reader));
        }
        Annotation note = new Recorder(page).GetAnnotations()[0];
        Assert.Equal("Text", note.Subtype);
        Assert.Equal("\u00e9", note.Contents);
        // Rect [1 2 3 4] becomes a rectangle at (1, 2) with width and height 2.
        Assert.Equal(new Rect(1, 2, 2, 2), note.Rect);
    }
}
