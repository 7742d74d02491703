// Stand-in for the outside combo box: items added as text (columns split by the separator), an image list, the look its callers set.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.List
{
    public enum ComboStyleEnum { DropdownCombo, SimpleCombo, DropdownList }
    public enum DataModeEnum { Normal, AddItem }
    public enum FlatModeEnum { Standard, Flat, Popup, System }

    public class C1Combo : ComboBox, ISupportInitialize
    {
        private ComboStyleEnum _comboStyle;
        public C1Combo() { DropDownStyle = ComboBoxStyle.DropDownList; }

        public char AddItemSeparator { get; set; } = ';';
        public string Caption { get; set; } = "";
        public CharacterCasing CharacterCasing { get; set; }
        /// <summary>
        /// ColumnHeaders and the look settings that follow are only stored in this stub, and the
        /// list shows just the first column with no headers, whereas the library's combo can show
        /// several columns and their headers.
        /// </summary>
        public bool ColumnHeaders { get; set; }
        public ComboStyleEnum ComboStyle
        {
            get { return _comboStyle; }
            set { _comboStyle = value; DropDownStyle = value == ComboStyleEnum.DropdownList ? ComboBoxStyle.DropDownList : value == ComboStyleEnum.SimpleCombo ? ComboBoxStyle.Simple : ComboBoxStyle.DropDown; }
        }
        public DataModeEnum DataMode { get; set; }
        public BorderStyle BorderStyle { get; set; }
        public new FlatModeEnum FlatStyle { get; set; }
        public Color DeadAreaBackColor { get; set; }
        public Color EditorBackColor { get { return BackColor; } set { BackColor = value; } }
        public Color EditorForeColor { get { return ForeColor; } set { ForeColor = value; } }
        public Font EditorFont { get { return Font; } set { Font = value; } }
        public bool ExtendRightColumn { get; set; }
        public long MatchEntryTimeout { get; set; }
        public Cursor MouseCursor { get { return Cursor; } set { Cursor = value; } }
        public Color RowSubDividerColor { get; set; }
        public string PropBag { get; set; } = "";
        public List<Image> Images { get; } = new List<Image>();
        public int ListCount { get { return Items.Count; } }

        /// <summary>Adds a row; its columns are split by AddItemSeparator and the first column is shown.</summary>
        public void AddItem(string row) { Items.Add(new ComboRow((row ?? "").Split(AddItemSeparator))); }
        public void ClearItems() { Items.Clear(); }
        public string GetItemText(int row, int col)
        {
            var r = Items[row] as ComboRow;
            return r == null ? Items[row].ToString() : col < r.Columns.Length ? r.Columns[col] : "";
        }

        public void BeginInit() { }
        public void EndInit() { }

        private sealed class ComboRow
        {
            public readonly string[] Columns;
            public ComboRow(string[] columns) { Columns = columns; }
            public override string ToString() { return Columns.Length > 0 ? Columns[0] : ""; }
        }
    }
}
