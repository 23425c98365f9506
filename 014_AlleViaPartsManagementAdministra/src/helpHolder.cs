/*
 * Builds the help file path for a HelpProvider in the constructor, starting from the namespace set
 * in InitializeComponent and rewriting it through a resource lookup.
 */
namespace AlleVia.PartsManagement.Administrator
{
    using System;
    using System.Windows.Forms;
    using AlleVia.Common;
    using AlleVia.Common.UserInterfaces;
    using AlleVia.Common.UserInterfaces.Controls;

    public class helpHolder : ControlC
    {

        // Fields
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.HelpProvider hlpProvider;

        // Methods
        public helpHolder()
        {
            this.InitializeComponent();
            try
            {
                // The lookup key uses the value set in InitializeComponent, so it reads
                // "HelpNameSpace_PartsManagementAdministrator".
                this.hlpProvider.HelpNamespace = (string)Singleton<LRS>.Instance["AlleVia.PartsManagement.Help", "HelpNameSpace_" + this.hlpProvider.HelpNamespace, "PartsManagementEN"];
                if (AlleVia.SMAP.Base.BaseSettings.CADType.ToString().Trim() == "4")
                {
                    this.hlpProvider.HelpNamespace = this.hlpProvider.HelpNamespace + "_4";
                }
                // For a lookup result "X" with CAD type 4 this gives "Helps\X_4.chm"; if any step
                // throws, the namespace keeps its partly built value.
                this.hlpProvider.HelpNamespace = "Helps\\" + this.hlpProvider.HelpNamespace + ".chm";
            }
            catch
            {
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.hlpProvider = new System.Windows.Forms.HelpProvider();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.SuspendLayout();
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "helpHolder";
            this.hlpProvider.HelpNamespace = "PartsManagementAdministrator";
            this.langRes1.SetLRSable(this.hlpProvider, AlleVia.Common.LRSOption.After);
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.After);
            this.Name = "helpHolder";
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.ResumeLayout(false);

        }

    }
}
