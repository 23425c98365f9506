/*
 * Adapts the SQL database selector to Oracle schemas. Each operation here creates its own
 * Oracledbcreator and passes the control's Server, Port and SID, so listing, testing, creating and
 * dropping schemas all target that one instance. SetUpORA is the entry point: it stores the
 * connection values, refreshes the schema grid, then updates DBInfo or tests the existing
 * connection, shows the working schema and loads the languages. GetList and GetDBList also reread
 * the shared OraSmapTableSpace from the server before they fill the grid.
 */
using System;
using System.Windows.Forms;
using System.Data;
using AlleVia.SMAP.Base.Controls;
using static AlleVia.SMAP.Base.DB.Administrative;
using AlleVia.SMAP.Base.DB.Executive;
using static AlleVia.SMAP.Base.LocalLRS;

namespace AlleVia.SMAP.Controls
{

	public partial class OracleDbSelect : SQLdbselect
	{
		public OracleDbSelect() : base()
		{
			//This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Runs after InitializeComponent so the base class receives the label text the
			// designer set.
			base.m_wDBtext = this.lblWorkingDB.Text;
		}

		protected override void setupWrk()
		{
			// A null SID shows an empty box instead.
			if (SID != null)
				txtSID.Text = SID;
			else
				txtSID.Text = "";

			base.setupWrk();
		}

		protected override void FillLangs()
		{
			AlleVia.Common.Language defaultLanguage;
			Oracledbcreator creator = new Oracledbcreator();
			var languages = creator.GetLanguagesORA(Server, Port, SID, DBName);
			defaultLanguage = creator.GetDefaultLangORA(Server, Port, SID, DBName);
			SetLanguages(languages, defaultLanguage);
		}

		/// <summary>
		/// Reads the control's Server, Port, SID and DBName, not its arguments, so it gives the
		/// same result as the parameterless overload.
		/// </summary>
		protected override void FillLangs(string _server, string _dbname)
		{
			AlleVia.Common.Language defaultLanguage;
			Oracledbcreator creator = new Oracledbcreator();
			var languages = creator.GetLanguagesORA(Server, Port, SID, DBName);
			defaultLanguage = creator.GetDefaultLangORA(Server, Port, SID, DBName);
			SetLanguages(languages, defaultLanguage);
		}

		/// <summary>
		/// Unlike the overloads above, queries with the values passed in rather than the control's
		/// properties.
		/// </summary>
		protected void FillLangsORA(string _server, string _port, string _sid, string _dbname)
		{
			AlleVia.Common.Language defaultLanguage;
			Oracledbcreator creator = new Oracledbcreator();
			var languages = creator.GetLanguagesORA(_server, _port, _sid, _dbname);
			defaultLanguage = creator.GetDefaultLangORA(_server, _port, _sid, _dbname);
			SetLanguages(languages, defaultLanguage);
		}

		protected override void GetList(bool verbose)
		{
			// The base listing runs first, then the Oracle query. The tablespace lookup below runs
			// whatever that query returns.
			base.GetList(verbose);
			Oracledbcreator creator = new Oracledbcreator();
			DataTable table = null;
			var result = creator.GetDBList(Server, Port, SID, ref table);
			var default_tablespace = OraSmapTableSpace;
			string defaulfTableSpace_User = "";
			// The lookup starts from the current OraSmapTableSpace; its second ref argument is a
			// local that is thrown away.
			creator.GetOraSmapTableSpaceName(Server, Port, SID, ref default_tablespace, ref defaulfTableSpace_User);
			OraSmapTableSpace = default_tablespace;
			// Only noerror and UnsupportedServer enter this branch; every other result goes to the
			// else branch.
			if (result == Defaultdbcreatorerr.noerror || result == Defaultdbcreatorerr.UnsupportedServer)
			{
				// An unsupported server gives no list: the notice, and the error in the grid.
				if (result == Defaultdbcreatorerr.UnsupportedServer)
				{
					IMsgBox msg = MsgBox.Create();
					msg.Show(GetStr("db.UnsupportedServer"), MessageBoxIcon.Error);
					SetErrGrid(result);
					return;
				}
				SetUpGridSQL(table, false);

				tbNew.Enabled = true;
			}
			else
			{
				// Non-verbose calls only put the error in the grid. Verbose calls first try
				// PrepareServerNew.
				if (!verbose)
				{
					SetErrGrid(result);
				}
				else
				{
					// Holds brpUGS.Text and writes it back to txtPath after PrepareServerNew,
					// whether or not that call succeeds. txtPath stays empty during the call.
					string tmp = brpUGS.Text;

					brpUGS.txtPath.Text = "";

					if (PrepareServerNew())
					{
						m_Connected = true;
						tbNew.Enabled = true;
					}
					else
					{
						SetErrGrid(result);
					}

					brpUGS.txtPath.Text = tmp;
				}
			}
		}

		protected override bool CreateProfil(string usr, string pwd)
		{
			return false;
		}


		public override void SetUpORA(string aserver, string port, string sid, string dbname, string defaultTableSpace, Base.DB.Executive.DBType atyp, Base.I_PropArray aSTDProps)
		{
			// All five values must be non-empty to connect; otherwise the stored connection fields
			// keep their old values.
			if (!string.IsNullOrEmpty(aserver) && !string.IsNullOrEmpty(dbname) && !string.IsNullOrEmpty(port) && !string.IsNullOrEmpty(sid) && !string.IsNullOrEmpty(defaultTableSpace))
			{
				txtServer.Text = aserver;
				m_Server = aserver;
				m_Port = port;
				m_SID = sid;
				m_OraSmapTableSpace = defaultTableSpace;

				GetList(false);

				Oracledbcreator RawOra = new Oracledbcreator();
				// DBInfo is replaced only when the server or the schema name differs; otherwise
				// the current connection is just tested.
				if (DBInfo.Server != aserver || DBInfo.DBName != dbname)
				{
					DBInfo.SetNewDBInfo(aserver, dbname, atyp, "", "DB_PASSWORD_PLACEHOLDER", port, sid, defaultTableSpace);
					UseNewDBInfo();
				}
				else TestConn();
			}
			
			m_dbtyp = atyp;

			// Clearing runs after the first GetList; the second GetList below refills the grid
			// when a server is set.
			flexDbs.Rows.Count = 0;
			m_select = -1;

			StartupDB = dbname;
			m_DBName = dbname;
			// Strips the internal prefix for display, for example "xsmp95_Plant" shows as "Plant".
			// OnNewDB adds the same prefix back.
			txtDB.Text = m_DBName.Replace("xsmp95_", "");
			m_Server = aserver;
			StartUpServer = m_Server;

			m_stdprops = aSTDProps;

			try
			{
				// Any exception from setupWrk is discarded so the rest of the setup still runs.
				setupWrk();
			}
			catch (Exception)
			{
			}

			txtServer.Text = m_Server;
			txtSID.Text = m_SID;
			// All buttons start disabled; only tbNew is enabled again, and only when the server
			// name is not blank.
			tbNew.Enabled = false;
			tbDelete.Enabled = false;
			tbWorking.Enabled = false;

			if (!string.IsNullOrEmpty(m_Server.Trim()))
			{
				tbNew.Enabled = true;
				GetList(false);
			}
			if (!string.IsNullOrEmpty(m_Server.Trim()) && !string.IsNullOrEmpty(m_DBName.Trim()))
			{
				FillLangs();
			}
		}

		protected override bool OnNewDB(bool UseUGS, ref string AppDBPath)
		{
			NewOracleSchema frm = new NewOracleSchema();
			string ORA_error = null;
			Oracledbcreator creator = new Oracledbcreator();
			this.onBeforeNewDatabase();

			bool domodel = false;
			string lang = "";
			string dept = "";
			string des = "";
			string sys = "";

			frm.brpDBFolder.Enabled = false;
			frm.lblDBFolder.Enabled = false;
			frm.brpAppDBFolder.Enabled = UseUGS;
			frm.lblAppDBFolder.Enabled = UseUGS;

			frm.Icon = this.FindForm().Icon;
			frm.ShowDialog();

			if (frm.IsOK)
			{
				AppDBPath = frm.brpAppDBFolder.txtPath.Text;
				Application.DoEvents();
				// An existing name shows a warning and returns false before anything is created.
				if (this.DBExists(frm.txtDBName.Text))
				{
					var msg = MsgBox.Create();
					msg.Show(GetStr("strSchemaAlreadyExists"), MessageBoxIcon.Warning, this.FindForm().Text);
					return false;
				}
				DataTable table = null;
				// The tablespace is looked up only when none is known. If it is still empty after
				// the lookup, creation stops.
				if (string.IsNullOrEmpty(OraSmapTableSpace))
				{
					// Informations not given, we guess them
					var default_tablespace = OraSmapTableSpace;
					creator.GetOraSmapTableSpaceName(Server, Port, SID, ref default_tablespace, ref ORA_error);
					OraSmapTableSpace = default_tablespace;

					if (string.IsNullOrEmpty(OraSmapTableSpace))
					{
						// Error, we cannot continue, we exit
						var msg = MsgBox.Create();
						msg.Show(GetStr("strCannotSelectOraTableSpace"), MessageBoxIcon.Asterisk, this.FindForm().Text);
						return false;
					}
				}
				// A local is passed by ref so that CreateDB can change the tablespace, and its
				// result is written back afterwards.
				var default_ts_local = OraSmapTableSpace;
				// Reset so that only an error from CreateDB is checked below, not one left over
				// from the tablespace lookup.
				ORA_error = null;
				creator.CreateDB(Server, Port, SID, frm.txtDBName.Text, ref default_ts_local, ref ORA_error, domodel, lang, dept, des, sys);
				OraSmapTableSpace = default_ts_local;
				if (!string.IsNullOrEmpty(ORA_error))
				{
					var msg = MsgBox.Create();
					msg.Show(ORA_error, MessageBoxIcon.Error, this.FindForm().Text);
					return false;
				}
				if (creator.GetDBList(Server, Port, SID, ref table) == Defaultdbcreatorerr.noerror)
				{
					// The internal name keeps the prefix; the text box shows the bare name.
					m_DBName = "xsmp95_" + frm.txtDBName.Text;
					txtDB.Text = frm.txtDBName.Text;

					m_GUIDDbList.Clear();
					this.SetUpGridSQL(table, false);
					// If no GUID schema is present, one is created. FillGuidfromOld runs only when
					// m_GUIDDbList has entries after the grid rebuild.
					if (!this.GUIDDbPresent)
					{
						creator.CreateGuidDB(Server, Port, SID, OraSmapTableSpace, ref ORA_error);
						m_GUIDDBName = "xCP_localGUIDdb90";
						if (m_GUIDDbList.Count > 0)
							creator.FillGuidfromOld(Server, m_GUIDDbList);
					}

					ChangeContext(false);

					OnDatabaseChanged();
					return true;
				}
				else SetErrGrid(Defaultdbcreatorerr.cannotcreatesmapdb);
			}
			// Reached when the dialog is not confirmed or the list cannot be reloaded.
			return false;
		}

		protected override bool GetDBList()
		{
			// Does the same as GetList but shows no messages, and reports whether the list loaded.
			Oracledbcreator creator = new Oracledbcreator();
			System.Data.DataTable table = null;
			if (creator.GetDBList(Server, Port, SID, ref table) == Defaultdbcreatorerr.noerror)
			{
				string ORA_error = "";
				var default_tablespace = OraSmapTableSpace;
				creator.GetOraSmapTableSpaceName(Server, Port, SID, ref default_tablespace, ref ORA_error);
				OraSmapTableSpace = default_tablespace;
				SetUpGridSQL(table, false);
				return true;
			}
			return false;
		}

		public override eDBtestResult TestDB(string aserver, string aName)
		{
			Oracledbcreator OracleCreator = new Oracledbcreator();
			// Port and SID come from the control; only the server and the schema name come from
			// the arguments.
			return OracleCreator.TestdbORA(aserver, Port, SID, aName);
		}

		protected override bool DropDB(string aserver, string aName, ref string errs)
		{
			Oracledbcreator creator = new Oracledbcreator();
			return creator.DropDB(aserver, Port, SID, aName, ref errs);
		}



	}
}
