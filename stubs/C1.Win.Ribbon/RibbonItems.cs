// Stand-in for the outside ribbon library's items (buttons, menus, pickers, boxes, labels): each item shows as a WinForms control.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.Ribbon
{
    /// <summary>An element of the ribbon or the status bar. It can stand in several places (a group and the QAT), so it keeps one view per place.</summary>
    public class RibbonItem : Component
    {
        private string _text = "";
        private bool _visible = true, _enabled = true;
        private Image _smallImage, _largeImage;
        internal readonly List<Control> Views = new List<Control>();
        internal event EventHandler Changed;

        public string Name { get; set; } = "";
        public object Tag { get; set; }
        /// <summary>
        /// ToolTip and ToolTipText reach only the menu entries made by CreateMenuItem, with ToolTip
        /// taken first. The item's views on the ribbon or the status bar get no tooltip, whereas
        /// the ribbon library shows an item's ToolTip when the pointer rests on it.
        /// </summary>
        public string ToolTip { get; set; }
        public string ToolTipText { get; set; }
        public virtual string Text { get { return _text; } set { _text = value ?? ""; Refresh(); } }
        public bool Visible { get { return _visible; } set { _visible = value; Refresh(); Changed?.Invoke(this, EventArgs.Empty); } }
        public bool Enabled { get { return _enabled; } set { _enabled = value; Refresh(); } }
        public Image SmallImage { get { return _smallImage; } set { _smallImage = value; Refresh(); } }
        public Image LargeImage { get { return _largeImage; } set { _largeImage = value; Refresh(); } }

        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event EventHandler MouseEnter;

        public void PerformClick() { OnClick(EventArgs.Empty); }
        protected virtual void OnClick(EventArgs e) { Click?.Invoke(this, e); }
        protected virtual void OnDoubleClick(EventArgs e) { DoubleClick?.Invoke(this, e); }
        protected virtual void OnMouseEnter(EventArgs e) { MouseEnter?.Invoke(this, e); }

        /// <summary>Makes a new control showing this item; large for a ribbon group, small for toolbars and the status bar.</summary>
        internal Control NewView(bool large)
        {
            Control v = CreateView(large);
            v.Tag = large;
            v.MouseEnter += (s, e) => OnMouseEnter(e);
            v.Disposed += (s, e) => Views.Remove(v);
            Views.Add(v);
            UpdateView(v);
            return v;
        }

        internal virtual Control CreateView(bool large)
        {
            return new Label { AutoSize = true, Margin = new Padding(3, 4, 3, 2) };
        }

        internal virtual void UpdateView(Control v)
        {
            v.Text = Text;
            v.Visible = Visible;
            v.Enabled = Enabled;
        }

        internal void Refresh()
        {
            foreach (Control v in Views.ToArray()) UpdateView(v);
        }

        /// <summary>The entry of this item in a drop-down menu (application menu, split button, menu).</summary>
        internal virtual ToolStripItem CreateMenuItem()
        {
            var mi = new ToolStripMenuItem(Text, SmallImage ?? LargeImage);
            mi.Enabled = Enabled;
            mi.ToolTipText = ToolTip ?? ToolTipText;
            mi.Click += (s, e) => OnClick(e);
            return mi;
        }

        internal static Image Pick(Image first, Image second) { return first ?? second; }

        /// <summary>Opens a drop-down menu, filled by the caller, below the view of this item that is on screen.</summary>
        internal void ShowMenu(Action<ContextMenuStrip> fill)
        {
            Control v = Views.Find(x => x.IsHandleCreated && x.Visible);
            if (v == null) return;
            var menu = new ContextMenuStrip();
            fill(menu);
            menu.Closed += (s, a) => v.BeginInvoke(new MethodInvoker(menu.Dispose));
            menu.Show(v, new Point(0, v.Height));
        }
    }

    /// <summary>The items of a group, a menu, a pane or a toolbar.</summary>
    public class RibbonItemCollection : Collection<RibbonItem>
    {
        internal event EventHandler Changed;
        protected override void InsertItem(int index, RibbonItem item)
        {
            base.InsertItem(index, item);
            item.Changed += OnItemChanged;
            Changed?.Invoke(this, EventArgs.Empty);
        }
        protected override void RemoveItem(int index)
        {
            this[index].Changed -= OnItemChanged;
            base.RemoveItem(index);
            Changed?.Invoke(this, EventArgs.Empty);
        }
        protected override void ClearItems()
        {
            foreach (var i in this) i.Changed -= OnItemChanged;
            base.ClearItems();
            Changed?.Invoke(this, EventArgs.Empty);
        }
        private void OnItemChanged(object sender, EventArgs e) { Changed?.Invoke(this, e); }
    }

    public class RibbonButton : RibbonItem
    {
        internal override Control CreateView(bool large)
        {
            var b = new ButtonView { FlatStyle = FlatStyle.Flat, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Margin = new Padding(1), Padding = new Padding(2) };
            b.FlatAppearance.BorderSize = 0;
            b.TextImageRelation = large ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText;
            b.MinimumSize = large ? new Size(40, 66) : new Size(22, 22);
            b.Click += (s, e) => OnClick(e);
            b.DoubleClick += (s, e) => OnDoubleClick(e);
            return b;
        }

        internal override void UpdateView(Control v)
        {
            base.UpdateView(v);
            bool large = v.Tag is bool && (bool)v.Tag;
            ((Button)v).Image = large ? Pick(LargeImage, SmallImage) : Pick(SmallImage, LargeImage);
        }
    }

    /// <summary>A button's view: as a WinForms control with a standard double click, the second click of a double click raises DoubleClick instead of a second Click.</summary>
    internal class ButtonView : Button
    {
        private bool _double;
        protected override void OnMouseDown(MouseEventArgs e) { _double = e.Clicks > 1; base.OnMouseDown(e); }
        protected override void OnClick(EventArgs e)
        {
            if (!_double) { base.OnClick(e); return; }
            _double = false;
            OnDoubleClick(e);
        }
    }

    public class RibbonToggleButton : RibbonButton
    {
        private bool _pressed;
        public event EventHandler PressedChanged;
        public bool Pressed
        {
            get { return _pressed; }
            set { if (_pressed == value) return; _pressed = value; Refresh(); PressedChanged?.Invoke(this, EventArgs.Empty); }
        }
        protected override void OnClick(EventArgs e) { Pressed = !Pressed; base.OnClick(e); }
        internal override void UpdateView(Control v)
        {
            base.UpdateView(v);
            v.BackColor = Pressed ? SystemColors.ControlDark : SystemColors.Control;
        }
    }

    /// <summary>A button that opens the list of its items; each item raises its own Click.</summary>
    public class RibbonMenu : RibbonButton
    {
        public RibbonItemCollection Items { get; } = new RibbonItemCollection();

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            ShowMenu(menu => { foreach (var i in Items) if (i.Visible) menu.Items.Add(i.CreateMenuItem()); });
        }

        internal override ToolStripItem CreateMenuItem()
        {
            var mi = (ToolStripMenuItem)base.CreateMenuItem();
            foreach (var i in Items) if (i.Visible) mi.DropDownItems.Add(i.CreateMenuItem());
            return mi;
        }

        internal override void UpdateView(Control v)
        {
            base.UpdateView(v);
            v.Text = Text + " \u25BE";
        }
    }

    /// <summary>
    /// With no body, a split button behaves entirely like a RibbonMenu: a click anywhere on it
    /// raises Click and then opens the list. In the ribbon library, a split button's main part only
    /// raises Click, and a separate arrow opens the list.
    /// </summary>
    public class RibbonSplitButton : RibbonMenu { }

    public class RibbonSeparator : RibbonItem
    {
        internal override Control CreateView(bool large)
        {
            return new Label { AutoSize = false, Width = 1, Height = large ? 60 : 18, BorderStyle = BorderStyle.Fixed3D, Margin = new Padding(3, 2, 3, 2) };
        }
        internal override void UpdateView(Control v) { v.Visible = Visible; }
        internal override ToolStripItem CreateMenuItem() { return new ToolStripSeparator(); }
    }

    public class RibbonLabel : RibbonItem
    {
        public RibbonLabel() { }
        public RibbonLabel(string text) { Text = text; }
        internal override ToolStripItem CreateMenuItem() { return new ToolStripLabel(Text); }
    }

    public class RibbonCheckBox : RibbonItem
    {
        private bool _checked;
        public event EventHandler CheckedChanged;
        public bool Checked
        {
            get { return _checked; }
            set { if (_checked == value) return; _checked = value; Refresh(); CheckedChanged?.Invoke(this, EventArgs.Empty); }
        }
        internal override Control CreateView(bool large)
        {
            var c = new CheckBox { AutoSize = true, Margin = new Padding(3, 4, 3, 2) };
            c.CheckedChanged += (s, e) => Checked = c.Checked;
            return c;
        }
        internal override void UpdateView(Control v)
        {
            base.UpdateView(v);
            ((CheckBox)v).Checked = Checked;
        }
    }

    public class RibbonTextBox : RibbonItem
    {
        private bool _updating;
        public string Label { get; set; } = "";
        public int MaxLength { get; set; } = 32767;
        public int TextAreaWidth { get; set; } = 100;
        public event KeyPressEventHandler KeyPress;
        public event EventHandler TextChanged;

        public override string Text
        {
            get { return base.Text; }
            set
            {
                if (base.Text == (value ?? "")) return;
                base.Text = value;
                TextChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        internal override Control CreateView(bool large)
        {
            var p = new FlowLayoutPanel { AutoSize = true, WrapContents = false, Margin = new Padding(1), Padding = new Padding(0) };
            var l = new Label { AutoSize = true, Margin = new Padding(3, 4, 3, 0) };
            var t = new TextBox { Margin = new Padding(1) };
            t.TextChanged += (s, e) => { if (!_updating) Text = t.Text; };
            t.KeyPress += (s, e) => KeyPress?.Invoke(this, e);
            p.Controls.Add(l);
            p.Controls.Add(t);
            return p;
        }

        internal override void UpdateView(Control v)
        {
            v.Visible = Visible;
            v.Enabled = Enabled;
            var l = (Label)v.Controls[0];
            var t = (TextBox)v.Controls[1];
            l.Text = Label;
            l.Visible = !string.IsNullOrEmpty(Label);
            t.Width = TextAreaWidth;
            t.MaxLength = MaxLength;
            if (t.Text != Text)
            {
                _updating = true;
                try { t.Text = Text; } finally { _updating = false; }
            }
        }
    }

    public class RibbonProgressBar : RibbonItem
    {
        private int _maximum = 100, _value, _width = 100;
        public int Maximum { get { return _maximum; } set { _maximum = value; Refresh(); } }
        public int Value { get { return _value; } set { _value = value; Refresh(); } }
        public int Width { get { return _width; } set { _width = value; Refresh(); } }
        internal override Control CreateView(bool large) { return new ProgressBar { Height = 16, Margin = new Padding(3, 3, 3, 2) }; }
        internal override void UpdateView(Control v)
        {
            v.Visible = Visible;
            var p = (ProgressBar)v;
            p.Width = Width;
            p.Maximum = Maximum;
            p.Value = Math.Max(p.Minimum, Math.Min(Maximum, Value));
        }
    }

    /// <summary>A button showing the chosen colour; choosing one raises SelectedColorChanged.</summary>
    public class RibbonColorPicker : RibbonButton
    {
        private Color _color = Color.Empty, _defaultColor = Color.Black;
        public event EventHandler SelectedColorChanged;
        public Color DefaultColor { get { return _defaultColor; } set { _defaultColor = value; Refresh(); } }
        public Color Color
        {
            get { return _color.IsEmpty ? _defaultColor : _color; }
            set { if (_color == value) return; _color = value; Refresh(); SelectedColorChanged?.Invoke(this, EventArgs.Empty); }
        }

        /// <summary>
        /// Clicking raises Click and then opens the WinForms ColorDialog, starting from the current
        /// Color, which is DefaultColor while none has been chosen. Only OK changes Color. The
        /// ribbon library's colour picker drops down a palette of colours from the button instead.
        /// </summary>
        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            using (var d = new ColorDialog { Color = Color })
                if (d.ShowDialog() == DialogResult.OK) Color = d.Color;
        }

        internal override void UpdateView(Control v)
        {
            base.UpdateView(v);
            v.BackColor = Color;
        }
    }

    /// <summary>An item made of other items in a row (a label and a pin in the recent documents list).</summary>
    public class RibbonListItem : RibbonItem
    {
        public RibbonItemCollection Items { get; } = new RibbonItemCollection();

        internal override Control CreateView(bool large)
        {
            var p = new FlowLayoutPanel { AutoSize = true, WrapContents = false };
            foreach (var i in Items) p.Controls.Add(i.NewView(false));
            p.Click += (s, e) => OnClick(e);
            return p;
        }

        internal override void UpdateView(Control v) { v.Visible = Visible; v.Enabled = Enabled; }

        internal override ToolStripItem CreateMenuItem()
        {
            var texts = new List<string>();
            foreach (var i in Items) if (i is RibbonLabel) texts.Add(i.Text);
            var mi = new ToolStripMenuItem(string.Join(" ", texts));
            mi.ToolTipText = ToolTip;
            mi.Click += (s, e) => OnClick(e);
            return mi;
        }
    }
}
