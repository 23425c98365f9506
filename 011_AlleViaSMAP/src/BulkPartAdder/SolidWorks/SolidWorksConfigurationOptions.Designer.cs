using System;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;


namespace AlleVia.SMAP.BulkPartAdder.SolidWorks
{
    public class SolidWorksConfigurationOptions : ControlC, I_SingleLangConsumer
    {
        private IContainer components;
        internal TextBoxC txtMaster;
        internal ButtonC btnMaster;
        internal C1.Win.C1FlexGrid.C1FlexGrid fxgMembers;
        internal LabelC lblMaster;
        protected SingleLangEditReport er;
        private readonly Base.Cad.CADClient.FamilyInfo fi;
        private dynamic ci;

        public SolidWorksConfigurationOptions()
        {
            Load += FamilyOptions_Load;
            InitializeComponent();
            btnMaster.Click += btnMaster_Click;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) { components.Dispose(); }
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new ComponentResourceManager(typeof(SolidWorksConfigurationOptions));
            txtMaster = new TextBoxC();
            btnMaster = new ButtonC();
            lblMaster = new LabelC();
            fxgMembers = new C1.Win.C1FlexGrid.C1FlexGrid();
            ((System.ComponentModel.ISupportInitialize)langRes1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)fxgMembers).BeginInit();
            SuspendLayout();
            // 
            // langRes1
            // 
            langRes1.CallInEndInit = true;
            langRes1.ControlClass = "SolidWorksConfigurationOptions";
            // 
            // txtMaster
            // 
            txtMaster.Anchor = ((AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right));
            txtMaster.BackColor = System.Drawing.Color.White;
            txtMaster.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            txtMaster.DisabledBackColor = System.Drawing.Color.White;
            txtMaster.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            txtMaster.ForeColor = System.Drawing.Color.Black;
            txtMaster.Location = new System.Drawing.Point(4, 28);
            langRes1.SetLRSable(txtMaster, AlleVia.Common.LRSOption._None);
            txtMaster.Name = "txtMaster";
            txtMaster.ReadOnly = true;
            txtMaster.Size = new System.Drawing.Size(401, 21);
            txtMaster.TabIndex = 1;
            // 
            // btnMaster
            // 
            btnMaster.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            btnMaster.Anchor = ((AnchorStyles)(AnchorStyles.Top | AnchorStyles.Right));
            btnMaster.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            btnMaster.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            btnMaster.Location = new System.Drawing.Point(404, 28);
            langRes1.SetLRSable(btnMaster, AlleVia.Common.LRSOption._None);
            btnMaster.Name = "btnMaster";
            btnMaster.Size = new System.Drawing.Size(25, 21);
            btnMaster.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            btnMaster.TabIndex = 2;
            btnMaster.Text = "...";
            // 
            // lblMaster
            // 
            lblMaster.Anchor = ((AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right));
            lblMaster.BackColor = System.Drawing.Color.Transparent;
            lblMaster.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            lblMaster.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            lblMaster.Location = new System.Drawing.Point(8, 8);
            langRes1.SetLRSable(lblMaster, AlleVia.Common.LRSOption._ControlText);
            lblMaster.Name = "lblMaster";
            lblMaster.Size = new System.Drawing.Size(177, 16);
            lblMaster.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            lblMaster.TabIndex = 0;
            lblMaster.Text = "Solid Works file with configurations:";
            // 
            // fxgMembers
            // 
            fxgMembers.AllowDragging = AllowDraggingEnum.None;
            fxgMembers.AllowSorting = AllowSortingEnum.None;
            fxgMembers.Anchor = ((AnchorStyles)(AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right));
            fxgMembers.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            fxgMembers.ColumnInfo = "3,0,0,0,0,100,Columns:";
            fxgMembers.ExtendLastCol = true;
            fxgMembers.Location = new System.Drawing.Point(4, 60);
            langRes1.SetLRSable(fxgMembers, AlleVia.Common.LRSOption._None);
            fxgMembers.Name = "fxgMembers";
            fxgMembers.Rows.Count = 1;
            fxgMembers.Rows.DefaultSize = 20;
            fxgMembers.Size = new System.Drawing.Size(425, 171);
            fxgMembers.StyleInfo = resources.GetString("fxgMembers.StyleInfo");
            fxgMembers.TabIndex = 3;
            // 
            // SolidWorksConfigurationOptions
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            Controls.Add(fxgMembers);
            Controls.Add(lblMaster);
            Controls.Add(btnMaster);
            Controls.Add(txtMaster);
            langRes1.SetLRSable(this, AlleVia.Common.LRSOption._ControlText);
            Name = "SolidWorksConfigurationOptions";
            Size = new System.Drawing.Size(433, 239);
            ((System.ComponentModel.ISupportInitialize)langRes1).EndInit();
            ((System.ComponentModel.ISupportInitialize)fxgMembers).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual SingleLangEditReport Report
        {
            get { return er; }
            set
            {
                er = value;
                RebindReport();
            }
        }

        public void RebindReport()
        {
            txtMaster.Text = Report.ParentConfiguration;
        }
        public bool UpdateReport(bool onPrev)
        {
            Report.DataSource.ClearVars();

            if (txtMaster.Text.Length == 0) { return true; }

            if (ci == null) { return true; }

            Report.ParentConfiguration = txtMaster.Text;

            var ti = new Base.Unicad.SwUtilities.ConfigurationInfo(ci);
            for (int i = ci.Count - 1; i >= 0; i += -1)
            {
                if (Convert.ToBoolean(fxgMembers.Rows[i + 1][0]) == false) { ti.RemoveAt(i); }
            }

            /// load
            Report.DataSource.LoadVars(ti);

            /// now update input map table /////////////////////////////////
            Report.DataSource.InputMap.Clear();
            for (int i = Report.DataSource.InputMap.Columns.Count - 1; i >= 0; i += -1)
            {
                if (Report.DataSource.InputMap.Columns[i].ColumnName != Report.DataSource.InputMap.idVarColumn.ColumnName)
                {
                    Report.DataSource.InputMap.Columns.Remove(Report.DataSource.InputMap.Columns[i]);
                }
            }

            foreach (string key in ti.GetAllPropertyNames())
            {
                if (Report.DataSource.InputMap.Columns.Contains(key) == false)
                {
                    Report.DataSource.InputMap.Columns.Add(key, typeof(string));
                }
            }

            for (int i = 0; i <= ti.Count - 1; i++)
            {
                var r = Report.DataSource.InputMap.NewInputMapRow();
                r.idVar = i;

                foreach (string key in ti[i].PropertiesDictionary.Keys)
                {
                    r[key] = ti[i].PropertiesDictionary[key].Value;
                }

                Report.DataSource.InputMap.Rows.Add(r);
            }

            return true;
        }

        internal void ReadSolidworksConfigurationInfo()
        {
            FindForm().Enabled = false;
            FindForm().Cursor = Cursors.WaitCursor;
            try
            {
                ci = Base.Unicad.SwUtilities.DocumentConfigurationInfo(txtMaster.Text);
                fxgMembers.DataSource = ci.ToDataTable();
                for (int i = 1; i <= fxgMembers.Cols.Count - 1; i++)
                {
                    fxgMembers.Cols[i].AllowEditing = false;
                }

            }
            catch (Exception ex)
            {
                BulkPartApp.lm.Log($"{AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.BulkPartAdder.SolidWorks", "bpaInvalidConfiguration", "#<bpaInvalidConfiguration>"]}\r\n\r\n[{ex.Message}]", Microsoft.VisualBasic.MsgBoxStyle.Exclamation);

                ci = null;
                txtMaster.Text = "";
            }
            FindForm().Activate();
            FindForm().Cursor = Cursors.Default;
            FindForm().Enabled = true;
        }

        public bool CheckStatus
        {
            get { return ci != null; }
        }
        private void btnMaster_Click(object sender, EventArgs e)
        {
            var dlg = new Base.FileServer.BrowseDialog
            {
                Title = lblMaster.Text,
                CheckFileExists = true,
                FileName = this.txtMaster.Text,
                Filter = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.PartsManagement.Global.SolidWorks", "strSWPart", "#<strSWPart>"]
            };

            if (dlg.ShowDialog(Base.FileServer.BROWSE_STYLE.OPEN, FindForm()) != DialogResult.OK) { return; }

            this.txtMaster.Text = dlg.FileName;
            ReadSolidworksConfigurationInfo();
        }

        private void FamilyOptions_Load(object sender, EventArgs e)
        {
            btnMaster.Height = txtMaster.Height;
        }
    }
}
