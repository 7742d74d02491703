// Stand-in for the outside report library's report window: the index tree, the document's text, saving as DOCX or RTF and opening the saved file.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Geostru.Report
{
    public class ReportForm : Form
    {
        private readonly ClassPrintReport report;
        public ClassPrintReport Report => report;
        public readonly TreeView Index = new TreeView { Dock = DockStyle.Left, Width = 220 };
        public readonly TextBox Preview = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false };
        public readonly Button SaveButton = new Button { Text = "Save as...", AutoSize = true };
        public readonly Button OpenButton = new Button { Text = "Open", AutoSize = true };
        public readonly Button CloseButton = new Button { Text = "Close", AutoSize = true, DialogResult = DialogResult.Cancel };
        /// <summary>The file the document was last saved to.</summary>
        public string FileName { get; private set; }

        public ReportForm(ClassPrintReport report)
        {
            this.report = report;
            Text = "Report" + (ClassPrintReport.DEMO ? " - DEMO" : ClassPrintReport.TRIAL ? " - TRIAL" : "");
            Width = 800;
            Height = 600;
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true };
            buttons.Controls.AddRange(new Control[] { SaveButton, OpenButton, CloseButton });
            CancelButton = CloseButton;
            Controls.Add(Preview);
            Controls.Add(Index);
            Controls.Add(buttons);
            // The tree holds the bookmarks that CaricaTV loaded, each under the last one of a lower level.
            var parents = new System.Collections.Generic.Dictionary<int, TreeNode>();
            foreach (var b in report.Tree)
            {
                var node = new TreeNode(b.Text) { Tag = b };
                var parent = parents.Where(p => p.Key < b.Level).OrderByDescending(p => p.Key).Select(p => p.Value).FirstOrDefault();
                (parent == null ? Index.Nodes : parent.Nodes).Add(node);
                parents[b.Level] = node;
                foreach (var k in parents.Keys.Where(k => k > b.Level).ToList()) parents.Remove(k);
            }
            Index.ExpandAll();
            ActiveControl = Index;
            Preview.Text = string.Join(Environment.NewLine, report.Parts.Select(Describe).Where(s => s != null));
            SaveButton.Click += (s, e) => SaveAs();
            OpenButton.Click += (s, e) => Open();
            CloseButton.Click += (s, e) => Close();
        }

        private static string Describe(object part)
        {
            switch (part)
            {
                case ClassPrintReport.Paragraph p: return p.Text;
                case ClassPrintReport.Table t:
                    return string.Join(Environment.NewLine, Enumerable.Range(0, t.Cells.GetLength(0))
                        .Select(r => string.Join("\t", Enumerable.Range(0, t.Cells.GetLength(1)).Select(c => t.Cells[r, c]))));
                case ClassPrintReport.Picture _: return "[picture]";
                case ClassPrintReport.PageBreak _: return "----";
                case ClassPrintReport.Index _: return "[index]";
                default: return null;
            }
        }

        public void SaveAs()
        {
            using (var d = new SaveFileDialog { Filter = "Word document (*.docx)|*.docx|Rich Text Format (*.rtf)|*.rtf", DefaultExt = "docx" })
            {
                if (d.ShowDialog(this) != DialogResult.OK) return;
                report.Save(d.FileName);
                FileName = d.FileName;
            }
        }

        /// <summary>Opens the saved document (or a new temporary DOCX of it) in the system's program for it.</summary>
        public void Open()
        {
            if (FileName == null)
            {
                FileName = Path.Combine(Path.GetTempPath(), "report-" + Guid.NewGuid().ToString("N") + ".docx");
                report.Save(FileName);
            }
            Process.Start(new ProcessStartInfo(FileName) { UseShellExecute = true });
        }
    }
}
