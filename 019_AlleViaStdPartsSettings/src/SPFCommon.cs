/*
 * Provides a standard-parts settings page for the administrator host, plus a silent command-line
 * mode that writes default settings. The plugin creates its SettingsControl lazily on the first
 * read of UserControl. In silent mode, Run parses the arguments. Only when both /s and /spf are
 * given does it call SaveDefaultSettings, which fills the static SMAP.Base.Settings values, sets
 * up a local MSSQL database if one is found, creates the folder tree through
 * SPFCommon.CreateFolders and then saves.
 */
using System;
using System.IO;
using AlleVia.SMAP.Base;
using FileServer = AlleVia.SMAP.Base.FileServer;
using Settings = AlleVia.StdParts.Settings;
using System.Drawing;
using AlleVia.Common.UserInterfaces.Administrator;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Document;
using System.Collections.Generic;
using System.Windows.Forms;
using AlleVia.Common;

namespace AlleVia.StdParts.Settings
{
	internal class SPFCommon
	{
		/// <summary>
		/// Needs StandardFolder, WorkingFolder, GeneratingFolder and HTMLFolder set beforehand. A
		/// null or empty version becomes "19.00", giving
		/// StandardFolder\3D-Standard_Parts_V19.00\Parent_Parts.
		/// </summary>
		public static void CreateFolders(string version)
		{
			version = string.IsNullOrEmpty(version) ? "19.00" : version;
			string fSParentPartsFolder = Path.Combine(SMAP.Base.Settings.StandardFolder, "3D-Standard_Parts_V" + version, "Parent_Parts");
			string navigationFolder = Path.Combine(SMAP.Base.Settings.StandardFolder, "Navigation");
			string previewsFolder = Path.Combine(SMAP.Base.Settings.StandardFolder, "Previews");
			string previewsFolder2 = Path.Combine(SMAP.Base.Settings.StandardFolder, "Previews2");
			FileServer.CreateDir(SMAP.Base.Settings.StandardFolder);
			FileServer.CreateDir(SMAP.Base.Settings.WorkingFolder);
			FileServer.CreateDir(SMAP.Base.Settings.GeneratingFolder);
			FileServer.CreateDir(SMAP.Base.Settings.HTMLFolder);
			FileServer.CreateDir(fSParentPartsFolder);
			FileServer.CreateDir(navigationFolder);
			FileServer.CreateDir(previewsFolder);
			FileServer.CreateDir(previewsFolder2);
		}
	}

	[AdministratorPlugin("StdPartsPlugin")]
	public class StdPartsAdminPlugin : IAdministratorPlugin, ISilentMode
	{
		private Control _control;
            
		/// <summary>
		/// Is false while no control exists or when the control does not implement IDirty.
		/// </summary>
		public bool IsDirty => (_control as IDirty)?.IsDirty ?? false;

		public Control UserControl
		{
			get
			{
				if (_control == null)
				{
					Initialize();
				}
				return _control;
			}
		}

		public Padding ControlPadding => new Padding(0);

		/// <summary>
		/// Requires the control to exist already, through UserControl or Initialize; otherwise the
		/// member access on the null cast throws.
		/// </summary>
		public Image Image => ((SettingsControl)_control).imlImages.Images[0];

		public string GUID => "ED032B34-3203-44BE-BB37-9325AD161C51";

		public string Name => LocalLRS.GetStr("pmaStandardPartsTab", "#Settings");

		public string Description => LocalLRS.GetStr("pmaStandardPartsDescription", "#Set required Standard Parts settings");

		public int Order => -5000;

		/// <summary>
		/// Each call replaces any earlier control, so unsaved state in it is dropped.
		/// </summary>
		public void Initialize()
		{
			_control = new SettingsControl
			{
				Dock = DockStyle.Fill
			};
		}

		/// <summary>
		/// InititializeSettings runs first and ConfigFolder is set next, because every path below
		/// is derived from ConfigFolder. For config "C:\cfg", StandardFolder and GeneratingFolder
		/// both become "C:\cfg\Standard parts".
		/// </summary>
		private void SaveDefaultSettings(string config, string version)
		{
			SMAP.Base.BaseSettings.InititializeSettings();
			SMAP.Base.BaseSettings.ConfigFolder = config;
			SMAP.Base.Settings.TargetPlatform = SMAP.Base.Settings.ETargetPlatform.TPlatform_3DEXPERIENCE;
			SMAP.Base.Settings.SMAPFolder = SMAP.Base.BaseSettings.ConfigFolder;
			SMAP.Base.Settings.StandardFolder = Path.Combine(SMAP.Base.BaseSettings.ConfigFolder, "Standard parts");
			SMAP.Base.Settings.GeneratingFolder = SMAP.Base.Settings.StandardFolder;
			SMAP.Base.Settings.WorkingFolder = Path.Combine(SMAP.Base.BaseSettings.ConfigFolder, "Working folder");
			SMAP.Base.Settings.HTMLFolder = Path.Combine(SMAP.Base.BaseSettings.ConfigFolder, "HTML");
			SMAP.Base.Settings.SeparatorPrefix = "_";
			SMAP.Base.Settings.WritePartNameIn = SMAP.Base.Settings.EWritePartNameIn.SpecificStandard;
			SMAP.Base.Settings.WritePartNameInStandard = 5;
			SMAP.Base.Settings.WritePartNameInCustom = string.Empty;
			SMAP.Base.Settings.AddVersionSuffix = true;
			SMAP.Base.Settings.ReleaseAfterGenerate = true;
			// With no local SQL instance, DBServer stays empty and the database step below is
			// skipped.
			try
			{
				SMAP.Base.Settings.DBServer = Administrative.GetPrefferedLocalSqlInstance();
			}
			catch (LocalDBNotFoundException)
			{
				SMAP.Base.Settings.DBServer = string.Empty;
			}

			if (!string.IsNullOrWhiteSpace(SMAP.Base.Settings.DBServer))
			{
				var dbName = SMAP.Base.BaseSettings.SettingsDefaultDBName;
				// The settings store the prefixed name, e.g. "xsmp95_" plus the default name,
				// while ConnectDB receives the unprefixed name.
				var xsmpDbName = "xsmp95_" + dbName;
				SMAP.Base.Settings.IsServerLocal = true;
				SMAP.Base.Settings.DBName = xsmpDbName;
				SMAP.Base.Settings.DBType = DBType.MSSQL;
				Mssqldbcreator mssqldbCreator = new Mssqldbcreator();
                mssqldbCreator.CreateProfile(SMAP.Base.Settings.DBServer, SMAP.Base.Settings.IsServerLocal);
                mssqldbCreator.ConnectDB(SMAP.Base.Settings.DBServer, dbName, Cache.StdProperties);
			}
            
			// Folders are created from the paths set above, before SaveSettings persists them.
			SPFCommon.CreateFolders(version);
			SMAP.Base.Settings.SaveSettings();
		}
		public void Run(List<string> args)
		{
			// Any exception is swallowed, so a failure leaves no console output.
			try
			{
				bool silentMode = false;
				string configFolder = null;
				string requestedSettingsVersion = null;
				List<string> errorList = new List<string>();
				string[] inputArgs = args.ToArray();

				// Unknown tokens are ignored. /spf and /ver consume the next token with ++i, so
				// ["/s","/spf","C:\cfg","/ver","20.00"] sets the folder and version. "/spf /s"
				// would instead take "/s" as the folder.
				for (int i = 0; i < inputArgs.Length; i++)
				{
					switch (inputArgs[i])
					{
						case "/s":
							silentMode = true;
							break;
						case "/spf":
							if (inputArgs.Length <= i + 1)
								errorList.Add("missing value for argument /spf");
							else
								configFolder = inputArgs[++i];
							break;
						case "/ver":
							if (inputArgs.Length <= i + 1)
								errorList.Add("missing value for argument /ver");
							else
								requestedSettingsVersion = inputArgs[++i];
							break;
					}
				}

				// /ver is optional; missing /s or /spf prints every collected error and saves
				// nothing.
				if (!silentMode)
					errorList.Add("Missing mandatory argument /s");

				if (configFolder == null)
					errorList.Add("Missing mandatory argument /spf");

				if (errorList.Count > 0)
				{
					foreach (var error in errorList)
						Console.WriteLine(error);
					return;
				}

				SaveDefaultSettings(configFolder, requestedSettingsVersion);
			}
			catch (Exception)
			{
				// ignored
			}
		}
	}



	/// <summary>
	/// Lets the plugin ask its control for unsaved changes without knowing the control's type.
	/// </summary>
	public interface IDirty
	{
		bool IsDirty { get; }
	}

	/// <summary>
	/// Runs the plugin's job from the command line, without a window.
	/// </summary>
	public interface ISilentMode
	{
		void Run(List<string> args);
	}

}
