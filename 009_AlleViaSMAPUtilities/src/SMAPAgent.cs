/*
 * Registers the CAD add-in DLLs and copies add-tool settings into all-users top-level settings
 * during installation. RunInstallAgent is the entry point. It can ask the user first, and it falls
 * back to settings loaded through Settings when no collection is passed in. WriteAddtool then
 * writes only the changed name/value pairs, followed by fresh refresh GUIDs. _AddToolSettings is
 * the state these steps share, so it must be filled before WriteAddtool runs, and messages go
 * through Announce.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using Microsoft.Win32;


namespace AlleVia.SMAP.Utilities
{
    public class SMAPAgent
    {
        private const string REG_COMMON = "SMAP";
        private const string ADDTOOL_DLL_PlantDesign_SE = "PartsManagement.SolidEdgeAddin.dll";
        private const string ADDTOOL_DLL_PlantDesign_SW = "PartsManagement.SolidWorksAddin.dll";

        private const string CALL_REGASM_EXE = "CRA4.exe";

        private Microsoft.VisualBasic.Collection _AddToolSettings;
        private bool _HideAdminToolsInSTART;
        private SMAP.Base.Licensing.LicenseClient _LicClient;
        private readonly bool useEventLogger;
        private readonly bool useLogging;

        public void RegisterActiveX()
        {
            // Both add-in DLLs are looked up next to this assembly, and each is unregistered first
            // and then registered again.
            string lPath = FileServer.GetParentFolderName(System.Reflection.Assembly.GetAssembly(typeof(SMAPAgent)).Location);

            AlleVia.SMAP.Base.CadManager cadManData = new AlleVia.SMAP.Base.CadManager();

            cadManData.UnregisterSolidEdgeAddIn(FileServer.BuildPath(lPath, ADDTOOL_DLL_PlantDesign_SE));
            cadManData.UnregisterSolidWorksAddIn(FileServer.BuildPath(lPath, ADDTOOL_DLL_PlantDesign_SW));

            cadManData.RegisterSolidEdgeAddIn(FileServer.BuildPath(lPath, ADDTOOL_DLL_PlantDesign_SE));
            cadManData.RegisterSolidWorksAddIn(FileServer.BuildPath(lPath, ADDTOOL_DLL_PlantDesign_SW));
        }

        /// <summary>
        /// Returns true only when every changed setting and both refresh GUIDs were saved.
        /// Declining the prompt, failed loading or an empty collection all return false.
        /// </summary>
        public bool RunInstallAgent(bool Silent, Microsoft.VisualBasic.Collection AddToolSettings)
        {
            bool retVal = false;

            _AddToolSettings = AddToolSettings;

            Announce("Starting SmapAgent");

            // Silent? Skip asking user and presence of CAD !!!!
            if (!Silent)
            {
                //BringToFront
                Form frmMain = new Form
                {
                    StartPosition = FormStartPosition.Manual,
                    Top = -1,
                    Left = -1,
                    FormBorderStyle = FormBorderStyle.None,
                    TopLevel = true,
                    ShowInTaskbar = false
                };
                // The zero-size, borderless, topmost form is shown before the message box so the
                // prompt comes up in front of other windows; it is closed and disposed right after
                // the answer.
                frmMain.Show();
                frmMain.Width = 0;
                frmMain.Height = 0;

                frmMain.Focus();
                frmMain.BringToFront();
                frmMain.TopMost = true;
                //EndBringToFront

                DialogResult resp = SMAP.Base.Controls.MsgBox.Create()
                    .Show(LocalLRS.GetStr("strWantAddTool"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, "SMAPAgent");

                //BringToFront
                frmMain.Close();
                frmMain.Dispose();
                //EndBringToFront

                if (resp != DialogResult.Yes) return retVal;
            }

            // Load AddToolSettings from the settings, if none were passed in
            if (AddToolSettings == null || AddToolSettings.Count == 0)
            {
                // Passed-in settings win. Only a null or empty collection triggers reading from
                // Settings, and if that load fails _AddToolSettings keeps the passed value, which
                // the checks below then reject.
                readAddtoolSets();
            }

            if (_AddToolSettings == null)
            {
                Announce("Failed to load settings from SAC ReadAddtoolSets()");
                return false;
            }

            if (_AddToolSettings.Count == 0)
            {
                Announce("ReadAddtoolSets() returned empty settings");
                return false;
            }

            return WriteAddtool();
        }

        /// <summary>
        /// Compares the counts first, then each item by 1-based index as the VB Collection
        /// requires; the first difference returns false.
        /// </summary>
        private bool compareColls(Microsoft.VisualBasic.Collection col1, Microsoft.VisualBasic.Collection col2)
        {
            if (col1.Count != col2.Count)
                return false;
            for (int idx = 1; idx <= col1.Count; idx++)
            {
                if (col1[idx] != col2[idx])
                    return false;
            }

            return true;
        }

        private bool WriteAddtool()
        {
            int idx = 0;
            bool bWasAddedOrUpdated = false;

            // _AddToolSettings holds name/value pairs in 1-based order, with item idx-1 as the
            // setting name and item idx as its value. With Count 5, idx runs through 2 and 4,
            // handling pairs (1,2) and (3,4); the unpaired fifth item is ignored.
            for (idx = 2; idx <= _AddToolSettings.Count; idx = (idx + 2))
            {
                string oldPath = GetMachineCADPartner(_AddToolSettings[idx - 1].ToString());
                string newPath = _AddToolSettings[idx].ToString();
                // Only values that differ from the stored one are written, and a single failed
                // write stops the loop and returns false.
                if (newPath != oldPath)
                {
                    bWasAddedOrUpdated = true;
                    if (!SaveMachineCADPartner(_AddToolSettings[idx - 1].ToString(), newPath))
                    {
                        Announce("Saving of AddToolSettings (i = " + idx + ") to registry FAILED");
                        return false;
                    }
                }
            }

            // New GUIDs under refresh and RefreshSM are written only when at least one value
            // changed; when every value matched, nothing is written at all.
            if (bWasAddedOrUpdated)
            {
                // Store Guid to trigger Config change refresh
                if (!SaveMachineCADPartner("refresh", Guid.NewGuid().ToString()))
                {
                    Announce("Saving of Guid 'refresh' to registry FAILED");
                    return false;
                }

                if (!SaveMachineCADPartner("RefreshSM", Guid.NewGuid().ToString()))
                {
                    Announce("Saving of Guid 'refreshSM' to registry FAILED");
                    return false;
                }


            }

            return true;
        }

        /// <summary>
        /// Splits Settings.AddToolString on "#T#" into the flat name/value list that WriteAddtool
        /// walks in pairs. _AddToolSettings is replaced only when LoadSettings reports OK.
        /// </summary>
        private void readAddtoolSets()
        {
            if (_LicClient == null)
            {
                _LicClient = new SMAP.Base.Licensing.LicenseClient(false);
            }

            int pos;
            string[] splitattribs = null;

            if (Settings.LoadSettings(false) == Settings.LOAD_SETTINGS_RESULT.OK)
            {
                splitattribs = Microsoft.VisualBasic.Strings.Split(Settings.AddToolString, "#T#");
                if (splitattribs.Length != 0)
                {
                    _AddToolSettings = new Microsoft.VisualBasic.Collection();
                    for (pos = 0; pos < splitattribs.Length; pos++)
                    {
                        _AddToolSettings.Add(splitattribs[pos]);
                    }
                }
            }
        }

        /// <summary>
        /// Always returns true after writing the value through BaseSettings.
        /// </summary>
        private bool SaveMachineCADPartner(string strName, string value)
        {
            BaseSettings.SetAllUsersTopSetting(strName, value);
            return true;
        }

        private string GetMachineCADPartner(string strName)
        {
            return BaseSettings.GetAllUsersTopSetting(strName);
        }

        /// <summary>
        /// Opens the subkey for writing and creates it when missing. Returns false with an
        /// announced message when creation throws or no key can be obtained, and closes the key
        /// after writing.
        /// </summary>
        protected bool SaveSetting(RegistryKey key, string subKey, string strName, string value)
        {
            RegistryKey newKey = key.OpenSubKey(subKey, true);

            // This may happen if there is no SteelPartner installed for the user
            if (newKey == null)
            {
                try
                {
                    // We try to create the missing subkey
                    newKey = key.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree);
                }
                catch (Exception ex)
                {
                    Announce(ex.Message + "\r\n" + ex.StackTrace);
                    return false;
                }
            }

            if (newKey != null)
            {
                newKey.SetValue(strName, value);
                newKey.Close();
                return true;
            }
            else
            {
                Announce("Cannot open Registry key for write access: " + key.ToString() + "\\" + subKey + " [" + strName + "=" + value + "]");
                return false;
            }
        }

        /// <summary>
        /// Returns an empty string both when the subkey is missing, which is announced, and when
        /// the value name is absent, through the GetValue default.
        /// </summary>
        protected string LoadSettings(RegistryKey key, string subKey, string strName)
        {
            RegistryKey newKey = key.OpenSubKey(subKey, false);
            if (newKey == null)
            {
                Announce("Cannot open Registry key for read access: " + key.ToString() + "\\" + subKey);
                return string.Empty;
            }

            return newKey.GetValue(strName, string.Empty).ToString();
        }

        private bool EnableLogging()
        {
            return true;
        }

        /// <summary>
        /// Runs CRA4.exe from the startup folder and waits for it to exit.
        /// </summary>
        private void CallCRA(string args)
        {
            RunExe(FileServer.BuildPath(BaseSettings.StartUpFolder, CALL_REGASM_EXE), args, true);
        }

        // Darf nur direkt aufgerufen werden, wenn der Aufrufer nicht existiert und im Installer ist
        private void RunExe(string filepath, string args, bool blocking)
        {
            Process p = new Process();
            p.StartInfo.FileName = filepath;
            p.StartInfo.Arguments = args;
            p.StartInfo.CreateNoWindow = true;
            p.StartInfo.UseShellExecute = true;

            p.Start();
            // With blocking set, the call returns only after the process exits; otherwise it
            // returns right after Start.
            if (blocking) p.WaitForExit();
        }

        private void Announce(string msg)
        {
            // The event log takes precedence over the message box, and with neither flag set the
            // message is dropped.
            if (useEventLogger)
                SMAP.Base.EventLog.Log("SmapAgent: " + msg, SMAP.Base.EventLog.EventSource.SmapAgent, EventLogEntryType.Information, 1);
            else if (useLogging)
                SMAP.Base.Controls.MsgBox.Create().Show(msg, MessageBoxIcon.Information);
        }
    }

}
