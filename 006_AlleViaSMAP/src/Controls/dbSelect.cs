using System;
using System.Collections.Generic;
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using static AlleVia.SMAP.Base.DB.Administrative;

namespace AlleVia.SMAP.Controls
{
	/// <summary>
	/// Picks the catalogue database of one database type: lists the databases of a server, makes
	/// one the working database, creates and deletes them. The subclasses hold the per-type code.
	/// </summary>
	public abstract class dbSelect : ControlC
	{
		protected LabelC lblDbs;
		protected C1.Win.C1FlexGrid.C1FlexGrid flexDbs;
		protected ToolBar tlbMain;
		protected ToolBarButton tbNew;
		protected ToolBarButton tbWorking;
		protected ToolBarButton tbDelete;
		protected TextBoxC txtDB;
		protected LabelC lblWorkingDB;
		protected LabelC lblUGS;
		protected ctrBrowsePath brpUGS;

		protected string m_Server = "";
		protected string m_DBName = "";
		protected string m_Port = "";
		protected string m_SID = "";
		protected string m_OraSmapTableSpace = "";
		protected DBType m_dbtyp;
		protected I_PropArray m_stdprops;
		protected bool m_Connected;
		protected bool m_IsLocalServer;
		/// <summary>Row of the working database in the grid, -1 when it is not listed.</summary>
		protected int m_select = -1;
		/// <summary>Versions of the GUID databases found on the server.</summary>
		protected List<int> m_GUIDDbList = new List<int>();
		protected string m_GUIDDBName = "";
		protected string m_wDBtext;

		public event EventHandler BeforeNewDatabase;
		public event EventHandler DatabaseChanged;

		protected dbSelect()
		{
			InitializeComponent();
			m_wDBtext = lblWorkingDB.Text;
		}

		private void InitializeComponent()
		{
			lblWorkingDB = new LabelC { Name = "lblWorkingDB", Text = "Working database", Location = new System.Drawing.Point(12, 80), AutoSize = true };
			txtDB = new TextBoxC { Name = "txtDB", ReadOnly = true, Location = new System.Drawing.Point(12, 96), Size = new System.Drawing.Size(380, 21), Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right };
			lblDbs = new LabelC { Name = "lblDbs", Text = "Databases", Location = new System.Drawing.Point(12, 122), AutoSize = true };
			flexDbs = new C1.Win.C1FlexGrid.C1FlexGrid { Name = "flexDbs", Location = new System.Drawing.Point(12, 138), Size = new System.Drawing.Size(380, 120), Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right };
			flexDbs.Cols.Count = 1;
			flexDbs.Cols.Fixed = 0;
			flexDbs.Rows.Fixed = 0;
			flexDbs.AllowEditing = false;
			flexDbs.ExtendLastCol = true;
			flexDbs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			flexDbs.SelChange += (s, e) => onSelect();
			lblUGS = new LabelC { Name = "lblUGS", Text = "Application database folder", Location = new System.Drawing.Point(12, 264), AutoSize = true };
			brpUGS = new ctrBrowsePath { Name = "brpUGS", Location = new System.Drawing.Point(12, 280), Size = new System.Drawing.Size(380, 24), Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right };
			tbNew = new ToolBarButton("New database");
			tbWorking = new ToolBarButton("Working database") { Enabled = false };
			tbDelete = new ToolBarButton("Delete database") { Enabled = false };
			tlbMain = new ToolBar { Name = "tlbMain", Dock = DockStyle.None, Location = new System.Drawing.Point(12, 4), Size = new System.Drawing.Size(380, 26), Appearance = ToolBarAppearance.Flat, TextAlign = ToolBarTextAlign.Right, Wrappable = false };
			tlbMain.Buttons.AddRange(new[] { tbNew, tbWorking, tbDelete });
			tlbMain.ButtonClick += tlbMain_ButtonClick;
			Controls.AddRange(new Control[] { tlbMain, lblWorkingDB, txtDB, lblDbs, flexDbs, lblUGS, brpUGS });
			Name = "dbSelect";
			Size = new System.Drawing.Size(404, 316);
		}

		#region properties
		public string Server => m_Server;
		public string DBName => m_DBName;
		public DBType DBTyp => m_dbtyp;
		public string Port => m_Port;
		public string SID => m_SID;
		public string OraSmapTableSpace { get => m_OraSmapTableSpace; set => m_OraSmapTableSpace = value; }
		/// <summary>The server and database given to SetUp.</summary>
		public string StartUpServer { get; protected set; }
		public string StartupDB { get; protected set; }
		/// <summary>True when new databases get an application database (UGS) file.</summary>
		public bool UseUGS { get; set; }
		protected bool GUIDDbPresent => m_GUIDDbList.Contains(95);
		/// <summary>The languages of the working database, as FillLangs read them.</summary>
		public ArrSupportedLanguages Languages { get; private set; }
		public Language DefaultLanguage { get; private set; }
		#endregion

		/// <summary>Shows the server and working database and lists the server's databases.</summary>
		public virtual void SetUp(string aserver, DBType atyp, string dbname, I_PropArray aSTDProps, bool isServerLocal = false)
		{
			m_dbtyp = atyp;
			flexDbs.Rows.Count = 0;
			m_select = -1;
			StartupDB = dbname ?? "";
			m_DBName = StartupDB;
			m_Server = aserver ?? "";
			StartUpServer = m_Server;
			m_stdprops = aSTDProps;
			m_IsLocalServer = isServerLocal;
			setupWrk();
		}

		public virtual void SetUpORA(string aserver, string port, string sid, string dbname, string defaultTableSpace, DBType atyp, I_PropArray aSTDProps)
		{
			m_Port = port;
			m_SID = sid;
			m_OraSmapTableSpace = defaultTableSpace;
			SetUp(aserver, atyp, dbname, aSTDProps);
		}

		/// <summary>Shows the working database.</summary>
		protected virtual void setupWrk()
		{
			txtDB.Text = m_DBName.Replace(SQLPrefix, "");
			lblWorkingDB.Text = m_wDBtext;
		}

		protected abstract void FillLangs();
		protected abstract void FillLangs(string _server, string _dbname);
		protected abstract bool OnNewDB(bool UseUGS, ref string AppDBPath);
		protected abstract bool GetDBList();
		public abstract eDBtestResult TestDB(string aserver, string aName);
		protected abstract bool DropDB(string aserver, string aName, ref string errs);
		protected abstract string GetFullDbName();
		protected abstract string GetUGS();

		/// <summary>Reads the server's databases again; the subclasses fill the grid.</summary>
		protected virtual void GetList(bool verbose)
		{
			m_Connected = false;
		}

		/// <summary>Makes the working database the one the program uses.</summary>
		protected virtual void ChangeContext(bool isServerLocal = false)
		{
			DBInfo.SetNewDBInfo(m_Server, m_DBName, m_dbtyp, "", "", m_Port, m_SID, m_OraSmapTableSpace, true, isServerLocal);
			Administrative.ChangeContext(false);
		}

		protected void SetLanguages(ArrSupportedLanguages langs, Language defLang)
		{
			Languages = langs;
			DefaultLanguage = defLang;
		}

		/// <summary>Shows why the list could not be read in place of the list.</summary>
		protected void SetErrGrid(Defaultdbcreatorerr err)
		{
			m_select = -1;
			flexDbs.Rows.Count = 1;
			flexDbs[0, 0] = LocalLRS.GetStr("dbErr_" + err, "#" + err, LocalLRS.Lang);
			tbWorking.Enabled = false;
			tbDelete.Enabled = false;
		}

		/// <summary>A listed database can become the working one or be deleted.</summary>
		protected void onSelect()
		{
			bool sel = flexDbs.Row >= flexDbs.Rows.Fixed && flexDbs.Row < flexDbs.Rows.Count && tbNew.Enabled;
			tbWorking.Enabled = sel;
			tbDelete.Enabled = sel;
		}

		protected void onBeforeNewDatabase()
		{
			BeforeNewDatabase?.Invoke(this, EventArgs.Empty);
		}

		protected void OnDatabaseChanged()
		{
			DatabaseChanged?.Invoke(this, EventArgs.Empty);
		}

		private void tlbMain_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
		{
			Cursor = Cursors.WaitCursor;
			try
			{
				if (e.Button == tbNew) NewDatabase();
				else if (e.Button == tbWorking) SetWorkingDatabase();
				else if (e.Button == tbDelete) DeleteDatabase();
			}
			finally
			{
				Cursor = Cursors.Default;
			}
		}

		/// <summary>Creates a database through the subclass and fills it with the languages and standard properties.</summary>
		protected void NewDatabase()
		{
			string appDBPath = "";
			if (!OnNewDB(UseUGS, ref appDBPath))
				return;
			if (UseUGS)
				brpUGS.txtPath.Text = appDBPath;
			Administrative.OnNewDBFill(m_stdprops, Settings.SupportedLanguages, Settings.DefaultLanguage, GetUGS());
			FillLangs();
		}

		/// <summary>Tests the selected database and, when it is a usable catalogue, makes it the working one.</summary>
		protected void SetWorkingDatabase()
		{
			string name = GetFullDbName();
			eDBtestResult res = TestDB(m_Server, name);
			if (res != eDBtestResult.Noerror)
			{
				MsgBox.Create().Show(LocalLRS.GetStr("dbTest_" + res, "#" + res, LocalLRS.Lang), MessageBoxIcon.Warning, FindForm()?.Text);
				return;
			}
			m_DBName = name;
			m_select = flexDbs.Row;
			setupWrk();
			ChangeContext(m_IsLocalServer);
			OnDatabaseChanged();
			FillLangs();
		}

		/// <summary>Drops the selected database after asking, then lists again.</summary>
		protected void DeleteDatabase()
		{
			string name = GetFullDbName();
			if (MsgBox.Create().Show(LocalLRS.GetStr("dbDeleteDB", "#Delete the database?", LocalLRS.Lang) + " " + name, MessageBoxButtons.YesNo, MessageBoxIcon.Question, FindForm()?.Text) != DialogResult.Yes)
				return;
			string errs = "";
			if (!DropDB(m_Server, name, ref errs))
			{
				MsgBox.Create().Show(errs, MessageBoxIcon.Warning, FindForm()?.Text);
				return;
			}
			if (string.Equals(name, m_DBName, StringComparison.OrdinalIgnoreCase))
			{
				m_DBName = "";
				setupWrk();
			}
			GetDBList();
		}
	}
}
