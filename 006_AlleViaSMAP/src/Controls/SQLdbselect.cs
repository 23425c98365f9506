/*
 * A database-selection control for SQL servers. The user picks a server through a dialog, and the
 * grid lists the databases whose names start with the "xsmp95_" prefix, shown without it, while
 * names that carry a GUID database version are recorded apart. SetUp and btnFill_Click both store
 * the server in m_Server and reload through GetList. SetUpGridSQL fills the grid from a DataTable,
 * reselects the current DBName and calls onSelect, then creates and fills the GUID database for
 * MySQL or MSSQL if it is absent. PrepareServerNew asks for credentials and hands them to
 * CreateProfil, which subclasses supply.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar.Controls;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base;
using AlleVia.Common.UserInterfaces.Controls;
using C1.Win.C1FlexGrid;

namespace AlleVia.SMAP.Controls
{
	public abstract class SQLdbselect : dbSelect
	{
		protected LabelC lblServer;
		protected TextBoxC txtServer;
		protected ButtonC btnFill;
		#region " Windows Form Designer generated code "
		private IContainer components = null;
	    internal DBType g_databaseType;

	    public SQLdbselect() : base()
		{

			//This call is required by the Windows Form Designer.
			InitializeComponent();

			//Add any initialization after the InitializeComponent() call

			SizeChanged += delegate (object s, EventArgs e)
			{
				// Keeps equal left and right margins for the toolbar, e.g. Width 400 and Left 12
				// give 376.
				tlbMain.Width = Width - (2 * tlbMain.Left);
			};
		}

		//Form overrides dispose to clean up the component list.
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (!(components == null))
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SQLdbselect));
			this.lblServer = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.txtServer = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
			this.btnFill = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            ((System.ComponentModel.ISupportInitialize)(this.flexDbs)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.SuspendLayout();
            // 
            // lblDbs
            // 
            this.lblDbs.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.lblDbs, AlleVia.Common.LRSOption.All);
            this.lblDbs.Size = new System.Drawing.Size(57, 16);
            this.lblDbs.TabIndex = 6;
            // 
            // flexDbs
            // 
            this.langRes1.SetLRSable(this.flexDbs, AlleVia.Common.LRSOption.All);
            this.flexDbs.Rows.Count = 10;
            this.flexDbs.Rows.DefaultSize = 20;
            this.flexDbs.Rows.Fixed = 0;
            this.flexDbs.Rows.MinSize = 15;
            this.flexDbs.TabIndex = 7;
            // 
            // tlbMain
            // 
            this.tlbMain.ButtonSize = new System.Drawing.Size(60, 60);
            this.langRes1.SetLRSable(this.tlbMain, AlleVia.Common.LRSOption.All);
            // 
            // tbNew
            // 
            this.langRes1.SetLRSable(this.tbNew, AlleVia.Common.LRSOption.Text);
            // 
            // tbWorking
            // 
            this.langRes1.SetLRSable(this.tbWorking, AlleVia.Common.LRSOption.Text);
            // 
            // tbDelete
            // 
            this.langRes1.SetLRSable(this.tbDelete, AlleVia.Common.LRSOption.Text);
            // 
            // txtDB
            // 
            this.txtDB.Border.Class = "TextBoxBorder";
            this.txtDB.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.txtDB, AlleVia.Common.LRSOption.All);
            this.txtDB.TabIndex = 5;
            // 
            // lblWorkingDB
            // 
            this.lblWorkingDB.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.lblWorkingDB, AlleVia.Common.LRSOption.All);
            this.lblWorkingDB.Size = new System.Drawing.Size(94, 16);
            this.lblWorkingDB.TabIndex = 4;
            // 
            // lblUGS
            // 
            this.lblUGS.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.lblUGS, AlleVia.Common.LRSOption.Text);
            this.lblUGS.Size = new System.Drawing.Size(109, 16);
            this.lblUGS.TabIndex = 6;
            // 
            // brpUGS
            // 
            this.langRes1.SetLRSable(this.brpUGS, AlleVia.Common.LRSOption.All);
            // 
            // langRes1
            // 
            this.langRes1.ControlClass = "SQLdbselect";
            // 
            // lblServer
            // 
            this.lblServer.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblServer.BackColor = System.Drawing.Color.Transparent;
            this.lblServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblServer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblServer.Location = new System.Drawing.Point(12, 36);
            this.langRes1.SetLRSable(this.lblServer, AlleVia.Common.LRSOption.Text);
            this.lblServer.Name = "lblServer";
            this.lblServer.Size = new System.Drawing.Size(43, 16);
            this.lblServer.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblServer.TabIndex = 1;
            this.lblServer.Text = "xServer:";
            // 
            // txtServer
            // 
            this.txtServer.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtServer.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtServer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtServer.Location = new System.Drawing.Point(12, 52);
            this.langRes1.SetLRSable(this.txtServer, AlleVia.Common.LRSOption.Position);
            this.txtServer.Name = "txtServer";
            this.txtServer.ReadOnly = true;
            this.txtServer.Size = new System.Drawing.Size(353, 21);
            this.txtServer.TabIndex = 2;
            // 
            // btnFill
            // 
            this.btnFill.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnFill.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnFill.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
            this.btnFill.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.btnFill.Image = ((System.Drawing.Image)(resources.GetObject("btnFill.Image")));
            this.btnFill.Location = new System.Drawing.Point(368, 52);
            this.langRes1.SetLRSable(this.btnFill, AlleVia.Common.LRSOption.Text);
            this.btnFill.Name = "btnFill";
            this.btnFill.Size = new System.Drawing.Size(24, 21);
            this.btnFill.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnFill.TabIndex = 3;
            this.btnFill.Click += new System.EventHandler(this.btnFill_Click);
            // 
            // SQLdbselect
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.lblServer);
            this.Controls.Add(this.txtServer);
            this.Controls.Add(this.btnFill);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Text);
            this.Name = "SQLdbselect";
            this.Controls.SetChildIndex(this.tlbMain, 0);
            this.Controls.SetChildIndex(this.txtDB, 0);
            this.Controls.SetChildIndex(this.lblWorkingDB, 0);
            this.Controls.SetChildIndex(this.lblUGS, 0);
            this.Controls.SetChildIndex(this.brpUGS, 0);
            this.Controls.SetChildIndex(this.flexDbs, 0);
            this.Controls.SetChildIndex(this.lblDbs, 0);
            this.Controls.SetChildIndex(this.btnFill, 0);
            this.Controls.SetChildIndex(this.txtServer, 0);
            this.Controls.SetChildIndex(this.lblServer, 0);
            ((System.ComponentModel.ISupportInitialize)(this.flexDbs)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
		}

		#endregion

		/// <summary>
		/// Exact, case-sensitive match on column 0, which holds names already stripped of
		/// "xsmp95_", so pass the short name.
		/// </summary>
		protected bool DBExists(string dbname)
		{
			for (int i = 0; i <= flexDbs.Rows.Count - 1; i++)
			{
				if (Convert.ToString(flexDbs[i, 0]) == dbname)
				{
					return true;
				}
			}
			return false;
		}

        protected void SetUpGridSQL(DataTable d,bool isServerLocal=false)
		{
			txtDB.Text = DBName.Replace("xsmp95_", "");
			flexDbs.BeginInit();
			flexDbs.Clear();
			flexDbs.Rows.Count = 0;
			// Clears the selection and GUID versions so nothing from a previous server survives
			// the reload.
			m_select = -1;
			m_GUIDDbList.Clear();

			int i = 0;
			string dbname = null;

			// Sorts only when a "name" column exists; otherwise rows keep their source order.
			if (d.Columns.Contains("name"))
				d.DefaultView.Sort = "name asc";

			foreach (DataRowView r in d.DefaultView)
			{
				dbname = Convert.ToString(r[0]);
				// A positive GUID version keeps the name out of the grid; version 95 also sets
				// m_GUIDDBName.
				int v = BaseDBInfo.GetGuidDbVersionFromName(dbname);
				if (v > 0)
				{
					m_GUIDDbList.Add(v);
					if (v == 95)
					{
						m_GUIDDBName = dbname;
					}
				}
				else if (g_databaseType == DBType.Oracle)
				{
					// Oracle compares in upper case, so "xsmp95_Sales" shows as "SALES"; other
					// types need the exact lower-case prefix.
					if (Convert.ToString(r[0]).ToUpper().StartsWith("xsmp95_".ToUpper()))
					{
						flexDbs.AddItem(Convert.ToString(r[0]).ToUpper().Replace("xsmp95_".ToUpper(), ""));
						if (Convert.ToString(r[0]).ToUpper() == DBName.ToUpper())
						{
							// i counts only rows actually added, so m_select is a valid grid row
							// index.
							m_select = i;
						}
						i++;
					}
				}
				else if (Convert.ToString(r[0]).StartsWith("xsmp95_"))
				{
					flexDbs.AddItem(Convert.ToString(r[0]).Replace("xsmp95_", ""));
					if (Convert.ToString(r[0]).ToUpper() == DBName.ToUpper())
					{
						m_select = i;
					}
					i++;
				}
			}

			// A remote MSSQL server is queried again only to collect GUID versions; a blank server
			// or a GetDBList error skips this silently.
			if (DBTyp == DBType.MSSQL && !Administrative.IsLocalServer(Server))
			{
				Mssqldbcreator db = new Mssqldbcreator();
				DataTable t = null;

				if (!string.IsNullOrWhiteSpace(Server) && db.GetDBList(Server, ref t, false) == Defaultdbcreatorerr.noerror)
				{
					foreach (DataRow r in t.Rows)
					{
						dbname = Convert.ToString(r[0]);
						int v = BaseDBInfo.GetGuidDbVersionFromName(dbname);
						if (v > 0)
						{
							m_GUIDDbList.Add(v);
							if (v == 95)
							{
								m_GUIDDBName = dbname;
							}
						}
					}
				}
			}
			flexDbs.EndInit();
			// Selects a row only when DBName matched one of the listed entries.
			if (m_select > - 1)
				flexDbs.Select(m_select, 0);

			onSelect();
			flexDbs.Refresh();

			// MySQL checks Settings.GUIDServer, while MSSQL uses the chosen Server and needs it
			// non-blank.
			switch (DBTyp)
			{
				case DBType.MySQL:
					MySQLDBCreator db1 = new MySQLDBCreator();
                    if (!db1.GuidDBExists(Settings.GUIDServer))
					{
						String errmsg = "";
                        db1.CreateGuiddb(Settings.GUIDServer, ref errmsg);
                        db1.FillGuidFromOld(Settings.GUIDServer);
                    }
					break;
				case DBType.MSSQL:
					if (!string.IsNullOrWhiteSpace(Server))
					{
						Mssqldbcreator cg = new Mssqldbcreator();
                        if (!cg.GuidDBExists(Server, isServerLocal))
                        {
							String errmsg = "";
                            cg.CreateGuidDB(Server, isServerLocal,ref errmsg);
                            cg.FillGuidFromOld(Server, isServerLocal);
                        }
                    }
					break;
			}
		}

		private void btnFill_Click(object sender, System.EventArgs e)
		{
			m_select = -1;

			// Oracle servers also need a port and SID from their own dialog.
			if (g_databaseType != DBType.Oracle)
			{
				frmDBSrv s = new frmDBSrv(FindForm());

				if (s.ShowDialog() == DialogResult.OK)
				{
					// Lets the closed dialog repaint before the wait cursor and the list load.
					Application.DoEvents();
					Cursor = Cursors.WaitCursor;
					txtServer.Text = s.cmbServer.Text;
					m_Server = txtServer.Text;
					GetList(true);
					Cursor = Cursors.Default;
				}
			}
			else
			{
				frmOracleServer s = new frmOracleServer(FindForm());

				if (s.ShowDialog() == DialogResult.OK)
				{
					Application.DoEvents();
					Cursor = Cursors.WaitCursor;
					txtServer.Text = s.cmbServer.Text;
					m_Server = txtServer.Text;
					m_Port = s.cmbPort.Text;
					m_SID = s.cmbSID.Text;
					GetList(true);
					Cursor = Cursors.Default;
				}
			}
		}

		protected override void OnLoad(System.EventArgs e)
		{
			base.OnLoad(e);
			// Makes the fill button a square as tall as the server box.
			btnFill.Height = txtServer.Height;
			btnFill.Width = txtServer.Height;
        }
        public override void SetUp(string aserver, DBType atyp, string dbname, I_PropArray aSTDProps, bool isServerLocal = false)
        {
            // Both server and database name must be non-empty for the connection to be switched
            // first.
            if (!string.IsNullOrEmpty(aserver) & !string.IsNullOrEmpty(dbname))
            {
                txtServer.Text = aserver;
                m_Server = aserver;
                GetList(false);
                if (atyp == DBType.MSSQL)
                {
                    new Mssqldbcreator();
                }
                else if (atyp == DBType.MySQL)
                {
                    new MySQLDBCreator();
                }
                else if (atyp == DBType.Oracle)
                {
                    new Oracledbcreator();
                }
                // If either the server or the name differs, new connection info is set and
                // applied; otherwise only the existing connection is tested.
                if (Administrative.DBInfo.Server != aserver | Administrative.DBInfo.DBName != dbname)
                {
                    Administrative.DBInfo.SetNewDBInfo(aserver, dbname, atyp, "DB_USER_PLACEHOLDER", "DB_PASSWORD_PLACEHOLDER", "", "", "", true, isServerLocal);
                    Administrative.UseNewDBInfo();
                }
                else
                {
                    Administrative.TestConn();
                }
            }

            // base.SetUp may change m_Server, so the text box is refreshed afterwards.
            base.SetUp(aserver, atyp, dbname, aSTDProps, isServerLocal);

            txtServer.Text = m_Server;
            // Only New is re-enabled, and only when a server is set.
            tbNew.Enabled = false;
            tbDelete.Enabled = false;
            tbWorking.Enabled = false;

            if (!string.IsNullOrEmpty(m_Server.Trim()))
            {
                tbNew.Enabled = true;
                GetList(false);
            }

            if (!string.IsNullOrEmpty(m_Server.Trim()) & !string.IsNullOrEmpty(m_DBName.Trim()))
            {
                FillLangs();
            }
        }

        /// <summary>
        /// Cancelling the credential dialog shows a cannotconnect error in the grid and returns
        /// false.
        /// </summary>
        protected virtual bool PrepareServerNew()
		{
			frmDBCreator fr = new frmDBCreator();
			string stUsr = null;
			string stPw = null;

			fr.Icon = FindForm().Icon;
			fr.Description = string.Format(LocalLRS.GetStr("dbCannotConnectSrv2", null, AlleVia.Common.Language.Default), "\r\n\r\n");

			if (fr.ShowDialog() == DialogResult.OK)
			{
				stUsr = fr.txtUser.Text.Trim();
				stPw = fr.txtPassword.Text.Trim();
			}
			else
			{
				fr.Dispose();
				SetErrGrid(Defaultdbcreatorerr.cannotconnect);
				return false;
			}
			fr.Dispose();
			
			Application.DoEvents();
			FindForm().Cursor = Cursors.WaitCursor;
			bool creatorsuccesful = CreateProfil(stUsr, stPw);
			FindForm().Cursor = Cursors.Default;
						
			return creatorsuccesful;
		}

		/// <summary>
		/// Returns false here, so PrepareServerNew fails unless a subclass overrides this.
		/// </summary>
		protected virtual bool CreateProfil(string usr, string pwd)
		{
			return false;
		}

		protected override string GetFullDbName()
		{
			// Restores the prefix on the current row, the reverse of the stripping in
			// SetUpGridSQL.
			return "xsmp95_" + Convert.ToString(flexDbs[flexDbs.Row, 0]);
		}

		protected override string GetUGS()
		{
			if (!string.IsNullOrEmpty(brpUGS.txtPath.Text))
			{
				string UGSServer = Server;
				UGSServer = UGSServer.Replace("\\", "#");
				// Backslashes become "#", so MSSQL with server "HOST\SQL" and database "db" gives
				// "MSSQL_HOST#SQL_dbAppDB.ugs" under the chosen path, turned into a UNC path.
				return FileServer.GetUNC(FileServer.BuildPath(brpUGS.txtPath.Text, DBTyp + "_" + UGSServer + "_" + DBName + "AppDB.ugs"));
			}
			else
			{
				return "";
			}
		}
	}
}
