/*
 * Writes documents with C1PdfDocument into memory and checks the saved bytes as text, then loads
 * them back through the reader to look at pages, fonts and annotations. The other facts cover the
 * transparency state list and its resource output, blend mode names, clamping of note thickness
 * and opacity, wrapping and alignment of text-note appearances, standard font metrics and
 * encoding, and escaping of PDF text strings. Capture runs a writing action and returns what it
 * wrote as a string, so single pieces of output can be checked without saving a whole file.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using C1.Pdf;
using C1.Pdf.Reader;
using Xunit;

public class PdfWriterTests
{
    private static string Latin1(byte[] bytes)
    {
        // Code page 28591 maps every byte to the char of the same value, so binary stream content
        // survives as text and StartsWith, EndsWith and Contains can look for operators.
        return Encoding.GetEncoding(28591).GetString(bytes);
    }

    [Fact]
    public void WritesPagesWithTextNotesAndTransparency()
    {
        // The stream is created outside the using block, so disposing the document leaves its
        // bytes readable afterwards.
        var stream = new MemoryStream();
        using (var pdf = new C1PdfDocument())
        {
            pdf.DrawString("Hello (PDF)", new Font("Arial", 12), Color.Black, new PointF(72, 72));
            // Alpha 128 gives a fill transparency of (255 - 128) * 100 / 255, about 49.8%, which
            // is why /ca 0.50 is expected and the fill selects /GS0, the first state in the list.
            pdf.FillRectangle(Color.FromArgb(128, 255, 0, 0), new RectangleF(72, 100, 100, 50));
            pdf.NewPage();
            pdf.DrawString("Page two", new Font("Courier New", 10, FontStyle.Bold), Color.Blue, new PointF(72, 72));
            // The text note's font is registered during save, which is how Times-Roman joins the
            // fonts used by DrawString in the page's /Font resources.
            pdf.AddNote(new PdfTextNote { Contents = "Note", Font = new Font("Times New Roman", 9) }, new RectangleF(72, 300, 120, 40));
            // Opacity 50 gives the line note's own state a transparency of 50%; its appearance
            // refers to that state as /R0.
            pdf.AddNote(new PdfLineNote(new PointF(10, 10), new PointF(110, 60)) { Opacity = 50 });
            pdf.Save(stream);
        }
        string text = Latin1(stream.ToArray());
        Assert.StartsWith("%PDF-1.4", text);
        Assert.EndsWith("%%EOF\r\n", text);
        Assert.Contains("/ca 0.50", text);
        Assert.Contains("/GS0 gs", text);
        // Parentheses inside a literal string are escaped with a backslash.
        Assert.Contains("(Hello \\(PDF\\)) Tj", text);

        PdfDocument doc = PdfDocument.Load(new MemoryStream(stream.ToArray()));
        Assert.Equal(2, doc.Pages.Count);
        // The default page is Letter size, 612 by 792 points.
        Assert.Equal(792, doc.Pages[1].Bounds.Height);
        var fonts = doc.Pages[1].ObjectDictionary.GetDictionary("/Font");
        var names = new List<string>();
        foreach (PdfDictionary font in fonts.Values)
            names.Add(font.GetName("/BaseFont"));
        Assert.Contains("/Helvetica", names);
        Assert.Contains("/Courier-Bold", names);
        Assert.Contains("/Times-Roman", names);
        // Both notes were added after NewPage, so both annotations sit on the second page in the
        // order they were added, the line note at index 1.
        List<object> annots = doc.Pages[1].ObjectDictionary.GetArray("/Annots");
        Assert.Equal(2, annots.Count);
        var line = (PdfDictionary)annots[1];
        Assert.Equal("/Line", line.GetName("/Subtype"));
        // the line note's appearance selects R0, its opacity state
        var appearance = (PdfDictionary)line.GetPdfDictionary("/AP").GetValue("/N");
        Assert.Contains("/R0 gs", Latin1(appearance.GetStreamBytes()));
        var r0 = (PdfDictionary)appearance.GetDictionary("/ExtGState")["/R0"];
        Assert.Equal(0.5, (double)r0.GetValue("/CA"));
    }

    [Fact]
    public void TransparencyStatesWriteBlendModeAndAlpha()
    {
        var pdf = new C1PdfDocument();
        var list = new GraphicsStateList(pdf);
        // FillOpacity is a transparency percentage, so 25 is written as a fill alpha of /ca 0.75.
        list.Add(new GraphicsState2 { BlendMode = BlendMode.Multiply, FillOpacity = 25 });
        // StrokeOpacity 40 is written as /CA 0.60; this state is written by calling WriteTo
        // directly, even though IsActive is false.
        var inactive = new GraphicsState2 { StrokeOpacity = 40, IsActive = false };
        list.Add(inactive);
        string output = pdf.Capture(() =>
        {
            foreach (GraphicsState2 gs in list)
                gs.WriteTo(pdf);
            list.WriteResources();
        });
        Assert.Contains("/BM /Multiply", output);
        Assert.Contains("/ca 0.75", output);
        // only the stroke differs: ca is left out, CA written
        Assert.Contains("/CA 0.60", output);
        Assert.Equal(1, CountOf(output, "/ca "));
        // The first state in the list is named GS0 in the resources and referenced by its object
        // number.
        Assert.Contains("/ExtGState <</GS0 " + list[0].ObjectNumber + " 0 R>>", output);
        // IndexOf compares states by value: a new state with the same blend mode and fill opacity
        // is found at index 0, which is how FillRectangle reuses an existing state.
        Assert.Equal(0, list.IndexOf(new GraphicsState2 { BlendMode = BlendMode.Multiply, FillOpacity = 25 }));
        // opacity is a clamped transparency percentage
        Assert.Equal(100f, new GraphicsState2 { FillOpacity = 150 }.FillOpacity);
        Assert.Equal(0f, new GraphicsState2 { StrokeOpacity = -5 }.StrokeOpacity);
    }

    /// <summary>
    /// Counts every occurrence, overlapping ones too, because each search restarts one char after
    /// the previous hit.
    /// </summary>
    private static int CountOf(string text, string part)
    {
        int count = 0;
        for (int i = text.IndexOf(part); i >= 0; i = text.IndexOf(part, i + 1))
            count++;
        return count;
    }

    [Fact]
    public void BlendModeNames()
    {
        var gs = new GraphicsState2();
        Assert.Equal("Normal", gs.BlendModeName(BlendMode.Normal));
        Assert.Equal("Screen", gs.BlendModeName(BlendMode.Screen));
        Assert.Equal("ColorBurn", gs.BlendModeName(BlendMode.ColorBurn));
        Assert.Equal("Exclusion", gs.BlendModeName(BlendMode.Exclusion));
        // A value outside the enum falls back to Normal.
        Assert.Equal("Normal", gs.BlendModeName((BlendMode)99));
    }

    [Fact]
    public void NoteThicknessAndOpacityAreClamped()
    {
        // Thickness 0 is raised to the minimum of 1, and opacity 120 is capped at 100.
        var note = new PdfTextNote { Thickness = 0, Opacity = 120 };
        Assert.Equal(1, note.Thickness);
        Assert.Equal(100f, note.Opacity);
        // A thickness above the range is cut down to 12.
        note.Thickness = 20;
        Assert.Equal(12, note.Thickness);
        var line = new PdfLineNote(new PointF(0, 0), new PointF(1, 1)) { Opacity = 100 };
        Assert.Equal(100f, line.Opacity);
        Assert.NotEqual(100f, line.OpacityValue);
        Assert.Equal(string.Empty, line.Contents);
        // A line note's rectangle spans its two end points.
        Assert.Equal(RectangleF.FromLTRB(0, 0, 1, 1), line.Rectangle);
    }

    [Fact]
    public void TextNoteWrapsAndAlignsItsText()
    {
        var pdf = new C1PdfDocument();
        // The 60-point-wide box is too narrow for the six words, so the text wraps onto several
        // lines, each shown with its own Tj.
        var note = new PdfTextNote { Contents = "one two three four five six", Font = new Font("Arial", 10), Alignment = StringAlignment.Far };
        string output = pdf.Capture(() => note.WriteAppearance(pdf, new NoteBounds(note, new RectangleF(0, 0, 60, 80))));
        // re followed by B fills and strokes the note's box, and W followed by n makes the box the
        // clip without painting it.
        Assert.Contains("re\r\nB\r\n", output);
        Assert.Contains("W\r\nn\r\n", output);
        Assert.True(CountOf(output, " Tj") > 1);
        // Far: the last line ends at the inset box's right edge less the padding (60 - 1.000306 - 2)
        float width = pdf.GetFont(note.Font).Measure("five six", 10);
        Assert.Contains("1 0 0 1 " + pdf.FormatNumber(56.999694f - width) + " ", output);
    }

    [Fact]
    public void StandardFontMetrics()
    {
        // FindTable returns the built-in metrics of a standard font by name, and null for any
        // other name such as Arial.
        Handle helvetica = Handle.FindTable("Helvetica");
        Assert.Equal("Helvetica", helvetica.Name);
        Assert.Equal(667, helvetica.FindMember("A").Width);
        Assert.Equal(278, helvetica.FindMember(" ").Width);
        Assert.Equal(128, helvetica.FindMember("\u20ac").Code);
        Assert.Null(helvetica.FindMember("\u4e00"));
        Assert.Equal(600, Handle.FindTable("Courier-BoldOblique").FindMember("W").Width);
        Assert.Equal(722, Handle.FindTable("Times-Bold").FindMember("A").Width);
        Assert.Null(Handle.FindTable("Arial"));
        // Bold and italic styles select the matching standard face, and Arial maps to the
        // Helvetica family.
        Assert.Equal("Times-BoldItalic", FontBase.StandardName(new Font("Times New Roman", 10, FontStyle.Bold | FontStyle.Italic)));
        Assert.Equal("Helvetica-Oblique", FontBase.StandardName(new Font("Arial", 10, FontStyle.Italic)));
        // characters the font lacks are written as '?'
        Assert.Equal("A?\u0080", new FontBase("Helvetica", false, helvetica).Encode("A\u4e00\u20ac"));
    }

    [Fact]
    public void UnicodeCheckAndTextStrings()
    {
        // A tilde fits a plain string; é needs Unicode, so TextString writes it as a hex string
        // that starts with the FEFF byte-order mark instead of as an escaped literal.
        Assert.False(C1PdfDocumentBase.NeedsUnicode("plain ~ text"));
        Assert.True(C1PdfDocumentBase.NeedsUnicode("caf\u00e9"));
        Assert.Equal("(a\\(b\\))", C1PdfDocumentBase.TextString("a(b)"));
        Assert.Equal("<FEFF00E9>", C1PdfDocumentBase.TextString("\u00e9"));
    }
}
