// Stand-in for the ComponentOne C1Command library (C1.Win.C1Command), built on ToolStrip and
// ContextMenuStrip: commands (text, image, checked state, Click), menus and toolbars that show
// them through command links, and the holder component the project derives from.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    /// <summary>The component that holds an application's commands.</summary>
    public class C1CommandHolder : Component
    {
    }

    /// <summary>A command; every menu item or toolbar button linked to it shows its state and raises its Click.</summary>
    public class C1Command : Component
    {
        readonly List<ToolStripItem> items = new List<ToolStripItem>();
        string text = "";
        Image image;
        bool isChecked;

        public string Text { get => text; set { text = value ?? ""; Update(); } }
        public Image Image { get => image; set { image = value; Update(); } }
        public bool Checked { get => isChecked; set { isChecked = value; Update(); } }

        public event EventHandler Click;

        protected virtual void OnClick(EventArgs e) => Click?.Invoke(this, e);

        /// <summary>Makes the item a menu entry or toolbar button shows for this command.</summary>
        internal virtual ToolStripItem CreateItem(bool button)
        {
            ToolStripItem item = button ? new ToolStripButton() : (ToolStripItem)new ToolStripMenuItem();
            item.Click += (s, e) => OnClick(e);
            item.Disposed += (s, e) => items.Remove(item);
            items.Add(item);
            Update();
            return item;
        }

        void Update()
        {
            foreach (ToolStripItem item in items)
            {
                item.Text = text;
                item.Image = image;
                if (item is ToolStripMenuItem mi) mi.Checked = isChecked;
                if (item is ToolStripButton b) b.Checked = isChecked;
            }
        }
    }

    /// <summary>A command that opens a submenu of its own command links.</summary>
    public class C1CommandMenu : C1Command
    {
        public C1CommandMenu() { CommandLinks = new C1CommandLinks(Rebuild); }

        public C1CommandLinks CommandLinks { get; }

        readonly List<ToolStripMenuItem> menus = new List<ToolStripMenuItem>();

        internal override ToolStripItem CreateItem(bool button)
        {
            var item = (ToolStripMenuItem)base.CreateItem(false);
            menus.Add(item);
            CommandLinks.Fill(item.DropDownItems, false);
            return item;
        }

        void Rebuild() { foreach (ToolStripMenuItem m in menus) CommandLinks.Fill(m.DropDownItems, false); }
    }

    /// <summary>A menu of command links shown as a context menu (a ContextMenuStrip).</summary>
    public class C1ContextMenu : C1CommandMenu
    {
        public void ShowContextMenu(Control control, Point point)
        {
            var strip = new ContextMenuStrip();
            CommandLinks.Fill(strip.Items, false);
            strip.Show(control, point);
        }
    }

    /// <summary>Puts a command into a menu or toolbar.</summary>
    public class C1CommandLink : Component
    {
        public C1CommandLink() { }
        public C1CommandLink(C1Command command) { Command = command; }
        public C1Command Command { get; set; }
    }

    /// <summary>The command links of a menu or toolbar; the owner is rebuilt on every change.</summary>
    public class C1CommandLinks : Collection<C1CommandLink>
    {
        readonly Action changed;
        internal C1CommandLinks(Action changed) { this.changed = changed; }

        internal void Fill(ToolStripItemCollection target, bool buttons)
        {
            var old = new ToolStripItem[target.Count];
            target.CopyTo(old, 0);
            foreach (ToolStripItem item in old) item.Dispose();
            foreach (C1CommandLink link in this)
                if (link.Command != null) target.Add(link.Command.CreateItem(buttons));
        }

        protected override void InsertItem(int index, C1CommandLink item) { base.InsertItem(index, item); changed(); }
        protected override void SetItem(int index, C1CommandLink item) { base.SetItem(index, item); changed(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); changed(); }
        protected override void ClearItems() { base.ClearItems(); changed(); }
    }

    /// <summary>A form's main menu: a MenuStrip showing its command links.</summary>
    public class C1MainMenu : MenuStrip
    {
        public C1MainMenu() { CommandLinks = new C1CommandLinks(() => CommandLinks.Fill(Items, false)); }
        public C1CommandLinks CommandLinks { get; }
    }

    /// <summary>A toolbar: a ToolStrip showing its command links as buttons.</summary>
    public class C1ToolBar : ToolStrip
    {
        public C1ToolBar() { CommandLinks = new C1CommandLinks(() => CommandLinks.Fill(Items, true)); }
        public C1CommandLinks CommandLinks { get; }
    }
}
