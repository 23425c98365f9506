using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.BulkPartAdder;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
    public partial class WriteLog : ControlC, I_SingleLangConsumer
    {
        private System.ComponentModel.IContainer components;

        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is not null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            pbfAdd = new ctrProgressBarFlat();
            rtbLog = new RichTextBox();
            grbLog = new GroupBoxC();
            lblAdding = new LabelC();
            ((System.ComponentModel.ISupportInitialize)langRes1).BeginInit();
            grbLog.SuspendLayout();
            SuspendLayout();
            // 
            // langRes1
            // 
            langRes1.CallInEndInit = true;
            langRes1.ControlClass = "WriteLog";
            // 
            // pbfAdd
            // 
            pbfAdd.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            pbfAdd.CounterColor = ctrProgressBarFlat.CounterColors.Standard;
            pbfAdd.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            pbfAdd.Location = new Point(19, 63);
            langRes1.SetLRSable(pbfAdd, LRSOption.Other);
            pbfAdd.Margin = new Padding(0);
            pbfAdd.Maximum = 100;
            pbfAdd.Minimum = 0;
            pbfAdd.Name = "pbfAdd";
            pbfAdd.ProgressColor = ctrProgressBarFlat.ProgressColors.Green;
            pbfAdd.ProgressValue = 0;
            pbfAdd.ShowBorder = false;
            pbfAdd.ShowBorderOfCounter = false;
            pbfAdd.ShowCounter = true;
            pbfAdd.Size = new Size(472, 23);
            pbfAdd.TabIndex = 1;
            pbfAdd.Value = 0;
            // 
            // rtbLog
            // 
            rtbLog.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            rtbLog.BorderStyle = BorderStyle.FixedSingle;
            rtbLog.Location = new Point(6, 20);
            langRes1.SetLRSable(rtbLog, LRSOption.Other);
            rtbLog.Name = "rtbLog";
            rtbLog.ReadOnly = true;
            rtbLog.Size = new Size(495, 374);
            rtbLog.TabIndex = 0;
            rtbLog.Text = "";
            rtbLog.WordWrap = false;
            // 
            // grbLog
            // 
            grbLog.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            grbLog.BackColor = Color.Transparent;
            grbLog.Controls.Add(rtbLog);
            grbLog.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            grbLog.ForeColor = Color.Black;
            grbLog.Location = new Point(3, 109);
            langRes1.SetLRSable(grbLog, LRSOption.Other);
            grbLog.Name = "grbLog";
            grbLog.Size = new Size(507, 400);
            grbLog.TabIndex = 2;
            grbLog.TabStop = false;
            grbLog.Text = "Output log";
            // 
            // lblAdding
            // 
            lblAdding.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lblAdding.BackColor = SystemColors.Control;
            lblAdding.AutoSize = false;
            lblAdding.BorderType = DevComponents.DotNetBar.eBorderType.Sunken;
            lblAdding.Cursor = Cursors.Default;
            lblAdding.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            lblAdding.ForeColor = Color.Black;
            lblAdding.Location = new Point(19, 22);
            langRes1.SetLRSable(lblAdding, LRSOption.Other);
            lblAdding.WordWrap = true;
            lblAdding.Name = "lblAdding";
            lblAdding.TabStop = false;
            lblAdding.Size = new Size(472, 35);
            lblAdding.TabIndex = 0;
            lblAdding.Text = "Please wait while your data is being processed. See the log window below for problems.";
            lblAdding.TextAlignment = StringAlignment.Center;
            // 
            // WriteLog
            // 
            AutoScaleDimensions = new SizeF(96f, 96f);
            Controls.Add(lblAdding);
            Controls.Add(grbLog);
            Controls.Add(pbfAdd);
            langRes1.SetLRSable(this, LRSOption.Other);
            Name = "WriteLog";
            Size = new Size(513, 512);
            ((System.ComponentModel.ISupportInitialize)langRes1).EndInit();
            grbLog.ResumeLayout(false);
            ResumeLayout(false);
        }

        internal ctrProgressBarFlat pbfAdd;
        internal RichTextBox rtbLog;
        internal GroupBoxC grbLog;
        internal LabelC lblAdding;
    }
}
