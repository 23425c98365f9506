/*
 * A dialog that lists the local server instances in a drop-down and returns the chosen one to the
 * caller. The constructor fills the list. The OK handler keeps the first field of the selected
 * tuple in SelectedInstanceName and then closes with DialogResult.OK, so callers should read the
 * name only after an OK result.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Application = System.Windows.Forms.Application;
using Microsoft.VisualBasic;
using core = AlleVia.Common;

namespace AlleVia.SMAP.Controls
{
    public class frmLocalDBSelect : core.UserInterfaces.Controls.FormC
    {

        private System.ComponentModel.IContainer components;
        private core.UserInterfaces.Controls.ComboC cmbInstances;
        private DevComponents.DotNetBar.RibbonTabItem ribbonTabItem1;
        private core.UserInterfaces.Controls.LabelC lblSelectServer;
        private core.UserInterfaces.Controls.ButtonOK btnOK;
        private core.LangRes langRes1;
        private core.UserInterfaces.Controls.RibbonMainC ribbonMainC1;
        private core.UserInterfaces.Controls.AbsolutePanelC absolutePanelC1;

        /// <summary>
        /// This stays null until OK is clicked with an item selected, because btnOK_Click is the
        /// only place that sets it.
        /// </summary>
        public string SelectedInstanceName { get; private set; }

        public frmLocalDBSelect()
        {
            InitializeComponent();

            var lstInstances = AlleVia.SMAP.Base.DB.Administrative.GetLocalServerInstances();
            // This binding has to come after InitializeComponent, because cmbInstances does not
            // exist until that method runs.
            cmbInstances.DataSource = lstInstances;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // When nothing is selected, for example because no instances were found, the click
            // does nothing and the dialog stays open.
            if (cmbInstances.SelectedItem == null)
                return;
            // The bound items are three-string tuples, and only the first element is kept as the
            // instance name.
            SelectedInstanceName = ((Tuple<string, string, string>)cmbInstances.SelectedItem).Item1;
            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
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

        #region Windows Form Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.cmbInstances = new core.UserInterfaces.Controls.ComboC();
            this.ribbonMainC1 = new AlleVia.Common.UserInterfaces.Controls.RibbonMainC();
            this.ribbonTabItem1 = new DevComponents.DotNetBar.RibbonTabItem();
            this.lblSelectServer = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.btnOK = new AlleVia.Common.UserInterfaces.Controls.ButtonOK();
            this.langRes1 = new AlleVia.Common.LangRes(this.components);
            this.absolutePanelC1 = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.absolutePanelC1.SuspendLayout();
            this.SuspendLayout();
            // 
            // vlValidator
            // 
            this.langRes1.SetLRSable(this.vlValidator, AlleVia.Common.LRSOption.Yes);
            // 
            // cmbInstances
            // 
            this.cmbInstances.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.cmbInstances.DisplayMember = "Text";
            this.cmbInstances.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cmbInstances.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbInstances.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
            this.cmbInstances.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbInstances.ForeColor = System.Drawing.Color.Black;
            this.cmbInstances.FormattingEnabled = true;
            this.cmbInstances.ItemHeight = 16;
            this.cmbInstances.Location = new System.Drawing.Point(6, 34);
            this.langRes1.SetLRSable(this.cmbInstances, AlleVia.Common.LRSOption.No);
            this.cmbInstances.Name = "cmbInstances";
            this.cmbInstances.Size = new System.Drawing.Size(431, 22);
            this.cmbInstances.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.cmbInstances.TabIndex = 1;
            // 
            // ribbonMainC1
            // 
            this.ribbonMainC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.ribbonMainC1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribbonMainC1.CanCustomize = false;
            this.ribbonMainC1.CaptionHeight = 26;
            this.ribbonMainC1.CaptionVisible = true;
            this.ribbonMainC1.Dock = System.Windows.Forms.DockStyle.Top;
            this.ribbonMainC1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ribbonMainC1.ForeColor = System.Drawing.Color.Black;
            this.ribbonMainC1.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
            this.ribbonMainC1.Location = new System.Drawing.Point(5, 1);
            this.langRes1.SetLRSable(this.ribbonMainC1, AlleVia.Common.LRSOption.No);
            this.ribbonMainC1.Name = "ribbonMainC1";
            this.ribbonMainC1.Size = new System.Drawing.Size(440, 26);
            this.ribbonMainC1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.ribbonMainC1.SystemText.MaximizeRibbonText = "&Maximize the Ribbon";
            this.ribbonMainC1.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon";
            this.ribbonMainC1.SystemText.QatAddItemText = "&Add to Quick Access Toolbar";
            this.ribbonMainC1.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>";
            this.ribbonMainC1.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar...";
            this.ribbonMainC1.SystemText.QatDialogAddButton = "&Add >>";
            this.ribbonMainC1.SystemText.QatDialogCancelButton = "Cancel";
            this.ribbonMainC1.SystemText.QatDialogCaption = "Customize Quick Access Toolbar";
            this.ribbonMainC1.SystemText.QatDialogCategoriesLabel = "&Choose commands from:";
            this.ribbonMainC1.SystemText.QatDialogOkButton = "OK";
            this.ribbonMainC1.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon";
            this.ribbonMainC1.SystemText.QatDialogRemoveButton = "&Remove";
            this.ribbonMainC1.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon";
            this.ribbonMainC1.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon";
            this.ribbonMainC1.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar";
            this.ribbonMainC1.TabGroupHeight = 0;
            this.ribbonMainC1.TabIndex = 1;
            this.ribbonMainC1.Text = "ribbonMainC1";
            // 
            // ribbonTabItem1
            // 
            this.ribbonTabItem1.Checked = true;
            this.langRes1.SetLRSable(this.ribbonTabItem1, AlleVia.Common.LRSOption.Yes);
            this.ribbonTabItem1.Name = "ribbonTabItem1";
            this.ribbonTabItem1.Text = "ribbonTabItem1";
            // 
            // lblSelectServer
            // 
            this.lblSelectServer.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblSelectServer.BackColor = System.Drawing.Color.Transparent;
            this.lblSelectServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblSelectServer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSelectServer.Location = new System.Drawing.Point(6, 12);
            this.langRes1.SetLRSable(this.lblSelectServer, AlleVia.Common.LRSOption.Yes);
            this.lblSelectServer.Name = "lblSelectServer";
            this.lblSelectServer.Size = new System.Drawing.Size(187, 16);
            this.lblSelectServer.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.lblSelectServer.TabIndex = 0;
            this.lblSelectServer.Text = "Please select the local Server instance";
            // 
            // btnOK
            // 
            this.btnOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnOK.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground;
            this.btnOK.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.ImageTextSpacing = 5;
            this.btnOK.Location = new System.Drawing.Point(358, 62);
            this.langRes1.SetLRSable(this.btnOK, AlleVia.Common.LRSOption.No);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(79, 23);
            this.btnOK.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "ok";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // langRes1
            // 
            this.langRes1.ControlClass = "frmLocalDBSelect";
            this.langRes1.Namespace = "";
            this.langRes1.Parent = this;
            // 
            // absolutePanelC1
            // 
            this.absolutePanelC1.CanvasColor = System.Drawing.SystemColors.Control;
            this.absolutePanelC1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.absolutePanelC1.Controls.Add(this.cmbInstances);
            this.absolutePanelC1.Controls.Add(this.lblSelectServer);
            this.absolutePanelC1.Controls.Add(this.btnOK);
            this.absolutePanelC1.DisabledBackColor = System.Drawing.Color.Empty;
            this.absolutePanelC1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.absolutePanelC1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.absolutePanelC1.Location = new System.Drawing.Point(5, 27);
            this.langRes1.SetLRSable(this.absolutePanelC1, AlleVia.Common.LRSOption.Yes);
            this.absolutePanelC1.Name = "absolutePanelC1";
            this.absolutePanelC1.Size = new System.Drawing.Size(440, 88);
            this.absolutePanelC1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.absolutePanelC1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.absolutePanelC1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.absolutePanelC1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.absolutePanelC1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.absolutePanelC1.Style.GradientAngle = 90;
            this.absolutePanelC1.TabIndex = 0;
            this.absolutePanelC1.Text = "absolutePanelC1";
            // 
            // frmLocalDBSelect
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(450, 120);
            this.Controls.Add(this.absolutePanelC1);
            this.Controls.Add(this.ribbonMainC1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.FormType = AlleVia.Common.UserInterfaces.Controls.FormC.eFormType.ToolFormResizable;
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Yes);
            this.LRSable = AlleVia.Common.LRSOption.Yes;
            this.MinimumSize = new System.Drawing.Size(450, 120);
            this.Name = "frmLocalDBSelect";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Select Server";
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.absolutePanelC1.ResumeLayout(false);
            this.absolutePanelC1.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion

    }
}
