/*
 * Specializes the base SQL database selection control for Microsoft SQL Server, letting the user
 * choose between a local instance and an external server through two radio-style check boxes.
 * Every database operation creates a fresh Mssqldbcreator and passes cbLocal.Checked as the
 * local-instance flag, so that check box decides how each call connects. Checking either box sets
 * the server field and refreshes the list through GetList. SetUp switches the boxes in code and
 * uses two one-shot flags so that the resulting CheckedChanged events skip the refresh.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using AlleVia.Common;

using C1.Win.C1FlexGrid;

using DevComponents.DotNetBar.Controls;

using AlleVia.Common.UserInterfaces.Controls;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Base.DB.Executive;

using static AlleVia.SMAP.Base.DB.Administrative;
using static AlleVia.SMAP.Base.DB.Executive.Mssqldbcreator;
using static AlleVia.SMAP.Base.LocalLRS;
using static AlleVia.SMAP.Base.Settings;
using Application = System.Windows.Forms.Application;



namespace AlleVia.SMAP.Controls
{
	public class MSSqlDbSelect : SQLdbselect
	{

		private CheckBoxC cbLocal;
		private CheckBoxC cbExternal;


		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// One-shot flags: SetUp raises one before it changes a box in code, and the next
		/// CheckedChanged of that box clears it and returns at once, so the server field, list and
		/// m_IsLocalServer are left unchanged.
		/// </summary>
		bool ignoreNextLocalCheckEvent;
		bool ignoreNextExternalCheckEvent;

		/// <summary>
		/// constructor
		/// </summary>
		public MSSqlDbSelect()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.cbLocal = new CheckBoxC();
			this.cbExternal = new CheckBoxC();
			((System.ComponentModel.ISupportInitialize)(this.flexDbs)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.SuspendLayout();
			// 
			// lblServer
			// 
			this.lblServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblServer.Location = new System.Drawing.Point(12, 62);
			this.langRes1.SetLRSable(this.lblServer, AlleVia.Common.LRSOption.LRSSetText);
			this.lblServer.Size = new System.Drawing.Size(43, 16);
			this.lblServer.TabIndex = 3;
			// 
			// txtServer
			// 
			// 
			// 
			// 
			this.txtServer.Border.Class = "TextBoxBorder";
			this.txtServer.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txtServer.Location = new System.Drawing.Point(12, 84);
			this.langRes1.SetLRSable(this.txtServer, AlleVia.Common.LRSOption.LRSSetEnabled);
			this.txtServer.TabIndex = 4;
			// 
			// btnFill
			// 
			this.btnFill.Location = new System.Drawing.Point(371, 84);
			this.langRes1.SetLRSable(this.btnFill, AlleVia.Common.LRSOption.LRSSetToolTip);
			this.btnFill.Size = new System.Drawing.Size(21, 21);
			this.btnFill.TabIndex = 5;
			// 
			// lblDbs
			// 
			this.lblDbs.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblDbs.Location = new System.Drawing.Point(12, 160);
			this.langRes1.SetLRSable(this.lblDbs, AlleVia.Common.LRSOption.LRSSetText);
			this.lblDbs.Size = new System.Drawing.Size(57, 16);
			this.lblDbs.TabIndex = 8;
			// 
			// flexDbs
			// 
			this.flexDbs.Location = new System.Drawing.Point(12, 182);
			this.langRes1.SetLRSable(this.flexDbs, AlleVia.Common.LRSOption.LRSSetText);
			// 
			// 
			// 
			this.flexDbs.Rows.Count = 10;
			this.flexDbs.Rows.DefaultSize = 20;
			this.flexDbs.Rows.Fixed = 0;
			this.flexDbs.Rows.MinSize = 15;
			this.flexDbs.Size = new System.Drawing.Size(380, 186);
			this.flexDbs.TabIndex = 9;
			// 
			// tlbMain
			// 
			this.langRes1.SetLRSable(this.tlbMain, AlleVia.Common.LRSOption.LRSSetText);
			this.tlbMain.Size = new System.Drawing.Size(380, 26);
			// 
			// tbNew
			// 
			this.langRes1.SetLRSable(this.tbNew, AlleVia.Common.LRSOption.LRSSetToolTip);
			// 
			// tbWorking
			// 
			this.langRes1.SetLRSable(this.tbWorking, AlleVia.Common.LRSOption.LRSSetToolTip);
			// 
			// tbDelete
			// 
			this.langRes1.SetLRSable(this.tbDelete, AlleVia.Common.LRSOption.LRSSetToolTip);
			// 
			// txtDB
			// 
			// 
			// 
			// 
			this.txtDB.Border.Class = "TextBoxBorder";
			this.txtDB.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txtDB.Location = new System.Drawing.Point(12, 133);
			this.langRes1.SetLRSable(this.txtDB, AlleVia.Common.LRSOption.LRSSetText);
			// 
			// lblWorkingDB
			// 
			this.lblWorkingDB.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblWorkingDB.Location = new System.Drawing.Point(12, 111);
			this.langRes1.SetLRSable(this.lblWorkingDB, AlleVia.Common.LRSOption.LRSSetText);
			this.lblWorkingDB.Size = new System.Drawing.Size(94, 16);
			this.lblWorkingDB.TabIndex = 6;
			// 
			// lblUGS
			// 
			this.lblUGS.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblUGS.Location = new System.Drawing.Point(12, 265);
			this.langRes1.SetLRSable(this.lblUGS, AlleVia.Common.LRSOption.LRSSetToolTip);
			this.lblUGS.Size = new System.Drawing.Size(109, 16);
			// 
			// brpUGS
			// 
			this.brpUGS.Location = new System.Drawing.Point(12, 287);
			this.langRes1.SetLRSable(this.brpUGS, AlleVia.Common.LRSOption.LRSSetText);
			this.brpUGS.Size = new System.Drawing.Size(377, 24);
			this.brpUGS.TabIndex = 11;
			// 
			// langRes1
			// 
			this.langRes1.ControlClass = "MSSqlDbSelect";
			// 
			// cbLocal
			// 
			this.cbLocal.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.cbLocal.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			// 
			// 
			// 
			this.cbLocal.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.cbLocal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cbLocal.Location = new System.Drawing.Point(12, 40);
			this.langRes1.SetLRSable(this.cbLocal, AlleVia.Common.LRSOption.LRSSetToolTip);
			this.cbLocal.Name = "cbLocal";
			this.cbLocal.Size = new System.Drawing.Size(47, 16);
			this.cbLocal.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cbLocal.TabIndex = 1;
			this.cbLocal.Text = "Local";
			this.cbLocal.CheckedChanged += new System.EventHandler(this.cbLocal_CheckedChanged);
			// 
			// cbExternal
			// 
			this.cbExternal.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.cbExternal.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			// 
			// 
			// 
			this.cbExternal.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.cbExternal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cbExternal.Location = new System.Drawing.Point(124, 40);
			this.langRes1.SetLRSable(this.cbExternal, AlleVia.Common.LRSOption.LRSSetToolTip);
			this.cbExternal.Name = "cbExternal";
			this.cbExternal.Size = new System.Drawing.Size(62, 16);
			this.cbExternal.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cbExternal.TabIndex = 2;
			this.cbExternal.Text = "External";
			this.cbExternal.CheckedChanged += new System.EventHandler(this.cbExternal_CheckedChanged);
			// 
			// MSSqlDbSelect
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.BackColor = System.Drawing.Color.Transparent;
			this.Controls.Add(this.cbExternal);
			this.Controls.Add(this.cbLocal);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.LRSSetToolTip);
			this.Name = "MSSqlDbSelect";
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
			this.Controls.SetChildIndex(this.cbLocal, 0);
			this.Controls.SetChildIndex(this.cbExternal, 0);
			((System.ComponentModel.ISupportInitialize)(this.flexDbs)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Loads the language list and the default language for the current server and database,
		/// and passes both to SetLanguages.
		/// </summary>
		protected override void FillLangs()
		{
			bool isInLocalInstance = cbLocal.Checked;
			Mssqldbcreator m_db = new Mssqldbcreator();

			SetLanguages(m_db.GetLanguages(Server, DBName, isInLocalInstance), m_db.GetDefaultLang(Server, m_DBName, isInLocalInstance));
		}

		protected override void FillLangs(string _server, string _dbname)
		{
			bool isInLocalInstance = cbLocal.Checked;
			Mssqldbcreator m_db = new Mssqldbcreator();

			SetLanguages(m_db.GetLanguages(_server, _dbname, isInLocalInstance), m_db.GetDefaultLang(_server, _dbname, isInLocalInstance));
		}

		/// <summary>
		/// Runs the base logic, then fills the grid. A blank server gives an empty grid. A
		/// successful listing also enables the New button. An unsupported server shows a notice and
		/// the error grid. Other errors show the error grid unless verbose is true, in which case
		/// PrepareServerNew gets a chance to set up the server first.
		/// </summary>
		protected override void GetList(bool verbose)
		{
			base.GetList(verbose);
			Mssqldbcreator m_db = new Mssqldbcreator();
			DataTable tt = null;

			if (String.IsNullOrWhiteSpace(Server))
			{
				SetUpGridSQL(new DataTable(), cbLocal.Checked);
				return;
			}
			Defaultdbcreatorerr Dberr = m_db.GetDBList(Server, ref tt, true, "", "", cbLocal.Checked);
			if (Dberr == Defaultdbcreatorerr.noerror || Dberr == Defaultdbcreatorerr.UnsupportedServer)
			{
				// An unsupported server gives no list: the notice, and the error in the grid.
				if (Dberr == Defaultdbcreatorerr.UnsupportedServer)
				{
					MsgBox.Create().Show(LocalLRS.GetStr("db.UnsupportedServer"), MessageBoxIcon.Information, FindForm()?.Text);
					SetErrGrid(Dberr);
					return;
				}
				SetUpGridSQL(tt, cbLocal.Checked);
				tbNew.Enabled = true;
				return;
			}

			if (!verbose)
			{
				SetErrGrid(Dberr);
				return;
			}

			// The UGS path is blanked while PrepareServerNew runs and is restored from the saved
			// text afterwards, whichever way that call turns out.
			string strtmp = brpUGS.Text;
			brpUGS.txtPath.Text = "";
			if (PrepareServerNew())
			{
				m_Connected = true;
				tbNew.Enabled = true;
			}
			else
			{
				SetErrGrid(Dberr);
			}
			brpUGS.txtPath.Text = strtmp;
		}

		/// <summary>
		/// The argument is ignored: the context always follows the current state of cbLocal.
		/// </summary>
		protected override void ChangeContext(bool isServerLocal = false)
		{
			base.ChangeContext(cbLocal.Checked);
		}

		/// <summary>
		/// Creates a profile with the given credentials. On success it refreshes the list with
		/// verbose false, so that a listing error does not start another PrepareServerNew attempt.
		/// It then sets up the GUID database if none is present.
		/// </summary>
		protected override bool CreateProfil(string usr, string pwd)
		{
			Mssqldbcreator m_db = new Mssqldbcreator();

			Defaultdbcreatorerr retValue = m_db.CreateProfile(Server, cbLocal.Checked, usr, pwd);

			// Everything went well
			if (retValue == Defaultdbcreatorerr.noerror)
			{
				GetList(false);

				// Wenn es noch keine TableExtensionsdb oder Tableguids gibt, dann sollte es eine geben
				if (GUIDDbPresent == false)  // keine Tableguids vorhanden
				{
					string errs = null;
					m_db.CreateGuidDB(Server, cbLocal.Checked, ref errs);
					m_GUIDDBName = "xCP_localGUIDdb95";
					// Entries found in m_GUIDDbList are copied into the new GUID database. With an
					// empty list, the database is left empty.
					if (m_GUIDDbList.Count > 0)
					{
						// fülle die Tableguidtabelle mit den Daten aus der TableExtensionsdb
						m_db.FillGuidFromOld(Server, cbLocal.Checked, m_GUIDDbList);
					}
				}

				return true;
			}

			MsgBox.Create().Show(LocalLRS.GetStr("strCannotconnectServer"), MessageBoxIcon.Information, FindForm()?.Text);
			return false;
		}

		/// <summary>
		/// Returns true only once the database has been created and listed again. A local instance
		/// requires admin access, tested with empty credentials. onBeforeNewDatabase runs before
		/// the dialog is shown, even if the user then cancels it.
		/// </summary>
		protected override bool OnNewDB(bool UseUGS, ref string AppDBPath)
		{
			Mssqldbcreator m_db = new Mssqldbcreator();

			if (cbLocal.Checked && !m_db.TestAdminAccess(Server, "", ""))
			{
				MsgBox.Create().Show(LocalLRS.GetStr("strAdminOnly"), MessageBoxIcon.Warning, FindForm().Text);
				return false;
			}

			NewDB dlg = new NewDB();
			string errs = null;

			// new database creation started!
			onBeforeNewDatabase();

			dlg.brpDBFolder.Enabled = false;
			dlg.lblDBFolder.Enabled = false;
			dlg.brpAppDBFolder.Enabled = UseUGS;
			dlg.lblAppDBFolder.Enabled = UseUGS;

			dlg.Icon = this.FindForm().Icon;

			//---
			dlg.ShowDialog();
			//---
			if (dlg.IsOK == true)
			{
				// AppDBPath is set as soon as the dialog is confirmed, so the caller gets it even
				// when a later step fails.
				AppDBPath = dlg.brpAppDBFolder.txtPath.Text;
				Application.DoEvents();
				if (DBExists(dlg.txtDBName.Text))
				{
					MsgBox.Create().Show(LocalLRS.GetStr("dbDBAlreadyExists"), MessageBoxIcon.Warning, FindForm().Text);
					return false;
				}

				DataTable tt = null;
				if (!m_db.CreateDB(Server, dlg.txtDBName.Text, ref errs, cbLocal.Checked))
				{
					SetErrGrid(Defaultdbcreatorerr.cannotcreatesmapdb);
					return false;
				}
				if (m_db.GetDBList(Server, ref tt, true, "", "", cbLocal.Checked) == Defaultdbcreatorerr.noerror)
				{
					// The stored name carries the prefix and the text box shows the bare name; for
					// example, entering "Sales" gives m_DBName "xsmp95_Sales" and txtDB "Sales".
					m_DBName = "xsmp95_" + dlg.txtDBName.Text;
					txtDB.Text = dlg.txtDBName.Text;
					SetUpGridSQL(tt, cbLocal.Checked);

					// Wenn es noch keine TableExtensionDb oder Tableguids gibt, dann sollte es eine geben
					if (GUIDDbPresent == false)  // keine Tableguids vorhanden
					{
						m_db.CreateGuidDB(Server, cbLocal.Checked, ref errs);
						m_GUIDDBName = "xCP_localGUIDdb95";
						if (m_GUIDDbList.Count > 0)
						{
							// fülle die Tableguidtabelle mit den Daten aus der TableExtensionsdb
							m_db.FillGuidFromOld(Server, cbLocal.Checked, m_GUIDDbList);
						}
					}

					// set userinterface langugage to english in case Settings.Language had not been set
					if (Settings.SPFMode)
					{
						// Builds the selectable languages from the current UI language, adding
						// English only if it is missing. German gives [German, English]; English
						// alone gives [English]. English becomes the default either way.
						var lang = new ArrSupportedLanguages();
						lang.Add((Language)BaseSettings.Language);
						if (!lang.Contains(Language.English))
						{
							lang.Add(Language.English);
						}
						// set selectable languages:
						Settings.DefaultLanguage = Language.English;
						Settings.SupportedLanguages = lang;
						SetLanguages(lang, Settings.DefaultLanguage);
					}
					// The local flag is saved before ChangeContext and OnDatabaseChanged run, so
					// both see the mode in which the database was created.
					Settings.IsServerLocal = cbLocal.Checked;
					ChangeContext(cbLocal.Checked);
					OnDatabaseChanged();
					return true; // OK
				}
				else
				{
					SetErrGrid(Defaultdbcreatorerr.cannotcreatesmapdb);
				}
			}
			return false;
		}


		protected override bool GetDBList()
		{
			Mssqldbcreator m_db = new Mssqldbcreator();
			DataTable tt = null;
			// Normal, oder keine Gui
			if (m_db.GetDBList(Server, ref tt, true, "", "", cbLocal.Checked) == Defaultdbcreatorerr.noerror)
			{
				SetUpGridSQL(tt, cbLocal.Checked);
				return true;
			}
			return false;
		}

		/// <summary>
		/// On a successful test, it also connects to the database by its name without the prefix.
		/// The test result is returned unchanged whether or not that connection succeeds.
		/// </summary>
		public override eDBtestResult TestDB(string aserver, string aFullDbName)
		{
			Mssqldbcreator m_db = new Mssqldbcreator();
			var result = m_db.Testdb(aserver, cbLocal.Checked, aFullDbName);

			if (result == eDBtestResult.Noerror)
			{
				var dbName = GetDBNameWithoutPrefix(aFullDbName);
				m_db.ConnectDB(aserver, dbName, (I_PropArray)AlleVia.SMAP.Document.Cache.StdProperties, AlleVia.SMAP.Base.Settings.TargetPlatform, false, cbLocal.Checked);
			}

			return result;
		}

		/// <summary>
		/// Strips the "xsmp95_" prefix when it is present; for example, "xsmp95_Sales" gives
		/// "Sales", and "Sales" is returned as is.
		/// </summary>
		private string GetDBNameWithoutPrefix(string dbName)
		{
			if (dbName.StartsWith("xsmp95_"))
			{
				return dbName.Substring("xsmp95_".Length);
			}

			return dbName;
		}

		protected override bool DropDB(string aserver, string aFullDbName, ref string errs)
		{
			Mssqldbcreator m_db = new Mssqldbcreator();
			return m_db.DropDB(aserver, cbLocal.Checked, aFullDbName, ref errs);
		}

		private void cbLocal_CheckedChanged(object sender, EventArgs e)
		{
			// because of event switch with cbExternal check/uncheck
			if (ignoreNextLocalCheckEvent)
			{
				ignoreNextLocalCheckEvent = false;
				return;
			}
			// Checking the box picks a local instance, locks server entry and the fill button, and
			// reloads the list verbosely. Unchecking only updates m_IsLocalServer.
			if (cbLocal.Checked)
			{
				txtServer.Text = GetLocalServerInstance();
				txtServer.Enabled = false;
				lblServer.Enabled = false;
				btnFill.Enabled = false;
				m_Server = txtServer.Text;
				GetList(true);
			}
			m_IsLocalServer = cbLocal.Checked;
		}

		/// <summary>
		/// With several instances, the user chooses in a dialog. If that dialog is cancelled, the
		/// first instance is used. With no instance, a warning is shown and an empty server name is
		/// returned, which makes GetList show an empty grid.
		/// </summary>
		private string GetLocalServerInstance()
		{
			var instances = GetLocalServerInstances();

			if (instances.Count > 1)
			{
				var instanceSelector = new frmLocalDBSelect();
				if (instanceSelector.ShowDialog(this) == DialogResult.OK)
				{
					return instanceSelector.SelectedInstanceName;
				}
			}

			if (instances.Count == 0)
			{
				MsgBox.Create().Show(this, "Local server instance not found", FindForm().Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return string.Empty;
			}

			return instances[0].Item1;
		}

		private void cbExternal_CheckedChanged(object sender, EventArgs e)
		{
			// because of event switch with cbLocal check/uncheck
			if (ignoreNextExternalCheckEvent)
			{
				ignoreNextExternalCheckEvent = false;
				return;
			}

			// Clears the server and re-enables its entry. The verbose GetList then finds a blank
			// server and just shows an empty grid until a server is entered.
			if (cbExternal.Checked)
			{
				txtServer.Text = "";
				m_Server = txtServer.Text;
				txtServer.Enabled = true;
				lblServer.Enabled = true;
				btnFill.Enabled = true;
				GetList(true);
			}
		}

		public override void SetUp(string aserver, DBType atyp, string dbname, I_PropArray aSTDProps, bool isServerLocal = false)
		{
			// Makes sure the box for the requested mode is checked. Every box that SetUp expects
			// to raise an event gets its ignore flag first, so no handler reloads the list here.
			if(isServerLocal)
			{
				if(cbExternal.Checked) 
				{ 
					ignoreNextExternalCheckEvent = true; 
				}

				if(cbLocal.Checked == false)
				{
					ignoreNextLocalCheckEvent = true;
					cbLocal.Checked = true;
				}
			}
			else
			{
				if (cbLocal.Checked)
				{
					ignoreNextLocalCheckEvent = true;
				}

				if (cbExternal.Checked == false)
				{
					ignoreNextExternalCheckEvent = true;
					cbExternal.Checked = true;
				}
			}

			// Set directly because the handlers that would normally update it were told to skip
			// their next event.
			m_IsLocalServer = isServerLocal;
			
			base.SetUp(aserver, atyp, dbname, aSTDProps, isServerLocal);
		}
	}
}
