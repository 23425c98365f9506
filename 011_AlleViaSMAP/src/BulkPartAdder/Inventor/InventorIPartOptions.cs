/*
 * Lets the user pick an iPart file, shows its member table in a grid and turns the checked members
 * into input rows for the report's data source. Choosing a file through the browse button calls
 * ReadConfigurationInfo, which loads the member info into ci and binds it to the grid. Setting
 * Report copies the shared static path into the text box. UpdateReport then copies the properties
 * of each checked member into InputMap, one row per member. CheckStatus is true only while member
 * info is loaded.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing.Printing;

using System.Linq;
using System.Text;
using System.Data;

using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using static AlleVia.SMAP.Base.FileServer;
using static AlleVia.SMAP.Base.Cad.InvUtilities;
using static AlleVia.SMAP.Base.Cad.CADClient;

using Microsoft.VisualBasic;

namespace AlleVia.SMAP.BulkPartAdder.Inventor
{
    public class InventorIPartOptions : ControlC, I_SingleLangConsumer
    {
        #region Class Constructor / Destructor
        public InventorIPartOptions()
        {
            // Subscribed before InitializeComponent, so the handler is in place when the control
            // first loads.
            this.Load += FamilyOptions_Load;

            //This call is required by the Windows Form Designer.
            InitializeComponent();

            //Add any initialization after the InitializeComponent() call
            this.btnMaster.Click += btnMaster_Click;
        }

        //Control overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if ((components != null))
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Windows Form Designer generated code
        private System.ComponentModel.IContainer components;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtMaster;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnMaster;
        internal C1.Win.C1FlexGrid.C1FlexGrid fxgMembers;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblMaster;

        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InventorIPartOptions));
            this.txtMaster = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.btnMaster = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.lblMaster = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.fxgMembers = new C1.Win.C1FlexGrid.C1FlexGrid();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.fxgMembers)).BeginInit();
            this.SuspendLayout();
            //
            // langRes1
            //
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "InventorIPartOptions";
            //
            // txtMaster
            //
            this.txtMaster.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.txtMaster.BackColor = System.Drawing.Color.White;
            this.txtMaster.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtMaster.DisabledBackColor = System.Drawing.Color.White;
            this.txtMaster.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.txtMaster.ForeColor = System.Drawing.Color.Black;
            this.txtMaster.Location = new System.Drawing.Point(4, 28);
            this.langRes1.SetLRSable(this.txtMaster, AlleVia.Common.LRSOption.Default);
            this.txtMaster.Name = "txtMaster";
            this.txtMaster.ReadOnly = true;
            this.txtMaster.Size = new System.Drawing.Size(401, 21);
            this.txtMaster.TabIndex = 1;
            //
            // btnMaster
            //
            this.btnMaster.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnMaster.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.btnMaster.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnMaster.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnMaster.Location = new System.Drawing.Point(404, 28);
            this.langRes1.SetLRSable(this.btnMaster, AlleVia.Common.LRSOption.No);
            this.btnMaster.LRSable = AlleVia.Common.LRSOption.No;
            this.btnMaster.Name = "btnMaster";
            this.btnMaster.Size = new System.Drawing.Size(25, 21);
            this.btnMaster.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnMaster.TabIndex = 2;
            this.btnMaster.Text = "...";
            //
            // lblMaster
            //
            this.lblMaster.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.lblMaster.BackColor = System.Drawing.Color.Transparent;
            this.lblMaster.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblMaster.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblMaster.Location = new System.Drawing.Point(8, 8);
            this.langRes1.SetLRSable(this.lblMaster, AlleVia.Common.LRSOption.Yes);
            this.lblMaster.Name = "lblMaster";
            this.lblMaster.Size = new System.Drawing.Size(30, 16);
            this.lblMaster.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblMaster.TabIndex = 0;
            this.lblMaster.Text = "IPart:";
            //
            // fxgMembers
            //
            this.fxgMembers.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.fxgMembers.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
            this.fxgMembers.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.fxgMembers.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.fxgMembers.ColumnInfo = "3,0,0,0,0,100,Columns:";
            this.fxgMembers.ExtendLastCol = true;
            this.fxgMembers.Location = new System.Drawing.Point(4, 60);
            this.langRes1.SetLRSable(this.fxgMembers, AlleVia.Common.LRSOption.No);
            this.fxgMembers.Name = "fxgMembers";
            this.fxgMembers.Rows.Count = 1;
            this.fxgMembers.Rows.DefaultSize = 20;
            this.fxgMembers.Size = new System.Drawing.Size(425, 171);
            this.fxgMembers.StyleInfo = resources.GetString("fxgMembers.StyleInfo");
            this.fxgMembers.TabIndex = 3;
            //
            // InventorIPartOptions
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.fxgMembers);
            this.Controls.Add(this.lblMaster);
            this.Controls.Add(this.btnMaster);
            this.Controls.Add(this.txtMaster);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Yes);
            this.Name = "InventorIPartOptions";
            this.Size = new System.Drawing.Size(433, 239);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.fxgMembers)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        #region Class Implementations
        protected SingleLangEditReport er;
        private readonly FamilyInfo fi;
        /// <summary>
        /// Member info returned by InvUtilities.GetIPartDocumentInfo. It is null until a file has
        /// been read, and set back to null when a read fails.
        /// </summary>
        private dynamic ci;

		// this class implements the I_SingleLangConsumer interface
		// Each report property object in VB ctrl must implement this interface
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public virtual SingleLangEditReport Report
		{
			get => this.er;

			set
			{
				// Assigning a report refreshes the text box at once, so it shows the last iPart
				// path used.
				this.er = value;
				this.RebindReport();
			}
		}

        public void RebindReport()
        {
            // The path is static on SingleLangEditReport, so it is shared by all instances and
            // carries over between reports.
            this.txtMaster.Text = SingleLangEditReport.m_InvIPartPathStr;
        }

        public bool UpdateReport( bool onPrev )
        {
            // Vars are cleared before the early returns, so an empty path or unloaded members
            // leaves the data source empty while still returning true.
            Report.DataSource.ClearVars();

            if (this.txtMaster.Text.Length == 0)
                return true;

            if (this.ci == null)
                return true;

            SingleLangEditReport.m_InvIPartPathStr = this.txtMaster.Text;
            var mems = new PartDocumentInfo(this.ci);

            // Runs backwards so that RemoveAt does not shift members not yet checked. Grid row 0
            // is the header, so member i sits at grid row i+1. Example: with three members and
            // grid row 2 unchecked, only index 1 is removed.
            for (int i = this.ci.Count - 1; i >= 0; i += -1)
            {
                if (!(Convert.ToBoolean(this.fxgMembers.Rows[i + 1][0]))) // if the checkbox is unchecked
                {
                    mems.RemoveAt(i);
                }
            }

            Report.DataSource.LoadVars(mems, InputMappingType.IPart);
            this.Report.DataSource.InputMap.Clear();

            // need to delete all columns but idVar in the InputMap data table
            int n = this.Report.DataSource.InputMap.Columns.Count;
            // Removes columns from the end so indexes stay valid, leaving only the idVar column
            // before property columns are added again.
            for ( int i = n-1; i >= 0; i += -1 )
            {
                if ( this.Report.DataSource.InputMap.Columns[i].ColumnName
                	 != this.Report.DataSource.InputMap.idVarColumn.ColumnName )
                {
                    this.Report.DataSource.InputMap.Columns.Remove( 
                    	Report.DataSource.InputMap.Columns[i] );
                }
            }

            string[] nameArray = mems.GetAllPropertyNames();
            foreach (string name in nameArray) // add the column names
            {
                // Several members can share a property name, and DataTable throws on a duplicate
                // column name, so each name is added only once.
                if (!this.Report.DataSource.InputMap.Columns.Contains(name))
                {
                    this.Report.DataSource.InputMap.Columns.Add(name, typeof(System.String));
                }
            }

            int rowCount = mems.Count;
            // idVar is the index in the filtered list, so three checked members give idVar 0, 1
            // and 2 whatever their grid positions.
            for ( int i = 0; i <= rowCount-1; i++ )
            {
            	// create a new row object
            	MultiInfoSet.InputMapRow inputRow 
            		= this.Report.DataSource.InputMap.NewInputMapRow();
            	// Input map row just has 1 variant
            	inputRow.idVar = i;
            	foreach ( string varName in mems[i].PropertiesDictionary.Keys )
            	{
            		// Every key has a column, because the columns were built from
            		// GetAllPropertyNames on the same list.
            		inputRow[varName] = mems[i].PropertiesDictionary[varName].Value;
            	}
            	this.Report.DataSource.InputMap.Rows.Add(inputRow);
            }
            return true;
        }

        internal void ReadConfigurationInfo()
        {
            // The host form is disabled with a wait cursor while the iPart is read, and restored
            // afterwards.
            this.FindForm().Enabled = false;
            this.FindForm().Cursor = Cursors.WaitCursor;
            try
            {
                this.ci = InvUtilities.GetIPartDocumentInfo( this.txtMaster.Text );
                this.fxgMembers.DataSource = this.ci.ToDataTable();
                // Starts at 1, leaving column 0 editable, since UpdateReport reads column 0 as the
                // selection flag.
                for (int i = 1; i <= this.fxgMembers.Cols.Count - 1; i++)
                {
                    fxgMembers.Cols[i].AllowEditing = false;
                }
            }
            catch (Exception ex)
            {
                BulkPartApp.lm.Log(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder.Inventor","bpaInvalidIPart","#<bpaInvalidIPart>"] + Constants.vbCrLf + Constants.vbCrLf + "[" + ex.Message + "]", MsgBoxStyle.Exclamation, LogMan.LOG_MODE.ALL);
                // Clearing ci and the path makes CheckStatus false and makes UpdateReport skip
                // loading members.
                this.ci = null;
                this.txtMaster.Text = "";
            }

            this.FindForm().Activate();
            this.FindForm().Cursor = Cursors.Default;
            this.FindForm().Enabled = true;
        }

        public bool CheckStatus
        {
            get
            {
                return (ci != null);
            }
        }
        #endregion

        #region Events
        private void btnMaster_Click(object sender, EventArgs e)
        {
            var dlg = new BrowseDialog
            {
                Title = this.lblMaster.Text,
                CheckFileExists = true,
                FileName = this.txtMaster.Text,
                Filter = Singleton<LRS>.Instance["AlleVia.PartsManagement.Global.Inventor", "strInvPart", "#<strInvPart>"]
            };
            // Cancelling the dialog keeps the current file and grid unchanged.
            if (dlg.ShowDialog(BROWSE_STYLE.OPEN, this.FindForm()) != DialogResult.OK)
                return;
            this.txtMaster.Text = dlg.FileName;
            this.ReadConfigurationInfo();
        }

        private void FamilyOptions_Load(object sender, EventArgs e)
        {
            // Makes the browse button as tall as the text box beside it.
            this.btnMaster.Height = this.txtMaster.Height;
        }
        #endregion
    }
}
