// Stand-in for DotNetBar (DevComponents.DotNetBar): the SuperTab control, built on TabControl; each tab's panel is a
// TabPage. Only what the project calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>A tab of a SuperTabControl; its AttachedControl is the page it shows.</summary>
    public class SuperTabItem : BaseItem
    {
        private Control _attached;

        public SuperTabItem() { TextChanged += (s, e) => { if (_attached != null) _attached.Text = Text; }; }

        public string Description { get; set; }
        public Control AttachedControl
        {
            get { return _attached; }
            set
            {
                _attached = value;
                if (value is SuperTabControlPanel p) { p.TabItem = this; p.Text = Text; }
                (value?.Parent as SuperTabControl)?.SyncPages();
            }
        }
    }

    /// <summary>The page of a SuperTabItem.</summary>
    public class SuperTabControlPanel : TabPage
    {
        public SuperTabItem TabItem { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public bool ThemeAware { get; set; }
    }

    /// <summary>The strip that shows the tabs.</summary>
    public class SuperTabStrip
    {
        public bool UseHook { get; set; }
        public bool TabStop { get; set; }
    }

    /// <summary>Raised before another tab is selected; Cancel keeps the old one.</summary>
    public class SuperTabStripSelectedTabChangingEventArgs : CancelEventArgs { }

    /// <summary>Raised when a tab was selected.</summary>
    public class SuperTabStripSelectedTabChangedEventArgs : EventArgs { }

    /// <summary>The close and menu boxes of a tab strip.</summary>
    public class SuperTabControlBox : BaseItem
    {
        public BaseItem CloseBox { get; } = new BaseItem();
        public BaseItem MenuBox { get; } = new BaseItem();
    }

    /// <summary>A tab control whose tabs are SuperTabItems.</summary>
    public class SuperTabControl : TabControl, ISupportInitialize
    {
        public SuperTabControl()
        {
            Tabs = new SuperTabsCollection(this);
            Selecting += (s, e) =>
            {
                var args = new SuperTabStripSelectedTabChangingEventArgs();
                SelectedTabChanging?.Invoke(this, args);
                e.Cancel = args.Cancel;
            };
            Selected += (s, e) => SelectedTabChanged?.Invoke(this, new SuperTabStripSelectedTabChangedEventArgs());
        }

        public event EventHandler<SuperTabStripSelectedTabChangingEventArgs> SelectedTabChanging;
        public event EventHandler<SuperTabStripSelectedTabChangedEventArgs> SelectedTabChanged;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public SuperTabsCollection Tabs { get; }
        /// <summary>
        /// TabStrip is only a holder here, and its UseHook and TabStop settings do nothing. In
        /// DotNetBar the strip is the part that draws and handles the tabs.
        /// </summary>
        public SuperTabStrip TabStrip { get; } = new SuperTabStrip();
        public SuperTabControlBox ControlBox { get; } = new SuperTabControlBox();
        /// <summary>
        /// TabStyle, TabAlignment, ReorderTabsEnabled and both tab fonts are only stored here. They
        /// change neither the drawing nor where the tabs sit, unlike DotNetBar, where they set the
        /// look, the side of the tabs and drag reordering.
        /// </summary>
        public eSuperTabStyle TabStyle { get; set; }
        public eTabStripAlignment TabAlignment { get; set; }
        public bool ReorderTabsEnabled { get; set; }
        public Font TabFont { get; set; }
        public Font SelectedTabFont { get; set; }
        public new Padding Padding { get { return ((Control)this).Padding; } set { ((Control)this).Padding = value; } }

        public new SuperTabItem SelectedTab
        {
            get { return TabOf(base.SelectedTab); }
            set { if (value?.AttachedControl is TabPage p) base.SelectedTab = p; }
        }
        public int SelectedTabIndex
        {
            get { return SelectedTab == null ? -1 : Tabs.IndexOf(SelectedTab); }
            set { if (value >= 0 && value < Tabs.Count) SelectedTab = (SuperTabItem)Tabs[value]; }
        }

        private SuperTabItem TabOf(TabPage page) { return Tabs.OfType<SuperTabItem>().FirstOrDefault(t => t.AttachedControl == page); }

        /// <summary>Orders the pages as the tabs are ordered.</summary>
        internal void SyncPages()
        {
            int i = 0;
            foreach (SuperTabItem t in Tabs.OfType<SuperTabItem>())
            {
                if (!(t.AttachedControl is TabPage p) || !TabPages.Contains(p)) continue;
                if (TabPages.IndexOf(p) != i) { TabPages.Remove(p); TabPages.Insert(i, p); }
                i++;
            }
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { SyncPages(); }
    }

    /// <summary>The tabs of a SuperTabControl.</summary>
    public class SuperTabsCollection : SubItemsCollection
    {
        private readonly SuperTabControl _control;

        public SuperTabsCollection(SuperTabControl control) : base((BaseItem)null) { _control = control; }

        public void Add(BaseItem item, int index) { Insert(Math.Max(0, Math.Min(index, Count)), item); }

        protected override void InsertItem(int index, BaseItem item)
        {
            base.InsertItem(index, item);
            if ((item as SuperTabItem)?.AttachedControl is TabPage p && !_control.TabPages.Contains(p)) _control.TabPages.Add(p);
            _control.SyncPages();
        }
        protected override void RemoveItem(int index)
        {
            var t = this[index] as SuperTabItem;
            base.RemoveItem(index);
            if (t?.AttachedControl is TabPage p) _control.TabPages.Remove(p);
        }
    }
}
