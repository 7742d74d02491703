/*
 * Main writes and saves the PDF before reading it, because the reader loads the saved file from a
 * new stream. It then renders the first page at 72 dpi into a bitmap of the page's point size and
 * saves that bitmap as a PNG next to the PDF. Last it prints the text collected by the renderer
 * and each annotation's subtype and contents.
 */
using System;
using System.Drawing;
using System.IO;
using C1.Pdf;
using C1.Pdf.Reader;

// Writes a PDF with text in standard fonts, a half-transparent fill, a text note, a line note and a DataMatrix
// barcode (002_part), then reads it back and paints its first page through a PageContentInterpreter subclass.
internal static class Program
{
    private static void Main(string[] args)
    {
        // The first command-line argument, if there is one, overrides the default output path.
        string path = args.Length > 0 ? args[0] : "example.pdf";
        using (var pdf = new C1PdfDocument())
        {
            pdf.DrawString("C1.Pdf example", new Font("Arial", 20, FontStyle.Bold), Color.Black, new PointF(72, 72));
            pdf.DrawString("Times text in a standard font.", new Font("Times New Roman", 12), Color.DarkBlue, new PointF(72, 110));
            pdf.FillRectangle(Color.FromArgb(255, 0, 128, 255), new RectangleF(72, 150, 200, 100));
            // The second rectangle has alpha 128, so it is written with a transparency state and
            // partly shows the blue rectangle it overlaps.
            pdf.FillRectangle(Color.FromArgb(128, 255, 0, 0), new RectangleF(172, 200, 200, 100));
            pdf.AddNote(new PdfTextNote { Contents = "A text note with a yellow box.", Font = new Font("Arial", 10) }, new RectangleF(72, 330, 200, 50));
            pdf.AddNote(new PdfLineNote(new PointF(72, 420), new PointF(372, 480)) { ForeColor = Color.Green, Thickness = 3, Opacity = 60 });
            var barcode = new DataMatrix { Text = "CVSoil 004_Pdf", ModuleSize = 4 };
            using (Bitmap symbol = barcode.GetImage())
                pdf.DrawImage(symbol, new RectangleF(420, 150, symbol.Width * 0.75f, symbol.Height * 0.75f));
            pdf.Save(path);
        }
        Console.WriteLine("wrote " + path);

        PdfDocument doc;
        using (var stream = File.OpenRead(path))
            doc = PdfDocument.Load(stream);
        PdfPage page = doc.Pages[0];
        // At 72 dpi one point is one pixel, so the bitmap has the page's size in points.
        using (var bitmap = new Bitmap((int)page.Bounds.Width, (int)page.Bounds.Height))
        using (var g = Graphics.FromImage(bitmap))
        {
            // A new bitmap starts out transparent, so it is cleared to white before painting.
            g.Clear(Color.White);
            var renderer = new PageRenderer(page, 72, g);
            renderer.Run();
            string png = Path.ChangeExtension(path, ".png");
            bitmap.Save(png);
            Console.WriteLine("text: " + renderer.Text);
            foreach (Annotation note in renderer.GetAnnotations())
                Console.WriteLine("note: {0} \"{1}\"", note.Subtype, note.Contents);
            Console.WriteLine("painted " + png);
        }
    }
}
