using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;

// Builds a document with a heading, a paragraph, a list, a table and an image, saves it as
// example.rtf and example.docx (in the folder given, or the current one), then loads both back
// and prints their text.
internal static class Program
{
	private static int Main(string[] args)
	{
		string folder = args.Length > 0 ? args[0] : ".";
		var doc = new DocumentContext();
		doc.AddTextWithFont("Soil report", new Font("Arial", 20f, FontStyle.Bold));
		doc.AddTextWithFont("Samples were taken at three depths; the table gives the measured values.", new Font("Arial", 11f));
		doc.AddListItems(NumberFormat2.Decimal,
			new KeyValuePair<int, string>(1, "Borehole B1"),
			new KeyValuePair<int, string>(1, "Borehole B2"),
			new KeyValuePair<int, string>(1, "Borehole B3"));

		string[,] cells = { { "Depth (m)", "Cohesion (kPa)" }, { "2.0", "18" }, { "4.5", "25" } };
		var table = new Table2(3, 2);
		doc.Add(table);
		for (int r = 0; r < 3; r++)
			for (int c = 0; c < 2; c++)
			{
				var p = new Paragraph2();
				p.Add(new TextRun(cells[r, c], new Font("Arial", 11f, r == 0 ? FontStyle.Bold : FontStyle.Regular)));
				table[r, c].Paragraphs.Add(p);
			}

		doc.AddImage(Picture());

		string rtf = Path.Combine(folder, "example.rtf"), docx = Path.Combine(folder, "example.docx");
		doc.SaveToFile(rtf);
		doc.SaveToFile(docx);
		Console.WriteLine("wrote " + rtf + " and " + docx);

		foreach (string path in new[] { rtf, docx })
		{
			var back = new DocumentContext();
			back.LoadFromFile(path);
			var text = new MemoryStream();
			back.SaveTextStream(text);
			Console.WriteLine("--- " + Path.GetFileName(path) + " read back:");
			Console.WriteLine(System.Text.Encoding.UTF8.GetString(text.ToArray()).Trim('\uFEFF'));
		}
		return 0;
	}

	// A 200x100 JPEG: a blue gradient with a brown band (RTF keeps JPEG pictures as they are).
	private static Image Picture()
	{
		using (var bmp = new Bitmap(200, 100))
		{
			using (var g = Graphics.FromImage(bmp))
			using (var sky = new LinearGradientBrush(new Rectangle(0, 0, 200, 60), Color.LightSkyBlue, Color.White, 90f))
			{
				g.FillRectangle(sky, 0, 0, 200, 60);
				g.FillRectangle(Brushes.SaddleBrown, 0, 60, 200, 40);
			}
			var ms = new MemoryStream();
			bmp.Save(ms, ImageFormat.Jpeg);
			ms.Position = 0;
			return Image.FromStream(ms);
		}
	}
}
