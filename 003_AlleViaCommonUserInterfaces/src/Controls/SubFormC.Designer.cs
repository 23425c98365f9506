using DevComponents.DotNetBar.Validator;

namespace AlleVia.Common.UserInterfaces.Controls
{
    partial class SubFormC
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
        private void InitializeComponent()
        {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SubFormC));
			this.langRes1 = new AlleVia.Common.LangRes(this.components);
			this.vlValidator = new DevComponents.DotNetBar.Validator.SuperValidator();
			this.epProvider = new System.Windows.Forms.ErrorProvider(this.components);
			this.hlRed = new DevComponents.DotNetBar.Validator.Highlighter();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.epProvider)).BeginInit();
			this.SuspendLayout();
			// 
			// langRes1
			// 
			this.langRes1.CallInEndInit = false;
			this.langRes1.ControlClass = "";
			this.langRes1.Namespace = "";
			this.langRes1.Parent = this;
			// 
			// vlValidator
			// 
			this.vlValidator.ContainerControl = this;
			this.vlValidator.ErrorProvider = this.epProvider;
			this.vlValidator.Highlighter = this.hlRed;
			this.vlValidator.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
			this.langRes1.SetLRSable(this.vlValidator, LRSOption.No);
			// 
			// epProvider
			// 
			this.epProvider.ContainerControl = this;
			this.epProvider.Icon = ((System.Drawing.Icon)(resources.GetObject("epProvider.Icon")));
			this.langRes1.SetLRSable(this.epProvider, LRSOption.No);
			// 
			// hlRed
			// 
			this.hlRed.FocusHighlightColor = DevComponents.DotNetBar.Validator.eHighlightColor.Red;
			this.hlRed.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
			this.langRes1.SetLRSable(this.hlRed, LRSOption.No);
			// 
			// SubFormC
			// 
			this.BackColor = System.Drawing.Color.Transparent;
			this.langRes1.SetLRSable(this, LRSOption.No);
			this.Name = "ControlC";
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.epProvider)).EndInit();
			this.ResumeLayout(false);
		}

        #endregion
    }
}
