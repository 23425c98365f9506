// Stand-in for DotNetBar (DevComponents.DotNetBar and .Controls): the styled controls, each built on the nearest
// WinForms control. Only what the project calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>Lets a property show in the designer.</summary>
    [AttributeUsage(AttributeTargets.All)]
    public class DevCoBrowsableAttribute : Attribute
    {
        public DevCoBrowsableAttribute(bool browsable) { Browsable = browsable; }
        public bool Browsable { get; }
    }

    /// <summary>A label; its text alignment is set per axis and it can draw a border.</summary>
    public class LabelX : Label
    {
        private eBorderType _borderType;
        private eBorderSide _borderSide = eBorderSide.All;

        public eDotNetBarStyle Style { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool ThemeAware { get; set; }
        public bool FocusCuesEnabled { get; set; }
        public bool WordWrap { get; set; }
        public eBorderType BorderType { get { return _borderType; } set { _borderType = value; Invalidate(); } }
        public eBorderSide BorderSide { get { return _borderSide; } set { _borderSide = value; Invalidate(); } }
        public int PaddingRight { get { return Padding.Right; } set { Padding = new Padding(Padding.Left, Padding.Top, value, Padding.Bottom); } }
        public int PaddingTop { get { return Padding.Top; } set { Padding = new Padding(Padding.Left, value, Padding.Right, Padding.Bottom); } }
        public StringAlignment TextAlignment { get { return Axis(TextAlign, 0); } set { TextAlign = Align(value, TextLineAlignment); } }
        public StringAlignment TextLineAlignment { get { return Axis(TextAlign, 1); } set { TextAlign = Align(TextAlignment, value); } }

        public void RecalcLayout() { PerformLayout(); Invalidate(); }

        // ContentAlignment values are 1 << (4 * row + column).
        private static StringAlignment Axis(ContentAlignment a, int axis)
        {
            int bit = (int)Math.Log((int)a, 2);
            return (StringAlignment)(axis == 0 ? bit % 4 : bit / 4);
        }
        private static ContentAlignment Align(StringAlignment h, StringAlignment v) { return (ContentAlignment)(1 << (4 * (int)v + (int)h)); }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (_borderType == eBorderType.None || _borderSide == eBorderSide.None) return;
            if (_borderType == eBorderType.Sunken) ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.SunkenOuter);
            else ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }
    }

    /// <summary>A button; it can be a check button and can hold keyboard shortcuts.</summary>
    public class ButtonX : Button
    {
        private bool _checked;
        public bool ShowSubItems { get; set; }
        private eImagePosition _imagePosition;
        private int _imageTextSpacing, _mouseDownX;
        private ItemPopup _popup;

        public event EventHandler CheckedChanged;
        public event EventHandler ImageChanged;
        public event EventHandler ImageTextSpacingChanged;

        /// <summary>Items shown in a popup when the arrow at the button's right is clicked.</summary>
        public SubItemsCollection SubItems { get; } = new SubItemsCollection((BaseItem)null);
        public int SubItemsExpandWidth { get; set; } = 14;
        public new Image Image { get { return base.Image; } set { base.Image = value; ImageChanged?.Invoke(this, EventArgs.Empty); } }
        public int ImageTextSpacing { get { return _imageTextSpacing; } set { _imageTextSpacing = value; ImageTextSpacingChanged?.Invoke(this, EventArgs.Empty); } }
        public eButtonTextAlignment TextAlignment
        {
            get { return TextAlign == ContentAlignment.MiddleLeft ? eButtonTextAlignment.Left : eButtonTextAlignment.Center; }
            set { TextAlign = value == eButtonTextAlignment.Left ? ContentAlignment.MiddleLeft : ContentAlignment.MiddleCenter; }
        }

        /// <summary>
        /// Style, ColorTable and ThemeAware are only stored here, so the button always looks like a
        /// WinForms Button, whereas DotNetBar draws ButtonX from them.
        /// </summary>
        public eDotNetBarStyle Style { get; set; }
        public eButtonColor ColorTable { get; set; }
        public bool ThemeAware { get; set; }
        public ShortcutsCollection Shortcuts { get; } = new ShortcutsCollection();
        /// <summary>
        /// Tooltip is only stored, so this stub shows no tooltip for it, while DotNetBar's ButtonX
        /// shows its Tooltip text when the mouse rests on the button.
        /// </summary>
        public string Tooltip { get; set; }
        public bool AutoCheckOnClick { get; set; }
        public bool Checked
        {
            get { return _checked; }
            set { if (_checked == value) return; _checked = value; Invalidate(); CheckedChanged?.Invoke(this, EventArgs.Empty); }
        }
        public eImagePosition ImagePosition
        {
            get { return _imagePosition; }
            set
            {
                _imagePosition = value;
                TextImageRelation = value == eImagePosition.Top ? TextImageRelation.ImageAboveText
                    : value == eImagePosition.Right ? TextImageRelation.TextBeforeImage : TextImageRelation.ImageBeforeText;
            }
        }

        private bool OnArrow { get { return SubItems.Count > 0 && _mouseDownX >= Width - SubItemsExpandWidth; } }

        protected override void OnMouseDown(MouseEventArgs e) { _mouseDownX = e.X; base.OnMouseDown(e); }

        protected override void OnClick(EventArgs e)
        {
            if (OnArrow)
            {
                _mouseDownX = 0;
                (_popup ?? (_popup = new ItemPopup())).Show(SubItems, PointToScreen(new Point(0, Height)));
                return;
            }
            if (AutoCheckOnClick) Checked = !Checked;
            base.OnClick(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Mono leaves out a caption taller than the button less 4 pixels a side; without an image it is shown over the whole button.
            if (Image == null && TextRenderer.MeasureText(Text, Font).Height > ClientSize.Height - Padding.Vertical - 8)
                TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, Enabled ? ForeColor : SystemColors.GrayText,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
            if (SubItems.Count == 0) return;
            int x = Width - SubItemsExpandWidth / 2 - 3, y = Height / 2 - 1;
            e.Graphics.FillPolygon(SystemBrushes.ControlText, new[] { new Point(x, y), new Point(x + 6, y), new Point(x + 3, y + 3) });
        }
    }

    /// <summary>A panel with a title bar that collapses to its title.</summary>
    public class ExpandablePanel : Panel
    {
        private bool _expanded = true;
        private int _expandedHeight;

        public ExpandablePanel()
        {
            TitlePanel = new PanelExTitle { Dock = DockStyle.Top, Height = 26 };
            TitlePanel.Click += (s, e) => Expanded = !Expanded;
            Controls.Add(TitlePanel);
        }

        public event ExpandChangeEventHandler ExpandedChanged;

        public PanelExTitle TitlePanel { get; }
        public bool ThemeAware { get; set; }
        public bool Expanded
        {
            get { return _expanded; }
            set
            {
                if (_expanded == value) return;
                _expanded = value;
                if (!value) { _expandedHeight = Height; Height = TitlePanel.Height; }
                else if (_expandedHeight > 0) Height = _expandedHeight;
                ExpandedChanged?.Invoke(this, new ExpandedChangeEventArgs());
            }
        }
    }

    /// <summary>The title bar of an ExpandablePanel.</summary>
    public class PanelExTitle : Label { }

    public delegate void ExpandChangeEventHandler(object sender, ExpandedChangeEventArgs e);

    /// <summary>Tells that a panel or splitter was expanded or collapsed.</summary>
    public class ExpandedChangeEventArgs : EventArgs { }

    /// <summary>A splitter that can collapse the control next to it.</summary>
    public class ExpandableSplitter : Splitter
    {
        private bool _expanded = true;
        public bool Expandable { get; set; } = true;

        public event ExpandChangeEventHandler ExpandedChanged;

        public Control ExpandableControl { get; set; }
        /// <summary>
        /// The style and every colour and scheme-part property below are only stored, so the
        /// splitter paints as a plain WinForms Splitter, where DotNetBar draws its grip and expand
        /// button with them.
        /// </summary>
        public eSplitterStyle Style { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public Color BackColor2 { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public Color ExpandFillColor { get; set; }
        public eColorSchemePart ExpandFillColorSchemePart { get; set; }
        public Color ExpandLineColor { get; set; }
        public eColorSchemePart ExpandLineColorSchemePart { get; set; }
        public Color GripDarkColor { get; set; }
        public eColorSchemePart GripDarkColorSchemePart { get; set; }
        public Color GripLightColor { get; set; }
        public eColorSchemePart GripLightColorSchemePart { get; set; }
        public Color HotBackColor { get; set; }
        public eColorSchemePart HotBackColorSchemePart { get; set; }
        public Color HotBackColor2 { get; set; }
        public eColorSchemePart HotBackColor2SchemePart { get; set; }
        public Color HotExpandFillColor { get; set; }
        public eColorSchemePart HotExpandFillColorSchemePart { get; set; }
        public Color HotExpandLineColor { get; set; }
        public eColorSchemePart HotExpandLineColorSchemePart { get; set; }
        public Color HotGripDarkColor { get; set; }
        public eColorSchemePart HotGripDarkColorSchemePart { get; set; }
        public Color HotGripLightColor { get; set; }
        public eColorSchemePart HotGripLightColorSchemePart { get; set; }
        public bool Expanded
        {
            get { return _expanded; }
            set
            {
                if (_expanded == value) return;
                _expanded = value;
                if (ExpandableControl != null) ExpandableControl.Visible = value;
                ExpandedChanged?.Invoke(this, new ExpandedChangeEventArgs());
            }
        }

        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); Expanded = !Expanded; }
    }

    /// <summary>A vertical scroll bar.</summary>
    public class VScrollBarAdv : VScrollBar { }

    /// <summary>Shows rich tooltips for the controls it is given.</summary>
    public class SuperTooltip : Component
    {
        private readonly ToolTip _tip = new ToolTip();
        private readonly System.Collections.Generic.Dictionary<object, SuperTooltipInfo> _infos = new System.Collections.Generic.Dictionary<object, SuperTooltipInfo>();
        private Control _shownOn;

        public string LicenseKey { get; set; }
        public int TooltipDuration { get; set; }
        public bool CheckTooltipPosition { get; set; }
        public bool PositionBelowControl { get; set; }
        public bool IsTooltipVisible { get { return _shownOn != null; } }
        public SuperTooltipInfo DefaultTooltipSettings { get; set; }

        public SuperTooltipInfo GetSuperTooltip(object component) { SuperTooltipInfo i; return _infos.TryGetValue(component, out i) ? i : null; }
        public void SetSuperTooltip(object component, SuperTooltipInfo info)
        {
            if (info == null) _infos.Remove(component); else _infos[component] = info;
        }

        public void ShowTooltip(object component) { var c = component as Control; if (c != null) ShowTooltip(c, c.PointToScreen(new Point(0, c.Height))); }
        public void ShowTooltip(object component, Point screenLocation)
        {
            var c = component as Control;
            SuperTooltipInfo info = GetSuperTooltip(component);
            if (c == null || info == null) return;
            HideTooltip();
            _shownOn = c;
            Point p = c.PointToClient(screenLocation);
            // The tooltip shows as plain ToolTip text built by SuperTooltipInfo.ToString, with no
            // header styling, images or colour, unlike the rich tooltip that DotNetBar draws.
            if (TooltipDuration > 0) _tip.Show(info.ToString(), c, p, TooltipDuration); else _tip.Show(info.ToString(), c, p);
        }
        public void HideTooltip()
        {
            if (_shownOn != null) _tip.Hide(_shownOn);
            _shownOn = null;
        }

        protected override void Dispose(bool disposing) { if (disposing) _tip.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>The texts of a rich tooltip.</summary>
    public class SuperTooltipInfo
    {
        public SuperTooltipInfo() { }
        /// <summary>
        /// bodyImage and footerImage are ignored and not kept, unlike DotNetBar, whose
        /// SuperTooltipInfo keeps both images to show in the tooltip.
        /// </summary>
        public SuperTooltipInfo(string headerText, string footerText, string bodyText, Image bodyImage, Image footerImage, eTooltipColor color)
        {
            HeaderText = headerText; FooterText = footerText; BodyText = bodyText; Color = color;
        }
        public string HeaderText { get; set; }
        public string FooterText { get; set; }
        public string BodyText { get; set; }
        public eTooltipColor Color { get; set; }
        public bool HeaderVisible { get; set; } = true;
        public bool FooterVisible { get; set; } = true;

        public override string ToString()
        {
            string s = !HeaderVisible || string.IsNullOrEmpty(HeaderText) ? BodyText : HeaderText + Environment.NewLine + BodyText;
            return !FooterVisible || string.IsNullOrEmpty(FooterText) ? s : s + Environment.NewLine + FooterText;
        }
    }

    /// <summary>Keeps the application's style and colour tint, and the one renderer that draws with them.</summary>
    public class StyleManager : Component
    {
        public StyleManager() { }
        public StyleManager(IContainer container) { container?.Add(this); }

        /// <summary>
        /// Style and ColorTint are only kept in static properties here, whereas in DotNetBar
        /// setting them restyles the controls that follow the style manager.
        /// </summary>
        public static eStyle Style { get; set; }
        public static Color ColorTint { get; set; }
        public eStyle ManagerStyle { get { return Style; } set { Style = value; } }
        public Color ManagerColorTint { get { return ColorTint; } set { ColorTint = value; } }
        public Metro.ColorTables.MetroColorGeneratorParameters MetroColorParameters { get; set; }
    }

    /// <summary>Closes the open popups.</summary>
    public static class PopupManager
    {
        public static void CloseAllPopups()
        {
            // Only items on tool strips that sit directly on an open form are reached, so popups
            // opened elsewhere stay open, while DotNetBar closes all of its popups.
            foreach (Form f in Application.OpenForms)
                foreach (Control c in f.Controls)
                    if (c is ToolStrip s) foreach (ToolStripItem it in s.Items) (it as BaseItem)?.ClosePopup();
        }
    }

    /// <summary>Manages the bars and dock sites of a form.</summary>
    public class DotNetBarManager : Component
    {
        public DotNetBarManager(IContainer container) { container?.Add(this); }

        public ShortcutsCollection AutoDispatchShortcuts { get; } = new ShortcutsCollection();
        public DockSite BottomDockSite { get; set; }
        public DockSite LeftDockSite { get; set; }
        public DockSite RightDockSite { get; set; }
        public DockSite TopDockSite { get; set; }
        public DockSite ToolbarBottomDockSite { get; set; }
        public DockSite ToolbarLeftDockSite { get; set; }
        public DockSite ToolbarRightDockSite { get; set; }
        public DockSite ToolbarTopDockSite { get; set; }
        public bool EnableFullSizeDock { get; set; }
        public string LicenseKey { get; set; }
        public Form ParentForm { get; set; }
        public eDotNetBarStyle Style { get; set; }
    }

    /// <summary>A place at a form's edge where bars dock.</summary>
    public class DockSite : Panel
    {
        public DocumentDockContainer DocumentDockContainer { get; set; }
    }

    /// <summary>The layout of the bars docked on a dock site.</summary>
    public class DocumentDockContainer { }
}

namespace DevComponents.DotNetBar.Metro.ColorTables
{
    /// <summary>The two colours a Metro colour table is made from.</summary>
    public class MetroColorGeneratorParameters
    {
        /// <summary>
        /// Both colours are ignored and the object keeps nothing, whereas DotNetBar's class keeps
        /// them as the canvas and base colours of the generated Metro colour table.
        /// </summary>
        public MetroColorGeneratorParameters(Color canvasColor, Color baseColor) { }
    }
}

namespace DevComponents.DotNetBar.Rendering
{
    /// <summary>The global renderer.</summary>
    public static class GlobalManager
    {
        public static BaseRenderer Renderer { get; set; } = new Office2007Renderer();
    }

    /// <summary>Draws the controls.</summary>
    public class BaseRenderer { }

    /// <summary>The Office 2007 renderer and its colours.</summary>
    public class Office2007Renderer : BaseRenderer
    {
        public Office2007ColorTable ColorTable { get; set; } = new Office2007ColorTable();
    }

    public class Office2007ColorTable
    {
        public Office2007FormColorTable Form { get; set; } = new Office2007FormColorTable();
    }

    public class Office2007FormColorTable
    {
        public Color BackColor { get; set; } = SystemColors.Control;
    }
}

namespace DevComponents.DotNetBar.ScrollBar
{
    /// <summary>A horizontal scroll bar.</summary>
    public class HScrollBarAdv : HScrollBar { }
}

namespace DevComponents.DotNetBar.Controls
{
    /// <summary>A check box; with CheckBoxStyle RadioButton it is an option button that unchecks its siblings.</summary>
    public class CheckBoxX : CheckBox
    {
        public eDotNetBarStyle Style { get; set; }
        public eCheckBoxStyle CheckBoxStyle { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool ThemeAware { get; set; }
        public object CheckValue { get; set; }

        protected override void OnCheckedChanged(EventArgs e)
        {
            if (Checked && CheckBoxStyle == eCheckBoxStyle.RadioButton && Parent != null)
                foreach (Control c in Parent.Controls)
                    if (c != this && c is CheckBoxX x && x.CheckBoxStyle == eCheckBoxStyle.RadioButton) x.Checked = false;
            base.OnCheckedChanged(e);
        }

        protected override void OnClick(EventArgs e)
        {
            bool keep = CheckBoxStyle == eCheckBoxStyle.RadioButton && Checked && AutoCheck;
            if (keep) AutoCheck = false;
            base.OnClick(e);
            if (keep) AutoCheck = true;
        }
    }

    /// <summary>A text box.</summary>
    public class TextBoxX : TextBox
    {
        public ElementStyle Border { get; } = new ElementStyle();
        /// <summary>
        /// WatermarkText and DisabledBackColor are only stored: no watermark is drawn on an empty
        /// box and the disabled colour is not applied, unlike DotNetBar's TextBoxX.
        /// </summary>
        public string WatermarkText { get; set; }
        public Color DisabledBackColor { get; set; }
        public bool PreventEnterBeep { get; set; }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (PreventEnterBeep && e.KeyChar == '\r') e.Handled = true;
            base.OnKeyPress(e);
        }
    }

    /// <summary>A combo box.</summary>
    public class ComboBoxEx : ComboBox
    {
        public eDotNetBarStyle Style { get; set; }
        public bool ThemeAware { get; set; }

        /// <summary>Like the original, it draws its items' text itself when the owner draws.</summary>
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index >= 0) TextRenderer.DrawText(e.Graphics, GetItemText(Items[e.Index]), e.Font, e.Bounds, e.ForeColor, TextFormatFlags.VerticalCenter);
            base.OnDrawItem(e);
        }
    }

    /// <summary>A progress bar.</summary>
    public class ProgressBarX : ProgressBar
    {
        /// <summary>Like the original, it may have a transparent background.</summary>
        public ProgressBarX() { SetStyle(ControlStyles.SupportsTransparentBackColor, true); }
        public eDotNetBarStyle Style { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
    }

    /// <summary>A list view.</summary>
    public class ListViewEx : ListView { }
}
