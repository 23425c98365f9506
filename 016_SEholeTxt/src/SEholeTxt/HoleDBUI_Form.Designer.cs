namespace SEholeTxt
{
    partial class HoleDBUI_Form
    {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(HoleDBUI_Form));
            this.lbl_SWXFileMig = new System.Windows.Forms.Label();
            this.textBox_SWXHoledatabaseFile = new System.Windows.Forms.TextBox();
            this.btn_SWXDatabasefile = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.ChkBoxStd_Panel = new System.Windows.Forms.Panel();
            this.chk_Superior = new System.Windows.Forms.CheckBox();
            this.chk_HCOILIN = new System.Windows.Forms.CheckBox();
            this.chK_HCOILMM = new System.Windows.Forms.CheckBox();
            this.chk_HASCOM = new System.Windows.Forms.CheckBox();
            this.checkBox2 = new System.Windows.Forms.CheckBox();
            this.checkBox1 = new System.Windows.Forms.CheckBox();
            this.chk_Progressive = new System.Windows.Forms.CheckBox();
            this.chk_AS = new System.Windows.Forms.CheckBox();
            this.chk_IS = new System.Windows.Forms.CheckBox();
            this.chk_KS = new System.Windows.Forms.CheckBox();
            this.chk_JIS = new System.Windows.Forms.CheckBox();
            this.chk_DIN = new System.Windows.Forms.CheckBox();
            this.chk_BSI = new System.Windows.Forms.CheckBox();
            this.chk_AI = new System.Windows.Forms.CheckBox();
            this.chk_ISO = new System.Windows.Forms.CheckBox();
            this.btn_MigratedSWXDatabasefile = new System.Windows.Forms.Button();
            this.textBox_MigratedSWXDatabaseFile = new System.Windows.Forms.TextBox();
            this.btn_Run = new System.Windows.Forms.Button();
            this.btn_HoleMapping = new System.Windows.Forms.Button();
            this.btn_PopulateDefault = new System.Windows.Forms.Button();
            this.SWOpenFileDialogBox = new System.Windows.Forms.FolderBrowserDialog();
            this.tooltipSWFilePath = new System.Windows.Forms.ToolTip(this.components);
            this.lbl_LocMigFile = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.SWSldedbFilePathDLG = new System.Windows.Forms.OpenFileDialog();
            this.toolTipMigratedSldedbFilePath = new System.Windows.Forms.ToolTip(this.components);
            this.SEOpenFileDialogBox = new System.Windows.Forms.FolderBrowserDialog();
            this.groupBox1.SuspendLayout();
            this.ChkBoxStd_Panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // lbl_SWXFileMig
            // 
            resources.ApplyResources(this.lbl_SWXFileMig, "lbl_SWXFileMig");
            this.lbl_SWXFileMig.Name = "lbl_SWXFileMig";
            this.tooltipSWFilePath.SetToolTip(this.lbl_SWXFileMig, resources.GetString("lbl_SWXFileMig.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.lbl_SWXFileMig, resources.GetString("lbl_SWXFileMig.ToolTip1"));
            // 
            // textBox_SWXHoledatabaseFile
            // 
            resources.ApplyResources(this.textBox_SWXHoledatabaseFile, "textBox_SWXHoledatabaseFile");
            this.textBox_SWXHoledatabaseFile.Name = "textBox_SWXHoledatabaseFile";
            this.textBox_SWXHoledatabaseFile.ReadOnly = true;
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.textBox_SWXHoledatabaseFile, resources.GetString("textBox_SWXHoledatabaseFile.ToolTip"));
            this.tooltipSWFilePath.SetToolTip(this.textBox_SWXHoledatabaseFile, resources.GetString("textBox_SWXHoledatabaseFile.ToolTip1"));
            this.textBox_SWXHoledatabaseFile.TextChanged += new System.EventHandler(this.TextBox1_TextChanged);
            // 
            // btn_SWXDatabasefile
            // 
            resources.ApplyResources(this.btn_SWXDatabasefile, "btn_SWXDatabasefile");
            this.btn_SWXDatabasefile.Name = "btn_SWXDatabasefile";
            this.tooltipSWFilePath.SetToolTip(this.btn_SWXDatabasefile, resources.GetString("btn_SWXDatabasefile.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.btn_SWXDatabasefile, resources.GetString("btn_SWXDatabasefile.ToolTip1"));
            this.btn_SWXDatabasefile.UseVisualStyleBackColor = true;
            this.btn_SWXDatabasefile.Click += new System.EventHandler(this.Btn_SWXDatabasefile_Click);
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.ChkBoxStd_Panel);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            this.tooltipSWFilePath.SetToolTip(this.groupBox1, resources.GetString("groupBox1.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.groupBox1, resources.GetString("groupBox1.ToolTip1"));
            // 
            // ChkBoxStd_Panel
            // 
            resources.ApplyResources(this.ChkBoxStd_Panel, "ChkBoxStd_Panel");
            this.ChkBoxStd_Panel.AllowDrop = true;
            this.ChkBoxStd_Panel.Controls.Add(this.chk_Superior);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_HCOILIN);
            this.ChkBoxStd_Panel.Controls.Add(this.chK_HCOILMM);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_HASCOM);
            this.ChkBoxStd_Panel.Controls.Add(this.checkBox2);
            this.ChkBoxStd_Panel.Controls.Add(this.checkBox1);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_Progressive);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_AS);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_IS);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_KS);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_JIS);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_DIN);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_BSI);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_AI);
            this.ChkBoxStd_Panel.Controls.Add(this.chk_ISO);
            this.ChkBoxStd_Panel.Name = "ChkBoxStd_Panel";
            this.ChkBoxStd_Panel.TabStop = true;
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.ChkBoxStd_Panel, resources.GetString("ChkBoxStd_Panel.ToolTip"));
            this.tooltipSWFilePath.SetToolTip(this.ChkBoxStd_Panel, resources.GetString("ChkBoxStd_Panel.ToolTip1"));
            // 
            // chk_Superior
            // 
            resources.ApplyResources(this.chk_Superior, "chk_Superior");
            this.chk_Superior.Name = "chk_Superior";
            this.tooltipSWFilePath.SetToolTip(this.chk_Superior, resources.GetString("chk_Superior.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_Superior, resources.GetString("chk_Superior.ToolTip1"));
            this.chk_Superior.UseVisualStyleBackColor = true;
            this.chk_Superior.Text = "Superior";
            // 
            // chk_HCOILIN
            // 
            resources.ApplyResources(this.chk_HCOILIN, "chk_HCOILIN");
            this.chk_HCOILIN.Name = "chk_HCOILIN";
            this.tooltipSWFilePath.SetToolTip(this.chk_HCOILIN, resources.GetString("chk_HCOILIN.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_HCOILIN, resources.GetString("chk_HCOILIN.ToolTip1"));
            this.chk_HCOILIN.UseVisualStyleBackColor = true;
            // 
            // chK_HCOILMM
            // 
            resources.ApplyResources(this.chK_HCOILMM, "chK_HCOILMM");
            this.chK_HCOILMM.Name = "chK_HCOILMM";
            this.tooltipSWFilePath.SetToolTip(this.chK_HCOILMM, resources.GetString("chK_HCOILMM.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chK_HCOILMM, resources.GetString("chK_HCOILMM.ToolTip1"));
            this.chK_HCOILMM.UseVisualStyleBackColor = true;
            // 
            // chk_HASCOM
            // 
            resources.ApplyResources(this.chk_HASCOM, "chk_HASCOM");
            this.chk_HASCOM.Name = "chk_HASCOM";
            this.tooltipSWFilePath.SetToolTip(this.chk_HASCOM, resources.GetString("chk_HASCOM.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_HASCOM, resources.GetString("chk_HASCOM.ToolTip1"));
            this.chk_HASCOM.UseVisualStyleBackColor = true;
            // 
            // checkBox2
            // 
            resources.ApplyResources(this.checkBox2, "checkBox2");
            this.checkBox2.Name = "checkBox2";
            this.tooltipSWFilePath.SetToolTip(this.checkBox2, resources.GetString("checkBox2.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.checkBox2, resources.GetString("checkBox2.ToolTip1"));
            this.checkBox2.UseVisualStyleBackColor = true;
            // 
            // checkBox1
            // 
            resources.ApplyResources(this.checkBox1, "checkBox1");
            this.checkBox1.Name = "checkBox1";
            this.tooltipSWFilePath.SetToolTip(this.checkBox1, resources.GetString("checkBox1.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.checkBox1, resources.GetString("checkBox1.ToolTip1"));
            this.checkBox1.UseVisualStyleBackColor = true;
            // 
            // chk_Progressive
            // 
            resources.ApplyResources(this.chk_Progressive, "chk_Progressive");
            this.chk_Progressive.Name = "chk_Progressive";
            this.tooltipSWFilePath.SetToolTip(this.chk_Progressive, resources.GetString("chk_Progressive.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_Progressive, resources.GetString("chk_Progressive.ToolTip1"));
            this.chk_Progressive.UseVisualStyleBackColor = true;
            this.chk_Progressive.Text = "Progressive";
            // 
            // chk_AS
            // 
            resources.ApplyResources(this.chk_AS, "chk_AS");
            this.chk_AS.Name = "chk_AS";
            this.tooltipSWFilePath.SetToolTip(this.chk_AS, resources.GetString("chk_AS.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_AS, resources.GetString("chk_AS.ToolTip1"));
            this.chk_AS.UseVisualStyleBackColor = true;
            // 
            // chk_IS
            // 
            resources.ApplyResources(this.chk_IS, "chk_IS");
            this.chk_IS.Name = "chk_IS";
            this.tooltipSWFilePath.SetToolTip(this.chk_IS, resources.GetString("chk_IS.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_IS, resources.GetString("chk_IS.ToolTip1"));
            this.chk_IS.UseVisualStyleBackColor = true;
            // 
            // chk_KS
            // 
            resources.ApplyResources(this.chk_KS, "chk_KS");
            this.chk_KS.Name = "chk_KS";
            this.tooltipSWFilePath.SetToolTip(this.chk_KS, resources.GetString("chk_KS.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_KS, resources.GetString("chk_KS.ToolTip1"));
            this.chk_KS.UseVisualStyleBackColor = true;
            // 
            // chk_JIS
            // 
            resources.ApplyResources(this.chk_JIS, "chk_JIS");
            this.chk_JIS.Name = "chk_JIS";
            this.tooltipSWFilePath.SetToolTip(this.chk_JIS, resources.GetString("chk_JIS.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_JIS, resources.GetString("chk_JIS.ToolTip1"));
            this.chk_JIS.UseVisualStyleBackColor = true;
            // 
            // chk_DIN
            // 
            resources.ApplyResources(this.chk_DIN, "chk_DIN");
            this.chk_DIN.Name = "chk_DIN";
            this.tooltipSWFilePath.SetToolTip(this.chk_DIN, resources.GetString("chk_DIN.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_DIN, resources.GetString("chk_DIN.ToolTip1"));
            this.chk_DIN.UseVisualStyleBackColor = true;
            // 
            // chk_BSI
            // 
            resources.ApplyResources(this.chk_BSI, "chk_BSI");
            this.chk_BSI.Name = "chk_BSI";
            this.tooltipSWFilePath.SetToolTip(this.chk_BSI, resources.GetString("chk_BSI.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_BSI, resources.GetString("chk_BSI.ToolTip1"));
            this.chk_BSI.UseVisualStyleBackColor = true;
            // 
            // chk_AI
            // 
            resources.ApplyResources(this.chk_AI, "chk_AI");
            this.chk_AI.Name = "chk_AI";
            this.tooltipSWFilePath.SetToolTip(this.chk_AI, resources.GetString("chk_AI.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_AI, resources.GetString("chk_AI.ToolTip1"));
            this.chk_AI.UseVisualStyleBackColor = true;
            // 
            // chk_ISO
            // 
            resources.ApplyResources(this.chk_ISO, "chk_ISO");
            this.chk_ISO.Name = "chk_ISO";
            this.tooltipSWFilePath.SetToolTip(this.chk_ISO, resources.GetString("chk_ISO.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.chk_ISO, resources.GetString("chk_ISO.ToolTip1"));
            this.chk_ISO.UseVisualStyleBackColor = true;
            // 
            // btn_MigratedSWXDatabasefile
            // 
            resources.ApplyResources(this.btn_MigratedSWXDatabasefile, "btn_MigratedSWXDatabasefile");
            this.btn_MigratedSWXDatabasefile.Name = "btn_MigratedSWXDatabasefile";
            this.tooltipSWFilePath.SetToolTip(this.btn_MigratedSWXDatabasefile, resources.GetString("btn_MigratedSWXDatabasefile.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.btn_MigratedSWXDatabasefile, resources.GetString("btn_MigratedSWXDatabasefile.ToolTip1"));
            this.btn_MigratedSWXDatabasefile.UseVisualStyleBackColor = true;
            this.btn_MigratedSWXDatabasefile.Click += new System.EventHandler(this.Btn_MigratedSWXDatabasefile_Click);
            // 
            // textBox_MigratedSWXDatabaseFile
            // 
            resources.ApplyResources(this.textBox_MigratedSWXDatabaseFile, "textBox_MigratedSWXDatabaseFile");
            this.textBox_MigratedSWXDatabaseFile.Name = "textBox_MigratedSWXDatabaseFile";
            this.textBox_MigratedSWXDatabaseFile.ReadOnly = true;
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.textBox_MigratedSWXDatabaseFile, resources.GetString("textBox_MigratedSWXDatabaseFile.ToolTip"));
            this.tooltipSWFilePath.SetToolTip(this.textBox_MigratedSWXDatabaseFile, resources.GetString("textBox_MigratedSWXDatabaseFile.ToolTip1"));
            // 
            // btn_Run
            // 
            resources.ApplyResources(this.btn_Run, "btn_Run");
            this.btn_Run.Name = "btn_Run";
            this.tooltipSWFilePath.SetToolTip(this.btn_Run, resources.GetString("btn_Run.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.btn_Run, resources.GetString("btn_Run.ToolTip1"));
            this.btn_Run.UseVisualStyleBackColor = true;
            this.btn_Run.Click += new System.EventHandler(this.Btn_Run_Click);
            // 
            // btn_HoleMapping
            // 
            resources.ApplyResources(this.btn_HoleMapping, "btn_HoleMapping");
            this.btn_HoleMapping.Name = "btn_HoleMapping";
            this.tooltipSWFilePath.SetToolTip(this.btn_HoleMapping, resources.GetString("btn_HoleMapping.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.btn_HoleMapping, resources.GetString("btn_HoleMapping.ToolTip1"));
            this.btn_HoleMapping.UseVisualStyleBackColor = true;
            this.btn_HoleMapping.Click += new System.EventHandler(this.Btn_HoleMapping_Click);
            // 
            // btn_PopulateDefault
            // 
            resources.ApplyResources(this.btn_PopulateDefault, "btn_PopulateDefault");
            this.btn_PopulateDefault.Name = "btn_PopulateDefault";
            this.tooltipSWFilePath.SetToolTip(this.btn_PopulateDefault, resources.GetString("btn_PopulateDefault.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.btn_PopulateDefault, resources.GetString("btn_PopulateDefault.ToolTip1"));
            this.btn_PopulateDefault.UseVisualStyleBackColor = true;
            this.btn_PopulateDefault.Click += new System.EventHandler(this.Btn_PopulateDefault_Click);
            // 
            // SWOpenFileDialogBox
            // 
            resources.ApplyResources(this.SWOpenFileDialogBox, "SWOpenFileDialogBox");
            // 
            // lbl_LocMigFile
            // 
            resources.ApplyResources(this.lbl_LocMigFile, "lbl_LocMigFile");
            this.lbl_LocMigFile.Name = "lbl_LocMigFile";
            this.tooltipSWFilePath.SetToolTip(this.lbl_LocMigFile, resources.GetString("lbl_LocMigFile.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.lbl_LocMigFile, resources.GetString("lbl_LocMigFile.ToolTip1"));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.tooltipSWFilePath.SetToolTip(this.label2, resources.GetString("label2.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this.label2, resources.GetString("label2.ToolTip1"));
            // 
            // SWSldedbFilePathDLG
            // 
            resources.ApplyResources(this.SWSldedbFilePathDLG, "SWSldedbFilePathDLG");
            // 
            // SEOpenFileDialogBox
            // 
            resources.ApplyResources(this.SEOpenFileDialogBox, "SEOpenFileDialogBox");
            // 
            // HoleDBUI_Form
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lbl_LocMigFile);
            this.Controls.Add(this.btn_PopulateDefault);
            this.Controls.Add(this.btn_HoleMapping);
            this.Controls.Add(this.btn_Run);
            this.Controls.Add(this.btn_MigratedSWXDatabasefile);
            this.Controls.Add(this.textBox_MigratedSWXDatabaseFile);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btn_SWXDatabasefile);
            this.Controls.Add(this.textBox_SWXHoledatabaseFile);
            this.Controls.Add(this.lbl_SWXFileMig);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "HoleDBUI_Form";
            this.ShowIcon = false;
            this.tooltipSWFilePath.SetToolTip(this, resources.GetString("$this.ToolTip"));
            this.toolTipMigratedSldedbFilePath.SetToolTip(this, resources.GetString("$this.ToolTip1"));
            this.Load += new System.EventHandler(this.HoleDBUI_Form_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.HoleDBUI_KeyDown);
            this.groupBox1.ResumeLayout(false);
            this.ChkBoxStd_Panel.ResumeLayout(false);
            this.ChkBoxStd_Panel.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lbl_SWXFileMig;
        private System.Windows.Forms.TextBox textBox_SWXHoledatabaseFile;
        private System.Windows.Forms.Button btn_SWXDatabasefile;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button btn_MigratedSWXDatabasefile;
        private System.Windows.Forms.TextBox textBox_MigratedSWXDatabaseFile;
        private System.Windows.Forms.Button btn_Run;
        private System.Windows.Forms.Button btn_HoleMapping;
        private System.Windows.Forms.Button btn_PopulateDefault;
        private System.Windows.Forms.FolderBrowserDialog SWOpenFileDialogBox;
        private System.Windows.Forms.ToolTip tooltipSWFilePath;
        private System.Windows.Forms.OpenFileDialog SWSldedbFilePathDLG;
        private System.Windows.Forms.ToolTip toolTipMigratedSldedbFilePath;
        private System.Windows.Forms.FolderBrowserDialog SEOpenFileDialogBox;
        private System.Windows.Forms.Panel ChkBoxStd_Panel;
        private System.Windows.Forms.CheckBox chk_Superior;
        private System.Windows.Forms.CheckBox chk_HCOILIN;
        private System.Windows.Forms.CheckBox chK_HCOILMM;
        private System.Windows.Forms.CheckBox chk_HASCOM;
        private System.Windows.Forms.CheckBox checkBox2;
        private System.Windows.Forms.CheckBox checkBox1;
        private System.Windows.Forms.CheckBox chk_Progressive;
        private System.Windows.Forms.CheckBox chk_AS;
        private System.Windows.Forms.CheckBox chk_IS;
        private System.Windows.Forms.CheckBox chk_KS;
        private System.Windows.Forms.CheckBox chk_JIS;
        private System.Windows.Forms.CheckBox chk_DIN;
        private System.Windows.Forms.CheckBox chk_BSI;
        private System.Windows.Forms.CheckBox chk_AI;
        private System.Windows.Forms.CheckBox chk_ISO;
        private System.Windows.Forms.Label lbl_LocMigFile;
        private System.Windows.Forms.Label label2;
    }
}
