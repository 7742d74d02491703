using System;
using System.Drawing;
using C1.Pdf;

// Writes a PDF with text in standard fonts, a half-transparent fill, a text note and a line note.
internal static class Program
{
    private static void Main(string[] args)
    {
        string path = args.Length > 0 ? args[0] : "example.pdf";
        using (var pdf = new C1PdfDocument())
        {
            pdf.DrawString("C1.Pdf example", new Font("Arial", 20, FontStyle.Bold), Color.Black, new PointF(72, 72));
            pdf.DrawString("Times text in a standard font.", new Font("Times New Roman", 12), Color.DarkBlue, new PointF(72, 110));
            pdf.FillRectangle(Color.FromArgb(255, 0, 128, 255), new RectangleF(72, 150, 200, 100));
            pdf.FillRectangle(Color.FromArgb(128, 255, 0, 0), new RectangleF(172, 200, 200, 100));
            pdf.AddNote(new PdfTextNote { Contents = "A text note with a yellow box.", Font = new Font("Arial", 10) }, new RectangleF(72, 330, 200, 50));
            pdf.AddNote(new PdfLineNote(new PointF(72, 420), new PointF(372, 480)) { ForeColor = Color.Green, Thickness = 3, Opacity = 60 });
            pdf.Save(path);
        }
        Console.WriteLine("wrote " + path);
    }
}
