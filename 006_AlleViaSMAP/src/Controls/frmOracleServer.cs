/*
 * A dialog for choosing a server, port and SID, where each drop-down remembers earlier entries in
 * a file in the temp directory. The private constructor reads that file into the dsServer dataset
 * DsServer1 and fills the three combos from its Server, Ports and SIDS tables. The Closing handler
 * adds the typed text and every combo item back into the same dataset and then writes the dataset
 * back to the file. OK and Cancel only set DialogResult, and the file is saved however the form
 * closes.
 */
using DevComponents.DotNetBar.Controls;
using System;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using System.Drawing;
using coreControls = AlleVia.Common.UserInterfaces.Controls;
using Database = AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base;
using System.Diagnostics;
using GETCOMMON = AlleVia.SMAP.Base;
using Application = System.Windows.Forms.Application;
using Microsoft.VisualBasic;
using System.CodeDom.Compiler;
using System.Web;
using vb6 = Microsoft.VisualBasic;
using AlleVia.Common.UserInterfaces.Controls;
namespace AlleVia.SMAP.Controls
{
    public class frmOracleServer : System.Windows.Forms.Form
    {
        /// <summary>
        /// This file name is joined to the temp directory for both loading and saving.
        /// </summary>
        private const string pathtoxml = "_serverlist.dat";
        internal AlleVia.Common.UserInterfaces.Controls.ComboC cmbServer;
        private System.ComponentModel.IContainer components;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnOk;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnCancel;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lbPort;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lbSID;
        internal AlleVia.Common.UserInterfaces.Controls.ComboC cmbPort;
        internal AlleVia.Common.UserInterfaces.Controls.ComboC cmbSID;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblServer;
        /// <summary>
        /// The private constructor runs first and builds and fills the form. Only after that are
        /// the parent's icon and caption copied, and the caption replaces the designer title.
        /// </summary>
        public frmOracleServer(System.Windows.Forms.Form xparent)
            : this()
        {
            Icon = xparent.Icon;
            this.Text = xparent.Text;
        }

        /// <summary>
        /// The rows loaded here stay in the dataset for the form's whole lifetime. Closing appends
        /// to them, so the saved file holds every row read at start plus any new ones.
        /// </summary>
        internal dsServer DsServer1 = new dsServer();
        private frmOracleServer()
        {
            Closing += new System.ComponentModel.CancelEventHandler(this.frmOracleServer_Closing);

            InitializeComponent();
            // One try block covers all three loads, so a failure at any step leaves the later
            // combos unfilled. A missing file is one such failure, and the error is ignored.
            try
            {
                //Loads the list of dropdowns and items
                DsServer1.ReadXml(FileServer.BuildPath(FileServer.GetTempDirectory(), pathtoxml));
                int i;
                for (i = 0; i <= DsServer1.Server.Count - 1; i++)
                {
                    this.cmbServer.Items.Add(DsServer1.Server[i].location);
                }
                this.cmbServer.SelectedIndex = 0;
                for (i = 0; i <= DsServer1.Ports.Count - 1; i++)
                {
                    this.cmbPort.Items.Add(DsServer1.Ports[i].port);
                }
                this.cmbPort.SelectedIndex = 0;
                for (i = 0; i <= DsServer1.SIDS.Count - 1; i++)
                {
                    this.cmbSID.Items.Add(DsServer1.SIDS[i].sid);
                }
                this.cmbSID.SelectedIndex = 0;
            }

            catch (System.Exception)
            {
            }
        }

        /// <summary>
        /// Dispose
        /// </summary>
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

        #region Windows Form Designer generated code
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.cmbServer = new AlleVia.Common.UserInterfaces.Controls.ComboC();
            this.lblServer = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.btnOk = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.btnCancel = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.lbPort = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lbSID = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.cmbPort = new AlleVia.Common.UserInterfaces.Controls.ComboC();
            this.cmbSID = new AlleVia.Common.UserInterfaces.Controls.ComboC();
            this.SuspendLayout();
            // 
            // cmbServer
            // 
            this.cmbServer.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
            this.cmbServer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbServer.ForeColor = System.Drawing.Color.Black;
            this.cmbServer.Location = new System.Drawing.Point(24, 48);
            this.cmbServer.Name = "cmbServer";
            this.cmbServer.Size = new System.Drawing.Size(384, 21);
            this.cmbServer.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.cmbServer.TabIndex = 1;
            // 
            // lblServer
            // 
            this.lblServer.BackColor = System.Drawing.Color.Transparent;
            this.lblServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblServer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblServer.Location = new System.Drawing.Point(24, 24);
            this.lblServer.Name = "lblServer";
            this.lblServer.Size = new System.Drawing.Size(34, 16);
            this.lblServer.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.lblServer.TabIndex = 0;
            this.lblServer.Text = "Server";
            // 
            // btnOk
            // 
            this.btnOk.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnOk.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground;
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOk.Location = new System.Drawing.Point(280, 133);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(128, 28);
            this.btnOk.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.btnOk.TabIndex = 7;
            this.btnOk.Text = "Ok";
            // 
            // btnCancel
            // 
            this.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(140, 133);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(128, 28);
            this.btnCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            // 
            // lbPort
            // 
            this.lbPort.BackColor = System.Drawing.Color.Transparent;
            this.lbPort.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lbPort.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbPort.Location = new System.Drawing.Point(24, 86);
            this.lbPort.Name = "lbPort";
            this.lbPort.Size = new System.Drawing.Size(26, 16);
            this.lbPort.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.lbPort.TabIndex = 2;
            this.lbPort.Text = "Port:";
            // 
            // lbSID
            // 
            this.lbSID.BackColor = System.Drawing.Color.Transparent;
            this.lbSID.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lbSID.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbSID.Location = new System.Drawing.Point(181, 86);
            this.lbSID.Name = "lbSID";
            this.lbSID.Size = new System.Drawing.Size(24, 16);
            this.lbSID.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.lbSID.TabIndex = 4;
            this.lbSID.Text = "SID:";
            // 
            // cmbPort
            // 
            this.cmbPort.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
            this.cmbPort.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbPort.ForeColor = System.Drawing.Color.Black;
            this.cmbPort.Location = new System.Drawing.Point(57, 83);
            this.cmbPort.Name = "cmbPort";
            this.cmbPort.Size = new System.Drawing.Size(108, 21);
            this.cmbPort.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.cmbPort.TabIndex = 3;
            // 
            // cmbSID
            // 
            this.cmbSID.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
            this.cmbSID.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbSID.ForeColor = System.Drawing.Color.Black;
            this.cmbSID.Location = new System.Drawing.Point(213, 83);
            this.cmbSID.Name = "cmbSID";
            this.cmbSID.Size = new System.Drawing.Size(195, 21);
            this.cmbSID.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.cmbSID.TabIndex = 5;
            // 
            // frmOracleServer
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(432, 184);
            this.Controls.Add(this.cmbSID);
            this.Controls.Add(this.cmbPort);
            this.Controls.Add(this.lbSID);
            this.Controls.Add(this.lbPort);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.lblServer);
            this.Controls.Add(this.cmbServer);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmOracleServer";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Select server";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private void frmOracleServer_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                // Server rows get no duplicate check. Each add is wrapped on its own, so an add
                // that throws is skipped and the loop carries on.
                this.DsServer1.Server.AddServerRow(this.cmbServer.Text);
            }
            catch (System.Exception)
            {
            }
            int i;
            for (i = 0; i <= this.cmbServer.Items.Count - 1; i++)
            {
                try
                {
                    this.DsServer1.Server.AddServerRow((string)this.cmbServer.Items[i]);
                }
                catch (System.Exception) { }
            }

            string str = this.cmbPort.Text.Trim();
            // Duplicates are compared without regard to case against rows already in the table,
            // including rows added earlier in this handler. For example, typed "1521" followed by
            // item "1521" gives one row. An empty entry is trimmed to "" and is still added once.
            if (!IsPortDuplicate(str))
            {
                this.DsServer1.Ports.AddPortsRow(str);
            }
            for (i = 0; i <= this.cmbPort.Items.Count - 1; i++)
            {
                str = cmbPort.Items[i].ToString().Trim();
                if (!IsPortDuplicate(str))
                {
                    this.DsServer1.Ports.AddPortsRow(str);
                }
            }

            str = this.cmbSID.Text.Trim();
            // SIDs follow the same sequence as ports: the typed text first, then each item, each
            // one checked against the table before it is added.
            if (!IsSIDDuplicate(str))
            {
                this.DsServer1.SIDS.AddSIDSRow(str);
            }
            for (i = 0; i <= this.cmbSID.Items.Count - 1; i++)
            {
                str = cmbSID.Items[i].ToString().Trim();
                if (!IsSIDDuplicate(str))
                {
                    this.DsServer1.SIDS.AddSIDSRow(str);
                }
            }
            // This overwrites the whole file. Unlike the load, it is not wrapped in a try block,
            // so a write error leaves the Closing handler.
            this.DsServer1.WriteXml(FileServer.BuildPath(FileServer.GetTempDirectory(), pathtoxml));
        }

        /// <summary>
        /// This scans the Ports table row by row and compares upper-cased strings, so "abc" matches
        /// "ABC".
        /// </summary>
        private bool IsPortDuplicate(string str)
        {
            for (int i = 0; i <= DsServer1.Ports.Count - 1; i++)
            {
                if (str.ToUpper() == DsServer1.Ports[i].port.ToUpper())
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// This is the same comparison as IsPortDuplicate, but against the SIDS table.
        /// </summary>
        private bool IsSIDDuplicate(string str)
        {
            for (int i = 0; i <= DsServer1.SIDS.Count - 1; i++)
            {
                if (str.ToUpper() == DsServer1.SIDS[i].sid.ToUpper())
                {
                    return true;
                }
            }
            return false;
        }
    }
}
