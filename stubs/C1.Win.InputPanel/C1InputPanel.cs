// Stand-in for the outside input panel: a flowing panel of group headers, radio buttons, check boxes and text boxes, each a WinForms control.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.InputPanel
{
    public enum BreakType { None, Row, Column, Group }

    /// <summary>An element of the panel, shown by one WinForms control.</summary>
    public abstract class InputComponent
    {
        internal readonly Control View;
        protected InputComponent(Control view) { View = view; View.Margin = new Padding(3); }
        public string Name { get; set; } = "";
        public virtual string Text { get { return View.Text; } set { View.Text = value; } }
        public bool Enabled { get { return View.Enabled; } set { View.Enabled = value; } }
        public bool Visible { get { return View.Visible; } set { View.Visible = value; } }
        public int Width { get { return View.Width; } set { View.Width = value; } }
        public int Height { get { return View.Height; } set { View.Height = value; } }
        public BreakType Break { get; set; }
        public Rectangle Bounds { get { return View.Bounds; } }
        public event EventHandler MouseEnter { add { View.MouseEnter += value; } remove { View.MouseEnter -= value; } }
        public event EventHandler MouseLeave { add { View.MouseLeave += value; } remove { View.MouseLeave -= value; } }
    }

    public class InputGroupHeader : InputComponent
    {
        public InputGroupHeader() : base(new Label { AutoSize = false, Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold) }) { }
    }

    public class InputTextBox : InputComponent
    {
        public InputTextBox() : base(new TextBox()) { }
    }

    public class InputCheckBox : InputComponent
    {
        public InputCheckBox() : base(new CheckBox { AutoSize = true }) { ((CheckBox)View).CheckedChanged += (s, e) => CheckedChanged?.Invoke(this, e); }
        public bool Checked { get { return ((CheckBox)View).Checked; } set { ((CheckBox)View).Checked = value; } }
        public event EventHandler CheckedChanged;
    }

    /// <summary>A radio button; those of one panel form one group.</summary>
    public class InputRadioButton : InputComponent
    {
        public InputRadioButton() : base(new RadioButton { AutoSize = true })
        {
            ((RadioButton)View).CheckedChanged += (s, e) => { CheckedChanged?.Invoke(this, e); SelectedIndexChanged?.Invoke(this, e); };
        }
        public bool Checked { get { return ((RadioButton)View).Checked; } set { ((RadioButton)View).Checked = value; } }
        public event EventHandler CheckedChanged;
        public event EventHandler SelectedIndexChanged;
    }

    public class InputComponentCollection : Collection<InputComponent>
    {
        private readonly C1InputPanel _owner;
        internal InputComponentCollection(C1InputPanel owner) { _owner = owner; }
        protected override void InsertItem(int index, InputComponent item)
        {
            base.InsertItem(index, item);
            _owner.Controls.Add(item.View);
            _owner.Controls.SetChildIndex(item.View, index);
            if (item.Break != BreakType.None || item is InputGroupHeader) _owner.SetFlowBreak(item.View, true);
        }
        protected override void RemoveItem(int index) { _owner.Controls.Remove(this[index].View); base.RemoveItem(index); }
    }

    public class C1InputPanel : FlowLayoutPanel, ISupportInitialize
    {
        public C1InputPanel() { Items = new InputComponentCollection(this); AutoScroll = true; }
        public InputComponentCollection Items { get; }
        public C1.Framework.AutoSizeElement AutoSizeElement { get; set; }
        /// <summary>
        /// BorderThickness is only stored in this stub, so no border is drawn from it, whereas the
        /// library's input panel uses it as the width of its border.
        /// </summary>
        public int BorderThickness { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
