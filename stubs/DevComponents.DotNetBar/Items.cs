// Stand-in for DotNetBar (DevComponents.DotNetBar): the items (BaseItem, ButtonItem, ...) built on ToolStripItem,
// their sub-item collections, shortcuts and commands. Only what the project calls.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>An item that can sit on a bar, a ribbon or in another item; it shows its text and image and raises Click.</summary>
    [ToolboxItem(false), DesignTimeVisible(false)]
    public class BaseItem : ToolStripItem, ICommandSource
    {
        private SubItemsCollection _subItems;
        private Command _command;
        private ToolStripDropDown _popup;

        public BaseItem() { }
        public BaseItem(string sName, string ItemText) { Name = sName; Text = ItemText; }

        /// <summary>Items shown in this item's popup.</summary>
        [Browsable(false)]
        public SubItemsCollection SubItems { get { return _subItems ?? (_subItems = CreateSubItems()); } }
        protected virtual SubItemsCollection CreateSubItems() { return new SubItemsCollection(this); }

        /// <summary>The control an item shows in place of itself (a text box, a combo box), or null.</summary>
        protected virtual Control HostedControl { get { return null; } }
        private ToolStripControlHost _host;
        /// <summary>What a tool strip holds for this item: the item itself or the host of its control.</summary>
        internal ToolStripItem StripItem
        {
            get { Control c = HostedControl; return c == null ? (ToolStripItem)this : _host ?? (_host = new ToolStripControlHost(c)); }
        }
        /// <summary>The item holding this one in its SubItems.</summary>
        [Browsable(false)]
        public new BaseItem Parent { get; internal set; }
        /// <summary>The control that shows the item.</summary>
        [Browsable(false)]
        public Control ContainerControl { get { return Owner; } }
        public new bool Visible { get { return Available; } set { Available = value; } }
        public ShortcutsCollection Shortcuts { get; } = new ShortcutsCollection();
        public string Tooltip { get { return ToolTipText; } set { ToolTipText = value; } }
        public bool BeginGroup { get; set; }
        public bool ThemeAware { get; set; }
        public bool GlobalItem { get; set; }
        public string Category { get; set; }
        public bool Stretch { get; set; }
        public bool AutoCollapseOnClick { get; set; } = true;
        public eDotNetBarStyle Style { get; set; }
        public eItemAlignment ItemAlignment { get; set; }
        public bool Expanded { get { return _popup != null && _popup.Visible; } set { if (value) Popup(Owner == null ? Cursor.Position : Owner.PointToScreen(new Point(Bounds.Left, Bounds.Bottom))); else ClosePopup(); } }
        public bool CanCustomize { get; set; } = true;

        /// <summary>Raised when the item's popup opens or closes.</summary>
        public event EventHandler ExpandChange;

        public Command Command
        {
            get { return _command; }
            set
            {
                if (_command == value) return;
                _command?.CommandSourceUnregistered(this);
                _command = value;
                _command?.CommandSourceRegistered(this);
            }
        }

        /// <summary>Called when the item (or the control it hosts) takes or loses the focus; nothing to do by default.</summary>
        protected virtual void OnGotFocus(EventArgs e) { }
        protected virtual void OnLostFocus(EventArgs e) { }

        /// <summary>Raises Click as a mouse click on the item would.</summary>
        public void RaiseClick() { OnClick(EventArgs.Empty); }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (SubItems.Count > 0 && !Expanded) Expanded = true;
            else if (Parent != null && Parent.AutoCollapseOnClick) Parent.ClosePopup();
            _command?.Execute(this);
        }

        /// <summary>Shows the sub-items in a popup at the given screen point.</summary>
        public virtual void Popup(Point p)
        {
            if (_popup == null)
            {
                _popup = new ItemPopup();
                _popup.Closed += (s, e) => ExpandChange?.Invoke(this, EventArgs.Empty);
            }
            ExpandChange?.Invoke(this, EventArgs.Empty);
            ((ItemPopup)_popup).Show(SubItems, p);
        }
        public void ClosePopup() { _popup?.Close(); }

        public virtual void Refresh() { Invalidate(); }

        /// <summary>The text as shown: a caption below the image breaks at the space nearest its middle, as on a large ribbon button.</summary>
        private string Caption
        {
            get
            {
                string t = Text;
                if (string.IsNullOrEmpty(t) || TextImageRelation != TextImageRelation.ImageAboveText) return t;
                int m = t.Length / 2, a = t.LastIndexOf(' ', m), b = t.IndexOf(' ', m);
                int i = a < 0 || b >= 0 && b - m < m - a ? b : a;
                return i < 0 ? t : t.Substring(0, i) + "\n" + t.Substring(i + 1);
            }
        }

        public override Size GetPreferredSize(Size constrainingSize)
        {
            Size t = string.IsNullOrEmpty(Text) ? Size.Empty : TextRenderer.MeasureText(Caption, Font);
            Size i = Image == null ? Size.Empty : Image.Size;
            Size s = TextImageRelation == TextImageRelation.ImageAboveText
                ? new Size(Math.Max(t.Width, i.Width), t.Height + i.Height)
                : new Size(t.Width + i.Width, Math.Max(t.Height, i.Height));
            return new Size(s.Width + Padding.Horizontal + 8, s.Height + Padding.Vertical + 6);
        }

        /// <summary>Whether the item shows as a button (highlight on hover, pressed and checked states).</summary>
        protected virtual bool IsButton { get { return false; } }
        protected virtual bool IsChecked { get { return false; } }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle r = new Rectangle(Point.Empty, Size);
            if (IsButton && Enabled && (Selected || Pressed || IsChecked))
            {
                using (var b = new SolidBrush(Pressed || IsChecked ? Color.FromArgb(255, 213, 140) : Color.FromArgb(255, 231, 162))) e.Graphics.FillRectangle(b, r);
                e.Graphics.DrawRectangle(Pens.DarkOrange, 0, 0, r.Width - 1, r.Height - 1);
            }
            r = new Rectangle(r.X + Padding.Left + 4, r.Y + Padding.Top + 3, r.Width - Padding.Horizontal - 8, r.Height - Padding.Vertical - 6);
            if (Image != null)
            {
                Rectangle ir = TextImageRelation == TextImageRelation.ImageAboveText
                    ? new Rectangle(r.X + (r.Width - Image.Width) / 2, r.Y, Image.Width, Image.Height)
                    : new Rectangle(r.X, r.Y + (r.Height - Image.Height) / 2, Image.Width, Image.Height);
                e.Graphics.DrawImage(Image, ir);
                if (TextImageRelation == TextImageRelation.ImageAboveText) { r.Y += ir.Height; r.Height -= ir.Height; }
                else { r.X += ir.Width; r.Width -= ir.Width; }
            }
            if (!string.IsNullOrEmpty(Text))
                TextRenderer.DrawText(e.Graphics, Caption, Font, r, Enabled ? ForeColor : SystemColors.GrayText,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }
    }

    /// <summary>Shows items in a popup that closes when one is clicked.</summary>
    internal sealed class ItemPopup : ToolStripDropDown
    {
        // Items flow top-down: Mono's stack layout wants the overflow button that a drop-down lacks.
        public ItemPopup() { ((FlowLayoutSettings)LayoutSettings).FlowDirection = FlowDirection.TopDown; ItemClicked += (s, e) => Close(); }

        public void Show(SubItemsCollection items, Point p)
        {
            Items.Clear();
            foreach (BaseItem it in items) Items.Add(it.StripItem);
            Show(p);
        }
    }

    /// <summary>The items of a bar, ribbon or item. Items of a control are shown on it.</summary>
    public class SubItemsCollection : Collection<BaseItem>
    {
        private readonly BaseItem _parent;
        private readonly ToolStrip _strip;

        public SubItemsCollection(BaseItem parent) { _parent = parent; }
        public SubItemsCollection(ToolStrip strip) { _strip = strip; }
        public SubItemsCollection(BaseItem parent, ToolStrip strip) { _parent = parent; _strip = strip; }

        public BaseItem this[string name]
        {
            get { foreach (BaseItem it in this) if (it.Name == name) return it; return null; }
        }
        public void AddRange(BaseItem[] items) { foreach (BaseItem it in items) Add(it); }

        protected override void InsertItem(int index, BaseItem item)
        {
            base.InsertItem(index, item);
            item.Parent = _parent;
            if (_strip != null) _strip.Items.Insert(Math.Min(index, _strip.Items.Count), item.StripItem);
        }
        protected override void RemoveItem(int index)
        {
            BaseItem item = this[index];
            base.RemoveItem(index);
            item.Parent = null;
            if (_strip != null) _strip.Items.Remove(item.StripItem);
        }
        protected override void ClearItems()
        {
            while (Count > 0) RemoveItem(Count - 1);
        }
        protected override void SetItem(int index, BaseItem item)
        {
            RemoveItem(index);
            InsertItem(index, item);
        }
    }

    /// <summary>The keyboard shortcuts of an item.</summary>
    public class ShortcutsCollection : List<eShortcut> { }

    /// <summary>Something a Command can be attached to.</summary>
    public interface ICommandSource
    {
        Command Command { get; set; }
    }

    /// <summary>A command shared by several items: runs its Executed handlers and passes its values on to its sources.</summary>
    [ToolboxItem(true), DesignTimeVisible(true)]
    public class Command : Component
    {
        private readonly List<ICommandSource> _sources = new List<ICommandSource>();
        private string _text;
        private bool _enabled = true, _checked, _visible = true;
        private Image _image;

        public Command() { }
        public Command(IContainer container) { container?.Add(this); }

        public event EventHandler Executed;

        public string Text { get { return _text; } set { _text = value; SetValue("Text", value); } }
        public bool Enabled { get { return _enabled; } set { _enabled = value; SetValue("Enabled", value); } }
        public bool Checked { get { return _checked; } set { _checked = value; SetValue("Checked", value); } }
        public bool Visible { get { return _visible; } set { _visible = value; SetValue("Visible", value); } }
        public Image Image { get { return _image; } set { _image = value; SetValue("Image", value); } }
        public object Parameter { get; set; }
        public string Name { get; set; }

        /// <summary>Runs the Executed handlers; the sender is the source that fired or the command itself.</summary>
        public virtual void Execute() { Execute(null); }
        public virtual void Execute(ICommandSource source)
        {
            if (_enabled) Executed?.Invoke(source ?? (object)this, EventArgs.Empty);
        }

        public virtual void CommandSourceRegistered(ICommandSource source)
        {
            _sources.Add(source);
            if (_text != null) SetValue(source, "Text", _text);
            if (_image != null) SetValue(source, "Image", _image);
            SetValue(source, "Enabled", _enabled);
            if (!_visible) SetValue(source, "Visible", false);
        }
        public virtual void CommandSourceUnregistered(ICommandSource source) { _sources.Remove(source); }

        /// <summary>Sets the named property on every source that has it.</summary>
        protected virtual void SetValue(string propertyName, object value)
        {
            foreach (ICommandSource s in _sources.ToArray()) SetValue(s, propertyName, value);
        }

        private static void SetValue(ICommandSource source, string propertyName, object value)
        {
            for (Type t = source.GetType(); t != null; t = t.BaseType)
            {
                PropertyInfo p = t.GetProperty(propertyName, BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly);
                if (p == null) continue;
                if (p.CanWrite && (value == null || p.PropertyType.IsInstanceOfType(value))) p.SetValue(source, value, null);
                return;
            }
        }
    }
}
