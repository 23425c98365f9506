using DevComponents.DotNetBar;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// Link label with the dotnetbar look, right allignable, respecting selected style and working well with keyboard
    /// </summary>
    [Description("Link label with the dotnetbar look, right allignable, respecting selected style and working well with keyboard")]
    [ToolboxItem(true)]
    public class LinkLabelC : LabelX, IVisitable
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public LinkLabelC()
        {
            // The hand cursor, selectability and tab stop let the label act as a link that can be
            // focused and activated from the keyboard.
            Cursor = Cursors.Hand;
            // The label starts underlined in the house font and keeps the default font's size and
            // unit.
            Font = new Font(Defaults.Style_FormFontName, Font.Size, FontStyle.Underline, Font.Unit, Font.GdiCharSet);
            SetStyle(ControlStyles.Selectable, true);
            TabStop = true;
            AutoRight = false;
            FocusCuesEnabled = true;
        }
        private Color _color;
        private int _rightpos;

        #region Properties
        /// <summary>
        /// Defines whether the distance between Right borders of the control and its parent should be kept when parent size changes
        /// </summary>
        [Category("Layout")]
        [DefaultValue(false)]
        [Description("If set, control keeps distance between right borders of control and parent when size changes")]
        public bool AutoRight { get; set; }
        /// <summary>
        /// Gets or sets the distance between Right borders of the control and its parent
        /// </summary>
        [Category("Layout")]
        [DefaultValue(0)]
        [Description("With AutoRight, RightPosition defines distance between right borders of control and parent")]
        public int RightPosition
        {
            // Gives the current gap between this control's right edge and the parent's padded
            // right edge, or 0 when there is no parent.
            get
            {
                if (Parent == null) return 0;
                // For example, a parent client width of 300, right padding of 10 and a control
                // Right of 250 give a gap of 40.
                return Parent.ClientSize.Width - Parent.Padding.Right - Right;
            }
            set
            {
                // The wanted gap is stored here, while the getter always reports the actual gap.
                _rightpos = value;
                RecalcLayout();
            }
        }
        /// <summary>
        /// Color of the label
        /// </summary>
        [Category("Apearance")]
        [DefaultValue(null)]
        [Description("Color of the link text")]
        public Color? LinkColor { get; set; }
        /// <summary>
        /// Font to use
        /// </summary>
        [Category("Apearance")]
        [Description("Font to use")]
        public override Font Font
        {
            get { return base.Font; }
            // Whatever font is assigned, only the family is replaced by the house font, and all
            // other attributes are kept.
            set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }
        #endregion
        #region Protected Events
        /// <summary>
        /// OnCreateControl event
        /// </summary>
        protected override void OnCreateControl()
        {
            // The color is chosen after the handle exists so that it follows the Style that is
            // current at that point.
            base.OnCreateControl();
            ColorScheme CS = new ColorScheme(Style);
            if (!LinkColor.HasValue)
            {
                ForeColor = CS.ItemCheckedBorder;
            }
            else
            {
                ForeColor = LinkColor.Value;
            }
            // The enabled color is remembered so it can be put back after the control has shown
            // the disabled gray.
            _color = ForeColor;
            if (!Enabled) ForeColor = SystemColors.GrayText;
            CS = null;
        }
        /// <summary>
        /// OnEnabledChanged event
        /// </summary>
        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            if (Enabled)
            {
                ForeColor = _color;
            }
            else
            {
                ForeColor = SystemColors.GrayText;
            }
        }
        /// <summary>
        /// OnLayout event
        /// </summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            if (AutoRight)
            {
                // This shifts the control by the difference between the actual gap and the wanted
                // gap. If the gap is 40 and the wanted gap is 20, Left moves right by 20. Setting
                // Left can raise another layout pass, and once the gaps match the shift is 0.
                Left += RightPosition - _rightpos;
            }
        }
        /// <summary>
        /// OnSizeChanged event
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            if (AutoRight)
            {
                Left += RightPosition - _rightpos;
            }
        }
        /// <summary>
        /// OnKeyPress event
        /// </summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            // Pressing Enter on the focused label clicks it, the same as a mouse click.
            if (e.KeyChar == '\r')
            {
                e.Handled = true;
                InvokeOnClick(this, new EventArgs());
            }
        }
        #endregion

        #region Visitor pattern
        /// <summary>
        /// Accept the visitor asking for method of this type
        /// </summary>
        /// <param name="Visitor">Visitor requesting action</param>
        public virtual void Accept(IVisitor Visitor)
        {
            Visitor.GetVisitorForType<LinkLabelC>().Visit(this);
        }
        #endregion
    }
}
