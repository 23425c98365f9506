/*
 * Draws a progress bar that fills its panel, with a bold "value / maximum" counter label centered
 * over it. The control keeps its own iMin, iValue and iMax and clamps every assignment so that 0 ≤
 * iMin ≤ iValue ≤ iMax holds, then copies those values to the inner bar. Setting Maximum also
 * resizes the counter to fit the number of digits, scaled by the screen ratio, and each size
 * change or reappearance recenters it. The members marked obsolete keep their signatures; their
 * setters are empty, except ShowBorderOfCounter's, which always clears the counter's border.
 */
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using DevComponents.DotNetBar.Controls;
using System;
using System.Drawing;
using System.Windows.Forms;
using static Microsoft.VisualBasic.Conversion;
using static Microsoft.VisualBasic.Strings;

namespace AlleVia.SMAP.Controls
{
    public class ctrProgressBarFlat : System.Windows.Forms.UserControl
    {

        // UserControl overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// lblCounter is added to pnlBorder before prbProcess, which puts it at the front of the
        /// z-order, so it stays visible over the docked bar.
        /// </summary>
        protected AbsolutePanelC pnlBorder;
        internal ProgressBarC prbProcess;
        protected LabelC lblCounter;
        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            pnlBorder = new AbsolutePanelC();
            lblCounter = new LabelC();
            prbProcess = new ProgressBarC();
            pnlBorder.SuspendLayout();
            SuspendLayout();
            // 
            // pnlBorder
            // 
            pnlBorder.Controls.Add(lblCounter);
            pnlBorder.Controls.Add(prbProcess);
            pnlBorder.DisabledBackColor = System.Drawing.Color.Empty;
            pnlBorder.Dock = System.Windows.Forms.DockStyle.Fill;
            pnlBorder.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
            pnlBorder.Location = new System.Drawing.Point(0, 0);
            pnlBorder.Margin = new System.Windows.Forms.Padding(0);
            pnlBorder.MinimumSize = new System.Drawing.Size(0, 18);
            pnlBorder.Name = "pnlBorder";
            pnlBorder.Size = new System.Drawing.Size(320, 18);
            pnlBorder.TabIndex = 0;
            // 
            // lblCounter
            // 
            lblCounter.BackColor = System.Drawing.SystemColors.Window;
            lblCounter.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            lblCounter.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
            lblCounter.ForeColor = System.Drawing.Color.Black;
            lblCounter.Location = new System.Drawing.Point(126, 1);
            lblCounter.Name = "lblCounter";
            lblCounter.Size = new System.Drawing.Size(75, 16);
            lblCounter.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            lblCounter.TabIndex = 2;
            lblCounter.Text = " 1000 / 1000";
            lblCounter.TextAlignment = System.Drawing.StringAlignment.Center;
            // 
            // prbProcess
            // 
            prbProcess.BackColor = System.Drawing.Color.Transparent;
            prbProcess.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            prbProcess.Dock = System.Windows.Forms.DockStyle.Fill;
            prbProcess.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
            prbProcess.Location = new System.Drawing.Point(0, 0);
            prbProcess.Name = "prbProcess";
            prbProcess.Size = new System.Drawing.Size(320, 18);
            prbProcess.TabIndex = 3;
            // 
            // ctrProgressBarFlat
            // 
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            Controls.Add(pnlBorder);
            Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
            Margin = new System.Windows.Forms.Padding(0);
            Name = "ctrProgressBarFlat";
            Size = new System.Drawing.Size(320, 18);
            pnlBorder.ResumeLayout(false);
            pnlBorder.PerformLayout();
            ResumeLayout(false);
        }

        /// <summary>
        /// Kept for the obsolete ProgressColor property, whose getter always returns Green; nothing
        /// here acts on these values.
        /// </summary>
        [Obsolete("Currently it is not used.XP styles are used instead of it.")]
        public enum ProgressColors
        {
            Red,
            Orange,
            Yellow,
            Green,
            Blue,
            Violet
        }

        [Obsolete("Currently it is not used.White background and black foreground are used instead of it.")]
        public enum CounterColors
        {
            Standard,
            Same,
            Automatic
        }
        /// <summary>
        /// The bounds default to 0 and 100 and the value to 0; every setter keeps iMin ≤ iValue ≤
        /// iMax after it runs.
        /// </summary>
        protected int iValue;
        protected int iMin;
        protected int iMax = 100;
        /// <summary>
        /// SizeChanged is hooked before InitializeComponent, so the designer's final Size
        /// assignment already centers the counter.
        /// </summary>
        public ctrProgressBarFlat()
        {
            VisibleChanged += ctrProgressBarFlat_VisibleChanged;
            SizeChanged += ctrProgressBarFlat_SizeChanged;
            InitializeComponent();
        }

        public virtual int ProgressValue
        {
            get
            {
                return iValue;
            }

            set
            {
                // Negative input becomes 0 first, then the value is clamped into the range. With
                // range 0–100, 150 stores 100 and shows " 100 / 100", and -5 stores 0.
                value = CNatural(value);
                iValue = value;
                if (value < iMin)
                {
                    iValue = iMin;
                }
                if (value > iMax)
                {
                    iValue = iMax;
                }
                // The bar gets its range before its Value, so the value arrives only after the bar
                // has the same range it was clamped to.
                prbProcess.Minimum = iMin;
                prbProcess.Maximum = iMax;
                prbProcess.Value = iValue;
                lblCounter.Text = " " + Convert.ToString(iValue) + " / " + Convert.ToString(iMax);
            }
        }

        /// <summary>
        /// Forwards to ProgressValue and discards any exception it throws, so a failed update
        /// leaves the previous display in place and reports nothing.
        /// </summary>
        public virtual int Value
        {
            get
            {
                return ProgressValue;
            }

            set
            {
                try
                {
                    ProgressValue = value;
                }
                catch (Exception)
                {
                }
            }
        }

        public int Minimum
        {
            get
            {
                return iMin;
            }

            // Negative input becomes 0, and a minimum above iMax is cut to iMax; a current value
            // below the new minimum is raised to it. Only the bar's Minimum is written here; the
            // bar's Value and the counter text are rewritten next by the ProgressValue or Maximum
            // setter.
            set
            {
                value = CNatural(value);
                iMin = value;
                if (value > iMax)
                {
                    iMin = iMax;
                }
                if (iMin > iValue)
                {
                    iValue = iMin;
                }
                prbProcess.Minimum = iMin;
            }
        }

        public int Maximum
        {
            get
            {
                return iMax;
            }

            set
            {
                int iDigits = 0;
                double ratio = 1d;
                value = CNatural(value);
                if (value < 0)
                {
                    value = 0;
                }
                iMax = value;
                // The maximum is never left below the minimum, and a current value above the new
                // maximum is lowered to it.
                if (value < iMin)
                {
                    iMax = iMin;
                }
                if (iMax < iValue)
                {
                    iValue = iMax;
                }
                prbProcess.Maximum = iMax;
                ratio = Utils.GetScreenRatioX();
                // iDigits is the floor of the base-10 logarithm, one less than the digit count. It
                // stays 0 for a maximum of 0, which has no logarithm.
                if (iMax != 0)
                {
                    iDigits = Convert.ToInt32(Int(Math.Log(iMax, 10d)));
                }
                // At ratio 1, a maximum of 500 gives iDigits 2 and a width of 48 + 24 = 72 pixels.
                // A maximum of 50000 gives iDigits 4 and a width of 48 + 48 + 4 = 100, since each
                // digit step above 3 adds 4 more pixels.
                lblCounter.Width = Convert.ToInt32((48 + 12 * iDigits + 4 * CNatural(iDigits - 3)) * ratio);
                lblCounter.Text = " " + Convert.ToString(iValue) + " / " + Convert.ToString(iMax);
                // The counter's width has just changed, so it is recentered.
                ProgressSizeChanged();
            }
        }

        /// <summary>
        /// Hides or shows only the counter; the bar itself is unaffected.
        /// </summary>
        public bool ShowCounter
        {
            get
            {
                return lblCounter.Visible;
            }

            set
            {
                lblCounter.Visible = value;
            }
        }

        [Obsolete("Currently it is not used.No border style is used.")]
        public bool ShowBorder
        {
            get
            {
                return pnlBorder.BorderStyle == BorderStyle.FixedSingle;
            }

            set
            {
            }
        }

        [Obsolete("Currently it is not used.No border is used.")]
        public bool ShowBorderOfCounter
        {
            get
            {
                return lblCounter.BorderSide == DevComponents.DotNetBar.eBorderSide.All;
            }

            // Whatever value is passed, the setter clears the counter's border, so the getter then
            // reports false.
            set
            {
                lblCounter.BorderSide = DevComponents.DotNetBar.eBorderSide.None;
            }
        }

        [Obsolete("Currently it is not used.XP styles are used instead of it.")]
        public ProgressColors ProgressColor
        {
            get
            {
                return ProgressColors.Green;
            }

            set
            {
            }
        }

        [Obsolete("Currently it is not used.XP styles are used instead of it.")]
        public CounterColors CounterColor
        {
            get
            {
                // Only color names are compared. The designer gives the counter the Window color,
                // so this returns Automatic unless its BackColor is later set to the Control
                // color.
                if (lblCounter.BackColor.Name == SystemColors.Control.Name)
                {
                    return CounterColors.Standard;
                }
                else
                {
                    return CounterColors.Automatic;
                }
            }

            set
            {
            }
        }

        protected void ctrProgressBarFlat_SizeChanged(object sender, EventArgs e)
        {
            ProgressSizeChanged();
        }

        /// <summary>
        /// Clamps negatives to 0 and passes other values through, so -3 gives 0 and 7 gives 7. The
        /// setters use it to keep every bound and value non-negative.
        /// </summary>
        protected int CNatural(int Value)
        {
            int vlRtrn = 0;
            if (Value < 0)
            {
                vlRtrn = 0;
            }
            else
            {
                vlRtrn = Value;
            }
            return vlRtrn;
        }

        /// <summary>
        /// Integer division centers the counter, then it is moved one pixel left. With the default
        /// 320×18 control and a 75×16 label, Left is 121 and Top is 1. The method is virtual, so a
        /// derived control can place the counter differently.
        /// </summary>
        protected virtual void ProgressSizeChanged()
        {
            lblCounter.Left = Convert.ToInt32((Width - lblCounter.Width) / 2 - 1);
            lblCounter.Top = Convert.ToInt32((Height - lblCounter.Height) / 2);
        }

        [Obsolete("Currently it is not used.White backcolor is used.")]
        protected void SetCounterColor(ProgressColors eColor)
        {
        }

        private void ctrProgressBarFlat_VisibleChanged(object sender, EventArgs e)
        {
            // Recenters only when the control becomes visible; hiding it does nothing.
            if (Visible)
            {
                ProgressSizeChanged();
            }
        }
    }
}
