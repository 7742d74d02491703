// Stand-in for the outside grid control: cells with values, rows, columns and named styles, drawn as a plain grid; edited, selected and scrolled with mouse and keyboard.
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
        /// <summary>
        /// Scrollable cells here are painted from the grid's own BackColor and ForeColor, and this
        /// Normal style is never read. In the library, Normal is the base style for scrollable
        /// cells, so changing it has no visible effect in this stub.
        /// </summary>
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
        /// <summary>The editor list of the column; a column given one without entries shows a button in its cells (CellButtonClick).</summary>
        public string ComboList { get; set; }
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
                // Shrinking the count drops only the row or column objects here. Cell values,
                // styles and images stay keyed by position, so they come back if the count grows
                // again. In the library, removing rows or columns discards their contents.
                if (Items.Count > value) Items.RemoveRange(value, Items.Count - value);
                Grid?.LayoutChanged();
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

    /// <summary>
    /// The grid: a click selects a cell (shift or drag extends the selection), typing, F2 or a double
    /// click edits it in a text box (BeforeEdit may cancel; Enter or leaving the box ends with AfterEdit,
    /// Escape drops the edit), the button of a button cell raises CellButtonClick, moving over the cells
    /// raises MouseEnterCell, the wheel and the scroll bars scroll the rows and columns below the fixed ones.
    /// </summary>
    public class C1FlexGrid : Control, ISupportInitialize
    {
        private const int ButtonWidth = 16;
        private readonly Dictionary<long, object> _data = new Dictionary<long, object>();
        private readonly Dictionary<long, CellStyle> _styles = new Dictionary<long, CellStyle>();
        private readonly Dictionary<long, Image> _images = new Dictionary<long, Image>();
        private readonly VScrollBar _vScroll = new VScrollBar { Visible = false, Dock = DockStyle.Right };
        private readonly HScrollBar _hScroll = new HScrollBar { Visible = false, Dock = DockStyle.Bottom };
        private TextBox _editor;
        private int _editRow, _editCol, _mouseRow = -1, _mouseCol = -1;
        private bool _dragging;

        public C1FlexGrid()
        {
            Rows = new RowCollection(this);
            Cols = new ColumnCollection(this);
            DoubleBuffered = true;
            BackColor = SystemColors.Window;
            SetStyle(ControlStyles.Selectable, true);
            _vScroll.ValueChanged += (s, e) => { EndEdit(true); Invalidate(); };
            _hScroll.ValueChanged += (s, e) => { EndEdit(true); Invalidate(); };
            Controls.Add(_vScroll);
            Controls.Add(_hScroll);
        }

        public RowCollection Rows { get; }
        public ColumnCollection Cols { get; }
        public CellStyleCollection Styles { get; } = new CellStyleCollection();
        public int Row { get; set; } = 1;
        public int Col { get; set; } = 1;
        public int RowSel { get; set; } = 1;
        public int ColSel { get; set; } = 1;
        public bool AllowEditing { get; set; } = true;
        /// <summary>
        /// AllowDragging, AllowResizing and AllowSorting are stored here but nothing reads them. In
        /// the library they let the user move, resize or sort by clicking a header.
        /// </summary>
        public AllowDraggingEnum AllowDragging { get; set; }
        public AllowResizingEnum AllowResizing { get; set; }
        public AllowSortingEnum AllowSorting { get; set; }
        public ShowThemedHeadersEnum ShowThemedHeaders { get; set; }
        /// <summary>
        /// This stub draws no border, whatever the value. The library draws the border that
        /// BorderStyle chooses.
        /// </summary>
        public Util.BaseControls.BorderStyleEnum BorderStyle { get; set; }
        public bool ExtendLastCol { get; set; }
        public bool AutoResize { get; set; }
        /// <summary>
        /// ColumnInfo and StyleInfo are stored here as plain strings. In the library, setting them
        /// applies the column and style settings the string describes.
        /// </summary>
        public string ColumnInfo { get; set; } = "";
        public string StyleInfo { get; set; } = "";

        public event RowColEventHandler BeforeEdit;
        public event RowColEventHandler AfterEdit;
        public event RowColEventHandler CellButtonClick;
        public event RowColEventHandler MouseEnterCell;

        /// <summary>
        /// This stub does not check row or column against Rows.Count and Cols.Count, so any pair of
        /// integers can be read or stored. The library rejects indices outside the grid.
        /// </summary>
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
        /// <summary>
        /// ClearFlags.UserData clears nothing here, since this stub keeps no user data.
        /// </summary>
        public void Clear(ClearFlags flags)
        {
            EndEdit(false);
            if ((flags & ClearFlags.Content) != 0) _data.Clear();
            if ((flags & ClearFlags.Style) != 0) { _styles.Clear(); _images.Clear(); }
            Invalidate();
        }

        /// <summary>Raises the edit events around a value that the program or the user puts in a cell; a cancelled BeforeEdit leaves the cell as it was.</summary>
        public bool EditCell(int row, int col, object value)
        {
            if (!CanEdit(row, col)) return false;
            this[row, col] = value;
            AfterEdit?.Invoke(this, new RowColEventArgs(row, col));
            return true;
        }

        public void PerformCellButtonClick(int row, int col) { CellButtonClick?.Invoke(this, new RowColEventArgs(row, col)); }

        /// <summary>
        /// BeginInit and EndInit do nothing in this stub. The library uses them to hold back layout
        /// and painting during designer initialization.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }

        internal CellStyle CellStyleAt(int r, int c) { CellStyle s; return _styles.TryGetValue(Key(r, c), out s) ? s : null; }
        internal void SetCellStyle(int r, int c, CellStyle s) { _styles[Key(r, c)] = s; Invalidate(); }
        internal Image CellImageAt(int r, int c) { Image i; return _images.TryGetValue(Key(r, c), out i) ? i : null; }
        internal void SetCellImage(int r, int c, Image i) { _images[Key(r, c)] = i; Invalidate(); }
        internal void LayoutChanged() { EndEdit(false); UpdateScrollBars(); Invalidate(); }

        private static long Key(int row, int col) { return ((long)row << 32) | (uint)col; }

        private bool CanEdit(int row, int col)
        {
            if (!AllowEditing || row < Rows.Fixed || col < Cols.Fixed || row >= Rows.Count || col >= Cols.Count) return false;
            var before = new RowColEventArgs(row, col);
            BeforeEdit?.Invoke(this, before);
            return !before.Cancel;
        }

        private bool HasButton(int row, int col)
        {
            return row >= Rows.Fixed && col >= Cols.Fixed && col < Cols.Count && Cols[col].ComboList != null && Cols[col].ComboList.Length == 0;
        }

        // Layout: fixed rows and columns stay put; the others start at the scroll position.
        private int RowHeight(int r) { return Rows[r].Height > 0 ? Rows[r].Height : Rows.DefaultSize; }
        private int ColWidth(int c) { return Cols[c].Width > 0 ? Cols[c].Width : Cols.DefaultSize; }
        private int FirstRow { get { return Rows.Fixed + (_vScroll.Visible ? _vScroll.Value : 0); } }
        private int FirstCol { get { return Cols.Fixed + (_hScroll.Visible ? _hScroll.Value : 0); } }
        private Rectangle DataArea { get { return new Rectangle(0, 0, Width - (_vScroll.Visible ? _vScroll.Width : 0), Height - (_hScroll.Visible ? _hScroll.Height : 0)); } }

        private IEnumerable<int> VisibleRows()
        {
            for (int r = 0; r < Math.Min(Rows.Fixed, Rows.Count); r++) yield return r;
            for (int r = FirstRow; r < Rows.Count; r++) yield return r;
        }

        private IEnumerable<int> VisibleCols()
        {
            for (int c = 0; c < Math.Min(Cols.Fixed, Cols.Count); c++) yield return c;
            for (int c = FirstCol; c < Cols.Count; c++) yield return c;
        }

        /// <summary>The place of a cell on the control, or an empty rectangle when it is scrolled out of sight.</summary>
        private Rectangle GetCellRect(int row, int col)
        {
            int y = 0, x = 0;
            bool found = false;
            foreach (int r in VisibleRows()) { if (r == row) { found = true; break; } y += RowHeight(r); }
            if (!found) return Rectangle.Empty;
            found = false;
            int last = Cols.Count - 1;
            foreach (int c in VisibleCols())
            {
                int w = ColWidth(c);
                if (ExtendLastCol && c == last) w = Math.Max(w, DataArea.Width - x);
                if (c == col) return new Rectangle(x, y, w, RowHeight(row));
                x += w;
            }
            return Rectangle.Empty;
        }

        private bool HitTest(Point p, out int row, out int col)
        {
            row = col = -1;
            if (!DataArea.Contains(p)) return false;
            int y = 0;
            foreach (int r in VisibleRows()) { int h = RowHeight(r); if (p.Y < y + h) { row = r; break; } y += h; }
            if (row < 0) return false;
            foreach (int c in VisibleCols()) { var rc = GetCellRect(row, c); if (rc.Contains(p)) { col = c; return true; } }
            row = -1;
            return false;
        }

        private void UpdateScrollBars()
        {
            if (_vScroll == null || Rows == null || Cols == null) return;
            int fixedH = 0, allH = 0, fixedW = 0, allW = 0;
            for (int r = 0; r < Rows.Count; r++) { allH += RowHeight(r); if (r < Rows.Fixed) fixedH += RowHeight(r); }
            for (int c = 0; c < Cols.Count; c++) { allW += ColWidth(c); if (c < Cols.Fixed) fixedW += ColWidth(c); }
            int scrollRows = Math.Max(0, Rows.Count - Rows.Fixed), scrollCols = Math.Max(0, Cols.Count - Cols.Fixed);
            _vScroll.Visible = allH > Height && scrollRows > 0;
            _hScroll.Visible = allW > Width - (_vScroll.Visible ? _vScroll.Width : 0) && scrollCols > 0;
            if (_vScroll.Visible) { _vScroll.Maximum = scrollRows - 1; _vScroll.LargeChange = Math.Max(1, (Height - fixedH) / Rows.DefaultSize); if (_vScroll.Value > _vScroll.Maximum) _vScroll.Value = _vScroll.Maximum; }
            if (_hScroll.Visible) { _hScroll.Maximum = scrollCols - 1; _hScroll.LargeChange = 1; if (_hScroll.Value > _hScroll.Maximum) _hScroll.Value = _hScroll.Maximum; }
        }

        private void ScrollIntoView(int row, int col)
        {
            if (_vScroll.Visible && row >= Rows.Fixed)
            {
                if (row < FirstRow) _vScroll.Value = row - Rows.Fixed;
                else while (_vScroll.Value < _vScroll.Maximum && GetCellRect(row, Math.Max(col, 0)).Bottom > DataArea.Height) _vScroll.Value++;
            }
            if (_hScroll.Visible && col >= Cols.Fixed)
            {
                if (col < FirstCol) _hScroll.Value = col - Cols.Fixed;
                else while (_hScroll.Value < _hScroll.Maximum && GetCellRect(Math.Max(row, 0), col).Right > DataArea.Width) _hScroll.Value++;
            }
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); UpdateScrollBars(); Invalidate(); }

        // Editing in a text box laid over the cell.
        private void StartEdit(int row, int col, string typed)
        {
            EndEdit(true);
            if (!CanEdit(row, col)) return;
            ScrollIntoView(row, col);
            var rc = GetCellRect(row, col);
            if (HasButton(row, col)) rc.Width -= ButtonWidth;
            _editRow = row; _editCol = col;
            _editor = new TextBox { BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle, Bounds = rc, Font = Font };
            _editor.Text = typed ?? Convert.ToString(this[row, col]);
            _editor.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; EndEdit(true); Focus(); }
                else if (e.KeyCode == Keys.Escape) { e.SuppressKeyPress = true; EndEdit(false); Focus(); }
            };
            _editor.LostFocus += (s, e) => EndEdit(true);
            Controls.Add(_editor);
            _editor.Focus();
            _editor.SelectionStart = _editor.Text.Length;
        }

        private void EndEdit(bool keep)
        {
            var ed = _editor;
            if (ed == null) return;
            _editor = null;
            Controls.Remove(ed);
            ed.Dispose();
            if (!keep) return;
            this[_editRow, _editCol] = ed.Text;
            AfterEdit?.Invoke(this, new RowColEventArgs(_editRow, _editCol));
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            int row, col;
            if (e.Button != MouseButtons.Left || !HitTest(e.Location, out row, out col) || row < Rows.Fixed || col < Cols.Fixed) return;
            EndEdit(true);
            if ((ModifierKeys & Keys.Shift) != 0) { RowSel = row; ColSel = col; Invalidate(); }
            else Select(row, col);
            var rc = GetCellRect(row, col);
            if (HasButton(row, col) && e.X >= rc.Right - ButtonWidth) CellButtonClick?.Invoke(this, new RowColEventArgs(row, col));
            else _dragging = true;
        }

        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); _dragging = false; }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            int row, col;
            if (HitTest(e.Location, out row, out col) && !(HasButton(row, col) && e.X >= GetCellRect(row, col).Right - ButtonWidth)) StartEdit(row, col, null);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            int row, col;
            if (!HitTest(e.Location, out row, out col)) return;
            if (_dragging && row >= Rows.Fixed && col >= Cols.Fixed && (row != RowSel || col != ColSel)) { RowSel = row; ColSel = col; Invalidate(); }
            if (row == _mouseRow && col == _mouseCol) return;
            _mouseRow = row; _mouseCol = col;
            MouseEnterCell?.Invoke(this, new RowColEventArgs(row, col));
        }

        protected override void OnMouseLeave(EventArgs e) { _mouseRow = _mouseCol = -1; base.OnMouseLeave(e); }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (!_vScroll.Visible) return;
            _vScroll.Value = Math.Max(0, Math.Min(_vScroll.Maximum, _vScroll.Value - Math.Sign(e.Delta) * 3));
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Enter: return true;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            int r = Row, c = Col;
            switch (e.KeyCode)
            {
                case Keys.Up: r--; break;
                case Keys.Down: r++; break;
                case Keys.Left: c--; break;
                case Keys.Right: c++; break;
                case Keys.F2: StartEdit(Row, Col, null); return;
                default: return;
            }
            r = Math.Max(Rows.Fixed, Math.Min(Rows.Count - 1, r));
            c = Math.Max(Cols.Fixed, Math.Min(Cols.Count - 1, c));
            if (e.Shift) { RowSel = r; ColSel = c; }
            else { Row = RowSel = r; Col = ColSel = c; }
            ScrollIntoView(e.Shift ? RowSel : Row, e.Shift ? ColSel : Col);
            Invalidate();
            e.Handled = true;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || char.IsControl(e.KeyChar)) return;
            StartEdit(Row, Col, e.KeyChar.ToString());
            e.Handled = true;
        }

        private bool IsSelected(int r, int c)
        {
            return r >= Math.Min(Row, RowSel) && r <= Math.Max(Row, RowSel) && c >= Math.Min(Col, ColSel) && c <= Math.Max(Col, ColSel);
        }

        private static string Display(object v, string format)
        {
            if (v == null) return "";
            var f = v as IFormattable;
            return f != null && !string.IsNullOrEmpty(format) && !(v is string) ? f.ToString(format, null) : Convert.ToString(v);
        }

        private static TextFormatFlags Flags(CellStyle style, object v)
        {
            var a = style?.TextAlign ?? TextAlignEnum.GeneralCenter;
            var f = TextFormatFlags.EndEllipsis;
            if (style != null && style.WordWrap) f |= TextFormatFlags.WordBreak;
            string n = a.ToString();
            f |= n.EndsWith("Top") ? TextFormatFlags.Top : n.EndsWith("Bottom") ? TextFormatFlags.Bottom : TextFormatFlags.VerticalCenter;
            if (n.StartsWith("Center")) f |= TextFormatFlags.HorizontalCenter;
            else if (n.StartsWith("Right") || (n.StartsWith("General") && v != null && !(v is string))) f |= TextFormatFlags.Right;
            return f;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            g.Clear(Styles.EmptyArea.BackColor);
            var area = DataArea;
            foreach (int r in VisibleRows())
            {
                foreach (int c in VisibleCols())
                {
                    var rect = GetCellRect(r, c);
                    if (rect.Top >= area.Bottom) break;
                    if (rect.Left >= area.Right) continue;
                    bool isFixed = r < Rows.Fixed || c < Cols.Fixed;
                    var style = CellStyleAt(r, c) ?? (isFixed ? Cols[c].StyleFixed : Cols[c].Style);
                    var back = style != null && !style.BackColor.IsEmpty ? style.BackColor : (isFixed ? Styles.Fixed.BackColor : BackColor);
                    var fore = style != null && !style.ForeColor.IsEmpty ? style.ForeColor : ForeColor;
                    if (!isFixed && IsSelected(r, c) && !(r == Row && c == Col)) { back = SystemColors.Highlight; fore = SystemColors.HighlightText; }
                    using (var b = new SolidBrush(back)) g.FillRectangle(b, rect);
                    var img = CellImageAt(r, c);
                    if (img != null) g.DrawImage(img, rect);
                    var text = rect;
                    if (HasButton(r, c))
                    {
                        var btn = new Rectangle(rect.Right - ButtonWidth, rect.Top + 1, ButtonWidth - 1, rect.Height - 2);
                        ControlPaint.DrawButton(g, btn, ButtonState.Normal);
                        TextRenderer.DrawText(g, "...", Font, btn, SystemColors.ControlText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                        text.Width -= ButtonWidth;
                    }
                    var v = this[r, c];
                    if (v != null) TextRenderer.DrawText(g, Display(v, Cols[c].Format), Font, Rectangle.Inflate(text, -2, 0), fore, Flags(style, v));
                    g.DrawRectangle(SystemPens.ControlDark, rect);
                    if (!isFixed && r == Row && c == Col && Focused) ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(rect, -1, -1));
                }
            }
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
    }
}
