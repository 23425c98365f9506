/*
 * Offers two radio buttons that choose whether drawing views open active for editing or inactive
 * for review. The choice is exposed as the single InactivateDrawingViews flag, and the active
 * option is checked by default. The designer code registers the control and both buttons with the
 * langRes1 component under the "OpenDftParameters" class.
 */
using DevComponents.DotNetBar.Controls;
using System;
using System.ComponentModel;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AlleVia.SMAP.Controls
{

    [ToolboxItem(true)]
    [DesignerGenerated()]
    public class OpenDftParameters : AlleVia.Common.UserInterfaces.Controls.ControlC
    {

        private System.ComponentModel.IContainer components;

        public OpenDftParameters() : base()
        {

            // This call is required by the  Windows.Forms Designer.
            InitializeComponent();
        }


        [DefaultValue(false)]
        public bool InactivateDrawingViews
        {
            get
            {
                try
                {
                    // Any exception while reading the button falls back to false, the same result
                    // as the default active choice.
                    return this.rdbDrawingsInac.Checked;
                }
                catch (System.Exception)
                {
                    return false;
                }
            }
            set
            {
                // Both buttons are set explicitly, without relying on radio grouping, so they
                // never disagree after a set.
                this.rdbDrawingsInac.Checked = value;
                this.rdbDrawingsAc.Checked = !value;
            }
        }
        //UserControl overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                // Owned components are released only on explicit disposal. The finally block
                // ensures the base cleanup runs even if that release throws.
                if (disposing)
                {
                    if (components != null)
                    {
                        components.Dispose();
                    }
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.rdbDrawingsInac = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
            this.rdbDrawingsAc = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
            ((System.ComponentModel.ISupportInitialize)this.langRes1).BeginInit();
            this.SuspendLayout();
            //
            //langRes1
            //
            this.langRes1.ControlClass = "OpenDftParameters";
            this.langRes1.CallInEndInit = true;
            //
            //rdbDrawingsInac
            //
            this.rdbDrawingsInac.BackColor = System.Drawing.Color.Transparent;
            this.rdbDrawingsInac.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbDrawingsInac.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbDrawingsInac.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
            this.rdbDrawingsInac.Location = new System.Drawing.Point(3, 24);
            this.langRes1.SetLRSable(this.rdbDrawingsInac, AlleVia.Common.LRSOption.LRSableInacReadOnly);
            this.rdbDrawingsInac.Name = "rdbDrawingsInac";
            this.rdbDrawingsInac.Size = new System.Drawing.Size(203, 16);
            this.rdbDrawingsInac.Style = (DevComponents.DotNetBar.eDotNetBarStyle)9;
            this.rdbDrawingsInac.TabIndex = 3;
            this.rdbDrawingsInac.Text = "#Inactivate drawing views for review";
            //
            //rdbDrawingsAc
            //
            this.rdbDrawingsAc.BackColor = System.Drawing.Color.Transparent;
            this.rdbDrawingsAc.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbDrawingsAc.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbDrawingsAc.Checked = true;
            this.rdbDrawingsAc.CheckState = System.Windows.Forms.CheckState.Checked;
            this.rdbDrawingsAc.CheckValue = "Y";
            this.rdbDrawingsAc.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
            this.rdbDrawingsAc.Location = new System.Drawing.Point(3, 3);
            this.langRes1.SetLRSable(this.rdbDrawingsAc, AlleVia.Common.LRSOption.LRSableInacReadOnly);
            this.rdbDrawingsAc.Name = "rdbDrawingsAc";
            this.rdbDrawingsAc.Size = new System.Drawing.Size(180, 16);
            this.rdbDrawingsAc.Style = (DevComponents.DotNetBar.eDotNetBarStyle)9;
            this.rdbDrawingsAc.TabIndex = 2;
            this.rdbDrawingsAc.Text = "#Activate drawing views for edit";
            //
            //OpenDftParameters
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96.0f, 96.0f);
            this.Controls.Add(this.rdbDrawingsInac);
            this.Controls.Add(this.rdbDrawingsAc);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.LRSableInacReadOnly);
            this.Name = "OpenDftParameters";
            this.Size = new System.Drawing.Size(200, 46);
            ((System.ComponentModel.ISupportInitialize)this.langRes1).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbDrawingsInac;
        internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbDrawingsAc;
    }

}
