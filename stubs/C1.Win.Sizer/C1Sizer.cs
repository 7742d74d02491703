// Stand-in for the outside sizer: a panel that lays out its controls in the bands of its grid definition.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.Sizer
{
    /// <summary>
    /// GridDefinition lists bands as "percent:fixed:stretch;" entries (rows, then after a tab columns).
    /// Each control keeps the bands its centre lies in at the end of the initialization (or when it
    /// is first laid out), and takes their share of the panel's size as the panel is resized.
    /// </summary>
    public class C1Sizer : Panel, ISupportInitialize
    {
        private string _definition = "";
        private double[] _rows = new double[0], _cols = new double[0];
        private readonly Dictionary<Control, Point> _cells = new Dictionary<Control, Point>();

        public string GridDefinition
        {
            get { return _definition; }
            set
            {
                _definition = value ?? "";
                var parts = _definition.Split('\t');
                _rows = Bands(parts[0]);
                _cols = Bands(parts.Length > 1 ? parts[1] : "");
                _cells.Clear();
            }
        }

        public void BeginInit() { }
        public void EndInit() { AssignCells(); PerformLayout(); }

        private static double[] Bands(string list)
        {
            var sizes = new List<double>();
            foreach (var entry in list.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                double p;
                // Only the percent field of each entry is read, so a band marked fixed still grows
                // and shrinks with the panel, unlike the library's sizer, which keeps fixed bands
                // at their size.
                if (double.TryParse(entry.Split(':')[0], NumberStyles.Float, CultureInfo.InvariantCulture, out p)) sizes.Add(p);
            }
            return sizes.ToArray();
        }

        private static int BandOf(double[] bands, double fraction)
        {
            double total = 0, start = 0;
            foreach (var b in bands) total += b;
            for (int i = 0; i < bands.Length; i++)
            {
                start += bands[i] / total;
                if (fraction < start) return i;
            }
            return bands.Length - 1;
        }

        private static void Span(double[] bands, int index, int size, out int from, out int length)
        {
            if (bands.Length == 0) { from = 0; length = size; return; }
            double total = 0, before = 0;
            for (int i = 0; i < bands.Length; i++) { total += bands[i]; if (i < index) before += bands[i]; }
            from = (int)Math.Round(size * before / total);
            length = (int)Math.Round(size * (before + bands[index]) / total) - from;
        }

        private void AssignCells()
        {
            var area = DisplayRectangle;
            if (area.Width <= 0 || area.Height <= 0) return;
            foreach (Control c in Controls)
            {
                if (_cells.ContainsKey(c)) continue;
                // Each control gets the one row and column its centre falls in, so a control laid
                // across several bands is squeezed into one, while the library's sizer lets it
                // span them.
                _cells[c] = new Point(_cols.Length == 0 ? 0 : BandOf(_cols, (c.Left + c.Width / 2.0 - area.Left) / area.Width),
                                      _rows.Length == 0 ? 0 : BandOf(_rows, (c.Top + c.Height / 2.0 - area.Top) / area.Height));
            }
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (_rows.Length == 0 && _cols.Length == 0) return;
            AssignCells();
            var area = DisplayRectangle;
            foreach (Control c in Controls)
            {
                Point cell;
                if (!_cells.TryGetValue(c, out cell)) continue;
                int x, w, y, h;
                Span(_cols, cell.X, area.Width, out x, out w);
                Span(_rows, cell.Y, area.Height, out y, out h);
                c.SetBounds(area.Left + x, area.Top + y, w, h);
            }
        }

        protected override void OnControlRemoved(ControlEventArgs e) { _cells.Remove(e.Control); base.OnControlRemoved(e); }
    }
}
