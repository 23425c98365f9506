using System;
using System.Collections.Generic;

using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Utilities;

namespace AlleVia.StdParts.QuickDBLoader
{
	/// <summary>
	/// Command-line entry point whose integer return value is the status reported to the caller.
	/// </summary>
	internal class Program
	{
		/// <summary>
		/// License checking for main dialog start
		/// </summary>
		internal static LicenseClient _lic;

		private static int Main(string[] args)
		{
			string checkErr = null;
			string errorMsg = null;
			try
			{

				BaseSettings.InititializeSettings();

				// Initialize loggers
				LoggerUtils.Init(typeof(Program), "StandardPartsDBLoaderErrLog.txt");
				
				switch(args.Length)
				{
					case 1:

						// Checks if Std Parts db is empty
						if(string.Compare(args[0], "empty", true) == 0)
						{
							// A failed check throws TransformException, which the outer catch maps
							// to APPLICATION_ERROR.
							if(!ConnectToStdParts(out checkErr)) throw new TransformException(checkErr);
							return DBUtils.IsDbEmpty() ? 0 : -10;
						}

						// An unrecognised first argument falls through to REQUIRED_ARGS_MISSING.
						break;

					case 2:

						// Creates new empty std parts db
						if(string.Compare(args[0], "create", true) == 0)
						{
							if(!ConnectToStdParts(out checkErr)) throw new TransformException(checkErr);

							try
							{
								Mssqldbcreator dbc = new Mssqldbcreator();
								string dbName = args[1];
								// The server database gets a prefix, e.g. "parts" becomes
								// "xsmp95_parts", while ConnectDB receives the bare name.
								string fullDBName = "xsmp95_" + dbName;

								if(!dbc.TestServerConnection(Settings.DBServer, 5, Settings.IsServerLocal))
									return -100;
		
								// An existing database is never overwritten; -11 is returned
								// instead.
								if(dbc.DBExists(Settings.DBServer, Settings.IsServerLocal, fullDBName)) return -11;

								// We create profile first so that connection method works...
								dbc.CreateProfile(Settings.DBServer, Settings.IsServerLocal, "", "");
		
								// Connects the mssql database with full access to the database and
								// with the user given database name
								// Passing cache properties makes sure that only existing properties
								// are written into Property Table.
								dbc.ConnectDB(Settings.DBServer, dbName, Cache.StdProperties, Settings.ETargetPlatform.ANY, false, Settings.IsServerLocal);
		
								// set overall database name, because also setting file have to be updated
								Settings.DBName = fullDBName;
								// Success (10) is reported only when the new name is stored in the
								// settings file; otherwise -12.
								if(Settings.SaveSettings()) return 10;

								return -12;
							}
							catch(DBCannotConnectException ex)
							{
								errorMsg = ex.Message;
								return -100;
							}
							catch(MultiLangException ex)
							{
								errorMsg = ex.Message;
								return -1000;
							}
							catch(Exception ex)
							{
								errorMsg = ex.Message;
								return -1000;
							}
						}

						break;

					case 3:

						// Check language
						int langVal = -1;
						if(!int.TryParse(args[0], out langVal))
						{
							errorMsg = LocalLRS.GetStr("dblLanguageArgumentParse", "#Language argument cannot be parsed.");
							return (int)ID_QDBLOADER_CLASS_START_ERROR_DETAILS.LANGUAGE_PARSE;
						}
						// Accepts only the inclusive range from English to SLOVENIAN, so it
						// depends on the numeric order of Language.
						if(langVal < (int)Language.English || langVal > (int)Language.SLOVENIAN)
						{
							errorMsg = string.Format(LocalLRS.GetStr("dblLanguageArgumentValue", "#Provided language command line argument value '{0}' is not valid."), langVal);
							return (int)ID_QDBLOADER_CLASS_START_ERROR_DETAILS.LANGUAGE_VALUE;
						}

						// Check catalogues
						List<int> catList = null;

						// Matches case-insensitively because the argument is upper-cased first; a
						// number is taken only when it names a catalogue.
						if(Enum.TryParse(args[1].ToUpper(), out CATALOGUES argCat) && Enum.IsDefined(typeof(CATALOGUES), argCat))
						{
							switch(argCat)
							{
								case CATALOGUES.ALL:
									catList = new List<int>(Constants.MachineryCatalogItems);
									catList.AddRange(Constants.PipingCatalogItems);
									break;

								case CATALOGUES.MACHINERY:
									catList = new List<int>(Constants.MachineryCatalogItems);
									break;

								case CATALOGUES.PIPING:
									catList = new List<int>(Constants.PipingCatalogItems);
									break;
							}
						}
						else
						{
							errorMsg = LocalLRS.GetStr("dblCatalogueArgumentValue", "#Category command line argument value is not valid.");
							return (int)ID_QDBLOADER_CLASS_START_ERROR_DETAILS.CATALOGUE_VALUE;
						}

						// Check norms
						List<int> normList = null;
						// RemoveEmptyEntries means an argument such as "," gives no entries and is
						// reported as NORM_VALUE.
						string[] normArgs = args[2].Split(new char[] {','}, StringSplitOptions.RemoveEmptyEntries);
						if(normArgs != null && normArgs.Length > 0)
						{
							foreach(string nArg in normArgs)
							{
								// Enum.Parse throws on an unknown norm name, which ends in
								// GENERIC_ERROR; IsDefined drops numeric entries that match no
								// norm, and none left is NORM_VALUE.
								int normInt = (int)Enum.Parse(typeof(AlleVia.Common.Streams.NORM_ID), nArg.ToUpper(), true);
								if(Enum.IsDefined(typeof(AlleVia.Common.Streams.NORM_ID), normInt))
								{
									if(normList == null) normList = new List<int>();
									normList.Add(normInt);
								}
							}
						}
						if(normList == null)
						{
							errorMsg = LocalLRS.GetStr("dblNormArgumentValue", "#Norm command line argument value is not valid.");
							return (int)ID_QDBLOADER_CLASS_START_ERROR_DETAILS.NORM_VALUE;
						}

						// Connection and licence checks come only after all three arguments are
						// validated, so a bad argument never takes a licence.
						if(!ConnectToStdParts(out checkErr)) throw new TransformException(checkErr);

                        LocalDbSupport.CreateNamedInstanceST();

                        DBUtils.TestInstallDbByNameAndDefaultPathConnection();

                        DBUtils.LoadStandardPartsDbFromInstallDb(langVal, Settings.StandardFolder, catList, normList);
						
						LoggerUtils.WriteLog(LocalLRS.GetStr("dblDBConversionOK", "DB Conversion done OK."), true);
						
						return (int)ID_QDBLOADER_CLASS_START_ERROR_DETAILS.NEW_DB_CREATED;
				}

				errorMsg = LocalLRS.GetStr("dblRequiredArgumentsMissing", "#Required command line arguments missing.");
				return (int)ID_QDBLOADER_CLASS_START_ERROR_DETAILS.REQUIRED_ARGS_MISSING;
			}
			catch(TransformException tex)
			{
				errorMsg = string.Format("QuickDBLoaderException:{0}{1}", Environment.NewLine, tex.Message);
				return (int)ID_QDBLOADER_CLASS_START_ERROR_DETAILS.APPLICATION_ERROR;
			}
			catch(Exception ex)
			{
				errorMsg = ex.Message;
				return (int)ID_QDBLOADER_CLASS_START_ERROR_DETAILS.GENERIC_ERROR;
			}
			finally
			{
				// Runs for every exit path, so any message set before an early return is still
				// logged.
				if(!string.IsNullOrEmpty(errorMsg)) LoggerUtils.WriteLog(errorMsg, true);

				// _lic stays null when ConnectToStdParts never ran, so the empty catch keeps
				// release failures from replacing the status code already returned.
				try { _lic.ReleaseLicense(); }
				catch { }
			}
		}

		/// <summary>
		/// Checks configuration and license for connection to StdParts
		/// </summary>
		/// <returns></returns>
		private static bool ConnectToStdParts(out string checkErr)
		{
			// Stays empty when the CAD version check or StartCheck fails, so only a licence
			// failure carries a message.
			checkErr = string.Empty;

			LocalLRS.CommonInit();

			// DB Repair functionality can be accessed from this application, so
			// we should handle this case as well as possible
			if(!AppStarter.CheckCADVersion(true, false)) return false;

			_lic = new LicenseClient(true);
			try
			{
				// An empty catalogue licence list is handled the same as a thrown licence error.
				if(_lic.CatLicInfo(true).Length == 0) throw new Exception("No valid license for Smap3D Standard Parts catalogues.");
			}
			catch(Exception)
			{
				checkErr = LocalLRS.GetStr("strLicNotValidRegistration", "#<strLicNotValidRegistration>");
				return false;
			}

			if(!AppStarter.StartCheck(_lic, true, true, "Quick DB Loader", LIC_PRODUCTS.CATALOGUES)) return false;

			return true;
		}
	}
}
