using System;
using Microsoft.VisualBasic;
using DevComponents.DotNetBar.Controls;
using AlleVia.SMAP.Base;
using AlleVia.Common.UserInterfaces.Controls;
namespace AlleVia.SMAP.Controls
{
    [System.ComponentModel.ToolboxItem(true)]
    public class ctrBrowsePath : AlleVia.Common.UserInterfaces.Controls.ControlC
    {
        public event FiredEventHandler Fired;

        public delegate void FiredEventHandler();
        public event BeforeFireEventHandler BeforeFire;

        public delegate void BeforeFireEventHandler(ref bool cancel);
        public event BrowsePathChangedEventHandler BrowsePathChanged;
        public delegate void BrowsePathChangedEventHandler();
        public enum browseStyle
        {
            bpPath = 1,
            bpFileOpen,
            bpFileSave
        }

        private browseStyle pbStyle;
        public string strTitle;

        private string _strStartPath;
        public string strStartPath
        {
            get
            {
                return _strStartPath;
            }

            set
            {
                _strStartPath = value;
            }
        }
        private string _RootDir;
        public string RootDir
        {
            get
            {
                return _RootDir;
            }

            set
            {
                _RootDir = value;
            }
        }

        public bool NotIgnoreStartPath = false;
        internal System.Windows.Forms.Panel pnlMain;
        public bool bOK = false;
        public string filePath = null;
        public AlleVia.Common.UserInterfaces.Controls.TextBoxC txtPath;
        public SmapOpenFileDialog ofdFile;
        public SmapSaveFileDialog sfdFile;
        public SMAP.Base.FileServer.BrowseDialog fBrowseDialog = null;
        public AlleVia.Common.UserInterfaces.Controls.ButtonC btnBrowse;

        public browseStyle BrowseStyle
        {
            get
            {
                return pbStyle;
            }
            set
            {
                pbStyle = value;
            }
        }

        public ctrBrowsePath() : base()
        {
            Load += new EventHandler(ctrBrowsePath_Load);
            Paint += new System.Windows.Forms.PaintEventHandler(ctrBrowsePath_Paint);
            BrowseStyle = browseStyle.bpPath;

            // This call is required by the Component Designer.
            InitializeComponent();

            // Add any initialization after the InitializeComponent() call
            ofdFile = new SmapOpenFileDialog();
            sfdFile = new SmapSaveFileDialog();
            fBrowseDialog = new AlleVia.SMAP.Base.FileServer.BrowseDialog();
            txtPath.Text = "";
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        // Fire event will be fired when you click on browse button
        public virtual void Fire()
        {

            bool cancel = false;
            if (BeforeFire != null)
                BeforeFire(ref cancel);
            if (cancel)
                return;

            string bTempPath;
            string getPath;

            bTempPath = txtPath.Text;
            getPath = "";
            ofdFile.ctrl = this;
            sfdFile.ctrl = this;

            // format
            if (Strings.Len(strTitle) == 0)
                strTitle = "";
            // default start path
            if (NotIgnoreStartPath == false)
            {
                if (Strings.Len(strStartPath) == 0)
                {
                    if (txtPath.Text != "")
                    {
                        if (FileServer.FileExists(txtPath.Text))
                        {
                            ofdFile.FileName = txtPath.Text;
                            sfdFile.FileName = txtPath.Text;
                            strStartPath = txtPath.Text;
                        }
                        else if (FileServer.DirectoryExists(FileServer.GetParentFolderName(txtPath.Text)))
                        {
                            ofdFile.InitialDirectory = FileServer.GetParentFolderName(txtPath.Text);
                            sfdFile.InitialDirectory = FileServer.GetParentFolderName(txtPath.Text);
                            strStartPath = txtPath.Text;
                        }
                        else
                        {
                            strStartPath = txtPath.Text;
                        }
                    }
                    else
                    {
                        strStartPath = txtPath.Text;
                    }
                }
            }
            switch (pbStyle)
            {
                case browseStyle.bpPath:
                    {
                        fBrowseDialog.RootDirectory = _RootDir;
                        fBrowseDialog.FileName = strStartPath;
                        if (fBrowseDialog.ShowDialog(Base.FileServer.BROWSE_STYLE.bsFolderOnly, FindForm()) == System.Windows.Forms.DialogResult.OK)
                        {
                            getPath = fBrowseDialog.FileName;
                        }
                        if (getPath.Length != 0)
                        {
                            bOK = true;
                            txtPath.Text = getPath;
                        }
                        else
                        {
                            bOK = false;
                            txtPath.Text = bTempPath;
                        }

                        break;
                    }

                case browseStyle.bpFileOpen:
                    {
                        if (NotIgnoreStartPath)
                            ofdFile.InitialDirectory = strStartPath;
                        if (ofdFile.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                        {
                            bOK = true;
                        }
                        else
                        {
                            bOK = false;
                        }
                        getPath = ofdFile.FileName;
                        if (bOK)
                        {
                            txtPath.Text = getPath;
                        }
                        else
                        {
                            txtPath.Text = bTempPath;
                        }

                        break;
                    }


                case browseStyle.bpFileSave:
                    {
                        if (NotIgnoreStartPath)
                            sfdFile.InitialDirectory = strStartPath;
                        if (sfdFile.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                        {
                            bOK = true;
                        }
                        else
                        {
                            bOK = false;
                        }
                        getPath = sfdFile.FileName;
                        if (bOK)
                        {
                            txtPath.Text = getPath;
                        }
                        else
                        {
                            txtPath.Text = bTempPath;
                        }

                        break;
                    }

                default:
                    {
                        getPath = strStartPath;
                        FileServer.Browse(FindForm(), ref getPath, strTitle, FileServer.BROWSE_STYLE.bsFolderOnly, "", "", false, "", true);
                        if (getPath.Length != 0)
                        {
                            txtPath.Text = getPath;
                        }
                        else
                        {
                            txtPath.Text = bTempPath;
                        }

                        break;
                    }

            }
            // --------------------------------
            // pass change
            // --------------------------------
            if (Fired != null)
                Fired();
        }

        private void btnBrowse_Click(System.Object sender, System.EventArgs e)
        {
            Fire();
        }

        private void txtPath_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == System.Windows.Forms.Keys.Return)
                {
                    switch (pbStyle)
                    {
                        case browseStyle.bpFileOpen:
                            {
                                if (FileServer.FileExists(txtPath.Text))
                                {
                                    if (Fired != null)
                                        Fired();
                                }

                                break;
                            }

                        case browseStyle.bpFileSave:
                            {
                                if (FileServer.FileExists(txtPath.Text))
                                {
                                    if (Fired != null)
                                        Fired();
                                }

                                break;
                            }

                        case browseStyle.bpPath:
                            {
                                if (FileServer.DirectoryExists(txtPath.Text))
                                {
                                    if (Fired != null)
                                        Fired();
                                }

                                break;
                            }
                    }
                }
            }
            catch (System.Exception)
            {
            }
        }

        private void txtPath_TextChanged(System.Object sender, System.EventArgs e)
        {
            Text = txtPath.Text;
            if (BrowsePathChanged != null)
                BrowsePathChanged();
        }
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.txtPath = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.btnBrowse = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.pnlMain = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            this.langRes1.ControlClass = "ctrBrowsePath";
            // 
            // txtPath
            // 
            this.txtPath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPath.BackColor = System.Drawing.SystemColors.Window;
            this.txtPath.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtPath.DisabledBackColor = System.Drawing.Color.White;
            this.txtPath.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.txtPath.ForeColor = System.Drawing.Color.Black;
            this.txtPath.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.txtPath, AlleVia.Common.LRSOption.Auto);
            this.txtPath.Name = "txtPath";
            this.txtPath.Size = new System.Drawing.Size(353, 15);
            this.txtPath.TabIndex = 0;
            this.txtPath.TextChanged += new System.EventHandler(this.txtPath_TextChanged);
            this.txtPath.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtPath_KeyUp);
            // 
            // btnBrowse
            // 
            this.btnBrowse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnBrowse.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
            this.btnBrowse.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnBrowse.Location = new System.Drawing.Point(353, 0);
            this.langRes1.SetLRSable(this.btnBrowse, AlleVia.Common.LRSOption.Auto);
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Size = new System.Drawing.Size(22, 21);
            this.btnBrowse.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.btnBrowse.TabIndex = 1;
            this.btnBrowse.Text = "...";
            this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.txtPath);
            this.pnlMain.Controls.Add(this.btnBrowse);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.pnlMain, AlleVia.Common.LRSOption.Yes);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(375, 21);
            this.pnlMain.TabIndex = 2;
            this.pnlMain.Text = "AbsolutePanelC1";
            // 
            // ctrBrowsePath
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.pnlMain);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Auto);
            this.Name = "ctrBrowsePath";
            this.Size = new System.Drawing.Size(375, 21);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        //Required by the Component Designer
        private System.ComponentModel.IContainer components;

        public void SaveSet()
        {
            UpdateBoxName();
            FormSet.SaveSet(txtPath);
        }
        public void GetSet()
        {
            UpdateBoxName();
            FormSet.GetSet(txtPath);
        }
        private void UpdateBoxName()
        {
            if (txtPath.Parent == null)
                return;
            txtPath.Name = txtPath.Parent.Name + ".txt";
        }
        private void ctrBrowsePath_Load(object sender, EventArgs e)
        {
            btnBrowse.Left = this.pnlMain.Width - btnBrowse.Width;
            txtPath.Width = this.pnlMain.Width - btnBrowse.Width;
        }
        private void ctrBrowsePath_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            btnBrowse.Height = txtPath.Height;
        }
    }
}
