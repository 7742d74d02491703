// Stand-in for the outside grid control: cells with values, rows, columns and named styles, drawn as a plain grid.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.FlexGrid.Util.BaseControls
{
    public enum BorderStyleEnum { None, FixedSingle, Fixed3D, Light3D, XpThemes }
}

namespace C1.Win.FlexGrid
{
    public enum AllowDraggingEnum { None, Columns, Rows, Both }
    public enum AllowResizingEnum { None, Columns, Rows, Both }
    public enum AllowSortingEnum { None, SingleColumn, MultiColumn }
    public enum ShowThemedHeadersEnum { None, Rows, Columns, Both }
    public enum TextAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom, GeneralTop, GeneralCenter, GeneralBottom }
    [Flags] public enum ClearFlags { Content = 1, Style = 2, UserData = 4, All = 7 }
    public enum AutoSizeFlags { None }

    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
        public bool Cancel { get; set; }
    }
    public delegate void RowColEventHandler(object sender, RowColEventArgs e);

    public class CellStyle
    {
        public CellStyle(string name) { Name = name; }
        public string Name { get; }
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public TextAlignEnum TextAlign { get; set; } = TextAlignEnum.GeneralCenter;
        public bool WordWrap { get; set; }
    }

    public class CellStyleCollection
    {
        private readonly Dictionary<string, CellStyle> _styles = new Dictionary<string, CellStyle>();
        public CellStyle EmptyArea { get; } = new CellStyle("EmptyArea") { BackColor = SystemColors.AppWorkspace };
        public CellStyle Normal { get; } = new CellStyle("Normal");
        public CellStyle Fixed { get; } = new CellStyle("Fixed") { BackColor = SystemColors.Control };
        /// <summary>The style of that name, or Nothing.</summary>
        public CellStyle this[string name] { get { CellStyle s; return _styles.TryGetValue(name, out s) ? s : null; } }
        public CellStyle Add(string name) { var s = new CellStyle(name); _styles[name] = s; return s; }
    }

    public class RowCol
    {
        public CellStyle Style { get; set; }
        public CellStyle StyleFixed { get; set; }
        public string Format { get; set; } = "";
        public string ComboList { get; set; } = "";
        public object UserData { get; set; }
    }
    public class Row : RowCol { public int Height { get; set; } = -1; }
    public class Column : RowCol { public int Width { get; set; } = -1; }

    public abstract class RowColCollection<T> where T : RowCol, new()
    {
        protected readonly C1FlexGrid Grid;
        internal readonly List<T> Items = new List<T>();
        internal RowColCollection(C1FlexGrid grid, int count) { Grid = grid; Count = count; }
        public int Fixed { get; set; } = 1;
        public int DefaultSize { get; set; } = 20;
        public int Count
        {
            get { return Items.Count; }
            set
            {
                while (Items.Count < value) Items.Add(new T());
                if (Items.Count > value) Items.RemoveRange(value, Items.Count - value);
                Grid?.Invalidate();
            }
        }
        public T this[int index] { get { return Items[index]; } }
    }
    public class RowCollection : RowColCollection<Row> { internal RowCollection(C1FlexGrid g) : base(g, 50) { } }
    public class ColumnCollection : RowColCollection<Column> { internal ColumnCollection(C1FlexGrid g) : base(g, 10) { DefaultSize = 75; } }

    /// <summary>A block of cells; its Style and Image apply to each cell of the block.</summary>
    public class CellRange
    {
        private readonly C1FlexGrid _grid;
        internal CellRange(C1FlexGrid grid, int r1, int c1, int r2, int c2) { _grid = grid; R1 = r1; C1 = c1; R2 = r2; C2 = c2; }
        public int R1 { get; } public int C1 { get; } public int R2 { get; } public int C2 { get; }
        public CellStyle Style { get { return _grid.CellStyleAt(R1, C1); } set { Each((r, c) => _grid.SetCellStyle(r, c, value)); } }
        public Image Image { get { return _grid.CellImageAt(R1, C1); } set { Each((r, c) => _grid.SetCellImage(r, c, value)); } }
        private void Each(Action<int, int> a) { for (int r = R1; r <= R2; r++) for (int c = C1; c <= C2; c++) a(r, c); }
    }

    public class C1FlexGrid : Control, ISupportInitialize
    {
        private readonly Dictionary<long, object> _data = new Dictionary<long, object>();
        private readonly Dictionary<long, CellStyle> _styles = new Dictionary<long, CellStyle>();
        private readonly Dictionary<long, Image> _images = new Dictionary<long, Image>();

        public C1FlexGrid()
        {
            Rows = new RowCollection(this);
            Cols = new ColumnCollection(this);
            DoubleBuffered = true;
            BackColor = SystemColors.Window;
        }

        public RowCollection Rows { get; }
        public ColumnCollection Cols { get; }
        public CellStyleCollection Styles { get; } = new CellStyleCollection();
        public int Row { get; set; } = 1;
        public int Col { get; set; } = 1;
        public int RowSel { get; set; } = 1;
        public int ColSel { get; set; } = 1;
        public bool AllowEditing { get; set; } = true;
        public AllowDraggingEnum AllowDragging { get; set; }
        public AllowResizingEnum AllowResizing { get; set; }
        public AllowSortingEnum AllowSorting { get; set; }
        public ShowThemedHeadersEnum ShowThemedHeaders { get; set; }
        public Util.BaseControls.BorderStyleEnum BorderStyle { get; set; }
        public bool ExtendLastCol { get; set; }
        public bool AutoResize { get; set; }
        public string ColumnInfo { get; set; } = "";
        public string StyleInfo { get; set; } = "";

        public event RowColEventHandler BeforeEdit;
        public event RowColEventHandler AfterEdit;
        public event RowColEventHandler CellButtonClick;
        public event EventHandler MouseEnterCell;

        public object this[int row, int col]
        {
            get { object v; return _data.TryGetValue(Key(row, col), out v) ? v : null; }
            set { _data[Key(row, col)] = value; Invalidate(); }
        }

        public CellRange GetCellRange(int row, int col) { return new CellRange(this, row, col, row, col); }
        public CellRange GetCellRange(int r1, int c1, int r2, int c2) { return new CellRange(this, r1, c1, r2, c2); }

        public void Select(int row, int col) { Row = RowSel = row; Col = ColSel = col; Invalidate(); }
        public void Select(int r1, int c1, int r2, int c2) { Row = r1; Col = c1; RowSel = r2; ColSel = c2; Invalidate(); }

        public void Clear() { Clear(ClearFlags.All); }
        public void Clear(ClearFlags flags)
        {
            if ((flags & ClearFlags.Content) != 0) _data.Clear();
            if ((flags & ClearFlags.Style) != 0) { _styles.Clear(); _images.Clear(); }
            Invalidate();
        }

        /// <summary>Raises the edit events around a value that the program or the user puts in a cell; a cancelled BeforeEdit leaves the cell as it was.</summary>
        public bool EditCell(int row, int col, object value)
        {
            if (!AllowEditing) return false;
            var before = new RowColEventArgs(row, col);
            BeforeEdit?.Invoke(this, before);
            if (before.Cancel) return false;
            this[row, col] = value;
            AfterEdit?.Invoke(this, new RowColEventArgs(row, col));
            return true;
        }

        public void PerformCellButtonClick(int row, int col) { CellButtonClick?.Invoke(this, new RowColEventArgs(row, col)); }
        protected virtual void OnMouseEnterCell(EventArgs e) { MouseEnterCell?.Invoke(this, e); }

        public void BeginInit() { }
        public void EndInit() { }

        internal CellStyle CellStyleAt(int r, int c) { CellStyle s; return _styles.TryGetValue(Key(r, c), out s) ? s : null; }
        internal void SetCellStyle(int r, int c, CellStyle s) { _styles[Key(r, c)] = s; Invalidate(); }
        internal Image CellImageAt(int r, int c) { Image i; return _images.TryGetValue(Key(r, c), out i) ? i : null; }
        internal void SetCellImage(int r, int c, Image i) { _images[Key(r, c)] = i; Invalidate(); }

        private static long Key(int row, int col) { return ((long)row << 32) | (uint)col; }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            g.Clear(Styles.EmptyArea.BackColor);
            int y = 0;
            for (int r = 0; r < Rows.Count && y < Height; r++)
            {
                int h = Rows[r].Height > 0 ? Rows[r].Height : Rows.DefaultSize, x = 0;
                for (int c = 0; c < Cols.Count && x < Width; c++)
                {
                    int w = Cols[c].Width > 0 ? Cols[c].Width : Cols.DefaultSize;
                    if (ExtendLastCol && c == Cols.Count - 1) w = Math.Max(w, Width - x);
                    bool isFixed = r < Rows.Fixed || c < Cols.Fixed;
                    var style = CellStyleAt(r, c) ?? (isFixed ? Cols[c].StyleFixed : Cols[c].Style);
                    var back = style != null && !style.BackColor.IsEmpty ? style.BackColor : (isFixed ? Styles.Fixed.BackColor : BackColor);
                    var rect = new Rectangle(x, y, w, h);
                    using (var b = new SolidBrush(back)) g.FillRectangle(b, rect);
                    g.DrawRectangle(SystemPens.ControlDark, rect);
                    var img = CellImageAt(r, c);
                    if (img != null) g.DrawImage(img, rect);
                    var v = this[r, c];
                    if (v != null) TextRenderer.DrawText(g, Convert.ToString(v), Font, rect, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
                    x += w;
                }
                y += h;
            }
        }
    }
}
