namespace AlleVia.Common.UserInterfaces.Controls {
    partial class FormC {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        protected internal DevComponents.DotNetBar.Validator.SuperValidator vlValidator;
        protected internal System.Windows.Forms.ErrorProvider epProvider { get; private set; }
        protected internal DevComponents.DotNetBar.Validator.Highlighter hlRed { get; private set; }
        protected internal System.Windows.Forms.HelpProvider helpProvider1 { get; private set; }
        protected internal DevComponents.DotNetBar.SuperTooltip ttToolTip { get; private set; }

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormC));
            this.vlValidator = new DevComponents.DotNetBar.Validator.SuperValidator();
            this.epProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.hlRed = new DevComponents.DotNetBar.Validator.Highlighter();
            this.helpProvider1 = new System.Windows.Forms.HelpProvider();
            ((System.ComponentModel.ISupportInitialize)(this.epProvider)).BeginInit();
            this.ttToolTip = new DevComponents.DotNetBar.SuperTooltip();
            this.SuspendLayout();
            // 
            // vlValidator
            // 
            this.vlValidator.ContainerControl = this;
            this.vlValidator.ErrorProvider = this.epProvider;
            this.vlValidator.Highlighter = this.hlRed;
            this.vlValidator.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            // 
            // epProvider
            // 
            this.epProvider.ContainerControl = this;
            this.epProvider.Icon = ((System.Drawing.Icon)(resources.GetObject("epProvider.Icon")));
            // 
            // hlRed
            // 
            this.hlRed.FocusHighlightColor = DevComponents.DotNetBar.Validator.eHighlightColor.Red;
            this.hlRed.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            // 
            // helpProvider1
            // 
            this.helpProvider1.HelpNamespace = "";
            // 
            // ttToolTip
            // 
            this.ttToolTip.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            this.ttToolTip.TooltipDuration = 20000;
            // 
            // FormC
            // 
            this.ClientSize = new System.Drawing.Size(284, 262);
            this.DoubleBuffered = true;
            this.FlattenMDIBorder = false;
            this.helpProvider1.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            this.Name = "FormC";
            this.helpProvider1.SetShowHelp(this, true);
            ((System.ComponentModel.ISupportInitialize)(this.epProvider)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
