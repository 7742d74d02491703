// Stand-in for the outside report library (Geostru.Report): builds the report from the calls as a 005_Export document (DocumentContext), saves it as DOCX or RTF and shows it.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace Geostru.Report
{
    public class ClassPrintReport
    {
        public enum EnumAlign { LEFT, CENTER, RIGHT }

        /// <summary>Unlicensed copies: the document is marked at its start and after each page break.</summary>
        public static bool DEMO { get; set; }
        public static bool TRIAL { get; set; }
        public string SelectedLanguage { get; set; } = "";
        /// <summary>The parts of the report, in order.</summary>
        public List<object> Parts { get; } = new List<object>();
        /// <summary>The bookmarks (text, level) loaded by CaricaTV for the report window's tree.</summary>
        public List<Bookmark> Tree { get; } = new List<Bookmark>();

        public class Paragraph { public string Text; public EnumAlign Align; public bool Bold; }
        public class Bookmark { public string Text; public int Level; public bool Bold; public string Name; }
        public class Table { public string[,] Cells; public Color Header = Color.Empty, Body = Color.Empty; }
        public class Picture { public Image Image; public EnumAlign Align; public float Scale = 100; public int Width = -1, Height = -1; }
        public class PageBreak { }
        /// <summary>The index: at save time it lists every bookmark of the document.</summary>
        public class Index { }

        /// <summary>The template (plain text, one paragraph a line) becomes the start of the document.</summary>
        public void LoadDoc(string path)
        {
            Parts.Clear();
            foreach (var line in File.ReadAllLines(path))
                Parts.Add(new Paragraph { Text = line, Align = EnumAlign.LEFT });
        }

        private static Regex Word(string find) => new Regex(@"(?<!\w)" + Regex.Escape(find) + @"(?!\w)");

        /// <summary>Replaces the whole word (case as given) in every paragraph.</summary>
        public void FindAndReplace(string find, string replace)
        {
            var word = Word(find);
            foreach (var p in Parts.OfType<Paragraph>())
                p.Text = word.Replace(p.Text, (replace ?? "").Replace("$", "$$"));
        }

        /// <summary>The paragraph holding the word is split around the picture, drawn at scale percent of its size.</summary>
        public void FindAndReplaceImage(string find, Image image, double scale)
        {
            var word = Word(find);
            for (int i = Parts.Count - 1; i >= 0; i--)
            {
                var p = Parts[i] as Paragraph;
                Match m;
                if (p == null || !(m = word.Match(p.Text)).Success) continue;
                var after = new Paragraph { Text = p.Text.Substring(m.Index + m.Length), Align = p.Align, Bold = p.Bold };
                p.Text = p.Text.Substring(0, m.Index);
                var inserted = new List<object>();
                if (p.Text.Trim().Length > 0) inserted.Add(p);
                inserted.Add(new Picture { Image = image, Align = p.Align, Scale = (float)scale });
                if (after.Text.Trim().Length > 0) inserted.Add(after);
                Parts.RemoveAt(i);
                Parts.InsertRange(i, inserted);
            }
        }

        public void InsertBookMark(string text, int level, bool bold)
        {
            Parts.Add(new Bookmark { Text = text, Level = level, Bold = bold, Name = "bm" + Parts.OfType<Bookmark>().Count() });
        }

        public void Write(string text, EnumAlign align, bool bold = false)
        {
            Parts.Add(new Paragraph { Text = text ?? "", Align = align, Bold = bold });
        }

        public void PrintMatrixDati(object[,] data) => PrintMatrixDati(data, Color.Empty, Color.Empty);

        /// <summary>A table of the data; the first row takes the header colour, the others the body colour.</summary>
        public void PrintMatrixDati(object[,] data, Color header, Color body)
        {
            var cells = new string[data.GetLength(0), data.GetLength(1)];
            for (int r = 0; r < cells.GetLength(0); r++)
                for (int c = 0; c < cells.GetLength(1); c++)
                    cells[r, c] = Convert.ToString(data[r, c]) ?? "";
            Parts.Add(new Table { Cells = cells, Header = header, Body = body });
        }

        /// <summary>width/height -1 keep the picture's own size; others are its size in pixels.</summary>
        public void AddImage(Image image, int width, EnumAlign align, int height)
        {
            Parts.Add(new Picture { Image = image, Align = align, Width = width, Height = height });
        }

        public void InserisciInterruzionePagina() { Parts.Add(new PageBreak()); }

        public void StampaIndiceVeloce() { Parts.Add(new Index()); }

        /// <summary>Loads the report window's tree with the bookmarks written so far.</summary>
        public void CaricaTV()
        {
            Tree.Clear();
            Tree.AddRange(Parts.OfType<Bookmark>());
        }

        public void showForm(bool modal)
        {
            var form = new ReportForm(this);
            if (modal) form.ShowDialog(); else form.Show();
        }

        /// <summary>Saves the document; the extension (.docx or .rtf) chooses the format.</summary>
        public void Save(string path) => BuildDocument().SaveToFile(path);

        private static global::Alignment ToAlignment(EnumAlign a) =>
            a == EnumAlign.CENTER ? global::Alignment.Center2 : a == EnumAlign.RIGHT ? global::Alignment.Right2 : global::Alignment.None2;

        /// <summary>The parts, in order, handed to 005_Export's document model.</summary>
        internal DocumentContext BuildDocument()
        {
            var doc = new DocumentContext();
            var regular = new Font("Arial", 10f);
            var bold = new Font("Arial", 10f, FontStyle.Bold);
            string mark = DEMO ? "DEMO" : TRIAL ? "TRIAL" : null;
            Action markPage = () => { if (mark != null) doc.AddTextRun(mark, bold, Color.Red, global::Alignment.Right2); };
            markPage();
            foreach (var part in Parts)
            {
                switch (part)
                {
                    case Paragraph p:
                        doc.AddTextRun(p.Text.Replace("\r\n", Environment.NewLine), p.Bold ? bold : regular, Color.Black, ToAlignment(p.Align));
                        break;
                    case Bookmark b:
                        doc.AddBookmark(b.Name);
                        break;
                    case Table t:
                        AddTable(doc, t, regular);
                        break;
                    case Picture pic:
                        doc.AddImageWithAlignment(Sized(pic), ToAlignment(pic.Align));
                        break;
                    case PageBreak _:
                        doc.StartNewSection();
                        markPage();
                        break;
                    case Index _:
                        foreach (var b in Parts.OfType<Bookmark>())
                            doc.AddTextRun(b.Text, b.Bold ? bold : regular, Color.Black, global::Alignment.None2).LeftIndent = 18f * b.Level;
                        break;
                }
            }
            return doc;
        }

        /// <summary>A 005_Export table; the first row takes the header colour, the others the body colour.</summary>
        private static void AddTable(DocumentContext doc, Table t, Font font)
        {
            var table = new Table2(t.Cells.GetLength(0), t.Cells.GetLength(1));
            doc.Add(table);
            for (int r = 0; r < t.Cells.GetLength(0); r++)
                for (int c = 0; c < t.Cells.GetLength(1); c++)
                {
                    var cell = table[r, c];
                    cell.Paragraphs.Add(doc.CreateParagraphWithFont(t.Cells[r, c].Replace("\r\n", Environment.NewLine), font));
                    var shade = r == 0 ? t.Header : t.Body;
                    if (shade.IsEmpty) continue;
                    cell.ForegroundColor = cell.BackgroundColor = shade;
                    cell.PatternType = RtfPatternType.Solid;
                }
        }

        /// <summary>The picture with its resolution set so that its size is the one asked for.</summary>
        private static Image Sized(Picture pic)
        {
            var img = pic.Image;
            float dpiX = img.HorizontalResolution > 0 ? img.HorizontalResolution : 96f;
            float dpiY = img.VerticalResolution > 0 ? img.VerticalResolution : 96f;
            float sx = pic.Width > 0 ? (float)pic.Width / img.Width : pic.Scale / 100f;
            float sy = pic.Height > 0 ? (float)pic.Height / img.Height : pic.Width > 0 ? sx : pic.Scale / 100f;
            var copy = new Bitmap(img);
            if (sx > 0 && sy > 0) copy.SetResolution(dpiX / sx, dpiY / sy);
            return copy;
        }
    }
}
