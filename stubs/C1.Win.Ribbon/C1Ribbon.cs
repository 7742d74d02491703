// Stand-in for the outside ribbon library's ribbon, tabs, groups, application menu, toolbars and status bar, laid out with WinForms controls.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.Ribbon
{
    public class RibbonGroup : RibbonItem
    {
        public RibbonGroup() { Items.Changed += (s, e) => Owner?.OnChanged(); }
        public RibbonItemCollection Items { get; } = new RibbonItemCollection();
        internal RibbonTab Owner;
    }

    public class RibbonGroupCollection : Collection<RibbonGroup>
    {
        private readonly RibbonTab _owner;
        internal RibbonGroupCollection(RibbonTab owner) { _owner = owner; }
        protected override void InsertItem(int index, RibbonGroup item) { base.InsertItem(index, item); item.Owner = _owner; _owner.OnChanged(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); _owner.OnChanged(); }
    }

    public class RibbonTab : RibbonItem
    {
        public RibbonTab() { Groups = new RibbonGroupCollection(this); Changed += (s, e) => OnChanged(); }
        public RibbonGroupCollection Groups { get; }
        internal C1Ribbon Owner;
        internal void OnChanged() { Owner?.Rebuild(); }
    }

    public class RibbonTabCollection : Collection<RibbonTab>
    {
        private readonly C1Ribbon _owner;
        internal RibbonTabCollection(C1Ribbon owner) { _owner = owner; }
        protected override void InsertItem(int index, RibbonTab item) { base.InsertItem(index, item); item.Owner = _owner; _owner.Rebuild(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); _owner.Rebuild(); }
    }

    /// <summary>The menu behind the ribbon's first button: left pane (commands), right pane (recent documents), bottom pane (exit).</summary>
    public class RibbonApplicationMenu : RibbonButton
    {
        public RibbonItemCollection LeftPaneItems { get; } = new RibbonItemCollection();
        public RibbonItemCollection RightPaneItems { get; } = new RibbonItemCollection();
        public RibbonItemCollection BottomPaneItems { get; } = new RibbonItemCollection();

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            ShowMenu(menu =>
            {
                AddPane(menu, LeftPaneItems);
                AddPane(menu, RightPaneItems);
                AddPane(menu, BottomPaneItems);
            });
        }

        private static void AddPane(ContextMenuStrip menu, RibbonItemCollection items)
        {
            if (items.Count == 0) return;
            if (menu.Items.Count > 0) menu.Items.Add(new ToolStripSeparator());
            foreach (var i in items) if (i.Visible) menu.Items.Add(i.CreateMenuItem());
        }
    }

    public class RibbonToolBar : RibbonItem
    {
        public RibbonItemCollection Items { get; } = new RibbonItemCollection();
    }

    /// <summary>The quick access toolbar: links to items that also stand elsewhere.</summary>
    public class RibbonQat : RibbonToolBar
    {
        public RibbonItemCollection ItemLinks { get { return Items; } }
    }

    public class RibbonConfigToolBar : RibbonToolBar { }
    public class RibbonTopToolBar : RibbonToolBar { }
    public class RibbonBottomToolBar : RibbonToolBar { }

    /// <summary>The ribbon: a strip with the application menu button, the tab headers, the QAT and the config toolbar; below it the selected tab's groups.</summary>
    public class C1Ribbon : Control, ISupportInitialize
    {
        private readonly FlowLayoutPanel _strip = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 28, WrapContents = false, Padding = new Padding(2, 2, 2, 0) };
        private readonly FlowLayoutPanel _right = new FlowLayoutPanel { Dock = DockStyle.Right, AutoSize = true, WrapContents = false, FlowDirection = FlowDirection.RightToLeft };
        private readonly FlowLayoutPanel _body = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false, Padding = new Padding(2), BackColor = Color.FromArgb(248, 248, 248) };
        private RibbonApplicationMenu _appMenu;
        private RibbonQat _qat;
        private RibbonConfigToolBar _config;
        private RibbonTab _selected;
        private bool _initializing, _dirty;

        public C1Ribbon()
        {
            Tabs = new RibbonTabCollection(this);
            Dock = DockStyle.Top;
            Height = 146;
            Controls.Add(_body);
            Controls.Add(_right);
            Controls.Add(_strip);
        }

        public RibbonTabCollection Tabs { get; }
        public C1.Framework.AutoSizeElement AutoSizeElement { get; set; }
        public RibbonApplicationMenu ApplicationMenuHolder { get { return _appMenu; } set { _appMenu = value; Rebuild(); } }
        public RibbonApplicationMenu ApplicationMenu { get { return _appMenu; } }
        public RibbonQat QatHolder { get { return _qat; } set { _qat = value; if (value != null) value.Items.Changed += (s, e) => Rebuild(); Rebuild(); } }
        public RibbonConfigToolBar ConfigToolBarHolder { get { return _config; } set { _config = value; if (value != null) value.Items.Changed += (s, e) => Rebuild(); Rebuild(); } }
        public RibbonTopToolBar TopToolBarHolder { get; set; }
        public RibbonBottomToolBar BottomToolBarHolder { get; set; }

        /// <summary>The tab whose groups are shown.</summary>
        public RibbonTab SelectedTab
        {
            get { return _selected; }
            set { _selected = value; Rebuild(); }
        }

        public void BeginInit() { _initializing = true; }
        public void EndInit() { _initializing = false; if (_dirty) Rebuild(); }

        internal void Rebuild()
        {
            if (_initializing) { _dirty = true; return; }
            _dirty = false;
            SuspendLayout();
            Clear(_strip);
            Clear(_right);
            Clear(_body);
            if (_appMenu != null) _strip.Controls.Add(_appMenu.NewView(false));
            if (_qat != null) foreach (var i in _qat.Items) _strip.Controls.Add(i.NewView(false));
            if (_selected != null && (!Tabs.Contains(_selected) || !_selected.Visible)) _selected = null;
            foreach (var tab in Tabs)
            {
                if (!tab.Visible) continue;
                if (_selected == null) _selected = tab;
                var t = tab;
                var header = new Button { FlatStyle = FlatStyle.Flat, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, MinimumSize = new Size(40, 22), Margin = new Padding(4, 0, 0, 0) };
                header.FlatAppearance.BorderSize = t == _selected ? 1 : 0;
                header.Text = t.Text;
                header.Click += (s, e) => SelectedTab = t;
                t.Views.Add(header);
                header.Disposed += (s, e) => t.Views.Remove(header);
                _strip.Controls.Add(header);
            }
            if (_config != null) foreach (var i in _config.Items) _right.Controls.Add(i.NewView(false));
            if (_selected != null)
                foreach (var g in _selected.Groups)
                    if (g.Visible) _body.Controls.Add(GroupView(g));
            ResumeLayout(true);
        }

        private static Control GroupView(RibbonGroup g)
        {
            var box = new FlowLayoutPanel { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, FlowDirection = FlowDirection.TopDown, WrapContents = false, Margin = new Padding(2), BorderStyle = BorderStyle.FixedSingle };
            var items = new FlowLayoutPanel { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, MinimumSize = new Size(40, 86), Margin = new Padding(0) };
            foreach (var i in g.Items) items.Controls.Add(i.NewView(true));
            var caption = g.NewView(false);
            caption.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            ((Label)caption).TextAlign = ContentAlignment.MiddleCenter;
            caption.Margin = new Padding(0);
            box.Controls.Add(items);
            box.Controls.Add(caption);
            return box;
        }

        internal static void Clear(Control c)
        {
            var old = new Control[c.Controls.Count];
            c.Controls.CopyTo(old, 0);
            c.Controls.Clear();
            foreach (var o in old) o.Dispose();
        }
    }

    /// <summary>The status bar: items on the left and on the right.</summary>
    public class C1StatusBar : Control, ISupportInitialize
    {
        private readonly FlowLayoutPanel _left = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false };
        private readonly FlowLayoutPanel _rightPanel = new FlowLayoutPanel { Dock = DockStyle.Right, AutoSize = true, WrapContents = false, FlowDirection = FlowDirection.RightToLeft };
        private bool _initializing, _dirty;

        public C1StatusBar()
        {
            Dock = DockStyle.Bottom;
            Height = 26;
            BackColor = Color.FromArgb(240, 240, 240);
            Controls.Add(_left);
            Controls.Add(_rightPanel);
            LeftPaneItems.Changed += (s, e) => Rebuild();
            RightPaneItems.Changed += (s, e) => Rebuild();
        }

        public RibbonItemCollection LeftPaneItems { get; } = new RibbonItemCollection();
        public RibbonItemCollection RightPaneItems { get; } = new RibbonItemCollection();
        public C1.Framework.AutoSizeElement AutoSizeElement { get; set; }

        public void BeginInit() { _initializing = true; }
        public void EndInit() { _initializing = false; if (_dirty) Rebuild(); }

        private void Rebuild()
        {
            if (_initializing) { _dirty = true; return; }
            _dirty = false;
            C1Ribbon.Clear(_left);
            C1Ribbon.Clear(_rightPanel);
            foreach (var i in LeftPaneItems) _left.Controls.Add(i.NewView(false));
            for (int k = RightPaneItems.Count - 1; k >= 0; k--) _rightPanel.Controls.Add(RightPaneItems[k].NewView(false));
        }
    }
}
