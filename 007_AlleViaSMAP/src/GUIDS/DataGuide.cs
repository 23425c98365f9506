/*
 * Holds one GUID authority and, for the database modes, the GUID database client that authority
 * works through. It forwards every GUID request to that authority. Setting Client opens the
 * database, first creating and seeding a missing MySQL or MSSQL GUID database. Setting Authority
 * then builds the authority on the current gdbc, so the client has to be set first. Swapping the
 * authority through ga moves three event subscriptions to the new object; their handlers prompt
 * through the shared static log only in bSpecMode. A lazily created static instance, dg,
 * configured from Settings, serves as the shared default.
 */
using System;
using Microsoft.VisualBasic;
using AlleVia.Common.Streams;
using AlleVia.Common.Streams.Datasets;
using AlleVia.Common;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB.Executive;

namespace AlleVia.SMAP.GUIDS
{
	public class DataGuide:IDisposable
	{
		private GuidAuthority _ga = null;
		/// <summary>
		/// Unhooks the handlers from the previous authority before storing the new one, so the old
		/// object no longer calls into this instance. The new authority gets the same three
		/// handlers. Assigning null only unhooks.
		/// </summary>
		public GuidAuthority ga
		{
			set
			{
				if(_ga != null)
				{
					_ga.NewCatNameEvent -= new GuidAuthority.NewCatNameEventEventHandler(ga_NewCatNameEvent);
					_ga.NewCharEvent -= new GuidAuthority.NewCharEventEventHandler(ga_NewCharEvent);
					_ga.PartMoveEvent -= new GuidAuthority.PartMoveEventEventHandler(ga_PartMoveEvent);
				}

				_ga = value;
			
				if(_ga != null)
				{
					_ga.NewCatNameEvent += new GuidAuthority.NewCatNameEventEventHandler(ga_NewCatNameEvent);
					_ga.NewCharEvent += new GuidAuthority.NewCharEventEventHandler(ga_NewCharEvent);
					_ga.PartMoveEvent += new GuidAuthority.PartMoveEventEventHandler(ga_PartMoveEvent);
				}
			}
			get
			{
				return _ga;
			}
		}

		/// <summary>
		/// Builds a fresh authority for the chosen mode; the two database modes wrap whatever gdbc
		/// holds at that moment. Any failure, including the NotSupportedException for an unknown
		/// mode, is rethrown as GuidConnectException with the mode name prefixed, e.g.
		/// "DB_AUTHORITY: &lt;message&gt;".
		/// </summary>
		public GUID_AUTHORITY Authority
		{
			set
			{
				try
				{
					switch(value)
					{
						case GUID_AUTHORITY.NOT_CONNECTED:
						{
							ga = new EmptyGuidAuthority();
							break;
						}
						case GUID_AUTHORITY.TEST_AUTHORITY:
						{
							ga = new MyGuidAuthority();
							break;
						}
						case GUID_AUTHORITY.GUID_DB_AUTHORITY:
						{
							ga = new GuidDBAuthority(gdbc);
							break;
						}
						case GUID_AUTHORITY.DB_AUTHORITY:
						{
							ga = new SmapDBAuthority(gdbc);
							break;
						}
						case GUID_AUTHORITY.STANDARD_PART_SERVER_AUTHORITY:
						{
							ga = new StandardPartsAuthority();
							break;
						}
						default:
						{
							throw new NotSupportedException("ga=" + value.ToString());
						}
					}
				}
				catch(Exception exc)
				{
					throw new GuidConnectException(value.ToString() + ": " + exc.Message);
				}
			}
			get
			{
				// -1 stands for no authority. Setting NOT_CONNECTED also reads back as -1, because
				// EmptyGuidAuthority reports that value as its Type.
				if(ga == null)
					return (GUID_AUTHORITY)(-1);

				return ga.Type;
			}
		}

		/// <summary>
		/// Public so the constructor taking a ready client can store it directly. Client replaces
		/// it and Dispose releases it.
		/// </summary>
		public GuidDBClient gdbc = null;
		/// <summary>
		/// _NOTCONNECTED disposes and clears the current client; every other mode builds a new
		/// client from Settings. Failures are wrapped in GuidConnectException the same way as for
		/// Authority.
		/// </summary>
		public GUID_DB Client
		{
			set
			{
				try
				{
					switch(value)
					{
						case GUID_DB._NOTCONNECTED:
						{
							if(gdbc != null)
								gdbc.Dispose();

							gdbc = null;
							break;
						}
						case GUID_DB.MYSQL:
						{
							AlleVia.SMAP.Base.DB.Executive.MySQLDBCreator dbc = new AlleVia.SMAP.Base.DB.Executive.MySQLDBCreator();
							// The MySQL GUID database is created and filled from the old data only
							// when it does not exist yet, so these steps run once per server.
							if (!dbc.GuidDBExists(Settings.GUIDServer))
							{
								string retmessage = "";
								dbc.CreateGuiddb(Settings.GUIDServer, ref retmessage);
								dbc.FillGuidFromOld(Settings.GUIDServer);
							}

							gdbc = new mysqlguiddbclient(Settings.GUIDServer, Settings.GUIDDBName, Settings.GUIDUserName,Settings.GUIDPassword);
							break;
						}
						case GUID_DB.ACCESS97:
						{
							// For Access the database is a file; when it is missing, a new one is
							// created in the file's parent folder.
							if(!FileServer.FileExists(Settings.GUIDDBName)) {
								AlleVia.SMAP.Base.DB.Executive.Accessdbcreator dbc = new AlleVia.SMAP.Base.DB.Executive.Accessdbcreator();
								dbc.CreateGuidDB(FileServer.GetParentFolderName(Settings.GUIDDBName));
							}
							gdbc = new accessguiddbclient(Settings.GUIDDBName);
							break;
						}
						case GUID_DB.MSSQL:
						{
							AlleVia.SMAP.Base.DB.Executive.Mssqldbcreator dbc = new AlleVia.SMAP.Base.DB.Executive.Mssqldbcreator();
							if (!dbc.GuidDBExists(Settings.GUIDServer, Settings.IsServerLocal))
							{
								string retmessage = "";
								dbc.CreateGuidDB(Settings.GUIDServer, Settings.IsServerLocal, ref retmessage);
								dbc.FillGuidFromOld(Settings.GUIDServer, Settings.IsServerLocal);
							}

							gdbc = new mssqlguiddbclient(Settings.GUIDServer, Settings.GUIDDBName, Settings.GUIDUserName, Settings.GUIDPassword);
							break;
						}
						case GUID_DB.ORACLE8I:
						{
							gdbc = new oracleguiddbclient(Settings.GUIDServer, Settings.OraclePort, Settings.OracleSID, Settings.GUIDDBName, "", Settings.GUIDPassword);
							break;
						}
							
						case GUID_DB.UGS:
						{
							// The UGS client ignores Settings and always uses these fixed
							// connection values.
							gdbc = new ugsmssqlguiddbclient("localhost", "xCP_localGUIDdb95", "", "");
							break;
						}
						default:
						{
							throw new NotSupportedException("gdbc=" + value.ToString());
						}
					}
				}
				catch(Exception exc)
				{
					throw new GuidConnectException(value.ToString() + ": " + exc.Message);
				}
			}
			get
			{
				// -1 stands for no client.
				if(null == gdbc) return (GUID_DB)(-1);

				return gdbc.Type;
			}
		}

		/// <summary>
		/// Created on first read with the Settings-driven constructor. Connect does the same
		/// without returning it, and later reads share that one instance.
		/// </summary>
		public static DataGuide dg
		{
			get
			{
				if(_dg == null)
					_dg = new DataGuide();

				return _dg;
			}
		}
		public static void Connect()
		{
			if(_dg == null)
				_dg = new DataGuide();
		}
		
		/// <summary>
		/// Any failure while opening the UGS client is swallowed, leaving gdbc as it was.
		/// Settings.GUIDDBType is recorded as UGS only when the client was created, since that
		/// assignment follows it inside the try.
		/// </summary>
		private void ConnectUGS()
		{
			try
			{
				Client = GUID_DB.UGS;
		        Settings.GUIDDBType = GUID_DB.UGS;
			}
			catch(Exception)
			{
			}
		}

		/// <summary>
		/// Opens a GUID database only for the two database authority modes, falling back to the UGS
		/// client when no database type is configured. The authority is set last because the
		/// database authorities are built on gdbc.
		/// </summary>
		public DataGuide()
		{ 
			if(Settings.GUIDAuthorityMode == GUID_AUTHORITY.GUID_DB_AUTHORITY || 
				Settings.GUIDAuthorityMode == GUID_AUTHORITY.DB_AUTHORITY)
			{
				if(Settings.GUIDDBType == GUID_DB._NOTCONNECTED)
					ConnectUGS();
				else
					Client = Settings.GUIDDBType;
			}

			Authority = Settings.GUIDAuthorityMode;
		}
		/// <summary>
		/// Opens the configured database whenever Settings names a database authority mode,
		/// whatever gat asks for.
		/// </summary>
		public DataGuide(GUID_AUTHORITY gat)
		{
			if(Settings.GUIDAuthorityMode == GUID_AUTHORITY.GUID_DB_AUTHORITY | Settings.GUIDAuthorityMode == GUID_AUTHORITY.DB_AUTHORITY)
			{
				Client = Settings.GUIDDBType;
			}

			Authority = gat;
		}
		public DataGuide(GUID_AUTHORITY gat, GUID_DB gdb)
		{
			Client = gdb;
			Authority = gat;
		}
		/// <summary>
		/// Takes an already open client. The authority wraps it, and Dispose later disposes it.
		/// </summary>
		public DataGuide(
			GUID_AUTHORITY gat, GuidDBClient gdbc)
		{
			this.gdbc = gdbc;
			Authority = gat;
		}
		/// <summary>
		/// Builds the client and authority from the parameters rather than from Settings, without
		/// creating missing databases. A database mode with _NOTCONNECTED still falls back to the
		/// UGS client. An unsupported database type throws NotSupportedException unwrapped, and any
		/// other authority mode gets an EmptyGuidAuthority.
		/// </summary>
		public DataGuide(GUID_AUTHORITY gat, 
			GUID_DB gdb,
			string gdbDataBase,
			string gdbServer="",
			string gdbLogin="",
			string gdbPassword="",
			string gdbPort="",
			string gdbSID="")
		{
			switch(gat)
			{
				case GUID_AUTHORITY.GUID_DB_AUTHORITY:
				case GUID_AUTHORITY.DB_AUTHORITY:
				{
					switch(gdb)
					{
						case GUID_DB._NOTCONNECTED:
						{
							ConnectUGS();
							break;
						}
						case GUID_DB.ACCESS97:
						{
							gdbc = new accessguiddbclient(gdbDataBase);
							break;
						}
						case GUID_DB.MYSQL:
						{
							gdbc = new mysqlguiddbclient(gdbServer, gdbDataBase, gdbLogin, gdbPassword);
							break;
						}
						case GUID_DB.MSSQL:
						{
							gdbc = new mssqlguiddbclient(gdbServer, gdbDataBase, gdbLogin, gdbPassword);
							break;
						}
						case GUID_DB.ORACLE8I:
						{
							gdbc = new oracleguiddbclient(gdbServer, gdbPort, gdbSID, gdbDataBase, "",  gdbPassword);
							break;
						}
						default:
						{
							throw new NotSupportedException("gdbc=" + gdb.ToString());
						}
					}

					if(gat == GUID_AUTHORITY.GUID_DB_AUTHORITY)
						ga = new GuidDBAuthority(gdbc);
					else
						ga = new SmapDBAuthority(gdbc);

					break;
				}
				case GUID_AUTHORITY.TEST_AUTHORITY:
				{
					ga = new MyGuidAuthority();
					break;
				}
				case GUID_AUTHORITY.STANDARD_PART_SERVER_AUTHORITY:
				{
					ga = new StandardPartsAuthority();
					break;
				}
				default:
				{
					ga = new EmptyGuidAuthority();
					break;
				}
			}
			
		}

		/// <summary>
		/// The authority is disposed first; setting ga to null through the property then unhooks
		/// the event handlers.
		/// </summary>
		public virtual void Dispose()
		{
			if(ga != null)
			{
				ga.Dispose();
				ga = null;
			}
			if(gdbc != null)
			{
				gdbc.Dispose();
				gdbc = null;
			}
		}

		/// <summary>
		/// Appends connection details to the mode name for the test and database modes. For
		/// example, GUID_DB_AUTHORITY over MSSQL gives "GUID_DB_AUTHORITY user:db@server".
		/// DB_AUTHORITY describes the main database chosen by Settings.DBType, not the GUID client,
		/// and other modes return the bare mode name.
		/// </summary>
		public override string ToString()
		{
			string str="";
			str = Authority.ToString();
			switch(Authority)
			{
				case GUID_AUTHORITY.TEST_AUTHORITY:
				{
					str = str + " " + Settings.GUIDServer;
					break;
				}
				case GUID_AUTHORITY.GUID_DB_AUTHORITY:
					switch(Client)
					{
						case GUID_DB.ACCESS97:
							str = str + " " + Settings.GUIDDBName;
							break;
						case GUID_DB.MYSQL:
						case GUID_DB.MSSQL:
							str = str + " " + Settings.GUIDUserName + ":" + Settings.GUIDDBName + "@" + Settings.GUIDServer;
							break;
						case GUID_DB.ORACLE8I:
							str = str + " " + Settings.GUIDDBName + ":" + Settings.OracleSID + "@" + Settings.OraclePort + "@" + Settings.GUIDServer;
							break;
					}
						break;
				case GUID_AUTHORITY.DB_AUTHORITY:
					switch(Settings.DBType)
					{
						case DBType.ACCESS:
							str = str + " " + Settings.DBName;
							break;
						case DBType.MSSQL:
						case DBType.MySQL:
							str = str + " " + Settings.DBName + "@" + Settings.DBServer;
							break;
						case DBType.Oracle:
							str = str + " " + Settings.DBName + "@" + Settings.OracleSID + "@" + Settings.OraclePort + "@" + Settings.DBServer;
							break;
					}
						break;
			}

			return str;

		}

		/// <summary>
		/// Shared log used by the event handlers and by GuidAuthority. It starts as an EmptyLogMan
		/// and is replaced by the first non-silent caller's log.
		/// </summary>
		public static AlleVia.SMAP.Base.LogMan lm = new AlleVia.SMAP.Base.EmptyLogMan(false);
		/// <summary>
		/// Returns false when there is no authority. In silent mode the authority receives an
		/// EmptyLogMan instead of the caller's log. The two flags are stored on the authority
		/// before it walks the stream.
		/// </summary>
		public bool AssignGUIDs(SMAPInfo si, LogMan lm, bool bSilent=false, bool bWritePartGUID=true, bool bCheckStdCharMatch=true)
		{
			if(ga == null)
				return false;

			AlleVia.SMAP.Base.LogMan logtemp = DataGuide.lm;
			if(bSilent)
			{
				logtemp = lm;
				lm = new EmptyLogMan(false);
			}
			else
			{
				if(DataGuide.lm == null || DataGuide.lm is EmptyLogMan)
					DataGuide.lm = lm;
			}

			ga.bWritePartGUID = bWritePartGUID;
			ga.bCheckStdCharMatch = bCheckStdCharMatch;

			bool retvalue;
			retvalue = ga.AssignGUIDs(si, lm);
			
			if(bSilent)
				lm = logtemp;

			return retvalue;
		}
		[Obsolete("Custom GUIDS were merged with Prop GUIDS. Use AssignPropGUID instead.")]
		public bool  AssignCustomGUID(string strName, ref string guidCustom)
		{
			if(ga == null)
				return false;

			return ga.AssignPropGUID(strName, PROP_CLASS.CUSTOM, ref guidCustom);
		}

		public bool AssignDocGUID(string strPath, ref string guidDoc)
		{
			if(ga == null)
				return false;

			return ga.AssignDocGUID(strPath, ref guidDoc);
		}

		/// <summary>
		/// Returns Guids.EMPTY_GUID when no authority is set.
		/// </summary>
		public string GetDocGUID(string strPath)
		{
			if(ga == null)
				return Guids.EMPTY_GUID;

			return ga.GetDocGUID(strPath);
		}
		/// <summary>
		/// Names of process properties found in the built-in table are answered here without the
		/// authority. The result is true when guidProp already holds the table GUID; otherwise
		/// guidProp is overwritten with it and false reports the change.
		/// </summary>
		public bool AssignPropGUID(string strName, PROP_CLASS nPropClass, ref string guidProp)
		{
			if(ga == null)
				return false;
			if(nPropClass == PROP_CLASS.PROCESS)
			{
				if(htProcProp.Contains(strName))
				{
					string guid = Convert.ToString(htProcProp[strName]);

					if(guid == guidProp)
						return true;

					guidProp = guid;
					return false;
				}
			}

			return ga.AssignPropGUID(strName, nPropClass, ref guidProp);
		}
		/// <summary>
		/// Builds a language table from the parallel arrays, skipping null or empty names, since
		/// Strings.Len returns 0 for them. langs drives the loop, so names needs at least as many
		/// entries. Every row uses property index 0, and that same index goes to the authority.
		/// </summary>
		public bool AssignCharGUID(string[] names, int[] langs, PROP_CLASS nPropClass, UNIT_CLASS nUnitClass, ref string guidChar)
		{
			if(ga == null)
				return false;

			PropertyDataSet.LangDataTable lang = new PropertyDataSet.LangDataTable();
			for(int i=0; i <= langs.Length-1; i++)
			{
				if(Strings.Len(names[i]) > 0)
					lang.AddLangRow(0, langs[i], names[i]);
			}

			return ga.AssignCharGUID(lang, 0, nPropClass, nUnitClass, ref guidChar);
		}
		/// <summary>
		/// Same parallel-array handling as AssignCharGUID; the int version is wrapped in
		/// SmapVersion before the authority sees it.
		/// </summary>
		public bool AssignCatGUID(string[] names, int[] langs, string[] guidChar, int partVer, ref string guidCat)
		{
			if(ga == null)
				return false;

			InfoDataSet.LangInfoDataTable lang = new InfoDataSet.LangInfoDataTable();
			for(int i=0; i <= langs.Length-1; i++)
			{
				if(Strings.Len(names[i]) > 0)
					lang.AddLangInfoRow(langs[i], names[i], "");
			}

			return ga.AssignCatGUID(lang, guidChar, new SmapVersion(partVer), ref guidCat);
		}

		public bool AssignPartGUID(string guidCat, int partVer, ref string guidPart)
		{
			if(ga == null)
				return false;

			return ga.AssignPartGUID(guidCat, new SmapVersion(partVer), ref guidPart);
		}

		/// <summary>
		/// In spec mode a new category name is rejected unless the user answers Yes to the prompt
		/// logged through the shared log. Outside spec mode the args stay untouched.
		/// </summary>
		private void ga_NewCatNameEvent(GuidAuthority.CatNameEventArgs e)
		{
			if(bSpecMode)
			{
				e.Cancel = true;

				if(lm.Log(LocalLRS.GetStr("guidAllowNewCatName") + " '" + e.strCat + "' [" + e.guidCat + "]", (MsgBoxStyle.YesNo | MsgBoxStyle.Question), AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL) == MsgBoxResult.Yes)
				{
					e.Cancel = false;
				}
			}
		}

		/// <summary>
		/// Same veto rule as for category names, applied to new characteristics.
		/// </summary>
		private void ga_NewCharEvent(GuidAuthority.NewCharEventArgs e)
		{
			if(bSpecMode)
			{
				e.Cancel = true;

				if(lm.Log(LocalLRS.GetStr("guidAllowNewChar") + " '" + e.strChar + "'", (MsgBoxStyle.YesNo | MsgBoxStyle.Question), AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL) == MsgBoxResult.Yes)
				{
					e.Cancel = false;
				}
			}
		}

		/// <summary>
		/// In spec mode part moves are always allowed and only reported; outside it, Allow keeps
		/// the value the authority gave it.
		/// </summary>
		private void ga_PartMoveEvent(GuidAuthority.PartMoveEventArgs e)
		{
			if(bSpecMode)
			{
				e.Allow = true;
				lm.Log(LocalLRS.GetStr("guidAllowPartMove") + " " + e.guidDoc + ": " + e.strCatFrom + " >> " + e.strCatTo, MsgBoxStyle.Information, AlleVia.SMAP.Base.LogMan.LOG_MODE.ALL);
			}
		}

		/// <summary>
		/// The PROCESS_ID value indexes ProcessGUIDs directly. Index 0 holds an empty string, and
		/// values past the end of the table throw ArgumentException.
		/// </summary>
		public static string GetProcessPropGUID(PROCESS_ID id)
		{
			if((int)id < ProcessGUIDs.Length)
			{
				return ProcessGUIDs[(int)id];
			}

			throw new System.ArgumentException(id.ToString());
		}
		public static string GetProjectPropNameGUID()
		{
			return "daf1a285afff48f689cddeb8f9904b7e";
		}
		/// <summary>
		/// Turns on the interactive checks in the three event handlers.
		/// </summary>
		public bool bSpecMode = false;
		protected static DataGuide _dg = null;
		/// <summary>
		/// Indexed by PROCESS_ID. Slots 1 to 6 are read both by GetProcessPropGUID and when
		/// htProcProp is built.
		/// </summary>
		private static string[] ProcessGUIDs = new string[]
			{
				"", 
				"a58f0f27836a4508865c4e6349283d11", 
				"b037ec547ae04f2880ecb9fecf8fbdc2", 
				"c2ecc251df504dea8f703fd4dfb67a33", 
				"d62a0aa882c54e1299029282f879fd84", 
				"e1380c45536343918c45f9a6bd6d17e5", 
				"f8a62fe50156433b95696f8e6f1b1b56"
			};
		private static System.Collections.Hashtable m_htProcProp;

		/// <summary>
		/// Built once on first use. For each process id from 1 to 6 and each language from
		/// FirstLang to LastLang, the localized text under key "prp" plus the enum name minus its
		/// first three characters maps to that id's GUID. For example, a member named ABCDrill
		/// would give key "prpDrill". A text shared by two languages or ids keeps its first
		/// mapping, because duplicates are skipped.
		/// </summary>
		protected static System.Collections.Hashtable htProcProp
		{
			get
			{
				if(m_htProcProp == null)
				{
					m_htProcProp = new System.Collections.Hashtable();
					for(int i = 1; i <= 6; i++)
					{
						for(Language l = LocalLRS.FirstLang; l <= LocalLRS.LastLang; l++)
						{
							string str = "prp" + ((PROCESS_ID)i).ToString().Substring(3);
							if(LocalLRS.HasMulStr(str, l) && !(m_htProcProp.Contains(LocalLRS.GetMulStr(str, l))))
							{
								m_htProcProp.Add(LocalLRS.GetMulStr(str, l), ProcessGUIDs[i]);
							}
						}
					}
				}

			
				return m_htProcProp; }
		}
	}

	/// <summary>
	/// Raised by the Client and Authority setters; the message starts with the requested mode.
	/// </summary>
	public class GuidConnectException:MultiLangException
	{
		public GuidConnectException(string det):base(det)
		{
		}
	}
}
