/*
 * A user control that keeps a list of file paths without duplicates. The paths come from a
 * report's part rows, from a multi-select file dialog, or from a recursive scan of a chosen folder
 * for the current CAD system's extensions. The StringCollection colFiles holds the state, and
 * after each change RefreshList rebuilds the list box from it. Assigning Report loads colFiles
 * from the report, and UpdateReport hands colFiles back to the report's data source as an array,
 * so Report must be set before either is called.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using AlleVia.Common.Streams;
using AlleVia.Common;
using Microsoft.VisualBasic;
using System.Collections.Specialized;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class ManualOptions : AlleVia.Common.UserInterfaces.Controls.ControlC, I_SingleLangConsumer
    {
        #region Constructors
        public ManualOptions()
        {
            //This call is required by the Windows.Forms Designer.
            InitializeComponent();
            // Handlers are attached after InitializeComponent because the controls they reference
            // only exist once it has run.
            btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            btnPath.Click += new System.EventHandler(this.btnPath_Click);
            btnMultiSelect.Click += new System.EventHandler(this.btnMultiSelect_Click);
            this.lbxFiles.SelectedValueChanged += new System.EventHandler(this.lbxFiles_SelectedValueChanged);
            // LoadHandler is hooked to VisibleChanged as well as Load, so the list height is
            // recomputed every time the control is shown again.
            this.VisibleChanged += LoadHandler;
            this.Load += LoadHandler;
        }
        /// <summary>
        /// Stretches the list down to the buttons, leaving a gap of 8 scaled by the screen Y ratio;
        /// with designer positions list top 32, button top 182 and ratio 1, the height is 182 - 32
        /// - 8 = 142.
        /// </summary>
        private void LoadHandler(System.Object sender, System.EventArgs e) { if (Visible) { lbxFiles.Height = (this.btnMultiSelect.Top - this.lbxFiles.Top) - (int)(8 * AlleVia.SMAP.Base.Utils.GetScreenRatioY2()); } }
        #endregion

        #region Events
        #endregion

        #region Event Handler Properties
        #endregion

        #region Properties
        #endregion

        #region Methods
        #endregion

        #region Private Declarations
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        virtual public SingleLangEditReport Report
        {
            get
            {
                return er;
            }
            // Assigning a report immediately replaces colFiles with the report's paths, discarding
            // any paths added in the control since the last rebind.
            set
            {
                er = value;
                RebindReport();
            }
        }
        #endregion

        #region ILangConsumer
        /// <summary>
        /// Rebuilds colFiles from the PartVal rows, keeping only rows with a non-empty source path
        /// and a non-negative _idPart. It calls colFiles.Add directly instead of Add, so the same
        /// path in two rows appears twice.
        /// </summary>
        public void RebindReport()
        {
            colFiles.Clear();
            foreach (SingleLangEditSet.PartValRow aDataRow in er.PartVal)
            {
                if (Strings.Len(aDataRow.strSourceFilePath) > 0 & aDataRow._idPart >=0)
                {
                    colFiles.Add(aDataRow.strSourceFilePath);
                }
            }
            RefreshList();
        }

        /// <summary>
        /// onPrev is not read and the result is always true; the files are passed to LoadVars in
        /// the current list order.
        /// </summary>
        public bool UpdateReport(bool onPrev)
        {
            er.DataSource.LoadVars(GetFilesArray());
            this.lbxFiles.DataSource = null;
            return true;
        }
        #endregion

        /// <summary>
        /// Null until Report is assigned; RebindReport and UpdateReport dereference it without a
        /// check.
        /// </summary>
        protected SingleLangEditReport er;
        /// <summary>
        /// Picks the dialog filter by CAD type. SolidWorks and Inventor read their filter parts
        /// from the LRS singleton, with "#&lt;key&gt;" as the fallback text. Any other CAD type
        /// uses the LocalLRS Solid Edge strings in the default language.
        /// </summary>
        private void btnMultiSelect_Click(object sender, System.EventArgs e)
        {
            try
            {
                AlleVia.SMAP.Base.FileServer.BrowseDialog diaFile = new AlleVia.SMAP.Base.FileServer.BrowseDialog();
                diaFile.Title = this.lblFiles.Text;
                diaFile.CheckFileExists = true;
                diaFile.MultiSelect = true;
                if (AlleVia.SMAP.Base.Unicad.CADMaster.CADType == AlleVia.Common.Streams.CAD_TYPE.UCCT_SOLIDWORKS)
                {
                    diaFile.Filter = Singleton<AlleVia.Common.LRS>.Instance["AlleVia.PartsManagement.Global.SolidWorks", "strSWDocuments", "#<strSWDocuments>"] + "|" + Singleton<AlleVia.Common.LRS>.Instance["AlleVia.PartsManagement.Global.SolidWorks", "strSWPart", "#<strSWPart>"] + "|" + Singleton<AlleVia.Common.LRS>.Instance["AlleVia.PartsManagement.Global.SolidWorks", "strSWAssembly", "#<strSWAssembly>"] + "|" + Singleton<AlleVia.Common.LRS>.Instance["AlleVia.PartsManagement.Global.SolidWorks", "strSWDraft", "#<strSWDraft>"];
                }
                else if (AlleVia.SMAP.Base.Unicad.CADMaster.CADType == AlleVia.Common.Streams.CAD_TYPE.CAD_INVENTOR)
                {
                    diaFile.Filter = Singleton<AlleVia.Common.LRS>.Instance["AlleVia.PartsManagement.Global.Inventor", "strInvDocuments", "#<strInvDocuments>"] + "|" + Singleton<AlleVia.Common.LRS>.Instance["AlleVia.PartsManagement.Global.Inventor", "strInvPart", "#<strInvPart>"] + "|" + Singleton<AlleVia.Common.LRS>.Instance["AlleVia.PartsManagement.Global.Inventor", "strInvAssembly", "#<strInvAssembly>"] + "|" + Singleton<AlleVia.Common.LRS>.Instance["AlleVia.PartsManagement.Global.Inventor", "strInvDraft", "#<strInvDraft>"];
                }
                else
                {
                    diaFile.Filter = AlleVia.SMAP.Base.LocalLRS.GetStr("strSEDocuments", null, AlleVia.Common.Language.Default) + "|" + AlleVia.SMAP.Base.LocalLRS.GetStr("strSEPart", null, AlleVia.Common.Language.Default) + "|" + AlleVia.SMAP.Base.LocalLRS.GetStr("strSESheetMetal", null, AlleVia.Common.Language.Default) + "|" + AlleVia.SMAP.Base.LocalLRS.GetStr("strSEWeldment", null, AlleVia.Common.Language.Default) + "|" + AlleVia.SMAP.Base.LocalLRS.GetStr("strSEDraft", null, AlleVia.Common.Language.Default) + "|" + AlleVia.SMAP.Base.LocalLRS.GetStr("strSEAssembly", null, AlleVia.Common.Language.Default);
                }
                // On cancel the method returns from inside the try, so RefreshList below is
                // skipped; nothing has changed in that case.
                if (!(diaFile.ShowDialog(AlleVia.SMAP.Base.FileServer.BROWSE_STYLE.OPEN, this.FindForm()) == DialogResult.OK))
                    return;
                foreach (string strPath in diaFile.FileNames)
                    Add(strPath);
            }
            catch (System.Exception ex)
            {
                // Errors are only logged, and RefreshList still runs, so paths added before the
                // failure stay visible.
                BulkPartApp.lm.Log(ex, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
            }
            RefreshList();
        }

        /// <summary>
        /// Lets the user choose a folder, then collects every file under it whose extension is in
        /// the list for the current CAD type. Extensions are given upper case and without a dot.
        /// </summary>
        private void btnPath_Click(object sender, System.EventArgs e)
        {
            try
            {
                AlleVia.SMAP.Base.FileServer.BrowseDialog diaFile = new AlleVia.SMAP.Base.FileServer.BrowseDialog();
                diaFile.Title = this.lblFiles.Text;
                if (!(diaFile.ShowDialog(AlleVia.SMAP.Base.FileServer.BROWSE_STYLE.bsFolderOnly, this.FindForm()) == DialogResult.OK))
                    return;
                Collection colExt = new Collection();
                if (AlleVia.SMAP.Base.Unicad.CADMaster.CADType == AlleVia.Common.Streams.CAD_TYPE.UCCT_SOLIDWORKS)
                {
                    colExt.Add("SLDPRT");
                    colExt.Add("SLDASM");
                    colExt.Add("SLDDRW");
                    colExt.Add("PRT");
                    colExt.Add("DRW");
                    colExt.Add("ASM");
                }
                else if (AlleVia.SMAP.Base.Unicad.CADMaster.CADType == AlleVia.Common.Streams.CAD_TYPE.CAD_INVENTOR)
                {
                    colExt.Add("IPT");
                    colExt.Add("IDW");
                    colExt.Add("IAM");
                }
                else
                {
                    colExt.Add("PAR");
                    colExt.Add("PSM");
                    colExt.Add("PWD");
                    colExt.Add("ASM");
                    colExt.Add("DFT");
                }
                // This local colFiles hides the field of the same name; the field changes only
                // through the Add calls below.
                Collection colFiles = new Collection();
                AlleVia.SMAP.Base.FileServer.RecurseTree(diaFile.FileName, true, true, ref colFiles, colExt);
                foreach (string file in colFiles)
                    Add(file);
            }
            catch (System.Exception ex)
            {
                BulkPartApp.lm.Log(ex, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
            }
            RefreshList();
        }


        private void btnRemove_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The list box is not modified inside the loop; it is rebuilt by RefreshList once
                // all selected paths are removed from colFiles.
                foreach (string file in this.lbxFiles.SelectedItems)
                    colFiles.Remove(file);
                RefreshList();
            }
            catch (System.Exception ex)
            {
                BulkPartApp.lm.Log(ex, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
            }
        }

        /// <summary>
        /// Copies colFiles into a new array of exactly its size, which is a zero-length array when
        /// the list is empty.
        /// </summary>
        private string[] GetFilesArray()
        {
            string[] returnValue = new string[colFiles.Count];
            colFiles.CopyTo(returnValue, 0);
            return returnValue;
        }

        /// <summary>
        /// Skips a path already present; the comparison is plain string equality, so the same path
        /// in a different letter case is added again.
        /// </summary>
        private void Add(string path)
        {
            if (colFiles.Contains(path))
                return;
            colFiles.Add(path);
        }

        /// <summary>
        /// Because lbxFiles.Sorted is true, the display is alphabetical even though colFiles keeps
        /// insertion order.
        /// </summary>
        private void RefreshList()
        {
            this.lbxFiles.Items.Clear();
            foreach (string file in colFiles)
                this.lbxFiles.Items.Add(file);
            // Clearing and refilling Items leaves nothing selected, so this normally disables
            // Remove until the user selects again.
            this.btnRemove.Enabled = Convert.ToBoolean(this.lbxFiles.SelectedIndices.Count > 0);
        }
        #region Windows.Forms Designer
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.ListBox lbxFiles;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblFiles;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnMultiSelect;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnPath;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnRemove;

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        //NOTE: The following procedure is required by the Windows.Forms Designer
        //It can be modified using the Windows.Forms Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.lbxFiles = new System.Windows.Forms.ListBox();
            this.lblFiles = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.btnMultiSelect = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.btnPath = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.btnRemove = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.SuspendLayout();
            // langRes1
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "ManualOptions";
            // lbxFiles
            this.lbxFiles.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.lbxFiles.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lbxFiles.IntegralHeight = false;
            this.lbxFiles.Location = new System.Drawing.Point(0, 32);
            this.langRes1.SetLRSable(this.lbxFiles, AlleVia.Common.LRSOption.Hard);
            this.lbxFiles.Name = "lbxFiles";
            this.lbxFiles.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lbxFiles.Size = new System.Drawing.Size(456, 138);
            this.lbxFiles.Sorted = true;
            this.lbxFiles.TabIndex = 1;
            // lblFiles
            this.lblFiles.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.lblFiles.BackColor = System.Drawing.Color.Transparent;
            this.lblFiles.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblFiles.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblFiles.Location = new System.Drawing.Point(0, 10);
            this.langRes1.SetLRSable(this.lblFiles, AlleVia.Common.LRSOption.Hard);
            this.lblFiles.Name = "lblFiles";
            this.lblFiles.Size = new System.Drawing.Size(62, 16);
            this.lblFiles.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.lblFiles.TabIndex = 0;
            this.lblFiles.Text = "Files to add:";
            // btnMultiSelect
            this.btnMultiSelect.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnMultiSelect.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMultiSelect.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnMultiSelect.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnMultiSelect.Location = new System.Drawing.Point(325, 182);
            this.langRes1.SetLRSable(this.btnMultiSelect, AlleVia.Common.LRSOption.Hard);
            this.btnMultiSelect.Name = "btnMultiSelect";
            this.btnMultiSelect.Size = new System.Drawing.Size(128, 28);
            this.btnMultiSelect.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.btnMultiSelect.TabIndex = 4;
            this.btnMultiSelect.Text = "Add Files...";
            // btnPath
            this.btnPath.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnPath.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnPath.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnPath.Location = new System.Drawing.Point(191, 182);
            this.langRes1.SetLRSable(this.btnPath, AlleVia.Common.LRSOption.Hard);
            this.btnPath.Name = "btnPath";
            this.btnPath.Size = new System.Drawing.Size(128, 28);
            this.btnPath.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.btnPath.TabIndex = 3;
            this.btnPath.Text = "Add Path...";
            // btnRemove
            this.btnRemove.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnRemove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRemove.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnRemove.Enabled = false;
            this.btnRemove.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnRemove.Location = new System.Drawing.Point(57, 182);
            this.langRes1.SetLRSable(this.btnRemove, AlleVia.Common.LRSOption.Hard);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Size = new System.Drawing.Size(128, 28);
            this.btnRemove.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.btnRemove.TabIndex = 2;
            this.btnRemove.Text = "Remove selected";
            // ManualOptions
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.btnPath);
            this.Controls.Add(this.btnMultiSelect);
            this.Controls.Add(this.lblFiles);
            this.Controls.Add(this.lbxFiles);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Hard);
            this.Name = "ManualOptions";
            this.Size = new System.Drawing.Size(456, 214);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        /// <summary>
        /// The paths the control edits; RebindReport replaces them, and only Add and the Remove
        /// button change them otherwise.
        /// </summary>
        private StringCollection colFiles = new StringCollection();

        /// <summary>
        /// Keeps Remove enabled only while at least one path is selected in the multi-select list.
        /// </summary>
        private void lbxFiles_SelectedValueChanged(object sender, System.EventArgs e)
        {
            this.btnRemove.Enabled = lbxFiles.SelectedIndices.Count > 0;
        }
    }
}
