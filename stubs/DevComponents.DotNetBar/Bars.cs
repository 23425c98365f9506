// Stand-in for DotNetBar (DevComponents.DotNetBar): forms, the ribbon and the bars, built on Form, Panel and ToolStrip.
// Only what the project calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>A form that hosts a ribbon.</summary>
    public class RibbonForm : Form
    {
        /// <summary>
        /// These settings are only stored and change nothing on screen in this stub, while in
        /// DotNetBar they shape how the form's frame and corners are drawn.
        /// </summary>
        public bool EnableGlass { get; set; }
        public bool FlattenMDIBorder { get; set; }
        public int TopLeftCornerSize { get; set; }
        public int TopRightCornerSize { get; set; }
        public int BottomLeftCornerSize { get; set; }
        public int BottomRightCornerSize { get; set; }
    }

    /// <summary>The Office 2007 look of a ribbon form.</summary>
    public class Office2007RibbonForm : RibbonForm { }

    /// <summary>A tool strip whose Items are DotNetBar items.</summary>
    public class Bar : ToolStrip, ISupportInitialize
    {
        public Bar() { Items = new SubItemsCollection(this); GripStyle = ToolStripGripStyle.Hidden; }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new SubItemsCollection Items { get; }
        /// <summary>
        /// Style, ThemeAware, AntiAlias, RoundCorners and the other look settings are only stored
        /// here, and the bar is drawn as a plain tool strip; DotNetBar renders its bars according
        /// to them.
        /// </summary>
        public eDotNetBarStyle Style { get; set; }
        public bool ThemeAware { get; set; }
        public bool UseHook { get; set; }
        public bool MenuBar { get; set; }
        public bool AntiAlias { get; set; }
        public bool RoundCorners { get; set; }
        public bool Stretch { get; set; }
        public eBarType BarType { get; set; }
        public eGrabHandleStyle GrabHandleStyle { get; set; }
        public ColorScheme ColorScheme { get; } = new ColorScheme();
        public bool IsMaximized { get; set; }
        public eDockSide DockSide { get; set; }
        public bool EqualButtonSize { get; set; }
        public bool AutoHideTabTextAlwaysVisible { get; set; }
        public int PaddingLeft { get { return Padding.Left; } set { Padding = new Padding(value, Padding.Top, Padding.Right, Padding.Bottom); } }
        public int PaddingRight { get { return Padding.Right; } set { Padding = new Padding(Padding.Left, Padding.Top, value, Padding.Bottom); } }
        public int PaddingTop { get { return Padding.Top; } set { Padding = new Padding(Padding.Left, value, Padding.Right, Padding.Bottom); } }
        public int PaddingBottom { get { return Padding.Bottom; } set { Padding = new Padding(Padding.Left, Padding.Top, Padding.Right, value); } }
        public void RecalcLayout() { PerformLayout(); }

        void ISupportInitialize.BeginInit() { SuspendLayout(); }
        void ISupportInitialize.EndInit() { ResumeLayout(); }
    }

    /// <summary>Holds the context menus of other controls and shows them on a right click.</summary>
    public class ContextMenuBar : Bar
    {
        private readonly System.Collections.Generic.Dictionary<Control, BaseItem> _menus = new System.Collections.Generic.Dictionary<Control, BaseItem>();

        public ContextMenuBar() { Visible = false; }

        public void SetContextMenuEx(Control control, BaseItem value)
        {
            if (_menus.ContainsKey(control)) control.MouseUp -= ShowMenu;
            _menus.Remove(control);
            if (value == null) return;
            _menus[control] = value;
            control.MouseUp += ShowMenu;
        }

        private void ShowMenu(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right) _menus[(Control)sender].Popup(Cursor.Position);
        }
    }

    /// <summary>A group of items on a ribbon panel, with its title below.</summary>
    public class RibbonBar : Bar
    {
        /// <summary>A DotNetBar ribbon bar is a control: it shows in the default control font, not in the larger one of a tool strip.</summary>
        public RibbonBar() { LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow; AutoSize = false; Padding = new Padding(2, 2, 2, 16); Font = DefaultFont; }

        public bool AutoOverflowEnabled { get; set; }
        public void BeginUpdate() { SuspendLayout(); }
        public void EndUpdate() { ResumeLayout(); }
        public bool ContainerControlProcessDialogKey { get; set; }
        public bool DragDropSupport { get; set; }
        /// <summary>
        /// These styles are only stored, and the bar never paints with them, unlike DotNetBar,
        /// which draws the background and title from them.
        /// </summary>
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public ElementStyle BackgroundMouseOverStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyleMouseOver { get; } = new ElementStyle();
        public int ItemSpacing { get; set; }
        public string LicenseKey { get; set; }
        /// <summary>Docking keeps the item layout (a tool strip would turn vertical when docked left).</summary>
        public override DockStyle Dock { get { return base.Dock; } set { ToolStripLayoutStyle l = LayoutStyle; base.Dock = value; if (LayoutStyle != l) LayoutStyle = l; } }
        public eOrientation LayoutOrientation
        {
            get { return LayoutStyle == ToolStripLayoutStyle.VerticalStackWithOverflow ? eOrientation.Vertical : eOrientation.Horizontal; }
            set { LayoutStyle = value == eOrientation.Vertical ? ToolStripLayoutStyle.VerticalStackWithOverflow : ToolStripLayoutStyle.HorizontalStackWithOverflow; }
        }

        /// <summary>As wide as its items (side by side, or the widest in a column) and its title, as DotNetBar sizes a bar on its ribbon panel.</summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            int w = 0;
            foreach (ToolStripItem it in ((ToolStrip)this).Items)
                if (it.Available)
                {
                    int iw = it.GetPreferredSize(Size.Empty).Width + it.Margin.Horizontal;
                    w = LayoutStyle == ToolStripLayoutStyle.VerticalStackWithOverflow ? Math.Max(w, iw) : w + iw;
                }
            Width = Math.Max(w + Padding.Horizontal + 2, TextRenderer.MeasureText(Text, Font).Width + 8);
            base.OnLayout(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // The title is always drawn in GrayText in a 16-pixel band at the bottom, whatever
            // TitleStyle holds; DotNetBar draws it with TitleStyle.
            TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(0, Height - 16, Width, 16), SystemColors.GrayText,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }
    }

    /// <summary>The strip of a ribbon: its tabs, items and quick access toolbar.</summary>
    public class RibbonStrip : Bar
    {
        public RibbonStrip() { QuickToolbarItems = new SubItemsCollection(this); Dock = DockStyle.Top; }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public SubItemsCollection QuickToolbarItems { get; }
        public int CaptionHeight { get; set; }
    }

    /// <summary>The panel that a ribbon tab shows.</summary>
    public class RibbonPanel : Panel
    {
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        /// <summary>
        /// The panel keeps these styles but never applies them; it paints as a plain Panel.
        /// </summary>
        public ElementStyle Style { get; } = new ElementStyle();
        public ElementStyle StyleMouseDown { get; } = new ElementStyle();
        public ElementStyle StyleMouseOver { get; } = new ElementStyle();
    }

    /// <summary>A ribbon tab: a clicked tab is checked and shows its panel, the other tabs hide theirs.</summary>
    public class RibbonTabItem : ButtonItem
    {
        private RibbonPanel _panel;

        public RibbonTabItem() { CheckedChanged += (s, e) => ShowPanel(); }

        public RibbonPanel Panel { get { return _panel; } set { _panel = value; ShowPanel(); } }

        protected override void OnClick(EventArgs e)
        {
            if (Owner != null)
                foreach (ToolStripItem it in Owner.Items)
                    if (it != this && it is RibbonTabItem t) t.Checked = false;
            Checked = true;
            base.OnClick(e);
        }

        private void ShowPanel()
        {
            if (_panel == null) return;
            _panel.Visible = Checked;
            if (Checked) _panel.BringToFront();
        }
    }

    /// <summary>The ribbon: a strip with tabs and items on top, the panel of the selected tab below.</summary>
    public class RibbonControl : ContainerControl
    {
        public RibbonControl()
        {
            RibbonStrip = new RibbonStrip();
            Controls.Add(RibbonStrip);
            Size = new Size(200, RibbonStrip.Height);
        }

        [Browsable(false)]
        public RibbonStrip RibbonStrip { get; }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public SubItemsCollection Items { get { return RibbonStrip.Items; } }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public SubItemsCollection QuickToolbarItems { get { return RibbonStrip.QuickToolbarItems; } }
        /// <summary>
        /// Expanded and AutoExpand are only stored, so the ribbon never collapses to its tabs here
        /// as it does in DotNetBar.
        /// </summary>
        public bool Expanded { get; set; } = true;
        public bool AutoExpand { get; set; }
        public int TabGroupHeight { get; set; }
        public int CaptionHeight { get { return RibbonStrip.CaptionHeight; } set { RibbonStrip.CaptionHeight = value; } }
        public bool CaptionVisible { get; set; }
        public bool CanCustomize { get; set; }
        public Font KeyTipsFont { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public RibbonLocalization SystemText { get; } = new RibbonLocalization();

        public void RecalcLayout() { PerformLayout(); RibbonStrip.PerformLayout(); }
    }

    /// <summary>The texts a ribbon shows in its own menus and dialogs.</summary>
    public class RibbonLocalization
    {
        /// <summary>
        /// These texts are only stored, because this stub shows no quick access toolbar menus or
        /// dialogs that would use them.
        /// </summary>
        public string MaximizeRibbonText { get; set; }
        public string MinimizeRibbonText { get; set; }
        public string QatAddItemText { get; set; }
        public string QatCustomizeMenuLabel { get; set; }
        public string QatCustomizeText { get; set; }
        public string QatDialogAddButton { get; set; }
        public string QatDialogCancelButton { get; set; }
        public string QatDialogCaption { get; set; }
        public string QatDialogCategoriesLabel { get; set; }
        public string QatDialogOkButton { get; set; }
        public string QatDialogPlacementCheckbox { get; set; }
        public string QatDialogRemoveButton { get; set; }
        public string QatPlaceAboveRibbonText { get; set; }
        public string QatPlaceBelowRibbonText { get; set; }
        public string QatRemoveItemText { get; set; }
    }

    /// <summary>Visual settings of an element.</summary>
    public class ElementStyle
    {
        public eCornerType CornerType { get; set; }
        public string Class { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color TextColor { get; set; }
        public eBorderType Border { get; set; }
        public Color BorderColor { get; set; }
        public int MarginTop { get; set; }
        public int MarginBottom { get; set; }
        public int MarginLeft { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
    }

    /// <summary>The colours of a bar's items.</summary>
    public class ColorScheme
    {
        public ColorScheme() { }
        /// <summary>
        /// The style argument is ignored, so the colours stay at the defaults below; DotNetBar
        /// builds the scheme's colours for the given style.
        /// </summary>
        public ColorScheme(eDotNetBarStyle style) { }
        public Color ItemText { get; set; } = SystemColors.ControlText;
        public Color ItemCheckedBorder { get; set; } = Color.DarkOrange;
    }
}
