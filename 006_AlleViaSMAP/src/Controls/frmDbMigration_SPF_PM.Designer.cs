namespace AlleVia.SMAP.Controls
{
    partial class frmDbMigration_SPF_PM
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.btnStartMigration = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.lblSourceDb = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblTargetDb = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblSourceDbValue = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblTargetDbValue = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblServerName = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblServerNameValue = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.tblMain = new AlleVia.Common.UserInterfaces.Controls.TablePanelC();
            this.pbMigration = new AlleVia.Common.UserInterfaces.Controls.ProgressBarC();
            this.lblDBMigration = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.flpButtons = new System.Windows.Forms.FlowLayoutPanel();
            this.btnCancel = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.ribbonMainC1 = new AlleVia.Common.UserInterfaces.Controls.RibbonMainC();
            this.ribbonTabItem1 = new DevComponents.DotNetBar.RibbonTabItem();
            this.ribbonTabItem2 = new DevComponents.DotNetBar.RibbonTabItem();
            this.langRes1 = new AlleVia.Common.LangRes(this.components);
            this.tblMain.SuspendLayout();
            this.flpButtons.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.SuspendLayout();
            this.langRes1.SetLRSable(this.vlValidator, AlleVia.Common.LRSOption.locked);
            // 
            // btnStartMigration
            // 
            this.btnStartMigration.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnStartMigration.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.btnStartMigration.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnStartMigration.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnStartMigration.Location = new System.Drawing.Point(235, 3);
            this.langRes1.SetLRSable(this.btnStartMigration, AlleVia.Common.LRSOption.locked);
            this.btnStartMigration.Name = "btnStartMigration";
            this.btnStartMigration.Size = new System.Drawing.Size(75, 20);
            this.btnStartMigration.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.btnStartMigration.TabIndex = 0;
            this.btnStartMigration.Text = "Start";
            this.btnStartMigration.Click += new System.EventHandler(this.btnStartMigration_Click);
            // 
            // lblSourceDb
            // 
            this.lblSourceDb.AutoSize = false;
            this.lblSourceDb.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblSourceDb.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblSourceDb.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblSourceDb.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSourceDb.Location = new System.Drawing.Point(3, 103);
            this.langRes1.SetLRSable(this.lblSourceDb, AlleVia.Common.LRSOption.locked);
            this.lblSourceDb.Name = "lblSourceDb";
            this.lblSourceDb.Size = new System.Drawing.Size(134, 32);
            this.lblSourceDb.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.lblSourceDb.TabIndex = 4;
            this.lblSourceDb.Text = "Source DB:";
            // 
            // lblTargetDb
            // 
            this.lblTargetDb.AutoSize = false;
            this.lblTargetDb.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblTargetDb.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblTargetDb.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblTargetDb.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTargetDb.Location = new System.Drawing.Point(3, 141);
            this.langRes1.SetLRSable(this.lblTargetDb, AlleVia.Common.LRSOption.locked);
            this.lblTargetDb.Name = "lblTargetDb";
            this.lblTargetDb.Size = new System.Drawing.Size(134, 32);
            this.lblTargetDb.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.lblTargetDb.TabIndex = 5;
            this.lblTargetDb.Text = "Target DB:";
            // 
            // lblSourceDbValue
            // 
            this.lblSourceDbValue.AutoSize = false;
            this.lblSourceDbValue.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblSourceDbValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tblMain.SetColumnSpan(this.lblSourceDbValue, 2);
            this.lblSourceDbValue.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblSourceDbValue.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSourceDbValue.Location = new System.Drawing.Point(143, 103);
            this.langRes1.SetLRSable(this.lblSourceDbValue, AlleVia.Common.LRSOption.editable);
            this.lblSourceDbValue.Name = "lblSourceDbValue";
            this.lblSourceDbValue.Size = new System.Drawing.Size(254, 32);
            this.lblSourceDbValue.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.lblSourceDbValue.TabIndex = 6;
            this.lblSourceDbValue.Text = "source DB value";
            // 
            // lblTargetDbValue
            // 
            this.lblTargetDbValue.AutoSize = false;
            this.lblTargetDbValue.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblTargetDbValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tblMain.SetColumnSpan(this.lblTargetDbValue, 2);
            this.lblTargetDbValue.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblTargetDbValue.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTargetDbValue.Location = new System.Drawing.Point(143, 141);
            this.langRes1.SetLRSable(this.lblTargetDbValue, AlleVia.Common.LRSOption.editable);
            this.lblTargetDbValue.Name = "lblTargetDbValue";
            this.lblTargetDbValue.Size = new System.Drawing.Size(254, 32);
            this.lblTargetDbValue.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.lblTargetDbValue.TabIndex = 7;
            this.lblTargetDbValue.Text = "target DB value";
            // 
            // lblServerName
            // 
            this.lblServerName.AutoSize = false;
            this.lblServerName.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblServerName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblServerName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblServerName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblServerName.Location = new System.Drawing.Point(3, 65);
            this.langRes1.SetLRSable(this.lblServerName, AlleVia.Common.LRSOption.locked);
            this.lblServerName.Name = "lblServerName";
            this.lblServerName.Size = new System.Drawing.Size(134, 32);
            this.lblServerName.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.lblServerName.TabIndex = 8;
            this.lblServerName.Text = "Server:";
            // 
            // lblServerNameValue
            // 
            this.lblServerNameValue.AutoSize = false;
            this.lblServerNameValue.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblServerNameValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tblMain.SetColumnSpan(this.lblServerNameValue, 2);
            this.lblServerNameValue.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblServerNameValue.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblServerNameValue.Location = new System.Drawing.Point(143, 65);
            this.langRes1.SetLRSable(this.lblServerNameValue, AlleVia.Common.LRSOption.editable);
            this.lblServerNameValue.Name = "lblServerNameValue";
            this.lblServerNameValue.Size = new System.Drawing.Size(254, 32);
            this.lblServerNameValue.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.lblServerNameValue.TabIndex = 9;
            this.lblServerNameValue.Text = "Server value";
            // 
            // tblMain
            // 
            this.tblMain.BackColor = System.Drawing.Color.Transparent;
            this.tblMain.ColumnCount = 3;
            this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35F));
            this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35F));
            this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30F));
            this.tblMain.Controls.Add(this.lblServerName, 0, 1);
            this.tblMain.Controls.Add(this.lblTargetDbValue, 1, 3);
            this.tblMain.Controls.Add(this.lblServerNameValue, 1, 1);
            this.tblMain.Controls.Add(this.lblTargetDb, 0, 3);
            this.tblMain.Controls.Add(this.lblSourceDbValue, 1, 2);
            this.tblMain.Controls.Add(this.lblSourceDb, 0, 2);
            this.tblMain.Controls.Add(this.pbMigration, 0, 6);
            this.tblMain.Controls.Add(this.lblDBMigration, 0, 0);
            this.tblMain.Controls.Add(this.flpButtons, 0, 5);
            this.tblMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblMain.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tblMain.Location = new System.Drawing.Point(5, 27);
            this.langRes1.SetLRSable(this.tblMain, AlleVia.Common.LRSOption.locked);
            this.tblMain.Name = "tblMain";
            this.tblMain.RowCount = 7;
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 34.78261F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 21.73913F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 21.73913F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 21.73913F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tblMain.Size = new System.Drawing.Size(400, 249);
            this.tblMain.TabIndex = 0;
            // 
            // pbMigration
            // 
            this.pbMigration.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            // 
            // 
            // 
            this.pbMigration.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tblMain.SetColumnSpan(this.pbMigration, 3);
            this.pbMigration.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.pbMigration.Location = new System.Drawing.Point(3, 230);
            this.langRes1.SetLRSable(this.pbMigration, AlleVia.Common.LRSOption.editable);
            this.pbMigration.Name = "pbMigration";
            this.pbMigration.Size = new System.Drawing.Size(394, 15);
            this.pbMigration.TabIndex = 12;
            this.pbMigration.Text = "progressBarC1";
            // 
            // lblDBMigration
            // 
            this.lblDBMigration.AutoSize = false;
            this.lblDBMigration.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblDBMigration.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tblMain.SetColumnSpan(this.lblDBMigration, 3);
            this.lblDBMigration.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblDBMigration.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDBMigration.Location = new System.Drawing.Point(3, 3);
            this.langRes1.SetLRSable(this.lblDBMigration, AlleVia.Common.LRSOption.locked);
            this.lblDBMigration.Name = "lblDBMigration";
            this.lblDBMigration.Size = new System.Drawing.Size(394, 56);
            this.lblDBMigration.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.lblDBMigration.TabIndex = 0;
            this.lblDBMigration.Text = "Do you want to start the migration?";
            this.lblDBMigration.WordWrap = true;
            // 
            // flpButtons
            // 
            this.tblMain.SetColumnSpan(this.flpButtons, 3);
            this.flpButtons.Controls.Add(this.btnCancel);
            this.flpButtons.Controls.Add(this.btnStartMigration);
            this.flpButtons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flpButtons.Location = new System.Drawing.Point(3, 199);
            this.langRes1.SetLRSable(this.flpButtons, AlleVia.Common.LRSOption.locked);
            this.flpButtons.Name = "flpButtons";
            this.flpButtons.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.flpButtons.Size = new System.Drawing.Size(394, 24);
            this.flpButtons.TabIndex = 13;
            // 
            // btnCancel
            // 
            this.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnCancel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(316, 3);
            this.langRes1.SetLRSable(this.btnCancel, AlleVia.Common.LRSOption.locked);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 20);
            this.btnCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // ribbonMainC1
            // 
            // 
            // 
            // 
            this.ribbonMainC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            // 
            // 
            // 
            this.ribbonMainC1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribbonMainC1.CanCustomize = false;
            this.ribbonMainC1.CaptionHeight = 26;
            this.ribbonMainC1.CaptionVisible = true;
            this.ribbonMainC1.Dock = System.Windows.Forms.DockStyle.Top;
            this.ribbonMainC1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ribbonMainC1.ForeColor = System.Drawing.Color.Black;
            this.ribbonMainC1.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
            this.ribbonMainC1.Location = new System.Drawing.Point(5, 1);
            this.langRes1.SetLRSable(this.ribbonMainC1, AlleVia.Common.LRSOption.editable);
            this.ribbonMainC1.Name = "ribbonMainC1";
            this.ribbonMainC1.Size = new System.Drawing.Size(400, 26);
            this.ribbonMainC1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            // 
            // 
            // 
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
            // 
            // ribbonTabItem1
            // 
            this.ribbonTabItem1.Checked = true;
            this.langRes1.SetLRSable(this.ribbonTabItem1, AlleVia.Common.LRSOption.locked);
            this.ribbonTabItem1.Name = "ribbonTabItem1";
            this.ribbonTabItem1.Text = "ribbonTabItem1";
            // 
            // ribbonTabItem2
            // 
            this.ribbonTabItem2.Checked = true;
            this.langRes1.SetLRSable(this.ribbonTabItem2, AlleVia.Common.LRSOption.locked);
            this.ribbonTabItem2.Name = "ribbonTabItem2";
            this.ribbonTabItem2.Text = "ribbonTabItem2";
            // 
            // langRes1
            // 
            this.langRes1.ControlClass = "frmDbMigration_SPF_PM";
            this.langRes1.Namespace = "";
            this.langRes1.Parent = this;
            // 
            // frmDbMigration_SPF_PM
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(410, 281);
            this.Controls.Add(this.tblMain);
            this.Controls.Add(this.ribbonMainC1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.FormType = AlleVia.Common.UserInterfaces.Controls.FormC.eFormType.ToolForm;
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.locked);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmDbMigration_SPF_PM";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "DB Migration";
            this.tblMain.ResumeLayout(false);
            this.flpButtons.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private Common.UserInterfaces.Controls.ButtonC btnStartMigration;
        private Common.UserInterfaces.Controls.LabelC lblSourceDb;
        private Common.UserInterfaces.Controls.LabelC lblTargetDb;
        private Common.UserInterfaces.Controls.LabelC lblSourceDbValue;
        private Common.UserInterfaces.Controls.LabelC lblTargetDbValue;
        private Common.UserInterfaces.Controls.LabelC lblServerName;
        private Common.UserInterfaces.Controls.LabelC lblServerNameValue;
        private Common.UserInterfaces.Controls.TablePanelC tblMain;
        private Common.UserInterfaces.Controls.ProgressBarC pbMigration;
        private Common.UserInterfaces.Controls.RibbonMainC ribbonMainC1;
        private DevComponents.DotNetBar.RibbonTabItem ribbonTabItem1;
        private DevComponents.DotNetBar.RibbonTabItem ribbonTabItem2;
        private Common.UserInterfaces.Controls.ButtonC btnCancel;
        private Common.UserInterfaces.Controls.LabelC lblDBMigration;
        private Common.LangRes langRes1;
        private System.Windows.Forms.FlowLayoutPanel flpButtons;
    }
}
