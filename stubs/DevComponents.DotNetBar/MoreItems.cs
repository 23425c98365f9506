// Stand-in for DotNetBar (DevComponents.DotNetBar): item containers, the items that host a text box or combo box, the
// switch, the circular progress and the colour picker items. Only what the project calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>Lays out its sub-items in a row or a column.</summary>
    public class ItemContainer : BaseItem
    {
        private readonly Bar _bar = new ItemBar { Dock = DockStyle.None, AutoSize = true, BackColor = Color.Transparent };

        public eOrientation LayoutOrientation
        {
            get { return _bar.LayoutStyle == ToolStripLayoutStyle.VerticalStackWithOverflow ? eOrientation.Vertical : eOrientation.Horizontal; }
            set { _bar.LayoutStyle = value == eOrientation.Vertical ? ToolStripLayoutStyle.VerticalStackWithOverflow : ToolStripLayoutStyle.HorizontalStackWithOverflow; }
        }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyle { get; } = new ElementStyle();
        public ElementStyle TitleMouseOverStyle { get; } = new ElementStyle();
        /// <summary>
        /// ItemSpacing and the style objects above are only stored and never used in layout or
        /// painting, unlike DotNetBar, which spaces and paints a container by them.
        /// </summary>
        public int ItemSpacing { get; set; }

        protected override SubItemsCollection CreateSubItems() { return new SubItemsCollection(this, _bar); }
        protected override Control HostedControl { get { return _bar; } }

        /// <summary>A bar that always takes the size of its items, centred where it is placed (a hosted control keeps its own size).</summary>
        private sealed class ItemBar : Bar
        {
            protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
            {
                Size p = GetPreferredSize(Size.Empty);
                base.SetBoundsCore(x + (Width - p.Width) / 2, y + (Height - p.Height) / 2, p.Width, p.Height, specified);
            }
            protected override void OnLayout(LayoutEventArgs e) { SetBoundsCore(Left, Top, Width, Height, BoundsSpecified.None); base.OnLayout(e); }
        }
    }

    /// <summary>A text box on a bar.</summary>
    public class TextBoxItem : BaseItem
    {
        private readonly TextBox _box = new TextBox();

        public TextBoxItem()
        {
            _box.TextChanged += (s, e) => base.Text = _box.Text;
            _box.KeyPress += (s, e) => KeyPress?.Invoke(this, e);
            _box.GotFocus += (s, e) => GotFocus?.Invoke(this, e);
            _box.LostFocus += (s, e) => LostFocus?.Invoke(this, e);
        }

        public event KeyPressEventHandler KeyPress;
        public event EventHandler GotFocus;
        public event EventHandler LostFocus;

        public override string Text { get { return _box.Text; } set { _box.Text = value; } }
        public int TextBoxWidth { get { return _box.Width; } set { _box.Width = value; _box.MinimumSize = new Size(value, 0); } } // a hosted box is laid out at its minimum width
        public int TextBoxHeight { get { return _box.Height; } set { _box.Height = value; } }
        public TextBox TextBox { get { return _box; } }
        /// <summary>
        /// WatermarkText and WatermarkColor are only stored and never drawn, unlike DotNetBar,
        /// which shows the watermark in an empty text box.
        /// </summary>
        public string WatermarkText { get; set; }
        public Color WatermarkColor { get; set; }

        protected override Control HostedControl { get { return _box; } }
    }

    /// <summary>A combo box on a bar; with a name and text it is also an entry of a combo box's list.</summary>
    public class ComboBoxItem : BaseItem
    {
        private ComboBox _combo;

        public ComboBoxItem() { }
        public ComboBoxItem(string sName, string ItemText) : base(sName, ItemText) { }

        public event EventHandler SelectedIndexChanged;

        public ComboBox ComboBoxEx
        {
            get
            {
                if (_combo == null)
                {
                    _combo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
                    _combo.SelectedIndexChanged += (s, e) => SelectedIndexChanged?.Invoke(this, e);
                }
                return _combo;
            }
        }
        public ComboBox.ObjectCollection Items { get { return ComboBoxEx.Items; } }
        public int SelectedIndex { get { return ComboBoxEx.SelectedIndex; } set { ComboBoxEx.SelectedIndex = value; } }
        public object SelectedItem { get { return ComboBoxEx.SelectedItem; } set { ComboBoxEx.SelectedItem = value; } }
        public int ComboWidth { get { return ComboBoxEx.Width; } set { ComboBoxEx.Width = value; } }
        public int ItemHeight { get; set; }
        public int DropDownHeight { get { return ComboBoxEx.DropDownHeight; } set { ComboBoxEx.DropDownHeight = value; } }
        public ComboBoxStyle DropDownStyle { get { return ComboBoxEx.DropDownStyle; } set { ComboBoxEx.DropDownStyle = value; } }

        protected override Control HostedControl { get { return ComboBoxEx; } }
        public override string ToString() { return Text; }
    }

    /// <summary>An on/off switch; the caller sets Value.</summary>
    public class SwitchButtonItem : BaseItem
    {
        private bool _value;

        public event EventHandler ValueChanged;

        /// <summary>
        /// A click does not change Value here, unlike DotNetBar, where the user flips the switch;
        /// only code sets it.
        /// </summary>
        public bool Value { get { return _value; } set { if (_value == value) return; _value = value; Invalidate(); ValueChanged?.Invoke(this, EventArgs.Empty); } }
        public string OnText { get; set; } = "ON";
        public string OffText { get; set; } = "OFF";
        public int ButtonWidth { get; set; } = 40;
        public int ButtonHeight { get; set; } = 20;
        public int SwitchWidth { get; set; }

        public override Size GetPreferredSize(Size constrainingSize)
        {
            Size s = base.GetPreferredSize(constrainingSize);
            return new Size(s.Width + ButtonWidth + 4, Math.Max(s.Height, ButtonHeight + 4));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var r = new Rectangle(Width - ButtonWidth - 2, (Height - ButtonHeight) / 2, ButtonWidth, ButtonHeight);
            using (var b = new SolidBrush(_value ? Color.FromArgb(146, 208, 80) : Color.Gainsboro)) e.Graphics.FillRectangle(b, r);
            e.Graphics.DrawRectangle(Pens.Gray, r);
            TextRenderer.DrawText(e.Graphics, _value ? OnText : OffText, Font, r, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(2, 0, Width - ButtonWidth - 6, Height), ForeColor, TextFormatFlags.VerticalCenter);
        }
    }

    /// <summary>A spinning progress indicator.</summary>
    public class CircularProgressItem : BaseItem
    {
        private readonly Timer _timer = new Timer { Interval = 100 };
        private int _step;

        public CircularProgressItem() { _timer.Tick += (s, e) => { _step = (_step + 1) % 8; Invalidate(); }; }

        public bool IsRunning { get { return _timer.Enabled; } set { _timer.Enabled = value; Invalidate(); } }
        /// <summary>
        /// ProgressBarType is ignored: a ring of eight dots is always drawn, unlike DotNetBar,
        /// which draws the chosen kind of indicator.
        /// </summary>
        public eCircularProgressType ProgressBarType { get; set; }
        public Color ProgressColor { get; set; } = Color.SteelBlue;

        public override Size GetPreferredSize(Size constrainingSize) { return new Size(24, 24); }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (!IsRunning) return;
            int cx = Width / 2, cy = Height / 2, rad = Math.Min(Width, Height) / 2 - 4;
            for (int i = 0; i < 8; i++)
            {
                double a = i * Math.PI / 4;
                using (var b = new SolidBrush(i == _step ? ProgressColor : Color.LightGray))
                    e.Graphics.FillEllipse(b, cx + (int)(rad * Math.Cos(a)) - 2, cy + (int)(rad * Math.Sin(a)) - 2, 5, 5);
            }
        }

        protected override void Dispose(bool disposing) { if (disposing) _timer.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>A button that drops down a colour choice and keeps the chosen colour.</summary>
    public class ColorPickerDropDown : ButtonItem
    {
        private Color _color;

        public event EventHandler SelectedColorChanged;

        public Color SelectedColor
        {
            get { return _color; }
            set { if (_color == value) return; _color = value; SelectedColorChanged?.Invoke(this, EventArgs.Empty); }
        }

        public bool DisplayMoreColors { get; set; } = true;

        /// <summary>
        /// A click opens the WinForms ColorDialog in place of DotNetBar's drop-down of theme and
        /// standard colours; the chosen colour is set before the Click handlers run.
        /// </summary>
        protected override void OnClick(EventArgs e)
        {
            using (var d = new ColorDialog { Color = _color, AllowFullOpen = DisplayMoreColors }) if (d.ShowDialog() == DialogResult.OK) SelectedColor = d.Color;
            base.OnClick(e);
        }
    }

    /// <summary>A control that shows items in a row or a column.</summary>
    public class ItemPanel : Bar
    {
        public eOrientation LayoutOrientation
        {
            get { return LayoutStyle == ToolStripLayoutStyle.VerticalStackWithOverflow ? eOrientation.Vertical : eOrientation.Horizontal; }
            set { LayoutStyle = value == eOrientation.Vertical ? ToolStripLayoutStyle.VerticalStackWithOverflow : ToolStripLayoutStyle.HorizontalStackWithOverflow; }
        }
        public int ItemSpacing { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool ContainerControlProcessDialogKey { get; set; }
        public bool DragDropSupport { get; set; }
        public string LicenseKey { get; set; }
    }

    /// <summary>A panel with a style.</summary>
    public class PanelEx : Panel
    {
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        /// <summary>
        /// The style's colours, border and gradient are only stored and never painted, unlike
        /// DotNetBar, which draws the panel with them.
        /// </summary>
        public ItemStyle Style { get; } = new ItemStyle();
        public Color CanvasColor { get; set; }
        public Color DisabledBackColor { get; set; }
    }

    /// <summary>The look of a panel.</summary>
    public class ItemStyle
    {
        public ColorEx BackColor1 { get; } = new ColorEx();
        public ColorEx BackColor2 { get; } = new ColorEx();
        public ColorEx ForeColor { get; } = new ColorEx();
        public ColorEx BorderColor { get; } = new ColorEx();
        public eBorderType Border { get; set; }
        public int GradientAngle { get; set; }
        public StringAlignment Alignment { get; set; }
    }

    /// <summary>A colour given directly or as a part of the colour scheme.</summary>
    public class ColorEx
    {
        public Color Color { get; set; }
        public eColorSchemePart ColorSchemePart { get; set; }
    }

    /// <summary>Shows a balloon with text next to a control.</summary>
    public class BalloonTip : Component
    {
        private readonly ToolTip _tip = new ToolTip { IsBalloon = true };

        public eBallonStyle Style { get; set; }
        public eAlertAnimation AlertAnimation { get; set; }
        public bool Enabled { get { return _tip.Active; } set { _tip.Active = value; } }
        public int AutoCloseTimeOut { get { return _tip.AutoPopDelay / 1000; } set { _tip.AutoPopDelay = value <= 0 ? 32767 : value * 1000; } }
        public int MinimumBalloonWidth { get; set; }
        public int DefaultBalloonWidth { get; set; }
        public bool ShowCloseButton { get; set; }

        public void SetBalloonText(Control c, string text) { _tip.SetToolTip(c, text); }
        /// <summary>
        /// The control is ignored: the caption becomes the title of every balloon of this tip,
        /// unlike DotNetBar, which keeps a caption per control.
        /// </summary>
        public void SetBalloonCaption(Control c, string caption) { _tip.ToolTipTitle = caption; }
        public void Remove(Control c) { _tip.Hide(c); }

        protected override void Dispose(bool disposing) { if (disposing) _tip.Dispose(); base.Dispose(disposing); }
    }
}
