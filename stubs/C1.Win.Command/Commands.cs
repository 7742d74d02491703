// Stand-in for the outside command library: commands, links, the command holder with its context menus, and a toolbar, on WinForms.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.Command
{
    [Flags]
    public enum ButtonLookFlags { Default = 0, Text = 1, Image = 2 }

    public class ClickEventArgs : EventArgs
    {
        public ClickEventArgs(C1CommandLink link) { CallerLink = link; }
        public C1CommandLink CallerLink { get; }
    }

    public delegate void ClickEventHandler(object sender, ClickEventArgs e);

    /// <summary>An action with a text and an image; menus and toolbars show it through links.</summary>
    public class C1Command : Component
    {
        public string Name { get; set; } = "";
        public string Text { get; set; } = "";
        public string ToolTipText { get; set; } = "";
        public string ShortcutText { get; set; } = "";
        public Image Image { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public event ClickEventHandler Click;

        public void PerformClick() { OnClick(new ClickEventArgs(null)); }
        protected internal virtual void OnClick(ClickEventArgs e) { Click?.Invoke(this, e); }
    }

    /// <summary>A command that shows a hosted control (a label, a combo box) in a toolbar.</summary>
    public class C1CommandControl : C1Command
    {
        public Control Control { get; set; }
    }

    /// <summary>The place of a command in a menu or a toolbar.</summary>
    public class C1CommandLink : Component
    {
        private string _text, _toolTipText;
        public C1Command Command { get; set; }
        public int SortOrder { get; set; }
        public ButtonLookFlags ButtonLook { get; set; }
        public string Text { get { return _text ?? Command?.Text ?? ""; } set { _text = value; } }
        public string ToolTipText { get { return _toolTipText ?? Command?.ToolTipText ?? ""; } set { _toolTipText = value; } }
    }

    public class C1CommandLinks : Collection<C1CommandLink>
    {
        public void AddRange(C1CommandLink[] links) { foreach (var l in links) Add(l); }
    }

    /// <summary>A context menu: its links become the items of a WinForms context menu each time it opens.</summary>
    public class C1ContextMenu : C1Command
    {
        public C1CommandLinks CommandLinks { get; } = new C1CommandLinks();

        internal ContextMenuStrip CreateStrip()
        {
            var strip = new ContextMenuStrip();
            strip.Opening += (s, e) =>
            {
                strip.Items.Clear();
                var links = new List<C1CommandLink>(CommandLinks);
                links.Sort((a, b) => a.SortOrder.CompareTo(b.SortOrder));
                foreach (var link in links)
                {
                    var cmd = link.Command;
                    if (cmd == null || !cmd.Visible) continue;
                    var item = new ToolStripMenuItem(link.Text, cmd.Image) { Enabled = cmd.Enabled, ToolTipText = link.ToolTipText, ShortcutKeyDisplayString = cmd.ShortcutText };
                    var l = link;
                    item.Click += (o, a) => cmd.OnClick(new ClickEventArgs(l));
                    strip.Items.Add(item);
                }
                e.Cancel = strip.Items.Count == 0;
            };
            return strip;
        }
    }

    public class C1Commands : Collection<C1Command> { }

    /// <summary>Holds the commands of a form and joins context menus to controls.</summary>
    public class C1CommandHolder : Component, ISupportInitialize
    {
        public C1Commands Commands { get; } = new C1Commands();
        public Control Owner { get; set; }

        public void SetC1ContextMenu(Control control, C1ContextMenu menu)
        {
            control.ContextMenuStrip = menu?.CreateStrip();
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A toolbar: one button per link (text, image or both as ButtonLook says), hosted controls for command controls.</summary>
    public class C1ToolBar : FlowLayoutPanel, ISupportInitialize
    {
        private readonly List<Control> _buttons = new List<Control>();

        public C1ToolBar()
        {
            WrapContents = false;
            CommandLinks = new C1CommandLinks();
        }

        public C1CommandLinks CommandLinks { get; }
        public C1CommandHolder CommandHolder { get; set; }
        public bool Movable { get; set; }

        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            BuildButtons();
        }

        /// <summary>Makes the buttons from the links, in their sort order.</summary>
        public void BuildButtons()
        {
            foreach (var b in _buttons) { Controls.Remove(b); if (!(b.Tag is C1CommandControl)) b.Dispose(); }
            _buttons.Clear();
            var links = new List<C1CommandLink>(CommandLinks);
            links.Sort((a, b) => a.SortOrder.CompareTo(b.SortOrder));
            foreach (var link in links)
            {
                var cmd = link.Command;
                if (cmd == null) continue;
                Control c;
                if (cmd is C1CommandControl cc && cc.Control != null)
                    c = cc.Control;
                else
                {
                    var look = link.ButtonLook == ButtonLookFlags.Default ? ButtonLookFlags.Image | ButtonLookFlags.Text : link.ButtonLook;
                    var b = new Button { FlatStyle = FlatStyle.Flat, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Margin = new Padding(1) };
                    b.FlatAppearance.BorderSize = 0;
                    b.Text = (look & ButtonLookFlags.Text) != 0 || cmd.Image == null ? link.Text : "";
                    b.Image = (look & ButtonLookFlags.Image) != 0 ? cmd.Image : null;
                    b.TextImageRelation = TextImageRelation.ImageBeforeText;
                    b.Enabled = cmd.Enabled;
                    b.Visible = cmd.Visible;
                    var l = link;
                    b.Click += (s, e) => cmd.OnClick(new ClickEventArgs(l));
                    c = b;
                }
                c.Tag = c.Tag ?? cmd;
                _buttons.Add(c);
                Controls.Add(c);
            }
        }
    }
}
