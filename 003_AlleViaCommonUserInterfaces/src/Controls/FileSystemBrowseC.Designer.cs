using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
    public partial class FileSystemBrowseC
    {      
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;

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
            this.tbPath = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.btnBrowse = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.CallInEndInit = true;
            this.langRes1.Namespace = "AlleVia.PlantDesign.Core.Controls";
            // 
            // tbPath
            // 
            this.tbPath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            // 
            // 
            // 
            this.tbPath.Border.Class = "TextBoxBorder";
            this.tbPath.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tbPath.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.tbPath.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.tbPath, AlleVia.Common.LRSOption.LRSRecurse);
            this.tbPath.Margin = new System.Windows.Forms.Padding(0);
            this.tbPath.Name = "tbPath";
            this.tbPath.Size = new System.Drawing.Size(99, 21);
            this.tbPath.TabIndex = 0;
            this.tbPath.SizeChanged += new System.EventHandler(this.tbPath_SizeChanged);
            this.tbPath.TextChanged += new System.EventHandler(this.tbPath_TextChanged);
            // 
            // btnBrowse
            // 
            this.btnBrowse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnBrowse.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnBrowse.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnBrowse.Location = new System.Drawing.Point(100, 0);
            this.btnBrowse.LRSable = AlleVia.Common.LRSOption.LRSRecurse;
            this.langRes1.SetLRSable(this.btnBrowse, AlleVia.Common.LRSOption.LRSRecurse);
            this.btnBrowse.Margin = new System.Windows.Forms.Padding(0);
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Size = new System.Drawing.Size(20, 20);
            this.btnBrowse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnBrowse.TabIndex = 1;
            this.btnBrowse.Text = "...";
            this.btnBrowse.Tooltip = "Open browse dialog";
            this.btnBrowse.SizeChanged += new System.EventHandler(this.btnBrowse_SizeChanged);
            this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // FileSystemBrowseC
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.btnBrowse);
            this.Controls.Add(this.tbPath);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.LRSNotRecurse);
            this.Name = "FileSystemBrowseC";
            this.Size = new System.Drawing.Size(120, 20);
            this.SizeChanged += new System.EventHandler(this.TextBoxFS_SizeChanged);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private TextBoxC tbPath;
        private ButtonC btnBrowse;

    }
}
