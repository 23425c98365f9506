/*
 * Shows one button per bound control in a strip; checking a button unchecks the others and raises
 * ControlChanged with the control bound to it. A dictionary maps each bound control to its button,
 * while the panel's child order decides each button's position and which ImageList image it gets.
 * resizeButtons lays the buttons out left to right. A button gets its full width and caption only
 * if room remains for every later button at square size; otherwise it becomes a captionless
 * square, with the caption kept in Tag for later restoring. Text and font changes trigger
 * relayout, and ISupportInitialize holds back layout and image assignment until EndInit.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Diagnostics;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base.Controls;

namespace AlleVia.SMAP.Controls
{
    [ToolboxItem(true)]
    public class SwitchButtons : ControlC, I_Switch, ISupportInitialize
    {
        private System.ComponentModel.IContainer components = null;
        protected AbsolutePanelC pnlButtons;
        /// <summary>
        /// Maps each bound control to its button. Binding the same control twice throws from
        /// Dictionary.Add.
        /// </summary>
        protected Dictionary<Control, ButtonC> bindedControls = new Dictionary<Control, ButtonC>();
        /// <summary>
        /// Starting size of each new button. btnSpace.Width is the horizontal gap between buttons
        /// and btnSpace.Height is each button's top offset.
        /// </summary>
        protected Size btnSize = new Size(20, 20);
        protected Size btnSpace = new Size(4, 3);
        
        public ImageList ImgList { get; set; }


        public SwitchButtons()
        {
            InitializeComponent();
            // Created once and reused by the layout code to measure captions.
            gr = this.CreateGraphics();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.pnlButtons = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.ControlClass = "SwitchButtons";
            // 
            // pnlButtons
            // 
            this.pnlButtons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlButtons.DisabledBackColor = System.Drawing.Color.Empty;
            this.pnlButtons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlButtons.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.pnlButtons.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.pnlButtons, AlleVia.Common.LRSOption.Form);
            this.pnlButtons.Name = "pnlButtons";
            this.pnlButtons.Size = new System.Drawing.Size(212, 28);
            this.pnlButtons.TabIndex = 0;
            // 
            // SwitchButtons
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.pnlButtons);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Form);
            this.Name = "SwitchButtons";
            this.Size = new System.Drawing.Size(212, 28);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        public event ControlChangedEventHandler ControlChanged;
        
        public void Init()
        {
            // ToList takes a snapshot because RemoveControl deletes keys from the dictionary being
            // walked.
            foreach (Control ctr in bindedControls.Keys.ToList())
            {
                this.RemoveControl(ctr);
            }            
        }

        public ButtonC[] GetGetAllButtons()
        {
            return bindedControls.Values.Cast<ButtonC>().ToArray();
        }

        public void AddControl(Control ctr)
        {
            // The button is placed and laid out before the mapping is stored; its position comes
            // from its index in the panel.
            ButtonC btn = CreateButton();

            this.pnlButtons.Controls.Add(btn);
            resizeButtons();
            bindedControls.Add(ctr, btn);
        }

        public void RemoveControl(Control ctr)
        {
            // An unbound control throws KeyNotFoundException. The handlers are detached after the
            // remaining buttons have been relaid out.
            ButtonC btn = bindedControls[ctr];
            int index = pnlButtons.Controls.IndexOf(btn);
            bindedControls.Remove(ctr);
            this.pnlButtons.Controls.Remove(btn);
            resizeButtons();
            btn.CheckedChanged -= ButtonCheckedChanged;
            btn.TextChanged -= ButtonTextChanged;
            btn.FontChanged -= ButtonFontChanged;
            btn.Click -= ButtonClick;

        }

        public void SwitchTo(Control ctr)
        {
            // Checking runs ButtonCheckedChanged, which unchecks the others and raises
            // ControlChanged; for a null control only the help is copied.
            if (ctr != null)
                bindedControls[ctr].Checked = true;

            Utils.CopyHelp(ctr, this, mButtonHelpProvider);
        }

        public enum ButtonBehaviorType
        {
            None,
            Stretch,
            FitText
        }
        private ButtonBehaviorType bb = ButtonBehaviorType.None;
        [System.ComponentModel.DefaultValue(ButtonBehaviorType.None)]
        public ButtonBehaviorType ButtonBehavior
        {
            get { return bb; }
            set
            {
                bb = value;
            }
        }
        HelpProvider mButtonHelpProvider;
        [System.ComponentModel.DefaultValue(typeof(HelpProvider), null)]
        public HelpProvider ButtonHelpProvider
        {
            get
            {
                return mButtonHelpProvider;
            }
            set
            {
                mButtonHelpProvider = value;
            }
        }

        protected int mInnerLeftPadding = 0;
        /// <summary>
        /// This property should only use with ButtonBehaviorType = FitText
        /// </summary>
        [System.ComponentModel.DefaultValue(0)]
        public int InnerLeftPadding
        {
            get
            {
                return mInnerLeftPadding;
            }
            set
            {
                mInnerLeftPadding = value;
            }
        }
        protected int mInnerRightPadding = 0;
        /// <summary>
        /// This property should only use with ButtonBehaviorType = FitText
        /// </summary>
        [System.ComponentModel.DefaultValue(0)]
        public int InnerRightPadding
        {
            get
            {
                return mInnerRightPadding;
            }
            set
            {
                mInnerRightPadding = value;
            }
        }
        #region Utils
        private void setUncheckedAll(ButtonC exceptOf)
        {
            foreach (Control ctr in this.Controls)
            {
                if (ctr is ButtonC)
                    if (ctr != exceptOf)
                        ((ButtonC)ctr).Checked = false;
            }
        }

        public ButtonC GetSwitchButton(Control ctr)
        {
            if (bindedControls.ContainsKey(ctr))
                return bindedControls[ctr];

            return null;
        }

        protected virtual ButtonC CreateButton()
        {
            ButtonC btn = new ButtonC()
            {
                BackColor = System.Drawing.SystemColors.Control,
                Font = new System.Drawing.Font("Tahoma", 8F),
                Text = Convert.ToString(this.pnlButtons.Controls.Count),
                Top = btnSpace.Height,
                Size = btnSize
            };
            btn.Click += ButtonClick;
            btn.CheckedChanged += ButtonCheckedChanged;
            btn.TextChanged += ButtonTextChanged;
            btn.FontChanged += ButtonFontChanged;
            btn.ImagePosition = DevComponents.DotNetBar.eImagePosition.Left;
            btn.TextAlignment = DevComponents.DotNetBar.eButtonTextAlignment.Left;
            return btn;
        }


        protected void resizeButtons()
        {
            try
            {
                // While this is set, ButtonTextChanged does not copy the layout's own Text changes
                // into Tag.
                _ignorTextFlag = true;
                if (isInit)
                    return;

                int count = this.pnlButtons.Controls.Count;
                if (count == 0) return;
                // left starts one pixel inside the first gap, after the left padding; width is the
                // panel width minus both paddings and one gap more than there are buttons.
                int left = btnSpace.Width - 1 + mInnerLeftPadding;
                int width = pnlButtons.Width - mInnerLeftPadding - mInnerRightPadding - ((count + 1) * btnSpace.Width);
                for (int i = 0; i < count; i++)
                {
                    ButtonC btn = (ButtonC)this.pnlButtons.Controls[i];

                    btn.Left = left;
                    // The height fills the panel minus the top offset on both sides and 2 more
                    // pixels; stretchedWidth is the square width a captionless button needs.
                    btn.Height = pnlButtons.Height - 2 * btn.Top - 2;
                    int stretchedWidth = btn.Height + 4;
                    int txtWidth = (int)gr.MeasureString(btn.Tag?.ToString(), btn.Font).Width;
                    // In Stretch mode the wanted width is the measured caption plus a scaled 24;
                    // in other modes it is the button's current width, which resizeButton sets
                    // from the text in FitText mode.
                    int fitTextWidth = ButtonBehavior == ButtonBehaviorType.Stretch ? (int)(24 * Base.Utils.GetScreenRatioX2() + txtWidth) : btn.Width;
                    // left-right position = layout width - button width - right position
                    if (width - left - (count - i - 1) * stretchedWidth
                        > fitTextWidth)
                    {
                        // Reached when the space after this button's start, less a square for each
                        // later button, exceeds the wanted width. Example: a 212x28 panel, two
                        // buttons, no padding and wanted width 80 give width 200, left 3, height
                        // 20 and square 24. The first button has 200-3-24 = 173 > 80, so it keeps
                        // 80 and its caption and left becomes 87; the second has 200-87 = 113 >
                        // 80.
                        btn.Width = fitTextWidth;
                        btn.Text = btn.Tag?.ToString();
                    }
                    else
                    {
                        // Otherwise the button becomes a captionless square, and Tag keeps the
                        // caption for a later layout.
                        btn.Width = btn.Height + 4;
                        btn.Text = null;
                    }
                    left += btn.Width + btnSpace.Width;
                }
            }
            catch (Exception)
            {
            }
            _ignorTextFlag = false;
        }

        protected void resizeButton(ButtonC btn)
        {
            // Only FitText sizes a button from its text, measured width plus 12, and the full
            // layout then keeps that width as the wanted width.
            if (ButtonBehavior != ButtonBehaviorType.FitText)
                return;
            // field width + 12 (4 left + 8 right)
            btn.Width = Convert.ToInt32(gr.MeasureString(btn.Text, btn.Font).Width) + 12;
            resizeButtons();
        }
        #endregion
        protected override void OnSizeChanged(System.EventArgs e)
        {
            base.OnSizeChanged(e);

            resizeButtons();
        }
        #region Event
        protected void ButtonClick(object sender, EventArgs e)
        {
            ((ButtonC)sender).Checked = true;
        }
        protected void ButtonCheckedChanged(object sender, EventArgs e)
        {
            ButtonC btn = (ButtonC)sender;

            if (btn.Checked)
            {
                // ControlChanged is raised only on the checking side, so each switch raises it
                // once.
                foreach (ButtonC b in this.pnlButtons.Controls)
                {
                    if (b != btn)
                        b.Checked = false;
                }

                if (ControlChanged != null)
                    ControlChanged(bindedControls.First(ctr => ctr.Value == sender).Key);
            }
        }



        protected void ButtonTextChanged(object sender, EventArgs e)
        {
            if (_ignorTextFlag)
                return;
            ((ButtonC)sender).Tag = ((ButtonC)sender).Text;
            resizeButton((ButtonC)sender);
        }

        private bool _ignorTextFlag = false;
        protected void ButtonFontChanged(object sender, EventArgs e)
        {
            resizeButton((ButtonC)sender);
        }

        #endregion
        protected Graphics gr;

        #region Set ImgList
        protected bool isInit = false;
        protected ImageList _imageList;

        public void BeginInit()
        {
            isInit = true;
        }

        public void EndInit()
        {
            isInit = false;
            // Applies the list stored during initialization now that the buttons exist.
            this.ImageList = _imageList;
        }
        [DefaultValue(typeof(ImageList), null)]
        public ImageList ImageList
        {
            get
            {
                return _imageList;
            }
            set
            {
                _imageList = value;
                // Images wait until EndInit, and a null list leaves the buttons' images as they
                // are.
                if (isInit || _imageList == null)
                    return;
                for (int i = 0; i <= pnlButtons.Controls.Count - 1; i++)
                {
                    ButtonC btn = (ButtonC)pnlButtons.Controls[i];
                    // Image i goes to the i-th button in panel order, and buttons beyond the list
                    // get no image. The alignment here always becomes Center, since value is
                    // non-null past the check above.
                    btn.Image = i < _imageList.Images.Count ? _imageList.Images[i] : null;
                    btn.TextAlignment = value == null ? DevComponents.DotNetBar.eButtonTextAlignment.Left : DevComponents.DotNetBar.eButtonTextAlignment.Center;
                }
            }
        }
        #endregion

    }
}
