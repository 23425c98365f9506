// Stand-in for DotNetBar (DevComponents.DotNetBar): the concrete item types. Only what the project calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>A button item; check items keep their state, option items of one group uncheck each other.</summary>
    public class ButtonItem : BaseItem
    {
        private bool _checked;
        private eImagePosition _imagePosition;
        private Icon _icon;

        public ButtonItem() { }
        public ButtonItem(string sName, string ItemText) : base(sName, ItemText) { }

        public event EventHandler CheckedChanged;

        public bool Checked
        {
            get { return _checked; }
            set
            {
                if (_checked == value) return;
                _checked = value;
                if (value && !string.IsNullOrEmpty(OptionGroup) && Parent != null)
                    foreach (BaseItem it in Parent.SubItems)
                        if (it != this && it is ButtonItem b && b.OptionGroup == OptionGroup) b.Checked = false;
                Invalidate();
                CheckedChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        public bool AutoCheckOnClick { get; set; }
        public string OptionGroup { get; set; }
        public bool AutoExpandOnClick { get; set; }
        public eButtonStyle ButtonStyle
        {
            get { return DisplayStyle == ToolStripItemDisplayStyle.ImageAndText ? eButtonStyle.ImageAndText : eButtonStyle.Default; }
            set { DisplayStyle = value == eButtonStyle.ImageAndText ? ToolStripItemDisplayStyle.ImageAndText : ToolStripItemDisplayStyle.Image; }
        }
        public eImagePosition ImagePosition
        {
            get { return _imagePosition; }
            // Right falls through to ImageBeforeText, so the image is drawn left of the text,
            // unlike DotNetBar, which places it to the right for eImagePosition.Right.
            set { _imagePosition = value; TextImageRelation = value == eImagePosition.Top ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText; }
        }
        public Icon Icon { get { return _icon; } set { _icon = value; if (value != null) Image = value.ToBitmap(); } }
        /// <summary>
        /// ImageFixedSize is only stored and the image keeps its own size here, whereas DotNetBar
        /// draws the item's image at this size when it is set.
        /// </summary>
        public Size ImageFixedSize { get; set; }
        public eButtonColor ColorTable { get; set; }
        public eButtonImageListSelection ImageListSizeSelection { get; set; }
        public bool FontBold { get { return Font.Bold; } set { Font = new Font(Font, value ? Font.Style | FontStyle.Bold : Font.Style & ~FontStyle.Bold); } }
        public int ImagePaddingVertical { get; set; }
        public Image ImageSmall { get; set; }
        public int SubItemsExpandWidth { get; set; }

        protected override bool IsButton { get { return true; } }
        protected override bool IsChecked { get { return _checked; } }

        protected override void OnClick(EventArgs e)
        {
            if (AutoCheckOnClick) Checked = string.IsNullOrEmpty(OptionGroup) ? !Checked : true;
            base.OnClick(e);
        }
    }

    /// <summary>A text item.</summary>
    public class LabelItem : BaseItem
    {
        public LabelItem() { }
        public LabelItem(string sName, string ItemText) : base(sName, ItemText) { }

        public int PaddingLeft { get { return Padding.Left; } set { Padding = new Padding(value, Padding.Top, Padding.Right, Padding.Bottom); } }
        public int PaddingRight { get { return Padding.Right; } set { Padding = new Padding(Padding.Left, Padding.Top, value, Padding.Bottom); } }
        public int PaddingTop { get { return Padding.Top; } set { Padding = new Padding(Padding.Left, value, Padding.Right, Padding.Bottom); } }
        public int PaddingBottom { get { return Padding.Bottom; } set { Padding = new Padding(Padding.Left, Padding.Top, Padding.Right, value); } }
    }

    public delegate void CheckBoxChangeEventHandler(object sender, CheckBoxChangeEventArgs e);
    public class CheckBoxChangeEventArgs : EventArgs { }

    /// <summary>A check box (or radio button) item that keeps its state.</summary>
    public class CheckBoxItem : BaseItem
    {
        private bool _checked;

        private Size _signSize;

        public CheckBoxItem() { CheckSignSize = new Size(12, 12); }
        public CheckBoxItem(string sName, string ItemText) : this() { Name = sName; Text = ItemText; }

        public event CheckBoxChangeEventHandler CheckedChanged;

        public bool Checked
        {
            get { return _checked; }
            set
            {
                if (_checked == value) return;
                _checked = value;
                if (value && CheckBoxStyle == eCheckBoxStyle.RadioButton && Parent != null)
                    foreach (BaseItem it in Parent.SubItems)
                        if (it != this && it is CheckBoxItem c && c.CheckBoxStyle == eCheckBoxStyle.RadioButton) c.Checked = false;
                Invalidate();
                CheckedChanged?.Invoke(this, new CheckBoxChangeEventArgs());
            }
        }
        public eCheckBoxStyle CheckBoxStyle { get; set; }
        public eCheckBoxPosition CheckBoxPosition { get; set; }
        public CheckState CheckState { get { return Checked ? CheckState.Checked : CheckState.Unchecked; } set { Checked = value == CheckState.Checked; } }
        public Size CheckSignSize { get { return _signSize; } set { _signSize = value; Padding = new Padding(value.Width + 4, Padding.Top, Padding.Right, Padding.Bottom); } }

        protected override bool IsButton { get { return true; } }

        protected override void OnClick(EventArgs e)
        {
            Checked = CheckBoxStyle == eCheckBoxStyle.RadioButton || !Checked;
            base.OnClick(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var box = new Rectangle(3, (Height - CheckSignSize.Height) / 2, CheckSignSize.Width, CheckSignSize.Height);
            if (CheckBoxStyle == eCheckBoxStyle.RadioButton) ControlPaint.DrawRadioButton(e.Graphics, box, _checked ? ButtonState.Checked : ButtonState.Normal);
            else ControlPaint.DrawCheckBox(e.Graphics, box, _checked ? ButtonState.Checked : ButtonState.Normal);
        }
    }

    /// <summary>A separating line between items.</summary>
    public class Separator : BaseItem { }

    /// <summary>The caption buttons item of a ribbon's quick access toolbar.</summary>
    public class SystemCaptionItem : BaseItem { }
}
