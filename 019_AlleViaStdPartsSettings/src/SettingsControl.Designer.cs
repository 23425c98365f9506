using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace AlleVia.StdParts.Settings
{
    partial class SettingsControl : global::AlleVia.Common.UserInterfaces.Controls.ControlC
    {
        #region Designer Methods
        //        ' Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //        ' Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        //        ' NOTE: The following procedure is required by the Windows Form Designer
        //        ' It can be modified using the Windows Form Designer.  
        //        ' Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingsControl));
            DevComponents.DotNetBar.SuperGrid.Style.Padding padding = new DevComponents.DotNetBar.SuperGrid.Style.Padding();
            barSettings = new DevComponents.DotNetBar.Bar();
            lblPlatform = new DevComponents.DotNetBar.LabelItem();
            contPartsStorage = new DevComponents.DotNetBar.ItemContainer();
            rdbFilesystem = new DevComponents.DotNetBar.CheckBoxItem();
            rdbTeamcenter = new DevComponents.DotNetBar.CheckBoxItem();
            btnDefault = new DevComponents.DotNetBar.ButtonItem();
            btnSave = new DevComponents.DotNetBar.ButtonItem();
            tlpMain = new System.Windows.Forms.TableLayoutPanel();
            chkUseASMFolder = new DevComponents.DotNetBar.Controls.CheckBoxX();
            chkCopyToWrkFolder = new DevComponents.DotNetBar.Controls.CheckBoxX();
            txtTCItemType = new DevComponents.DotNetBar.Controls.TextBoxX();
            txtTCRevision = new DevComponents.DotNetBar.Controls.TextBoxX();
            txtTCItemID = new DevComponents.DotNetBar.Controls.TextBoxX();
            lblTCRevision = new DevComponents.DotNetBar.LabelX();
            lblTCItemID = new DevComponents.DotNetBar.LabelX();
            lblTCItemType = new DevComponents.DotNetBar.LabelX();
            chkAddVersionToGenerated = new DevComponents.DotNetBar.Controls.CheckBoxX();
            lblWorkingFolder = new DevComponents.DotNetBar.LabelX();
            btnWorkingFolder = new DevComponents.DotNetBar.ButtonX();
            txtWorkingFolder = new DevComponents.DotNetBar.Controls.TextBoxX();
            lblPartsFolder = new DevComponents.DotNetBar.LabelX();
            txtPartsFolder = new DevComponents.DotNetBar.Controls.TextBoxX();
            lblPartName = new DevComponents.DotNetBar.LabelX();
            lblSettings = new DevComponents.DotNetBar.LabelX();
            lblTeamcenter = new DevComponents.DotNetBar.LabelX();
            lblFilesystem = new DevComponents.DotNetBar.LabelX();
            lblWorkingDB = new DevComponents.DotNetBar.LabelX();
            lblSmapFolder = new DevComponents.DotNetBar.LabelX();
            txtSmapFolder = new DevComponents.DotNetBar.Controls.TextBoxX();
            cmbPartName = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            chkReleaseGenerated = new DevComponents.DotNetBar.Controls.CheckBoxX();
            btnSmapFolder = new DevComponents.DotNetBar.ButtonX();
            btnWorkingDB = new DevComponents.DotNetBar.ButtonX();
            txtWorkingDB = new DevComponents.DotNetBar.Controls.TextBoxX();
            btnPartsFolder = new DevComponents.DotNetBar.ButtonX();
            tlpDB = new System.Windows.Forms.TableLayoutPanel();
            btnBack = new DevComponents.DotNetBar.ButtonX();
            lblSelectDB = new DevComponents.DotNetBar.LabelX();
            rdbLocalDB = new DevComponents.DotNetBar.Controls.CheckBoxX();
            rdbExternalDB = new DevComponents.DotNetBar.Controls.CheckBoxX();
            lblExtDBServer = new DevComponents.DotNetBar.LabelX();
            txtExtDBServer = new DevComponents.DotNetBar.Controls.TextBoxX();
            btnSelectDB = new DevComponents.DotNetBar.ButtonX();
            lnkConnect = new DevComponents.DotNetBar.LabelX();
            grdDatabases = new DevComponents.DotNetBar.SuperGrid.SuperGridControl();
            colNameWithoutPrefix = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            colNameWithPrefix = new DevComponents.DotNetBar.SuperGrid.GridColumn();
            bar1 = new DevComponents.DotNetBar.Bar();
            lblNewDBName = new DevComponents.DotNetBar.LabelItem();
            txtNewDBName = new DevComponents.DotNetBar.TextBoxItem();
            btnNewDB = new DevComponents.DotNetBar.ButtonItem();
            expSplitter = new DevComponents.DotNetBar.ExpandableSplitter();
            imlImages = new System.Windows.Forms.ImageList(components);
            highlighter1 = new DevComponents.DotNetBar.Validator.Highlighter();
            superTooltip1 = new DevComponents.DotNetBar.SuperTooltip();
            helpProvider1 = new System.Windows.Forms.HelpProvider();
            ((System.ComponentModel.ISupportInitialize)langRes1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)barSettings).BeginInit();
            tlpMain.SuspendLayout();
            tlpDB.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)bar1).BeginInit();
            SuspendLayout();
            // 
            // langRes1
            // 
            langRes1.CallInEndInit = true;
            langRes1.ControlClass = "SettingsControl";
            // 
            // barSettings
            // 
            barSettings.Dock = DockStyle.Top;
            barSettings.Font = new System.Drawing.Font("Segoe UI", 9F);
            barSettings.IsMaximized = false;
            barSettings.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            lblPlatform,
            contPartsStorage,
            btnDefault,
            btnSave});
            barSettings.Location = new System.Drawing.Point(0, 0);
            langRes1.SetLRSable(barSettings, Common.LRSOption.AllContext);
            barSettings.Margin = new Padding(2);
            barSettings.Name = "barSettings";
            barSettings.RoundCorners = false;
            barSettings.Size = new System.Drawing.Size(688, 35);
            barSettings.Stretch = true;
            barSettings.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            barSettings.TabIndex = 0;
            barSettings.TabStop = false;
            barSettings.Text = "barSettings";
            // 
            // lblPlatform
            // 
            langRes1.SetLRSable(lblPlatform, Common.LRSOption.AllContext);
            lblPlatform.Name = "lblPlatform";
            lblPlatform.PaddingLeft = 4;
            lblPlatform.Text = "#Parts storage:";
            // 
            // contPartsStorage
            // 
            contPartsStorage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            contPartsStorage.BackgroundStyle.PaddingRight = 4;
            contPartsStorage.BackgroundStyle.PaddingTop = 8;
            contPartsStorage.ItemSpacing = 3;
            langRes1.SetLRSable(contPartsStorage, Common.LRSOption.AllContext);
            contPartsStorage.Name = "contPartsStorage";
            contPartsStorage.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            rdbFilesystem,
            rdbTeamcenter});
            contPartsStorage.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            contPartsStorage.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            // 
            // rdbFilesystem
            // 
            rdbFilesystem.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            rdbFilesystem.Checked = true;
            rdbFilesystem.CheckState = CheckState.Checked;
            langRes1.SetLRSable(rdbFilesystem, Common.LRSOption.AllContext);
            rdbFilesystem.Name = "rdbFilesystem";
            rdbFilesystem.Text = "Filesystem";
            rdbFilesystem.Tooltip = "Set filesystem as parts storage";
            rdbFilesystem.CheckedChanged += rdbFilesystem_CheckedChanged;
            // 
            // rdbTeamcenter
            // 
            rdbTeamcenter.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            langRes1.SetLRSable(rdbTeamcenter, Common.LRSOption.AllContext);
            rdbTeamcenter.Name = "rdbTeamcenter";
            rdbTeamcenter.Text = "Teamcenter";
            rdbTeamcenter.Tooltip = "Teamcenter as parts storage";
            rdbTeamcenter.CheckedChanged += rdbTeamcenter_CheckedChanged;
            // 
            // btnDefault
            // 
            btnDefault.BeginGroup = true;
            btnDefault.Icon = (System.Drawing.Icon)resources.GetObject("btnDefault.Icon");
            langRes1.SetLRSable(btnDefault, Common.LRSOption.AllContext);
            btnDefault.Name = "btnDefault";
            btnDefault.Text = "Default";
            btnDefault.Click += btnDefault_Click;
            // 
            // btnSave
            // 
            btnSave.Icon = (System.Drawing.Icon)resources.GetObject("btnSave.Icon");
            langRes1.SetLRSable(btnSave, Common.LRSOption.AllContext);
            btnSave.Name = "btnSave";
            btnSave.Text = "Save";
            btnSave.Click += btnSave_Click;
            // 
            // tlpMain
            // 
            tlpMain.ColumnCount = 6;
            tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33332F));
            tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 72F));
            tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33334F));
            tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 72F));
            tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33334F));
            tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 155F));
            tlpMain.Controls.Add(chkUseASMFolder, 4, 9);
            tlpMain.Controls.Add(chkCopyToWrkFolder, 2, 9);
            tlpMain.Controls.Add(txtTCItemType, 0, 12);
            tlpMain.Controls.Add(txtTCRevision, 4, 12);
            tlpMain.Controls.Add(txtTCItemID, 2, 12);
            tlpMain.Controls.Add(lblTCRevision, 4, 11);
            tlpMain.Controls.Add(lblTCItemID, 1, 11);
            tlpMain.Controls.Add(lblTCItemType, 0, 11);
            tlpMain.Controls.Add(chkAddVersionToGenerated, 0, 15);
            tlpMain.Controls.Add(lblWorkingFolder, 0, 7);
            tlpMain.Controls.Add(btnWorkingFolder, 6, 8);
            tlpMain.Controls.Add(txtWorkingFolder, 0, 8);
            tlpMain.Controls.Add(lblPartsFolder, 0, 4);
            tlpMain.Controls.Add(txtPartsFolder, 0, 5);
            tlpMain.Controls.Add(lblPartName, 0, 14);
            tlpMain.Controls.Add(lblSettings, 0, 13);
            tlpMain.Controls.Add(lblTeamcenter, 0, 10);
            tlpMain.Controls.Add(lblFilesystem, 0, 6);
            tlpMain.Controls.Add(lblWorkingDB, 0, 2);
            tlpMain.Controls.Add(lblSmapFolder, 0, 0);
            tlpMain.Controls.Add(txtSmapFolder, 0, 1);
            tlpMain.Controls.Add(cmbPartName, 2, 14);
            tlpMain.Controls.Add(chkReleaseGenerated, 0, 9);
            tlpMain.Controls.Add(btnSmapFolder, 6, 1);
            tlpMain.Controls.Add(btnWorkingDB, 6, 3);
            tlpMain.Controls.Add(txtWorkingDB, 0, 3);
            tlpMain.Controls.Add(btnPartsFolder, 6, 5);
            tlpMain.Dock = DockStyle.Fill;
            tlpMain.Location = new System.Drawing.Point(0, 35);
            langRes1.SetLRSable(tlpMain, Common.LRSOption.AllContext);
            tlpMain.Margin = new Padding(2);
            tlpMain.Name = "tlpMain";
            tlpMain.Padding = new Padding(9, 10, 9, 10);
            tlpMain.RowCount = 17;
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 28F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 28F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 28F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 24F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 38F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 28F));
            tlpMain.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tlpMain.Size = new System.Drawing.Size(448, 445);
            tlpMain.TabIndex = 0;
            // 
            // chkUseASMFolder
            // 
            chkUseASMFolder.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            chkUseASMFolder.Checked = true;
            chkUseASMFolder.CheckState = CheckState.Indeterminate;
            chkUseASMFolder.CheckValue = null;
            tlpMain.SetColumnSpan(chkUseASMFolder, 2);
            chkUseASMFolder.Dock = DockStyle.Fill;
            chkUseASMFolder.Location = new System.Drawing.Point(244, 244);
            langRes1.SetLRSable(chkUseASMFolder, Common.LRSOption.AllContext);
            chkUseASMFolder.Margin = new Padding(5, 4, 2, 0);
            chkUseASMFolder.Name = "chkUseASMFolder";
            chkUseASMFolder.Size = new System.Drawing.Size(193, 19);
            chkUseASMFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            chkUseASMFolder.TabIndex = 15;
            chkUseASMFolder.Text = "#Use assembly folder as working one";
            chkUseASMFolder.ThreeState = true;
            // 
            // chkCopyToWrkFolder
            // 
            chkCopyToWrkFolder.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            chkCopyToWrkFolder.Checked = true;
            chkCopyToWrkFolder.CheckState = CheckState.Indeterminate;
            chkCopyToWrkFolder.CheckValue = null;
            tlpMain.SetColumnSpan(chkCopyToWrkFolder, 2);
            chkCopyToWrkFolder.Dock = DockStyle.Fill;
            chkCopyToWrkFolder.Location = new System.Drawing.Point(129, 244);
            langRes1.SetLRSable(chkCopyToWrkFolder, Common.LRSOption.AllContext);
            chkCopyToWrkFolder.Margin = new Padding(5, 4, 2, 0);
            chkCopyToWrkFolder.Name = "chkCopyToWrkFolder";
            chkCopyToWrkFolder.Size = new System.Drawing.Size(108, 19);
            chkCopyToWrkFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            chkCopyToWrkFolder.TabIndex = 14;
            chkCopyToWrkFolder.Text = "#Copy to working folder";
            chkCopyToWrkFolder.ThreeState = true;
            // 
            // txtTCItemType
            // 
            txtTCItemType.BackColor = System.Drawing.Color.White;
            // 
            // 
            // 
            txtTCItemType.Border.Class = "TextBoxBorder";
            txtTCItemType.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(txtTCItemType, 2);
            txtTCItemType.DisabledBackColor = System.Drawing.Color.White;
            txtTCItemType.Dock = DockStyle.Fill;
            txtTCItemType.ForeColor = System.Drawing.Color.Black;
            txtTCItemType.Location = new System.Drawing.Point(14, 327);
            langRes1.SetLRSable(txtTCItemType, Common.LRSOption.NameOnly);
            txtTCItemType.Margin = new Padding(5, 2, 5, 2);
            txtTCItemType.Name = "txtTCItemType";
            txtTCItemType.PreventEnterBeep = true;
            txtTCItemType.Size = new System.Drawing.Size(105, 21);
            txtTCItemType.TabIndex = 20;
            // 
            // txtTCRevision
            // 
            txtTCRevision.BackColor = System.Drawing.Color.White;
            // 
            // 
            // 
            txtTCRevision.Border.Class = "TextBoxBorder";
            txtTCRevision.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(txtTCRevision, 2);
            txtTCRevision.DisabledBackColor = System.Drawing.Color.White;
            txtTCRevision.Dock = DockStyle.Fill;
            txtTCRevision.ForeColor = System.Drawing.Color.Black;
            txtTCRevision.Location = new System.Drawing.Point(244, 327);
            langRes1.SetLRSable(txtTCRevision, Common.LRSOption.NameOnly);
            txtTCRevision.Margin = new Padding(5, 2, 5, 2);
            txtTCRevision.Name = "txtTCRevision";
            txtTCRevision.PreventEnterBeep = true;
            txtTCRevision.Size = new System.Drawing.Size(190, 21);
            txtTCRevision.TabIndex = 22;
            // 
            // txtTCItemID
            // 
            txtTCItemID.BackColor = System.Drawing.Color.White;
            // 
            // 
            // 
            txtTCItemID.Border.Class = "TextBoxBorder";
            txtTCItemID.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(txtTCItemID, 2);
            txtTCItemID.DisabledBackColor = System.Drawing.Color.White;
            txtTCItemID.Dock = DockStyle.Fill;
            txtTCItemID.ForeColor = System.Drawing.Color.Black;
            txtTCItemID.Location = new System.Drawing.Point(129, 327);
            langRes1.SetLRSable(txtTCItemID, Common.LRSOption.NameOnly);
            txtTCItemID.Margin = new Padding(5, 2, 5, 2);
            txtTCItemID.Name = "txtTCItemID";
            txtTCItemID.PreventEnterBeep = true;
            txtTCItemID.Size = new System.Drawing.Size(105, 21);
            txtTCItemID.TabIndex = 21;
            // 
            // lblTCRevision
            // 
            lblTCRevision.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblTCRevision, 2);
            lblTCRevision.Dock = DockStyle.Fill;
            lblTCRevision.Location = new System.Drawing.Point(247, 295);
            langRes1.SetLRSable(lblTCRevision, Common.LRSOption.AllContext);
            lblTCRevision.Margin = new Padding(8, 2, 5, 2);
            lblTCRevision.Name = "lblTCRevision";
            lblTCRevision.Size = new System.Drawing.Size(187, 28);
            lblTCRevision.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblTCRevision.TabIndex = 19;
            lblTCRevision.Text = "#Revision pattern (optional):";
            lblTCRevision.WordWrap = true;
            // 
            // lblTCItemID
            // 
            lblTCItemID.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblTCItemID, 2);
            lblTCItemID.Dock = DockStyle.Fill;
            lblTCItemID.Location = new System.Drawing.Point(132, 295);
            langRes1.SetLRSable(lblTCItemID, Common.LRSOption.AllContext);
            lblTCItemID.Margin = new Padding(8, 2, 5, 2);
            lblTCItemID.Name = "lblTCItemID";
            lblTCItemID.Size = new System.Drawing.Size(102, 28);
            lblTCItemID.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblTCItemID.TabIndex = 18;
            lblTCItemID.Text = "#Item ID pattern (optional):";
            lblTCItemID.WordWrap = true;
            // 
            // lblTCItemType
            // 
            lblTCItemType.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblTCItemType, 2);
            lblTCItemType.Dock = DockStyle.Fill;
            lblTCItemType.Location = new System.Drawing.Point(17, 295);
            langRes1.SetLRSable(lblTCItemType, Common.LRSOption.AllContext);
            lblTCItemType.Margin = new Padding(8, 2, 5, 2);
            lblTCItemType.Name = "lblTCItemType";
            lblTCItemType.Size = new System.Drawing.Size(102, 28);
            lblTCItemType.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblTCItemType.TabIndex = 17;
            lblTCItemType.Text = "#Item type:";
            lblTCItemType.WordWrap = true;
            // 
            // chkAddVersionToGenerated
            // 
            chkAddVersionToGenerated.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(chkAddVersionToGenerated, 6);
            chkAddVersionToGenerated.Dock = DockStyle.Fill;
            chkAddVersionToGenerated.Location = new System.Drawing.Point(14, 425);
            langRes1.SetLRSable(chkAddVersionToGenerated, Common.LRSOption.AllContext);
            chkAddVersionToGenerated.Margin = new Padding(5, 2, 2, 2);
            chkAddVersionToGenerated.Name = "chkAddVersionToGenerated";
            chkAddVersionToGenerated.Size = new System.Drawing.Size(423, 24);
            chkAddVersionToGenerated.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            chkAddVersionToGenerated.TabIndex = 26;
            chkAddVersionToGenerated.Text = "#Add version to generated filename";
            // 
            // lblWorkingFolder
            // 
            lblWorkingFolder.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblWorkingFolder, 6);
            lblWorkingFolder.Dock = DockStyle.Fill;
            lblWorkingFolder.Location = new System.Drawing.Point(14, 195);
            langRes1.SetLRSable(lblWorkingFolder, Common.LRSOption.AllContext);
            lblWorkingFolder.Margin = new Padding(5, 2, 2, 2);
            lblWorkingFolder.Name = "lblWorkingFolder";
            lblWorkingFolder.PaddingTop = 4;
            lblWorkingFolder.Size = new System.Drawing.Size(423, 20);
            lblWorkingFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblWorkingFolder.TabIndex = 10;
            lblWorkingFolder.Text = "Set working folder location:";
            lblWorkingFolder.WordWrap = true;
            // 
            // btnWorkingFolder
            // 
            btnWorkingFolder.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            btnWorkingFolder.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            btnWorkingFolder.Dock = DockStyle.Fill;
            btnWorkingFolder.Location = new System.Drawing.Point(284, 219);
            langRes1.SetLRSable(btnWorkingFolder, Common.LRSOption.AllContext);
            btnWorkingFolder.Margin = new Padding(2, 2, 2, 0);
            btnWorkingFolder.Name = "btnWorkingFolder";
            btnWorkingFolder.Size = new System.Drawing.Size(153, 21);
            btnWorkingFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            btnWorkingFolder.TabIndex = 12;
            btnWorkingFolder.Text = "#Browse";
            btnWorkingFolder.Click += btnWorkingFolder_Click;
            // 
            // txtWorkingFolder
            // 
            txtWorkingFolder.BackColor = System.Drawing.Color.White;
            // 
            // 
            // 
            txtWorkingFolder.Border.Class = "TextBoxBorder";
            txtWorkingFolder.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(txtWorkingFolder, 5);
            txtWorkingFolder.DisabledBackColor = System.Drawing.Color.White;
            txtWorkingFolder.Dock = DockStyle.Fill;
            txtWorkingFolder.ForeColor = System.Drawing.Color.Black;
            txtWorkingFolder.Location = new System.Drawing.Point(14, 219);
            langRes1.SetLRSable(txtWorkingFolder, Common.LRSOption.NameOnly);
            txtWorkingFolder.Margin = new Padding(5, 2, 8, 2);
            txtWorkingFolder.Name = "txtWorkingFolder";
            txtWorkingFolder.PreventEnterBeep = true;
            txtWorkingFolder.Size = new System.Drawing.Size(260, 21);
            txtWorkingFolder.TabIndex = 11;
            // 
            // lblPartsFolder
            // 
            lblPartsFolder.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblPartsFolder, 6);
            lblPartsFolder.Dock = DockStyle.Fill;
            lblPartsFolder.Location = new System.Drawing.Point(11, 114);
            langRes1.SetLRSable(lblPartsFolder, Common.LRSOption.AllContext);
            lblPartsFolder.Margin = new Padding(2);
            lblPartsFolder.Name = "lblPartsFolder";
            lblPartsFolder.PaddingTop = 6;
            lblPartsFolder.Size = new System.Drawing.Size(426, 24);
            lblPartsFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblPartsFolder.TabIndex = 6;
            lblPartsFolder.Text = "#Set standard parts folder location:";
            lblPartsFolder.WordWrap = true;
            // 
            // txtPartsFolder
            // 
            txtPartsFolder.BackColor = System.Drawing.Color.White;
            // 
            // 
            // 
            txtPartsFolder.Border.Class = "TextBoxBorder";
            txtPartsFolder.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(txtPartsFolder, 5);
            txtPartsFolder.DisabledBackColor = System.Drawing.Color.White;
            txtPartsFolder.Dock = DockStyle.Fill;
            txtPartsFolder.ForeColor = System.Drawing.Color.Black;
            txtPartsFolder.Location = new System.Drawing.Point(14, 142);
            langRes1.SetLRSable(txtPartsFolder, Common.LRSOption.NameOnly);
            txtPartsFolder.Margin = new Padding(5, 2, 8, 2);
            txtPartsFolder.Name = "txtPartsFolder";
            txtPartsFolder.PreventEnterBeep = true;
            txtPartsFolder.Size = new System.Drawing.Size(260, 21);
            txtPartsFolder.TabIndex = 7;
            // 
            // lblPartName
            // 
            lblPartName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblPartName, 2);
            lblPartName.Dock = DockStyle.Fill;
            lblPartName.Location = new System.Drawing.Point(14, 395);
            langRes1.SetLRSable(lblPartName, Common.LRSOption.AllContext);
            lblPartName.Margin = new Padding(5, 2, 5, 2);
            lblPartName.Name = "lblPartName";
            lblPartName.Size = new System.Drawing.Size(105, 26);
            lblPartName.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblPartName.TabIndex = 24;
            lblPartName.Text = "#Write part name in property:";
            lblPartName.WordWrap = true;
            // 
            // lblSettings
            // 
            lblSettings.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblSettings, 6);
            lblSettings.Dock = DockStyle.Fill;
            lblSettings.Location = new System.Drawing.Point(11, 365);
            langRes1.SetLRSable(lblSettings, Common.LRSOption.AllContext);
            lblSettings.Margin = new Padding(2);
            lblSettings.Name = "lblSettings";
            lblSettings.PaddingTop = 6;
            lblSettings.Size = new System.Drawing.Size(426, 26);
            lblSettings.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblSettings.TabIndex = 23;
            lblSettings.Text = "#Set additional settings:";
            lblSettings.WordWrap = true;
            // 
            // lblTeamcenter
            // 
            lblTeamcenter.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblTeamcenter, 6);
            lblTeamcenter.Dock = DockStyle.Fill;
            lblTeamcenter.Location = new System.Drawing.Point(11, 265);
            langRes1.SetLRSable(lblTeamcenter, Common.LRSOption.AllContext);
            lblTeamcenter.Margin = new Padding(2);
            lblTeamcenter.Name = "lblTeamcenter";
            lblTeamcenter.PaddingTop = 8;
            lblTeamcenter.Size = new System.Drawing.Size(426, 26);
            lblTeamcenter.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblTeamcenter.TabIndex = 16;
            lblTeamcenter.Text = "#Teamcenter settings:";
            lblTeamcenter.WordWrap = true;
            // 
            // lblFilesystem
            // 
            lblFilesystem.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblFilesystem, 6);
            lblFilesystem.Dock = DockStyle.Fill;
            lblFilesystem.Location = new System.Drawing.Point(11, 165);
            langRes1.SetLRSable(lblFilesystem, Common.LRSOption.AllContext);
            lblFilesystem.Margin = new Padding(2);
            lblFilesystem.Name = "lblFilesystem";
            lblFilesystem.PaddingTop = 8;
            lblFilesystem.Size = new System.Drawing.Size(426, 26);
            lblFilesystem.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblFilesystem.TabIndex = 9;
            lblFilesystem.Text = "#Filesystem settings:";
            lblFilesystem.WordWrap = true;
            // 
            // lblWorkingDB
            // 
            lblWorkingDB.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblWorkingDB, 6);
            lblWorkingDB.Dock = DockStyle.Fill;
            lblWorkingDB.Location = new System.Drawing.Point(11, 63);
            langRes1.SetLRSable(lblWorkingDB, Common.LRSOption.AllContext);
            lblWorkingDB.Margin = new Padding(2);
            lblWorkingDB.Name = "lblWorkingDB";
            lblWorkingDB.PaddingTop = 6;
            lblWorkingDB.Size = new System.Drawing.Size(426, 24);
            lblWorkingDB.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblWorkingDB.TabIndex = 3;
            lblWorkingDB.Text = "#Set working database:";
            lblWorkingDB.WordWrap = true;
            // 
            // lblSmapFolder
            // 
            lblSmapFolder.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(lblSmapFolder, 6);
            lblSmapFolder.Dock = DockStyle.Fill;
            lblSmapFolder.Location = new System.Drawing.Point(11, 12);
            langRes1.SetLRSable(lblSmapFolder, Common.LRSOption.AllContext);
            lblSmapFolder.Margin = new Padding(2);
            lblSmapFolder.Name = "lblSmapFolder";
            lblSmapFolder.PaddingTop = 6;
            lblSmapFolder.Size = new System.Drawing.Size(426, 24);
            lblSmapFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblSmapFolder.TabIndex = 0;
            lblSmapFolder.Text = "#Specify the location of the Standard Parts configuration folder:";
            lblSmapFolder.WordWrap = true;
            // 
            // txtSmapFolder
            // 
            txtSmapFolder.BackColor = System.Drawing.Color.White;
            // 
            // 
            // 
            txtSmapFolder.Border.Class = "TextBoxBorder";
            txtSmapFolder.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(txtSmapFolder, 5);
            txtSmapFolder.DisabledBackColor = System.Drawing.Color.White;
            txtSmapFolder.Dock = DockStyle.Fill;
            txtSmapFolder.ForeColor = System.Drawing.Color.Black;
            txtSmapFolder.Location = new System.Drawing.Point(14, 40);
            langRes1.SetLRSable(txtSmapFolder, Common.LRSOption.NameOnly);
            txtSmapFolder.Margin = new Padding(5, 2, 8, 2);
            txtSmapFolder.Name = "txtSmapFolder";
            txtSmapFolder.PreventEnterBeep = true;
            txtSmapFolder.Size = new System.Drawing.Size(260, 21);
            txtSmapFolder.TabIndex = 1;
            txtSmapFolder.TextChanged += txtSmapFolder_TextChanged;
            txtSmapFolder.KeyPress += txtSmapFolder_KeyPress;
            // 
            // cmbPartName
            // 
            tlpMain.SetColumnSpan(cmbPartName, 2);
            cmbPartName.DisplayMember = "Text";
            cmbPartName.Dock = DockStyle.Fill;
            cmbPartName.DrawMode = DrawMode.OwnerDrawFixed;
            cmbPartName.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbPartName.ForeColor = System.Drawing.Color.Black;
            cmbPartName.FormattingEnabled = true;
            cmbPartName.ItemHeight = 16;
            cmbPartName.Location = new System.Drawing.Point(126, 397);
            langRes1.SetLRSable(cmbPartName, Common.LRSOption.NameOnly);
            cmbPartName.Margin = new Padding(2, 4, 2, 2);
            cmbPartName.Name = "cmbPartName";
            cmbPartName.Size = new System.Drawing.Size(111, 22);
            cmbPartName.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            cmbPartName.TabIndex = 25;
            // 
            // chkReleaseGenerated
            // 
            chkReleaseGenerated.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(chkReleaseGenerated, 2);
            chkReleaseGenerated.Dock = DockStyle.Fill;
            chkReleaseGenerated.Location = new System.Drawing.Point(14, 244);
            langRes1.SetLRSable(chkReleaseGenerated, Common.LRSOption.AllContext);
            chkReleaseGenerated.Margin = new Padding(5, 4, 2, 0);
            chkReleaseGenerated.Name = "chkReleaseGenerated";
            chkReleaseGenerated.Size = new System.Drawing.Size(108, 19);
            chkReleaseGenerated.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            chkReleaseGenerated.TabIndex = 13;
            chkReleaseGenerated.Text = "#Release generated parts";
            // 
            // btnSmapFolder
            // 
            btnSmapFolder.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            btnSmapFolder.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            btnSmapFolder.Dock = DockStyle.Fill;
            btnSmapFolder.Location = new System.Drawing.Point(284, 40);
            langRes1.SetLRSable(btnSmapFolder, Common.LRSOption.AllContext);
            btnSmapFolder.Margin = new Padding(2, 2, 2, 0);
            btnSmapFolder.Name = "btnSmapFolder";
            btnSmapFolder.Size = new System.Drawing.Size(153, 21);
            btnSmapFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            btnSmapFolder.TabIndex = 2;
            btnSmapFolder.Text = "#Browse";
            btnSmapFolder.Click += btnSmapFolder_Click;
            // 
            // btnWorkingDB
            // 
            btnWorkingDB.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            btnWorkingDB.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            btnWorkingDB.Dock = DockStyle.Fill;
            btnWorkingDB.Location = new System.Drawing.Point(284, 91);
            langRes1.SetLRSable(btnWorkingDB, Common.LRSOption.AllContext);
            btnWorkingDB.Margin = new Padding(2, 2, 2, 0);
            btnWorkingDB.Name = "btnWorkingDB";
            btnWorkingDB.Size = new System.Drawing.Size(153, 21);
            btnWorkingDB.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            btnWorkingDB.TabIndex = 5;
            btnWorkingDB.Text = "#Browse";
            btnWorkingDB.Click += btnWorkingDB_Click;
            // 
            // txtWorkingDB
            // 
            txtWorkingDB.BackColor = System.Drawing.Color.White;
            // 
            // 
            // 
            txtWorkingDB.Border.Class = "TextBoxBorder";
            txtWorkingDB.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpMain.SetColumnSpan(txtWorkingDB, 5);
            txtWorkingDB.DisabledBackColor = System.Drawing.Color.White;
            txtWorkingDB.Dock = DockStyle.Fill;
            txtWorkingDB.ForeColor = System.Drawing.Color.Black;
            txtWorkingDB.Location = new System.Drawing.Point(14, 91);
            langRes1.SetLRSable(txtWorkingDB, Common.LRSOption.NameOnly);
            txtWorkingDB.Margin = new Padding(5, 2, 8, 2);
            txtWorkingDB.Name = "txtWorkingDB";
            txtWorkingDB.PreventEnterBeep = true;
            txtWorkingDB.ReadOnly = true;
            txtWorkingDB.Size = new System.Drawing.Size(260, 21);
            txtWorkingDB.TabIndex = 4;
            // 
            // btnPartsFolder
            // 
            btnPartsFolder.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            btnPartsFolder.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            btnPartsFolder.Dock = DockStyle.Fill;
            btnPartsFolder.Location = new System.Drawing.Point(284, 142);
            langRes1.SetLRSable(btnPartsFolder, Common.LRSOption.AllContext);
            btnPartsFolder.Margin = new Padding(2, 2, 2, 0);
            btnPartsFolder.Name = "btnPartsFolder";
            btnPartsFolder.Size = new System.Drawing.Size(153, 21);
            btnPartsFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            btnPartsFolder.TabIndex = 8;
            btnPartsFolder.Text = "#Browse";
            btnPartsFolder.Click += btnPartsFolder_Click;
            // 
            // tlpDB
            // 
            tlpDB.ColumnCount = 3;
            tlpDB.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33332F));
            tlpDB.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33334F));
            tlpDB.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.33334F));
            tlpDB.Controls.Add(btnBack, 1, 8);
            tlpDB.Controls.Add(lblSelectDB, 0, 0);
            tlpDB.Controls.Add(rdbLocalDB, 0, 1);
            tlpDB.Controls.Add(rdbExternalDB, 0, 2);
            tlpDB.Controls.Add(lblExtDBServer, 0, 3);
            tlpDB.Controls.Add(txtExtDBServer, 0, 4);
            tlpDB.Controls.Add(btnSelectDB, 2, 8);
            tlpDB.Controls.Add(lnkConnect, 0, 5);
            tlpDB.Controls.Add(grdDatabases, 0, 7);
            tlpDB.Controls.Add(bar1, 0, 6);
            tlpDB.Dock = DockStyle.Right;
            tlpDB.Location = new System.Drawing.Point(448, 35);
            langRes1.SetLRSable(tlpDB, Common.LRSOption.AllContext);
            tlpDB.Margin = new Padding(2);
            tlpDB.Name = "tlpDB";
            tlpDB.Padding = new Padding(9, 10, 9, 10);
            tlpDB.RowCount = 9;
            tlpDB.RowStyles.Add(new RowStyle(SizeType.Absolute, 28F));
            tlpDB.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
            tlpDB.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
            tlpDB.RowStyles.Add(new RowStyle(SizeType.Absolute, 24F));
            tlpDB.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
            tlpDB.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            tlpDB.RowStyles.Add(new RowStyle(SizeType.Absolute, 32F));
            tlpDB.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tlpDB.RowStyles.Add(new RowStyle(SizeType.Absolute, 26F));
            tlpDB.Size = new System.Drawing.Size(240, 445);
            tlpDB.TabIndex = 1;
            tlpDB.TabStop = true;
            // 
            // btnBack
            // 
            btnBack.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            btnBack.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            btnBack.Dock = DockStyle.Fill;
            btnBack.Location = new System.Drawing.Point(84, 411);
            langRes1.SetLRSable(btnBack, Common.LRSOption.AllContext);
            btnBack.Margin = new Padding(2);
            btnBack.Name = "btnBack";
            btnBack.Size = new System.Drawing.Size(70, 22);
            btnBack.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            btnBack.TabIndex = 7;
            btnBack.Text = "#< Back";
            btnBack.Click += btnBack_Click;
            // 
            // lblSelectDB
            // 
            lblSelectDB.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpDB.SetColumnSpan(lblSelectDB, 3);
            lblSelectDB.Dock = DockStyle.Fill;
            lblSelectDB.Location = new System.Drawing.Point(11, 12);
            langRes1.SetLRSable(lblSelectDB, Common.LRSOption.AllContext);
            lblSelectDB.Margin = new Padding(2);
            lblSelectDB.Name = "lblSelectDB";
            lblSelectDB.PaddingTop = 6;
            lblSelectDB.Size = new System.Drawing.Size(218, 24);
            lblSelectDB.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblSelectDB.TabIndex = 0;
            lblSelectDB.Text = "#Select working database:";
            lblSelectDB.WordWrap = true;
            // 
            // rdbLocalDB
            // 
            rdbLocalDB.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            rdbLocalDB.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            tlpDB.SetColumnSpan(rdbLocalDB, 3);
            rdbLocalDB.Dock = DockStyle.Fill;
            rdbLocalDB.Location = new System.Drawing.Point(11, 40);
            langRes1.SetLRSable(rdbLocalDB, Common.LRSOption.AllContext);
            rdbLocalDB.Margin = new Padding(2);
            rdbLocalDB.Name = "rdbLocalDB";
            rdbLocalDB.Size = new System.Drawing.Size(218, 19);
            rdbLocalDB.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            rdbLocalDB.TabIndex = 1;
            rdbLocalDB.Text = "#Local database";
            rdbLocalDB.CheckedChanged += rdbLocalDB_CheckedChanged;
            // 
            // rdbExternalDB
            // 
            rdbExternalDB.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            rdbExternalDB.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            tlpDB.SetColumnSpan(rdbExternalDB, 3);
            rdbExternalDB.Dock = DockStyle.Fill;
            rdbExternalDB.Location = new System.Drawing.Point(11, 63);
            langRes1.SetLRSable(rdbExternalDB, Common.LRSOption.AllContext);
            rdbExternalDB.Margin = new Padding(2);
            rdbExternalDB.Name = "rdbExternalDB";
            rdbExternalDB.Size = new System.Drawing.Size(218, 19);
            rdbExternalDB.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            rdbExternalDB.TabIndex = 2;
            rdbExternalDB.Text = "#External network database";
            rdbExternalDB.CheckedChanged += rdbExternalDB_CheckedChanged;
            // 
            // lblExtDBServer
            // 
            lblExtDBServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpDB.SetColumnSpan(lblExtDBServer, 3);
            lblExtDBServer.Dock = DockStyle.Fill;
            lblExtDBServer.Location = new System.Drawing.Point(11, 86);
            langRes1.SetLRSable(lblExtDBServer, Common.LRSOption.AllContext);
            lblExtDBServer.Margin = new Padding(2);
            lblExtDBServer.Name = "lblExtDBServer";
            lblExtDBServer.PaddingTop = 4;
            lblExtDBServer.Size = new System.Drawing.Size(218, 20);
            lblExtDBServer.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lblExtDBServer.TabIndex = 3;
            lblExtDBServer.Text = "#Server:";
            // 
            // txtExtDBServer
            // 
            txtExtDBServer.BackColor = System.Drawing.Color.White;
            // 
            // 
            // 
            txtExtDBServer.Border.Class = "TextBoxBorder";
            txtExtDBServer.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpDB.SetColumnSpan(txtExtDBServer, 3);
            txtExtDBServer.DisabledBackColor = System.Drawing.Color.White;
            txtExtDBServer.Dock = DockStyle.Fill;
            txtExtDBServer.ForeColor = System.Drawing.Color.Black;
            txtExtDBServer.Location = new System.Drawing.Point(11, 110);
            langRes1.SetLRSable(txtExtDBServer, Common.LRSOption.NameOnly);
            txtExtDBServer.Margin = new Padding(2);
            txtExtDBServer.Name = "txtExtDBServer";
            txtExtDBServer.PreventEnterBeep = true;
            txtExtDBServer.Size = new System.Drawing.Size(218, 21);
            txtExtDBServer.TabIndex = 4;
            txtExtDBServer.EnabledChanged += txtExtDBServer_EnabledChanged;
            txtExtDBServer.KeyPress += txtExtDBServer_KeyPress;
            // 
            // btnSelectDB
            // 
            btnSelectDB.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            btnSelectDB.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            btnSelectDB.Dock = DockStyle.Fill;
            btnSelectDB.Location = new System.Drawing.Point(158, 411);
            langRes1.SetLRSable(btnSelectDB, Common.LRSOption.AllContext);
            btnSelectDB.Margin = new Padding(2);
            btnSelectDB.Name = "btnSelectDB";
            btnSelectDB.Size = new System.Drawing.Size(71, 22);
            btnSelectDB.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            btnSelectDB.TabIndex = 8;
            btnSelectDB.Text = "#Select";
            btnSelectDB.Click += btnSelectDB_Click;
            // 
            // lnkConnect
            // 
            lnkConnect.AutoSize = true;
            lnkConnect.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            tlpDB.SetColumnSpan(lnkConnect, 3);
            lnkConnect.Cursor = Cursors.Hand;
            lnkConnect.Dock = DockStyle.Right;
            lnkConnect.FocusCuesEnabled = true;
            lnkConnect.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            lnkConnect.ForeColor = System.Drawing.SystemColors.Highlight;
            lnkConnect.Location = new System.Drawing.Point(117, 133);
            langRes1.SetLRSable(lnkConnect, Common.LRSOption.AllContext);
            lnkConnect.Margin = new Padding(2);
            lnkConnect.Name = "lnkConnect";
            lnkConnect.PaddingRight = 10;
            lnkConnect.Size = new System.Drawing.Size(112, 14);
            lnkConnect.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            lnkConnect.TabIndex = 5;
            lnkConnect.Text = "#Connect to external";
            lnkConnect.TextLineAlignment = System.Drawing.StringAlignment.Near;
            lnkConnect.Click += lnkConnect_Click;
            // 
            // grdDatabases
            // 
            grdDatabases.BackColor = System.Drawing.Color.FromArgb(255, 255, 255);
            tlpDB.SetColumnSpan(grdDatabases, 3);
            grdDatabases.Dock = DockStyle.Fill;
            grdDatabases.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed;
            grdDatabases.ForeColor = System.Drawing.Color.Black;
            grdDatabases.LicenseKey = "LICENSE-KEY-PLACEHOLDER";
            grdDatabases.Location = new System.Drawing.Point(12, 183);
            langRes1.SetLRSable(grdDatabases, Common.LRSOption.No);
            grdDatabases.Margin = new Padding(3, 0, 3, 3);
            grdDatabases.Name = "grdDatabases";
            // 
            // 
            // 
            grdDatabases.PrimaryGrid.AutoGenerateColumns = false;
            grdDatabases.PrimaryGrid.Columns.Add(colNameWithoutPrefix);
            grdDatabases.PrimaryGrid.Columns.Add(colNameWithPrefix);
            grdDatabases.PrimaryGrid.ColumnHeader.Visible = false;
            grdDatabases.PrimaryGrid.EnterKeySelectsNextRow = false;
            grdDatabases.PrimaryGrid.GridLines = DevComponents.DotNetBar.SuperGrid.GridLines.None;
            grdDatabases.PrimaryGrid.InitialSelection = DevComponents.DotNetBar.SuperGrid.RelativeSelection.Next;
            grdDatabases.PrimaryGrid.MultiSelect = false;
            grdDatabases.PrimaryGrid.RowWhitespaceClickBehavior = DevComponents.DotNetBar.SuperGrid.RowWhitespaceClickBehavior.SingleSelect;
            grdDatabases.PrimaryGrid.SelectionGranularity = DevComponents.DotNetBar.SuperGrid.SelectionGranularity.Row;
            grdDatabases.PrimaryGrid.ShowColumnHeader = false;
            grdDatabases.PrimaryGrid.ShowRowHeaders = false;
            grdDatabases.PrimaryGrid.UseAlternateRowStyle = true;
            grdDatabases.Size = new System.Drawing.Size(216, 223);
            grdDatabases.TabIndex = 6;
            grdDatabases.TabSelection = DevComponents.DotNetBar.SuperGrid.TabSelection.Control;
            grdDatabases.Text = "superGridControl1";
            // 
            // colNameWithoutPrefix
            // 
            colNameWithoutPrefix.AllowEdit = false;
            colNameWithoutPrefix.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
            padding.Bottom = 3;
            padding.Left = 3;
            padding.Right = 3;
            padding.Top = 3;
            colNameWithoutPrefix.CellStyles.Default.Padding = padding;
            colNameWithoutPrefix.DataPropertyName = ColDBNameWithoutPrefix;
            langRes1.SetLRSable(colNameWithoutPrefix, Common.LRSOption.AllContext);
            colNameWithoutPrefix.Name = ColDBNameWithoutPrefix;
            // 
            // colNameWithPrefix
            // 
            colNameWithPrefix.DataPropertyName = ColDBNameWithPrefix;
            langRes1.SetLRSable(colNameWithPrefix, Common.LRSOption.AllContext);
            colNameWithPrefix.Name = "NameWithPrefix";
            colNameWithPrefix.Visible = false;
            // 
            // bar1
            // 
            bar1.AntiAlias = true;
            tlpDB.SetColumnSpan(bar1, 3);
            bar1.Dock = DockStyle.Fill;
            bar1.DockSide = DevComponents.DotNetBar.eDockSide.Document;
            bar1.Font = new System.Drawing.Font("Segoe UI", 9F);
            bar1.IsMaximized = false;
            bar1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            lblNewDBName,
            txtNewDBName,
            btnNewDB});
            bar1.Location = new System.Drawing.Point(12, 154);
            langRes1.SetLRSable(bar1, Common.LRSOption.AllContext);
            bar1.Margin = new Padding(3, 3, 3, 0);
            bar1.Name = "bar1";
            bar1.PaddingBottom = 0;
            bar1.PaddingLeft = 0;
            bar1.PaddingRight = 0;
            bar1.PaddingTop = 4;
            bar1.RoundCorners = false;
            bar1.Size = new System.Drawing.Size(216, 29);
            bar1.Stretch = true;
            bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            bar1.TabIndex = 21;
            bar1.TabStop = false;
            bar1.Text = "bar1";
            // 
            // lblNewDBName
            // 
            langRes1.SetLRSable(lblNewDBName, Common.LRSOption.AllContext);
            lblNewDBName.Name = "lblNewDBName";
            lblNewDBName.PaddingLeft = 4;
            lblNewDBName.Text = "#Name:";
            // 
            // txtNewDBName
            // 
            langRes1.SetLRSable(txtNewDBName, Common.LRSOption.NameOnly);
            txtNewDBName.Name = "txtNewDBName";
            txtNewDBName.Stretch = true;
            txtNewDBName.WatermarkColor = System.Drawing.SystemColors.GrayText;
            txtNewDBName.TextChanged += txtNewDBName_TextChanged;
            // 
            // btnNewDB
            // 
            btnNewDB.Icon = (System.Drawing.Icon)resources.GetObject("btnNewDB.Icon");
            langRes1.SetLRSable(btnNewDB, Common.LRSOption.No);
            btnNewDB.Name = "btnNewDB";
            btnNewDB.Text = "buttonItem1";
            btnNewDB.Click += btnNewDB_Click;
            // 
            // expSplitter
            // 
            expSplitter.BackColor = System.Drawing.Color.FromArgb(255, 255, 255);
            expSplitter.BackColor2 = System.Drawing.Color.FromArgb(204, 204, 204);
            expSplitter.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            expSplitter.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBackground;
            expSplitter.Dock = DockStyle.Right;
            expSplitter.ExpandableControl = tlpDB;
            expSplitter.ExpandFillColor = System.Drawing.Color.FromArgb(204, 204, 204);
            expSplitter.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            expSplitter.ExpandLineColor = System.Drawing.Color.Black;
            expSplitter.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemTextAccelerator;
            expSplitter.ForeColor = System.Drawing.Color.Black;
            expSplitter.GripDarkColor = System.Drawing.Color.Black;
            expSplitter.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemTextAccelerator;
            expSplitter.GripLightColor = System.Drawing.Color.FromArgb(241, 241, 241);
            expSplitter.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
            expSplitter.HotBackColor = System.Drawing.Color.FromArgb(1, 115, 199);
            expSplitter.HotBackColor2 = System.Drawing.Color.Empty;
            expSplitter.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemHotPressedBackground2;
            expSplitter.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemHotPressedBackground;
            expSplitter.HotExpandFillColor = System.Drawing.Color.FromArgb(204, 204, 204);
            expSplitter.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            expSplitter.HotExpandLineColor = System.Drawing.Color.Black;
            expSplitter.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemTextAccelerator;
            expSplitter.HotGripDarkColor = System.Drawing.Color.FromArgb(204, 204, 204);
            expSplitter.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            expSplitter.HotGripLightColor = System.Drawing.Color.FromArgb(241, 241, 241);
            expSplitter.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2;
            expSplitter.Location = new System.Drawing.Point(444, 35);
            langRes1.SetLRSable(expSplitter, Common.LRSOption.AllContext);
            expSplitter.Margin = new Padding(2);
            expSplitter.Name = "expSplitter";
            expSplitter.Size = new System.Drawing.Size(4, 445);
            expSplitter.Style = DevComponents.DotNetBar.eSplitterStyle.Office2010;
            expSplitter.TabIndex = 2;
            expSplitter.TabStop = false;
            expSplitter.ExpandedChanged += expSplitter_ExpandedChanged;
            // 
            // imlImages
            // 
            imlImages.ImageStream = (System.Windows.Forms.ImageListStreamer)resources.GetObject("imlImages.ImageStream");
            langRes1.SetLRSable(imlImages, Common.LRSOption.AllContext);
            imlImages.TransparentColor = System.Drawing.Color.Transparent;
            imlImages.Images.SetKeyName(0, "#Wizard.ico");
            // 
            // highlighter1
            // 
            highlighter1.ContainerControl = this;
            highlighter1.LicenseKey = "LICENSE-KEY-PLACEHOLDER";
            langRes1.SetLRSable(highlighter1, Common.LRSOption.AllContext);
            // 
            // superTooltip1
            // 
            superTooltip1.DefaultTooltipSettings = new SuperTooltipInfo("", "", "", null, null, eTooltipColor.Lemon);
            superTooltip1.LicenseKey = "LICENSE-KEY-PLACEHOLDER";
            langRes1.SetLRSable(superTooltip1, Common.LRSOption.AllContext);
            // 
            // helpProvider1
            // 
            helpProvider1.HelpNamespace = "";
            langRes1.SetLRSable(helpProvider1, Common.LRSOption.AllContext);
            // 
            // SettingsControl
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            BackColor = System.Drawing.Color.White;
            Controls.Add(expSplitter);
            Controls.Add(tlpMain);
            Controls.Add(tlpDB);
            Controls.Add(barSettings);
            langRes1.SetLRSable(this, Common.LRSOption.AllContext);
            helpProvider1.SetHelpKeyword(this, "");
            helpProvider1.SetHelpNavigator(this, HelpNavigator.Topic);
            Name = "SettingsControl";
            helpProvider1.SetShowHelp(this, true);
            Size = new System.Drawing.Size(688, 480);
            ((System.ComponentModel.ISupportInitialize)langRes1).EndInit();
            ((System.ComponentModel.ISupportInitialize)barSettings).EndInit();
            tlpMain.ResumeLayout(false);
            tlpDB.ResumeLayout(false);
            tlpDB.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)bar1).EndInit();
            ResumeLayout(false);
        }
        #endregion Designer Methods

        #region GUI properties
        private Bar barSettings;
        private TableLayoutPanel tlpMain;

        private LabelItem lblPlatform;
        private ButtonItem btnDefault;
        private ButtonItem btnSave;
        private CheckBoxX chkReleaseGenerated;
        private LabelX lblWorkingFolder;
        private CheckBoxX chkAddVersionToGenerated;
        private TextBoxX txtTCItemType;
        private TextBoxX txtTCRevision;
        private TableLayoutPanel tlpDB;
        private ComboBoxEx cmbPartName;
        private ExpandableSplitter expSplitter;
        public ImageList imlImages;
        private LabelX lblSettings;
        private LabelX lblPartName;
        private TextBoxX txtTCItemID;
        private LabelX lblTCRevision;
        private LabelX lblTCItemID;
        private LabelX lblTCItemType;
        private LabelX lblFilesystem;
        private LabelX lblTeamcenter;
        private ButtonX btnWorkingFolder;
        private TextBoxX txtWorkingFolder;
        private LabelX lblPartsFolder;
        private TextBoxX txtPartsFolder;
        private LabelX lblWorkingDB;
        private LabelX lblSmapFolder;
        private TextBoxX txtSmapFolder;
        private ButtonX btnSmapFolder;
        private ButtonX btnWorkingDB;
        private TextBoxX txtWorkingDB;
        private ButtonX btnPartsFolder;
        private TextBoxX txtExtDBServer;
        private LabelX lblExtDBServer;
        private LabelX lblSelectDB;
        private CheckBoxX rdbLocalDB;
        private CheckBoxX rdbExternalDB;
        private ButtonX btnSelectDB;
        private ButtonX btnBack;
        private LabelX lnkConnect;
        #endregion

        private DevComponents.DotNetBar.Validator.Highlighter highlighter1;
        private SuperTooltip superTooltip1;
        private DevComponents.DotNetBar.SuperGrid.SuperGridControl grdDatabases;
        private DevComponents.DotNetBar.SuperGrid.GridColumn colNameWithoutPrefix;
        private DevComponents.DotNetBar.SuperGrid.GridColumn colNameWithPrefix;
        private CheckBoxX chkUseASMFolder;
        private CheckBoxX chkCopyToWrkFolder;
        private Bar bar1;
        private LabelItem lblNewDBName;
        private TextBoxItem txtNewDBName;
        private ButtonItem btnNewDB;
		private HelpProvider helpProvider1;
        private ItemContainer contPartsStorage;
        private CheckBoxItem rdbFilesystem;
        private CheckBoxItem rdbTeamcenter;
    }
}
