/*
 * A Windows Forms control, derived from SQLdbselect, that sends each database task to a fresh
 * MySQLDBCreator: listing databases, loading languages, creating a profile, creating a new
 * database, testing one and dropping one. The base class calls these overridden hooks. Database
 * lists come back through SetUpGridSQL and failures through SetErrGrid. Inherited state such as
 * Server, m_DBName, m_GUIDDBName and m_GUIDDbList is read and updated here.
 */
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

using AlleVia.SMAP.Base;
using AlleVia.Common;
using AlleVia.SMAP.Base.Controls;
using static AlleVia.SMAP.Base.DB.Administrative;
using AlleVia.SMAP.Base.DB.Executive;

namespace AlleVia.SMAP.Controls
{
	public class MysqlDbSelect : SQLdbselect
	{
		private System.ComponentModel.IContainer components;
		public MysqlDbSelect()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();


		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			((System.ComponentModel.ISupportInitialize)(this.flexDbs)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.SuspendLayout();
			// 
			// lblServer
			// 
			this.lblServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.lblServer, LRSOption.Include);
			this.lblServer.Size = new System.Drawing.Size(43, 16);
			// 
			// txtServer
			// 
			this.txtServer.Border.Class = "TextBoxBorder";
			this.txtServer.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.txtServer, LRSOption.Exclude);
			// 
			// btnFill
			// 
			this.langRes1.SetLRSable(this.btnFill, LRSOption.Include);
			this.btnFill.Size = new System.Drawing.Size(21, 21);
			// 
			// lblDbs
			// 
			this.lblDbs.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.lblDbs, LRSOption.Default);
			this.lblDbs.Size = new System.Drawing.Size(57, 16);
			// 
			// flexDbs
			// 
			this.langRes1.SetLRSable(this.flexDbs, LRSOption.Default);
			this.flexDbs.Rows.Count = 10;
			this.flexDbs.Rows.DefaultSize = 20;
			this.flexDbs.Rows.Fixed = 0;
			this.flexDbs.Rows.MinSize = 15;
			// 
			// tlbMain
			// 
			this.langRes1.SetLRSable(this.tlbMain, LRSOption.Default);
			this.tlbMain.Size = new System.Drawing.Size(380, 26);
			// 
			// tbNew
			// 
			this.langRes1.SetLRSable(this.tbNew, LRSOption.Include);
			// 
			// tbWorking
			// 
			this.langRes1.SetLRSable(this.tbWorking, LRSOption.Include);
			// 
			// tbDelete
			// 
			this.langRes1.SetLRSable(this.tbDelete, LRSOption.Include);
			// 
			// txtDB
			// 
			this.txtDB.Border.Class = "TextBoxBorder";
			this.txtDB.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.txtDB, LRSOption.Default);
			// 
			// lblWorkingDB
			// 
			this.lblWorkingDB.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.lblWorkingDB, LRSOption.Default);
			this.lblWorkingDB.Size = new System.Drawing.Size(94, 16);
			// 
			// lblUGS
			// 
			this.lblUGS.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.lblUGS, LRSOption.Include);
			this.lblUGS.Size = new System.Drawing.Size(109, 16);
			// 
			// brpUGS
			// 
			this.langRes1.SetLRSable(this.brpUGS, LRSOption.Default);
			// 
			// langRes1
			// 
			this.langRes1.ControlClass = "MysqlDbSelect";
			// 
			// MysqlDbSelect
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96.0F, 96.0F);
			this.langRes1.SetLRSable(this, LRSOption.Include);
			this.Name = "MysqlDbSelect";
			((System.ComponentModel.ISupportInitialize)(this.flexDbs)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		protected override void FillLangs()
		{
			MySQLDBCreator dc = new MySQLDBCreator();

			this.SetLanguages(dc.GetLanguages(Server, DBName, true),
				dc.GetDefaultLang(Server, m_DBName, true));

		}
		/// <summary>
		/// Same lookup as the parameterless overload, but it uses the given server and database
		/// instead of the stored ones.
		/// </summary>
		protected override void FillLangs(string _server,string _dbname)
		{
			MySQLDBCreator dc = new MySQLDBCreator();

			this.SetLanguages(dc.GetLanguages(_server, _dbname, true),
				dc.GetDefaultLang(_server, _dbname, true));

		}
		protected override void GetList(bool verbose)
		{
			// The base list logic runs first. On a successful fetch the grid is filled and New is
			// enabled.
			base.GetList (verbose);
			MySQLDBCreator dc = new MySQLDBCreator();
				
			DataTable dbs = null;
			Defaultdbcreatorerr err =  dc.GetDBList(Server, ref dbs);
			if( err == Defaultdbcreatorerr.noerror )
			{
               SetUpGridSQL(dbs,false);
				tbNew.Enabled=true;
				return;
			}

			// In quiet mode a failed fetch only shows its error in the grid.
			if (!verbose)
			{
				this.SetErrGrid(err);
				return;
			}

			// The UGS path text is saved and cleared while PrepareServerNew runs, then restored
			// whether or not that call succeeds.
			string insitepath = this.brpUGS.Text;
			this.brpUGS.txtPath.Text = "";
			if( this.PrepareServerNew())
			{
				m_Connected = true;
				tbNew.Enabled = true;
			}
			else
			{
				this.SetErrGrid(err);
			}
			this.brpUGS.txtPath.Text = insitepath;
            
		}
		protected override bool CreateProfil(string usr, string pwd)
		{
			MySQLDBCreator dc = new MySQLDBCreator();
			if(dc.Createprofil(Server, usr,pwd) == Defaultdbcreatorerr.noerror)
			{
				// The list is reread quietly before GUIDDbPresent is checked.
				GetList(false);
				if (!GUIDDbPresent)
				{
					// With no GUID database, one is created and its name recorded. Entries are
					// copied from m_GUIDDbList only when that list is non-empty.
					string err = null;
					dc.CreateGuiddb(Server, ref err);
					m_GUIDDBName = "xCP_localGUIDdb95";
					if(m_GUIDDbList.Count > 0)
					{
						//fill GUID from local GUID 
						MySQLDBCreator.FillGuidFromOld(Server, this.m_GUIDDbList);
					}
				}
				return true;
			}

			// FindForm()?.Text allows this message to appear even when the control is not hosted
			// on a form.
			MsgBox.Create().Show(LocalLRS.GetStr("strCannotconnectServer"),MessageBoxIcon.Asterisk, this.FindForm()?.Text);

			return false;
		}
		protected override bool OnNewDB(bool UseUGS, ref string AppDBPath)
		{
			NewDB dlg = new NewDB ();
			string err=null;
			MySQLDBCreator mysqlCreator = new MySQLDBCreator();
			this.onBeforeNewDatabase();
			// The database-folder fields are always disabled. The app-database folder is enabled
			// only when UseUGS is true.
			dlg.brpDBFolder.Enabled = false;
			dlg.lblDBFolder.Enabled = false;
			dlg.brpAppDBFolder.Enabled = UseUGS;
			dlg.lblAppDBFolder.Enabled = UseUGS;			
			dlg.Icon=this.FindForm().Icon;
			dlg.ShowDialog();
			if (dlg.IsOK)
			{
				AppDBPath = dlg.brpAppDBFolder.txtPath.Text;
				System.Windows.Forms.Application.DoEvents();
				// A duplicate name returns false before anything is created.
				if (this.DBExists(dlg.txtDBName.Text))
				{
					MsgBox.Create().Show(LocalLRS.GetStr("dbDBAlreadyExists"),MessageBoxIcon.Warning, this.FindForm().Text);
					return false;
				}
				DataTable dbs = null;
				mysqlCreator.CreateDB(Server, dlg.txtDBName.Text, ref err);
				if (!string.IsNullOrEmpty(err))
				{
					this.SetErrGrid( Defaultdbcreatorerr.cannotcreatesmapdb);
					return false;
				}
				 
				// A reported create error stops here. Otherwise success is judged by whether the list can
				// be reread afterwards.
				if ( mysqlCreator.GetDBList(Server, ref dbs) == Defaultdbcreatorerr.noerror )
				{
					// The stored name gets a prefix and the textbox keeps the plain name. For
					// example, entering "sales" sets m_DBName to "xsmp95_sales" while txtDB shows
					// "sales".
					m_DBName = "xsmp95" + "_" +  dlg.txtDBName.Text;
					txtDB.Text = dlg.txtDBName.Text;
					this.SetUpGridSQL(dbs, false);
					if (!GUIDDbPresent)
					{
						mysqlCreator.CreateGuiddb(Server, ref err);
						m_GUIDDBName = "xCP_localGUIDdb95";
						if(m_GUIDDbList.Count > 0)
						{
							//fill GUID from local GUID 
							MySQLDBCreator.FillGuidFromOld(Server, this.m_GUIDDbList);
						}


					}

					// The context change and notification happen only after the grid and the GUID
					// database are set up.
					ChangeContext (false);
					OnDatabaseChanged();
					return true;
				}
				else
				{
					this.SetErrGrid( Defaultdbcreatorerr.cannotcreatesmapdb);
				}
			}
			return false;
		}
		protected override bool GetDBList()
		{
			MySQLDBCreator dc = new MySQLDBCreator();

			DataTable dbs = null;
			if ( dc.GetDBList(Server, ref dbs)== Defaultdbcreatorerr.noerror )
			{
				this.SetUpGridSQL(dbs,false);
				return true;
			}
			return false;
		}
		
		public override eDBtestResult TestDB(string aserver, string aName)
		{
			// The initial value is always replaced by the creator's result.
			eDBtestResult rc = eDBtestResult.Noerror;
			MySQLDBCreator dc = new MySQLDBCreator();
			rc = dc.Testdb(aserver, false,aName);
			return rc;
		}
		
		protected override bool DropDB(string aserver, string aName, ref string  errs)
		{
			MySQLDBCreator dc = new MySQLDBCreator();
			// Returns the creator's result, with error text passed back through errs.
			return dc.DropDB(aserver, aName, ref errs);
		}
	}
}
