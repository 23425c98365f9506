/*
 * Makes a DotNetBar label look like a link, with a hand cursor, an underlined font and a different
 * colour while the mouse is pressed. AutoRight can also keep the label's right edge a fixed
 * distance from its parent's right edge: OnCreateControl measures that gap, and OnSizeChanged
 * moves Left to keep it. The AutoSize override turns AutoRight off.
 */
namespace AlleVia.Common.UserInterfaces.Primitives
{
    using AlleVia.Common.UserInterfaces.DotNetBar;
    using DevComponents.DotNetBar;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public class LinkLabelX : LabelX
    {
        private Color _color;
        private Color _presscolor;
        /// <summary>
        /// -1 means AutoRight is off; zero or more is the gap in pixels between this control's
        /// right edge and the parent's right edge.
        /// </summary>
        private int _rightDiff = -1;

        public LinkLabelX()
        {
            this.InitializeComponent();
        }

        public LinkLabelX(IContainer container)
        {
            container.Add(this);
            this.InitializeComponent();
        }

        private void InitializeComponent()
        {
            base.SuspendLayout();
            base.Cursor = Cursors.Hand;
            base.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Underline, GraphicsUnit.Point, 0xee);
            base.MouseDown += new MouseEventHandler(this.LinkLabelX_MouseDown);
            base.MouseUp += new MouseEventHandler(this.LinkLabelX_MouseUp);
            base.ResumeLayout(false);
        }

        private void LinkLabelX_MouseDown(object sender, MouseEventArgs e)
        {
            // Saves the colour that was in use so that MouseUp can restore it.
            this._color = base.ForeColor;
            base.ForeColor = this._presscolor;
        }

        private void LinkLabelX_MouseUp(object sender, MouseEventArgs e)
        {
            base.ForeColor = this._color;
        }

        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            // The pressed colour is the checked-item border colour of the Office2007 colour
            // scheme.
            this._presscolor = new DevComponents.DotNetBar.ColorScheme(DevComponents.DotNetBar.eDotNetBarStyle.Office2007).ItemCheckedBorder;
            if (this.AutoRight && (base.Parent != null))
            {
                this._rightDiff = base.Parent.Width - base.Right;
                // This goes through base, not this class's AutoSize override, so the gap measured
                // just above stays set instead of being reset to -1.
                base.AutoSize = true;
            }
            base.ForeColor = SystemColors.WindowText;
            if (!base.Enabled) base.ForeColor = SystemColors.GrayText;
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            if (base.Enabled)
            {
                base.ForeColor = this._color;
            }
            else
            {
                base.ForeColor = SystemColors.GrayText;
            }
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            if (this.AutoRight && (base.Parent != null))
            {
                // For example, a parent 300 wide, a gap of 20 and a label 80 wide give Left = 300
                // - 20 - 80 = 200.
                base.Left = (base.Parent.Width - this._rightDiff) - base.Width;
            }
        }

        public bool AutoRight
        {
            get
            {
                return (this._rightDiff >= 0);
            }
            set
            {
                if (value)
                {
                    base.AutoSize = false;
                }
                // Turning AutoRight on only marks it with a gap of 0; the real gap is measured in
                // OnCreateControl.
                this._rightDiff = value ? 0 : -1;
            }
        }

        public override bool AutoSize
        {
            get
            {
                return base.AutoSize;
            }
            set
            {
                base.AutoSize = value;
                if (value)
                {
                    // Turning AutoSize on through this property switches AutoRight off.
                    this._rightDiff = -1;
                }
            }
        }
    }
}
