// Stand-in for the outside report library: it keeps the report's parts (texts, tables, images, bookmarks) in order; no document engine behind it yet.
using System.Collections.Generic;
using System.Drawing;

namespace Geostru.Report
{
    public class ClassPrintReport
    {
        public enum EnumAlign { LEFT, CENTER, RIGHT }

        public static bool DEMO { get; set; }
        public static bool TRIAL { get; set; }
        public string SelectedLanguage { get; set; } = "";
        public string Template { get; private set; } = "";
        /// <summary>The parts of the report, in order.</summary>
        public List<object> Parts { get; } = new List<object>();
        public Dictionary<string, object> Replacements { get; } = new Dictionary<string, object>();

        public void showForm(bool modal) { }
        public void StampaIndiceVeloce() { Parts.Add("[index]"); }
        public void CaricaTV() { }
        public void LoadDoc(string path) { Template = path; }
        public void FindAndReplace(string find, string replace) { Replacements[find] = replace; }
        public void FindAndReplaceImage(string find, Image image, double scale) { Replacements[find] = image; }
        public void InsertBookMark(string text, int level, bool bold) { Parts.Add(text); }
        public void Write(string text, EnumAlign align, bool bold = false) { Parts.Add(text); }
        public void PrintMatrixDati(object[,] data) { Parts.Add(data); }
        public void AddImage(Image image, int width, EnumAlign align, int height) { Parts.Add(image); }
        public void InserisciInterruzionePagina() { Parts.Add("[page]"); }
    }
}
