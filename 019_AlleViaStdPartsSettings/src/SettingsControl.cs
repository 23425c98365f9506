/*
 * Edits the Standard Parts settings: the configuration folder, the storage platform (filesystem or
 * Teamcenter), the folder paths, the Teamcenter patterns, the part-name property and an MSSQL
 * working database chosen in a side panel. The constructor fills the controls from Base.Settings
 * through LoadSettings and then wires change handlers that set the dirty flag. Save runs
 * ValidateForm, whose checks may create folders and connect to the database, and then SaveSettings
 * writes every value back and persists it. The working database lives in _serverName, _fullDbName
 * and isServerLocal, and the side panel opened through expSplitter lists the prefixed databases
 * that UpdateDbGrid_Async loads on a worker task. Choosing or typing a configuration folder
 * rewrites the global ConfigFolder at once, and OnHandleDestroyed puts back the last saved value.
 */
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Rendering;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.SuperGrid.Style;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace AlleVia.StdParts.Settings
{
    using Base = AlleVia.SMAP.Base;

    public partial class SettingsControl : ControlC, IDirty
    {
        /// <summary>
        /// <see cref="DataRow"/> collection key of element of <see cref="GridElementCollection"/> <see cref="GridColumn"/> collection
        /// </summary>
        private const string ColDBNameWithoutPrefix = "NameWithoutPrefix";

        /// <summary>
        /// Column of the DataTable returned by GetDBList that holds the full database name. It is
        /// read when the list is filtered and when an old database is looked for during migration,
        /// and it is bound to the hidden grid column that GridSelectDB compares with _fullDbName.
        /// </summary>
        private const string ColDBNameWithPrefix = "name";

        /// <summary>
        /// Every database this control lists, creates or stores in _fullDbName starts with this
        /// prefix. UpdateDbGrid_Async drops rows without it, and the user sees and types names with
        /// the prefix removed.
        /// </summary>
        private const string prefix = "xsmp95_";

        private bool _dirty;
        /// <summary>
        /// Set only by SetServerConnected; while it is false, NewDBButtonEnableDisable keeps the
        /// new-database button disabled.
        /// </summary>
        private bool serverConnected;
        /// <summary>
        /// True when the working database is on a local SQL instance. It decides whether
        /// WorkingDBText shows the server, and it is passed to the Mssqldbcreator calls made for
        /// the stored database.
        /// </summary>
        private bool isServerLocal;
        /// <summary>
        /// Server of the working database as SaveSettings stores it; it can be empty.
        /// </summary>
        private string _serverName;
        /// <summary>
        /// Full name of the working database, prefix included. An empty value means no database is
        /// chosen, and ValidateDB then fails.
        /// </summary>
        private string _fullDbName;
        /// <summary>
        /// Control that should get focus back once it is enabled again. It is set before a connect
        /// disables the panel and cleared by SetFocus after use.
        /// </summary>
        private Control LastFocusedControl;

        /// <summary>
        /// Item of cmbPartName. PropId is what SaveSettings stores as WritePartNameInStandard and
        /// what LoadSettings matches to restore the selection; ToString returns PropName.
        /// </summary>
        private struct PropertyComboItem
        {
            public int PropId;
            public string PropName;
            public Base.Settings.EWritePartNameIn PropType;
            public PropertyComboItem(int Id, string name, Base.Settings.EWritePartNameIn Type)
            {
                this.PropId = Id;
                this.PropName = name;
                this.PropType = Type;
            }
            public override string ToString()
            {
                return PropName;
            }
        }

        /// <summary>
        /// Configuration folder as last saved, or as it was when the control was built. Browsing or
        /// pressing Enter in the folder box writes BaseSettings.ConfigFolder right away, so
        /// OnHandleDestroyed puts this value back if the user leaves without saving.
        /// </summary>
        private string PreviousSavedConfigPath;

        /// <summary>
        /// Maps the two storage radio items to the platform enum. The getter treats anything other
        /// than a checked Filesystem item as Teamcenter. The setter checks the matching item, which
        /// can raise its CheckedChanged and so SwitchPlatform, and for any other value it leaves
        /// both items unchanged.
        /// </summary>
        private Base.Settings.ETargetPlatform SelectedPlatform
        {
            get
            {
                if (rdbFilesystem.Checked)
                    return Base.Settings.ETargetPlatform.Filesystem;
                return Base.Settings.ETargetPlatform.Teamcenter;
            }
            set
            {
                if (value == Base.Settings.ETargetPlatform.Filesystem)
                    rdbFilesystem.Checked = true;
                if (value == Base.Settings.ETargetPlatform.Teamcenter)
                    rdbTeamcenter.Checked = true;
            }
        }

        /// <summary>
        /// Restores the global configuration folder to the last saved one when the window handle
        /// goes away, which undoes a folder that was only loaded for viewing. The designer host is
        /// skipped, so design time never writes the global setting.
        /// </summary>
        protected override void OnHandleDestroyed(EventArgs e)
        {
            base.OnHandleDestroyed(e);
            if (!DesignMode)
                AlleVia.SMAP.Base.BaseSettings.ConfigFolder = PreviousSavedConfigPath;
        }

        /// <summary>
        /// IP
        /// </summary>
        private string externalServerName = "";

        /// <summary>
        /// Original height of each tlpMain row hidden by SetControlVisibility, keyed by row index.
        /// Showing the row again restores this height instead of leaving the row at 0.
        /// </summary>
        private Dictionary<int, float> RowsHeightDict = new Dictionary<int, float>();

        /// <summary>
        /// Order matters here. The platform layout and the property list are set up before
        /// LoadSettings, and the saved ConfigFolder is captured before loading can change it. The
        /// dirty-flag handlers are attached only after loading, so values filled in by the
        /// constructor never count as user edits.
        /// </summary>
        public SettingsControl()
        {

            InitializeComponent();
            btnDefault.Tooltip = LocalLRS.GetStr("stdPartsBtnDefaultTooltip");
            btnSave.Tooltip = LocalLRS.GetStr("stdPartsBtnSaveTooltip");
            btnSmapFolder.Tooltip = LocalLRS.GetStr("stdPartsConfigFolderTooltip");
            btnNewDB.Tooltip = LocalLRS.GetStr("stdPartsNewDbTooltip");
            btnPartsFolder.Tooltip = LocalLRS.GetStr("stdPartsStdPartFolderTooltip");
            btnSelectDB.Tooltip = LocalLRS.GetStr("stdPartsSetWorkingDBTooltip");
            btnWorkingFolder.Tooltip = LocalLRS.GetStr("stdPartsWorkingFolderTooltip");
            btnWorkingDB.Tooltip = LocalLRS.GetStr("stdPartsDbSelectionTooltip");
            txtNewDBName.WatermarkText = LocalLRS.GetStr("stdPartsNewDBWatermark", "New DB name");

            // Starting with the filesystem layout hides the Teamcenter rows before any settings
            // are loaded; LoadSettings can switch the layout afterwards.
            PlatformControlsVisible(Base.Settings.ETargetPlatform.Filesystem);
            chkReleaseGenerated.Checked = true;
            expSplitter.Expanded = false;
            FillPropertyComboBox();
            PreviousSavedConfigPath = AlleVia.SMAP.Base.BaseSettings.ConfigFolder;
            LoadSettings();
            // With an empty configuration folder the dependent controls start disabled. The folder
            // box and its Browse button are not among them, so a folder can still be typed or
            // chosen.
            bool fillEmptyform = string.IsNullOrEmpty(txtSmapFolder.Text);
            SetControlsAccessibilityConfig(!fillEmptyform);
            NewDBButtonEnableDisable();
            // Any change after loading leaves unsaved changes until SaveSettings.
            foreach (Control c in new Control[] { txtSmapFolder, txtPartsFolder, txtWorkingFolder, txtWorkingDB, txtTCItemType, txtTCItemID, txtTCRevision, cmbPartName })
                c.TextChanged += (s, a) => _dirty = true;
            foreach (var c in new[] { chkReleaseGenerated, chkAddVersionToGenerated, chkCopyToWrkFolder, chkUseASMFolder })
                c.CheckedChanged += (s, a) => _dirty = true;
            foreach (var c in new[] { chkCopyToWrkFolder, chkUseASMFolder })
                c.CheckStateChanged += (s, a) => _dirty = true;
            // The help provider gets the offline namespace built for this page, and SetHelpKeyword
            // gives the control its topic.
            AlleVia.Common.UserInterfaces.Controls.HelpSettings hs = SMAP.Base.Settings.CreateHelpSettings(
                "PMAdmin", "User_Interface.htm");
            helpProvider1.HelpNamespace = hs.ProviderNamespaceOffline;
            SetHelpKeyword(this, hs);
        }

        /// <summary>
        /// Builds the keyword as HTML/namespace/namespace_keyword, so ProjectNamespace P and
        /// Keyword K give HTML/P/P_K. A control whose keyword already starts with HTML keeps that
        /// keyword.
        /// </summary>
        public void SetHelpKeyword(Control C, AlleVia.Common.UserInterfaces.Controls.HelpSettings hs)
        {
            if (helpProvider1.GetHelpKeyword(C)?.StartsWith("HTML") != true)
                helpProvider1.SetHelpKeyword(C, $"HTML/{hs.ProjectNamespace}/{hs.ProjectNamespace}_{hs.Keyword}");
        }

        /// <summary>
        /// Returns DB name without possible xsmp95_ prefix.
        /// </summary>
        private string DBNameWithoutPrefix
        {
            // Strips the prefix from _fullDbName. A name that is no longer than the prefix,
            // including the bare prefix, gives an empty string, which callers treat as no
            // database. A longer name without the prefix is returned whole, and the prefix
            // followed by Parts yields Parts.
            get
            {
                if (string.IsNullOrEmpty(_fullDbName) || _fullDbName.Length <= prefix.Length)
                    return "";
                else 
                { 
                    if (_fullDbName.StartsWith(prefix))
                        return _fullDbName.Substring(prefix.Length);
                    else
                        return _fullDbName;
                }
            }
        }

        /// <summary>
        /// Text for the read-only database box. An empty short name gives an empty box, and a local
        /// or empty server shows only the short name. An external server appends the localized
        /// External label and the server name, for example Parts [External: SRV1].
        /// </summary>
        private string WorkingDBText
        {
            get
            {
                if (string.IsNullOrEmpty(DBNameWithoutPrefix))
                    return string.Empty;

                string serverInfo;
                if (string.IsNullOrEmpty(_serverName))
                    serverInfo = "";
                else if (isServerLocal)
                    serverInfo = "";
                else
                {
                    string c = SMAP.Base.LocalLRS.GetStr("stdParts_External", "#External:");
                    serverInfo = $" [{c} {_serverName}]";
                }

                return DBNameWithoutPrefix + serverInfo;
            }
        }

        /// <summary>
        /// Implements IDirty. It is true after any tracked control has changed since construction
        /// or since the last SaveSettings.
        /// </summary>
        public bool IsDirty
        {
            get { return _dirty; }
        }

        /// <summary>
        /// Shows the Teamcenter group and hides the filesystem group, or the reverse. Layout is
        /// suspended so that the row heights change in one pass, and any other platform value
        /// changes nothing.
        /// </summary>
        private void PlatformControlsVisible(Base.Settings.ETargetPlatform platform)
        {
            this.SuspendLayout();
            tlpMain.SuspendLayout();
            if (platform == Base.Settings.ETargetPlatform.Filesystem)
            {
                SetControlsVisibilityTC(false);
                SetControlVisibilityFS(true);
            }
            else if (platform == Base.Settings.ETargetPlatform.Teamcenter)
            {
                SetControlsVisibilityTC(true);
                SetControlVisibilityFS(false);
            }
            tlpMain.ResumeLayout();
            this.ResumeLayout();
        }

        /// <summary>
        /// Enables or disables the controls that need a configuration folder. txtSmapFolder,
        /// btnSmapFolder, btnDefault and the Teamcenter boxes are not in this list, so the folder
        /// can always be set.
        /// </summary>
        private void SetControlsAccessibilityConfig(bool enabled)
        {
            txtWorkingDB.Enabled = enabled;
            txtPartsFolder.Enabled = enabled;
            txtWorkingFolder.Enabled = enabled;
            chkReleaseGenerated.Enabled = enabled;
            chkAddVersionToGenerated.Enabled = enabled;
            cmbPartName.Enabled = enabled;
            expSplitter.Enabled = enabled;
            btnPartsFolder.Enabled = enabled;
            btnSave.Enabled = enabled;
            btnSelectDB.Enabled = enabled;
            btnWorkingDB.Enabled = enabled;
            btnWorkingFolder.Enabled = enabled;
        }

        /// <summary>
        /// Locks or unlocks the database panel while a connection attempt is awaited. This keeps
        /// the user from starting a second attempt or selecting from a grid that is being reloaded.
        /// </summary>
        private void SetControlsAccessibilityDBControls(bool enabled)
        {
            rdbLocalDB.Enabled = enabled;
            rdbExternalDB.Enabled = enabled;
            txtExtDBServer.Enabled = enabled;
            txtNewDBName.Enabled = enabled;
            btnBack.Enabled = enabled;
            btnSelectDB.Enabled = enabled;
            expSplitter.Enabled = enabled;
            lnkConnect.Enabled = enabled;
            grdDatabases.Enabled = enabled;
        }

        /// <summary>
        /// Called with the opposite of expSplitter.Expanded. While the database panel is open, the
        /// main settings, Save, Default and the platform items are disabled, so the user must
        /// choose a database or close the panel first.
        /// </summary>
        private void SetControlsAccessibilityDB(bool enabled)
        {

            tlpMain.Enabled = enabled;
            btnSave.Enabled = enabled;
            btnDefault.Enabled = enabled;
            rdbFilesystem.Enabled = enabled;
            rdbTeamcenter.Enabled = enabled;

        }
        private void SetControlsVisibilityTC(bool visible)
        {
            SetControlVisibility(lblTeamcenter, visible);
            SetControlVisibility(lblTCItemType, visible);
            SetControlVisibility(lblTCItemID, visible);
            SetControlVisibility(lblTCRevision, visible);

            SetControlVisibility(txtTCItemType, visible);
            SetControlVisibility(txtTCItemID, visible);
            SetControlVisibility(txtTCRevision, visible);
        }

        /// <summary>
        /// Toggles the filesystem group. chkReleaseGenerated shares tlpMain row 9 with the two
        /// three-state boxes, so all three change together and the row collapses as a whole.
        /// </summary>
        private void SetControlVisibilityFS(bool visible)
        {
            SetControlVisibility(lblFilesystem, visible);
            SetControlVisibility(lblWorkingFolder, visible);

            SetControlVisibility(txtWorkingFolder, visible);
            SetControlVisibility(btnWorkingFolder, visible);
            SetControlVisibility(chkReleaseGenerated, visible);
            SetControlVisibility(chkCopyToWrkFolder, visible);
            SetControlVisibility(chkUseASMFolder, visible);

        }

        /// <summary>
        /// Hiding a control also collapses its tlpMain row to height 0, and showing it restores the
        /// height saved the first time that row was hidden. Several controls can share a row; row 9
        /// holds three check boxes. The first hide saves 23 and sets the row to 0, later hides find
        /// the key and keep 23, and showing any of the three sets 23 again.
        /// </summary>
        private void SetControlVisibility(Control control, bool visible)
        {
            //Adjust visibility of a Control
            control.Visible = visible;

            int row = tlpMain.GetRow(control);
            if (visible)
            {
                if (RowsHeightDict.ContainsKey(row))
                    tlpMain.RowStyles[row].Height = RowsHeightDict[row];
            }
            else
            {
                if (!RowsHeightDict.ContainsKey(row))
                {
                    float height = tlpMain.RowStyles[row].Height;
                    RowsHeightDict.Add(row, height);
                }
                tlpMain.RowStyles[row].Height = 0;
            }

        }

        /// <summary>
        /// Rebuilds the part-name list from the CAD server's property ids and looks each id up in
        /// Cache.StdProperties. Ids 1 and 9 are always left out, and on Teamcenter 10 and 11 are
        /// left out as well; the break there leaves the switch before the Add. Afterwards the item
        /// named like property 5 (filesystem) or 12 (Teamcenter) is selected. If no item matches,
        /// nothing is selected.
        /// </summary>
        private void FillPropertyComboBox()
        {
            cmbPartName.Items.Clear();
            foreach (int prop in AlleVia.SMAP.Base.Cad.CadServer.CADMan.GetAll_PropertyNames())
            {
                switch (prop)
                {
                    case 1:
                    case 9:
                        continue;

                    default:
                        if (SelectedPlatform == Base.Settings.ETargetPlatform.Teamcenter && (prop == 10 || prop == 11))
                            break;

                        AlleVia.SMAP.Base.I_Property property = Cache.StdProperties[prop];
                        cmbPartName.Items.Add(new PropertyComboItem(prop, property.Name, AlleVia.SMAP.Base.Settings.EWritePartNameIn.SpecificStandard));
                        break;
                }
            }

            int prId = SelectedPlatform == Base.Settings.ETargetPlatform.Filesystem ?
                    5 
                    : 12;

            string selectedPropName = Cache.StdProperties[prId].Name;
            foreach (PropertyComboItem item in cmbPartName.Items)
                if (item.PropName == selectedPropName)
                {
                    cmbPartName.SelectedItem = item;
                    break;
                }
        }

        /// <summary>
        /// Removes both the red mark and the error tooltip. Each validator calls it first, so a
        /// field corrected since the last Save loses its mark.
        /// </summary>
        private void HighlightControlClear(Control control)
        {
            highlighter1.SetHighlightColor(control, DevComponents.DotNetBar.Validator.eHighlightColor.None);
            superTooltip1.SetSuperTooltip(control, null);
        }

        /// <summary>
        /// With a null or empty message the control is only marked red. Because a null
        /// SuperTooltipInfo is set, any earlier tooltip is removed too.
        /// </summary>
        private void HighlightControl(Control control, string error)
        {
            highlighter1.SetHighlightColor(control, DevComponents.DotNetBar.Validator.eHighlightColor.Red);
            SuperTooltipInfo info = null;
            if (!string.IsNullOrEmpty(error))
            {
                info = new SuperTooltipInfo();
                info.BodyText = error;
                info.HeaderVisible = false;
                info.FooterVisible = false;
            }
            superTooltip1.SetSuperTooltip(control, info);
        }

        /// <summary>
        /// An empty path fails with a message. A URL must also pass IsValidPath. A missing folder
        /// is created only if the user answers Yes, and No fails without a mark. Any exception, for
        /// example from CreateDir, marks the box and fails.
        /// </summary>
        private bool ValidateSmapFolder()
        {
            try
            {
                HighlightControlClear(txtSmapFolder);

                string path = txtSmapFolder.Text;
                if (string.IsNullOrEmpty(path))
                {
                    HighlightControl(txtSmapFolder, LocalLRS.GetStr("wizSelectSMAPFFirst", "#Select the configuration folder first."));
                    return false;
                }

                if (FileServer.IsURL(path) && !FileServer.IsValidPath(path))
                {
                    HighlightControl(txtSmapFolder, null);
                    return false;
                }

                if (!FileServer.DirectoryExists(path))
                {
                    if (Microsoft.VisualBasic.Interaction.MsgBox(LocalLRS.GetStr("wizSMAPFNOTExists", "#The configuration folder does not exist. Do you want to create it?"),
                        Microsoft.VisualBasic.MsgBoxStyle.Question | Microsoft.VisualBasic.MsgBoxStyle.YesNo, null)
                        == Microsoft.VisualBasic.MsgBoxResult.Yes)
                    {
                        FileServer.CreateDir(path);
                    }
                    else
                        return false;
                }

                return true;
            }
            catch
            {
                HighlightControl(txtSmapFolder, null);
                return false;
            }
        }

        /// <summary>
        /// Uses the same checks as the configuration folder, but a missing folder is created
        /// without asking. An empty path gets a red mark without a message.
        /// </summary>
        private bool ValidateStdPartsFolder()
        {
            try
            {
                HighlightControlClear(txtPartsFolder);
                string path = txtPartsFolder.Text;
                if (string.IsNullOrEmpty(path))
                {
                    HighlightControl(txtPartsFolder, null);

                    return false;
                }

                if (FileServer.IsURL(path) && !FileServer.IsValidPath(path))
                {
                    HighlightControl(txtPartsFolder, null);
                    return false;
                }

                if (!FileServer.DirectoryExists(path))
                {
                    FileServer.CreateDir(path);
                }
                return true;
            }
            catch
            {
                HighlightControl(txtPartsFolder, null);
                return false;
            }
        }

        /// <summary>
        /// On the filesystem platform this applies the empty, URL and create-if-missing checks of
        /// ValidateStdPartsFolder to the working-folder box.
        /// </summary>
        private bool ValidateWorkingFolder()
        {
            try
            {
                // On Teamcenter the working folder is derived from the configuration folder and
                // its box is hidden, so it counts as valid.
                if (SelectedPlatform == Base.Settings.ETargetPlatform.Teamcenter) return true;
                HighlightControlClear(txtWorkingFolder);
                string path = txtWorkingFolder.Text;
                if (string.IsNullOrEmpty(path))
                {
                    HighlightControl(txtWorkingFolder, null);

                    return false;
                }

                if (FileServer.IsURL(path) && !FileServer.IsValidPath(path))
                {
                    HighlightControl(txtWorkingFolder, null);
                    return false;
                }

                if (!FileServer.DirectoryExists(path))
                {
                    FileServer.CreateDir(path);
                }
                return true;
            }
            catch
            {
                HighlightControl(txtWorkingFolder, null);
                return false;
            }
        }

        /// <summary>
        /// Makes sure the HTML subfolder of the configuration folder exists and creates it if
        /// needed. It marks no control, so a failure shows only as the general save-failed message.
        /// </summary>
        private bool ValidateHTMLFolder()
        {
            try
            {
                string path = System.IO.Path.Combine(txtSmapFolder.Text, "HTML");
                if (string.IsNullOrEmpty(path))
                {
                    return false;
                }

                if (FileServer.IsURL(path) && !FileServer.IsValidPath(path))
                {
                    return false;
                }

                if (!FileServer.DirectoryExists(path))
                {
                    FileServer.CreateDir(path);
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// On Teamcenter this creates the Teamcenter subfolder of the configuration folder when it
        /// is missing. On the filesystem platform it passes without touching the disk. Like
        /// ValidateHTMLFolder, it marks no control.
        /// </summary>
        private bool ValidateTeamcenterFolder()
        {
            try
            {
                if (SelectedPlatform != Base.Settings.ETargetPlatform.Teamcenter) return true;
                string path = System.IO.Path.Combine(txtSmapFolder.Text, "Teamcenter");
                if (string.IsNullOrEmpty(path))
                {
                    return false;
                }

                if (FileServer.IsURL(path) && !FileServer.IsValidPath(path))
                {
                    return false;
                }

                if (!FileServer.DirectoryExists(path))
                {
                    FileServer.CreateDir(path);
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Teamcenter needs a non-empty item type. The item ID and revision pattern boxes are
        /// optional and are not checked.
        /// </summary>
        private bool ValidateContentItemType()
        {
            try
            {
                if (SelectedPlatform != Base.Settings.ETargetPlatform.Teamcenter) return true;
                HighlightControlClear(txtTCItemType);
                if (String.IsNullOrEmpty(txtTCItemType.Text))
                {
                    HighlightControl(txtTCItemType, LocalLRS.GetStr("WizContentItemTypeIsEmpty", "#Define the default Content/Item Type."));
                    return false;
                }
                else
                    return true;
            }
            catch
            {
                HighlightControl(txtTCItemType, null);
                return false;
            }
        }

        /// <summary>
        /// Only checks that a working database has been chosen. Whether that database fits the
        /// platform is left to ValidateDBPlatform.
        /// </summary>
        private bool ValidateDB()
        {
            try
            {
                HighlightControlClear(txtWorkingDB);

                if (String.IsNullOrEmpty(_fullDbName))
                {
                    HighlightControl(txtWorkingDB, null);
                    return false;
                }

                return true;
            }
            catch
            {
                HighlightControl(txtWorkingDB, null);
                return false;
            }
        }

        /// <summary>
        /// The configuration folder is checked first, and a failure stops here because the HTML and
        /// Teamcenter folders are built inside it. After that every check runs, because &amp;= on
        /// bool does not short-circuit, so each failing field gets its mark in one pass. These
        /// checks may create folders and connect to the database before anything is saved.
        /// </summary>
        private bool ValidateForm()
        {
            bool result = true;

            result &= ValidateSmapFolder();
            if (!result) return result;

            result &= ValidateStdPartsFolder();
            result &= ValidateHTMLFolder();
            result &= ValidateDB();
            result &= ValidateDBPlatform();
            switch (SelectedPlatform)
            {
                case Base.Settings.ETargetPlatform.Filesystem:
                    result &= ValidateWorkingFolder();
                    break;
                case Base.Settings.ETargetPlatform.Teamcenter:
                    result &= ValidateWorkingFolder();
                    result &= ValidateTeamcenterFolder();
                    result &= ValidateContentItemType();
                    break;
            }

            return result;
        }

        /// <summary>
        /// Connects to the chosen database with the selected platform. If ConnectDB throws
        /// DBPlatformPellmell, the database box gets the localized mismatch message; any other
        /// exception gives a bare red mark.
        /// </summary>
        private bool ValidateDBPlatform()
        {
            try
            {
                // No working database chosen: ValidateDB has marked it, and ConnectDB would
                // create a database named by the prefix alone.
                if (String.IsNullOrEmpty(_fullDbName)) return false;
                HighlightControlClear(txtWorkingDB);

                try
                {
                    new Mssqldbcreator().ConnectDB(
                        _serverName,
                        DBNameWithoutPrefix,
                        Cache.StdProperties,
                        SelectedPlatform,
                        false,
                        isServerLocal);
                }
                catch (DBPlatformPellmell)
                {
                    HighlightControl(txtWorkingDB, LocalLRS.GetStr("DBPlatformPellmell", "#Database was created for another platform than the one you have selected."));
                    return false;
                }

                return true;
            }
            catch 
            {
                HighlightControl(txtWorkingDB, null);
                return false;
            }
        }

        /// <summary>
        /// Writes the form into Base.Settings and persists it, and is called only after
        /// ValidateForm passes. ConfigFolder is stored in UNC form, and that value is also what
        /// OnHandleDestroyed will restore. TargetPlatform is assigned before ManagedPlatform is
        /// read. _dirty is cleared only at the very end, so an exception on the way leaves the form
        /// dirty.
        /// </summary>
        private void SaveSettings()
        {
            Base.BaseSettings.ConfigFolder = FileServer.GetUNC(txtSmapFolder.Text);
            PreviousSavedConfigPath = Base.BaseSettings.ConfigFolder;
            Base.Settings.TargetPlatform = SelectedPlatform;
            Base.Settings.SMAPFolder = txtSmapFolder.Text;
            Base.Settings.StandardFolder = txtPartsFolder.Text;
            // When ManagedPlatform is true, the generating and working folders are both built
            // inside the configuration folder and the two path boxes are not used for them.
            // Otherwise the parts box also serves as the generating folder.
            if (Base.Settings.ManagedPlatform)
            {
                Base.Settings.GeneratingFolder = Base.FileServer.BuildPath(Base.Settings.SMAPFolder, Base.FileServer.ManagedFolder);
                Base.Settings.WorkingFolder = Base.FileServer.BuildPath(Base.Settings.SMAPFolder, "Working folder");
            }
            else
            {
                Base.Settings.GeneratingFolder = txtPartsFolder.Text;
                Base.Settings.WorkingFolder = txtWorkingFolder.Text;
            }
            Base.Settings.HTMLFolder = System.IO.Path.Combine(txtSmapFolder.Text, "HTML");
            Base.Settings.UseHTML = true;

            Base.Settings.SeparatorPrefix = "_"; // Fixed & deprecated setting

            // The three-state boxes are stored by numeric cast, so Unchecked, Checked and
            // Indeterminate map to EConfigCheckBoxAccess by value; LoadSettings casts them back
            // the same way.
            Base.Settings.CopyToWorkingFolder = (Base.EConfigCheckBoxAccess)chkCopyToWrkFolder.CheckState;
            Base.Settings.UseASMWorkingFolder = (Base.EConfigCheckBoxAccess)chkUseASMFolder.CheckState;
            Base.Settings.WritePartNameIn = Base.Settings.EWritePartNameIn.SpecificStandard;
            // Unboxing the selected item needs a selection. With none, the cast throws a
            // NullReferenceException that btnSave_Click shows, and the settings file is not
            // written.
            Base.Settings.WritePartNameInStandard = ((PropertyComboItem)(cmbPartName.SelectedItem)).PropId;
            Base.Settings.WritePartNameInCustom = String.Empty;
            Base.Settings.ManagedItemIDPattern = txtTCItemID.Text;
            Base.Settings.ManagedItemType = txtTCItemType.Text;
            Base.Settings.ManagedRevisionPattern = txtTCRevision.Text;
            Base.Settings.AddVersionSuffix = chkAddVersionToGenerated.Checked;
            Base.Settings.ReleaseAfterGenerate = chkReleaseGenerated.Checked;

            //Set database
            Base.Settings.DBServer = _serverName;
            Base.Settings.DBName = _fullDbName;
            Base.Settings.DBType = DBType.MSSQL;
            Base.Settings.IsServerLocal = isServerLocal;
            // Creates the working database only if it does not exist yet, using the current server
            // and locality. CheckGuidDB then makes sure the GUID database exists on the same
            // server before the settings file is written.
            CreateNewDB(_serverName, isServerLocal, DBNameWithoutPrefix);
            CheckGuidDB(_serverName, isServerLocal);

            SPFCommon.CreateFolders(null);

            Base.Settings.SaveSettings();
            _dirty = false;
        }

        /// <summary>
        /// Creates the GUID database when GuidDBExists reports it absent. The error text returned
        /// through err is not read.
        /// </summary>
        private void CheckGuidDB(string server, bool isLocalServer)
        {
            string err = null;
            Mssqldbcreator m = new Mssqldbcreator();
            if (!m.GuidDBExists(server, isLocalServer))
            {
                m.CreateGuidDB(server, isLocalServer, ref err);
            }
        }

        /// <summary>
        /// Puts BaseSettings.ConfigFolder into the folder box first and then loads the settings
        /// file. If loading is not OK, it returns false and leaves the rest of the form unchanged.
        /// Setting SelectedPlatform may raise the platform handlers, which refill the list. The
        /// list is then refilled once more and the saved property id is selected; if that id is not
        /// listed, the platform default stays selected.
        /// </summary>
        private bool LoadSettings()
        {
            txtSmapFolder.Text = Base.BaseSettings.ConfigFolder;

            //Load settings
            if (Base.Settings.LoadSettings(true) != SMAP.Base.Settings.LOAD_SETTINGS_RESULT.OK)
                return false;

            SelectedPlatform = Base.Settings.TargetPlatform;

            txtPartsFolder.Text = Base.Settings.StandardFolder;
            txtWorkingFolder.Text = Base.Settings.WorkingFolder;

            // The Teamcenter boxes are filled only when ManagedPlatform is true; otherwise they
            // keep their current text.
            if (Base.Settings.ManagedPlatform)
            {
                txtTCItemType.Text = Base.Settings.ManagedItemType;
                txtTCItemID.Text = Base.Settings.ManagedItemIDPattern;
                txtTCRevision.Text = Base.Settings.ManagedRevisionPattern;
            }
            chkAddVersionToGenerated.Checked = Base.Settings.AddVersionSuffix;
            chkReleaseGenerated.Checked = Base.Settings.ReleaseAfterGenerate;

            chkCopyToWrkFolder.CheckState = (CheckState)Base.Settings.CopyToWorkingFolder;
            chkUseASMFolder.CheckState = (CheckState)Base.Settings.UseASMWorkingFolder;

            _serverName = Base.Settings.DBServer;
            _fullDbName = Base.Settings.DBName;
            isServerLocal = Base.Settings.IsServerLocal;
            txtWorkingDB.Text = WorkingDBText;
            txtExtDBServer.Text = Base.Settings.DBServer;

            FillPropertyComboBox();

            foreach (PropertyComboItem item in cmbPartName.Items)
                if (item.PropId == Base.Settings.WritePartNameInStandard)
                {
                    cmbPartName.SelectedItem = item;
                    break;
                }

            return true;
        }

        /// <summary>
        /// Clears the folder boxes and the database choice and returns to the filesystem platform
        /// with its default property. The Teamcenter boxes and the check boxes are not reset.
        /// </summary>
        private void SetEmptyForm()
        {
            SelectedPlatform = Base.Settings.ETargetPlatform.Filesystem;
            txtPartsFolder.Text = "";
            txtWorkingFolder.Text = "";

            _serverName = "";
            _fullDbName = "";
            txtWorkingDB.Text = "";
            txtExtDBServer.Text = "";
            FillPropertyComboBox();
        }

        /// <summary>
        /// Converts "Data Server" database to "Parts Manager" one.
        /// </summary>
        private void ConvertSPFDbToPM()
        {
            // Starts from no chosen database. A cancelled credential request, an empty list or a
            // cancelled migration therefore leaves the form without a working database, while
            // _serverName holds the server from the loaded settings.
            _fullDbName = "";
            _serverName = "";
            txtWorkingDB.Text = WorkingDBText;

            // Locality is decided from the server in the loaded settings, not from the database
            // panel.
            bool isLocalServer = Base.DB.Administrative.IsLocalServer(Base.Settings.DBServer);
            _serverName = Base.Settings.DBServer;

            Credentials c;
            if (isLocalServer)
            {
                c = new Credentials("", "");
            }
            else //External (LAN) server
            {
                // For an external server the stored credentials are tried first, and the user is
                // asked only when they lack admin access. Cancelling that request ends the
                // conversion.
                bool hasAdminCredentials = new Mssqldbcreator().TestAdminAccess(_serverName,
                    Base.Settings.DBServerUser, Base.Settings.DBServerPwd);
                if (!hasAdminCredentials)
                {
                    c = RequestAdminCredentials();
                    if (c == null)
                        return;
                }
                else
                    c = new Credentials(Base.Settings.DBServerUser, Base.Settings.DBServerPwd);
            }
            DataTable dbList = GetDbDataTable(_serverName, isLocalServer, c.Username, c.Password);
            if (dbList.Rows.Count == 0)
            {
                string message = LocalLRS.GetStr("stdParts_noDbFoundDialog", "#No database found");
                string caption = LocalLRS.GetStr("stdParts_databaseMigrationDialogTitle", "#Database Migration");
                MsgBox.Create().Show(message, MessageBoxIcon.Error, caption);
                return;
            }

            // Candidates are rows whose full name starts with xse and ends with the saved DBName.
            // They are ordered by the number parsed from the three characters that follow the
            // first three, and a failed parse counts as 0. The last candidate, the one with the
            // highest number, becomes the migration source.
            var oldDbRow = dbList.AsEnumerable()
                .Where(x => x.Field<string>(ColDBNameWithPrefix).EndsWith(Base.Settings.DBName) && x.Field<string>(ColDBNameWithPrefix).StartsWith("xse"))
                .OrderBy(x =>
                {
                    int versionNumber = 0;
                    int.TryParse(x.Field<string>(ColDBNameWithPrefix).Substring(3, 3), out versionNumber);
                    return versionNumber;
                })
                .LastOrDefault();
            if (oldDbRow == null)
            {
                string message = LocalLRS.GetStr("stdParts_noDbFoundDialog", "#No database found");
                string caption = LocalLRS.GetStr("stdParts_databaseMigrationDialogTitle", "#Database Migration");
                MsgBox.Create().Show(message, MessageBoxIcon.Error, caption);
                return;
            }
            string sourceDbName = oldDbRow.Field<string>(ColDBNameWithPrefix);

            // The target name is the prefix plus DBName, numbered until it is free. If the list
            // already holds that name and the same name with _1, the loop yields the name with _2.
            string targetDbName = prefix + Base.Settings.DBName;
            string newTargetDbName = targetDbName;
            int i = 1;
            while (dbList.AsEnumerable().Any(x => x.Field<string>(ColDBNameWithPrefix) == newTargetDbName))
                newTargetDbName = String.Format("{0}_{1}", targetDbName, i++);
            targetDbName = newTargetDbName;

            // The migration dialog works from the source name to the target name with the chosen
            // credentials. Only on OK does the form take the new database and read its languages.
            frmDbMigration_SPF_PM frm = new frmDbMigration_SPF_PM(
                _serverName,
                sourceDbName,
                targetDbName,
                c.Username,
                c.Password);

            if (frm.ShowDialog() == DialogResult.OK)
            {
                _fullDbName = targetDbName;
                txtWorkingDB.Text = WorkingDBText;
                FillLangs(_serverName, isLocalServer, _fullDbName);
            }
        }

        /// <summary>
        /// When the list call reports cannotconnect, the user is asked for admin credentials, a profile
        /// is created with them, and the list is read once more. Cancelling the dialog, or a
        /// profile call that still reports cannotconnect, returns the first result unchanged.
        /// </summary>
        private async Task<System.Tuple<Base.DB.Executive.Defaultdbcreatorerr, DataTable>> GetDbDataTable_Async(string server, bool isLocalServer)
        {
            var result = await GetDBList2(server, isLocalServer);
            var err = result.Item1;
            if (err == Base.DB.Executive.Defaultdbcreatorerr.cannotconnect)
            {
                var c = RequestAdminCredentials();
                if (c == null) return result;

                err = CreateProfile(server, isLocalServer, c.Username, c.Password);
                if (err == Base.DB.Executive.Defaultdbcreatorerr.cannotconnect) return result;
                // The second read relies on the profile just created, so it passes no credentials.
                result = await GetDBList2(server, isLocalServer); //Second try
            }

            return result;
        }

        /// <summary>
        /// Synchronous variant used by the migration; it blocks on the list task's Result. On
        /// cannotconnect it uses the admin credentials passed in, or asks for them when none were
        /// passed, creates a profile and reads the list once more. A cancelled request, or a
        /// profile call that still reports cannotconnect, gives an empty DataTable, which
        /// ConvertSPFDbToPM reports as no database found.
        /// </summary>
        private DataTable GetDbDataTable(string server, bool isLocalServer, string adminUsername = "", string adminPassword = "")
        {
            System.Tuple<Base.DB.Executive.Defaultdbcreatorerr, DataTable> r = GetDBList2(server, isLocalServer, adminUsername, adminPassword).Result;

            if (r.Item1 == Base.DB.Executive.Defaultdbcreatorerr.cannotconnect)
            {
                string u;
                string p;
                if (String.IsNullOrEmpty(adminUsername))
                {
                    Credentials c = RequestAdminCredentials();
                    if (c == null) return new DataTable();
                    u = c.Username;
                    p = c.Password;
                }
                else
                {
                    u = adminUsername;
                    p = adminPassword;
                }
                
                Base.DB.Executive.Defaultdbcreatorerr err = CreateProfile(server, isLocalServer, u, p);
                if (err == Base.DB.Executive.Defaultdbcreatorerr.cannotconnect) return new DataTable();
                r = GetDBList2(server, isLocalServer).Result; //Second try
            }

            return r.Item2;
        }

        /// <summary>
        /// Reloads the database grid for a server. Any result other than noerror marks the server
        /// box with the error name and disables the grid and the Select button. Exceptions are
        /// shown in a message box and not rethrown, so callers that do not await this method never
        /// see them.
        /// </summary>
        private async Task UpdateDbGrid_Async(string server, bool isLocalServer)
        {
            try
            {
                var result = await GetDbDataTable_Async(server, isLocalServer);
                var err = result.Item1;

                // This local only decides the early return; the field with the same name is set
                // through SetServerConnected.
                var serverConnected = err == Base.DB.Executive.Defaultdbcreatorerr.noerror;
                if (!serverConnected) 
                {
                    SetServerConnected(false, err.ToString());
                    return;
                }
                System.Data.DataTable dt = result.Item2;

                // Adding new column with names without prefixes
                dt.Columns.Add(new DataColumn(ColDBNameWithoutPrefix));
                dt.DefaultView.Sort = $"{ColDBNameWithoutPrefix} asc";

                // Rows without the prefix are deleted, and the remaining rows get their short
                // name, so the prefix followed by Parts gives Parts. AcceptChanges then removes
                // the deleted rows for good, so the grid and NewDBButtonEnableDisable see only
                // prefixed databases.
                foreach (DataRowView row in dt.DefaultView)
                {
                    string nameWithPrefix = (string)row[ColDBNameWithPrefix];
                    if (!nameWithPrefix.StartsWith(prefix))
                        row.Delete();
                    else
                        row[ColDBNameWithoutPrefix] = nameWithPrefix.Substring(prefix.Length);
                }
                dt.AcceptChanges();

                grdDatabases.PrimaryGrid.Rows.Clear();
                grdDatabases.PrimaryGrid.DataSource = dt;
                grdDatabases.Update(); // bez ovoga se pri drugom pokusaju ažuriranja selekcije ne vidi razlika u reorod kao da nije bilo druge kombinacije sa redovima
                // Reselects the current working database if it appears in the new list.
                GridSelectDB();

                SetServerConnected(true, "");
            }
            catch (Exception ex)
            {
                MsgBox.Create().Show(ex.ToString(),
                    MessageBoxIcon.Exclamation, FindForm().Text);
            }
        }

        /// <summary>
        /// An empty err clears the server box mark; any other text marks the box red and shows the
        /// text as its tooltip. The grid, the Select button and the serverConnected field follow
        /// connected, and the new-database button is checked again.
        /// </summary>
        private void SetServerConnected(bool connected, string err)
        {
            if (string.IsNullOrEmpty(err))
                HighlightControlClear(txtExtDBServer);
            else
                HighlightControl(txtExtDBServer, err);
            grdDatabases.Enabled = connected;
            btnSelectDB.Enabled = connected;
            serverConnected = connected;
            NewDBButtonEnableDisable();
        }

        /// <summary>
        /// Clears any selection and then selects the row whose hidden full-name column equals
        /// _fullDbName. With no match, for example when _fullDbName is empty, no row stays
        /// selected.
        /// </summary>
        private void GridSelectDB()
        {
            grdDatabases.PrimaryGrid.ClearAll();
            foreach (GridElement row in grdDatabases.PrimaryGrid.Rows)
            {
                ((GridRow)row).IsSelected = false;
            }
            GridRow grdr = grdDatabases.PrimaryGrid.Rows
                .Where(x => (x as GridRow)[colNameWithPrefix].Value as string == _fullDbName).FirstOrDefault() as GridRow;
            if (grdr != null)
                grdDatabases.PrimaryGrid.Select(grdr);
        }

        /// <summary>
        /// Runs Mssqldbcreator.GetDBList on a thread-pool task so that the UI thread is not held
        /// while the server is queried. The result pairs the error code with the table, which
        /// starts as null and holds whatever GetDBList returns through ref.
        /// </summary>
        private System.Threading.Tasks.Task
            <System.Tuple<AlleVia.SMAP.Base.DB.Executive.Defaultdbcreatorerr, System.Data.DataTable>>
            GetDBList2(string server, bool isLocalServer, 
            string username = "", string password = "")
        {
            var tmpLocSer = isLocalServer;  //Unmanaged code can change value of isLocalServer parameter
            return Task<System.Tuple<AlleVia.SMAP.Base.DB.Executive.Defaultdbcreatorerr, System.Data.DataTable>>.Factory.StartNew(() =>
            {
                var creator = new Mssqldbcreator();
                AlleVia.SMAP.Base.DB.Executive.Defaultdbcreatorerr e;
                DataTable dt = null;
                e = creator.GetDBList(server, ref dt, true, username, password, tmpLocSer);

                return new System.Tuple<AlleVia.SMAP.Base.DB.Executive.Defaultdbcreatorerr, System.Data.DataTable>(e, dt);
            });
        }

        /// <summary>
        /// Returns the error code of Mssqldbcreator.CreateProfile; callers only test it for
        /// cannotconnect.
        /// </summary>
        private AlleVia.SMAP.Base.DB.Executive.Defaultdbcreatorerr
            CreateProfile(string server, bool isLocalServer, string usr, string pwd)
        {
            var creator = new Mssqldbcreator();

            AlleVia.SMAP.Base.DB.Executive.Defaultdbcreatorerr e;
            e = creator.CreateProfile(server, isLocalServer, usr, pwd);

            return e;
        }

        /// <summary>
        /// Opens the database panel for the current choice. An external server is remembered so
        /// that ExternalDBSelect_Async can put it back in the server box. Setting the radio buttons
        /// raises their CheckedChanged handlers, which reload the grid, and UpdateDbGrid_Async
        /// repeats the selection made here after that reload.
        /// </summary>
        private void SetWorkingDB()
        {
            expSplitter.Expanded = true;
            if (!isServerLocal)
                externalServerName = _serverName;  //Last External server

            rdbLocalDB.Checked = isServerLocal;
            rdbExternalDB.Checked = !isServerLocal;

            GridSelectDB();
        }

        /// <summary>
        /// Creates a database named by the prefix plus the given name when it does not exist, and
        /// makes it the working database. An empty name or an existing database ends the method
        /// with nothing changed. The parameter isServerLocal hides the field of the same name, and
        /// the field is not updated here.
        /// </summary>
        private void CreateNewDB(string server, bool isServerLocal, string dbNameWithoutPrefix)
        {
            if (String.IsNullOrEmpty(dbNameWithoutPrefix)) return;
            if (DBExists(server, isServerLocal, dbNameWithoutPrefix)) return;


            string dbName = prefix + dbNameWithoutPrefix;

            Mssqldbcreator creator = new Mssqldbcreator();

            creator.CreateProfile(server, isServerLocal, "", "");

            creator.ConnectDB(server, dbNameWithoutPrefix, Cache.StdProperties, default(SMAP.Base.Settings.ETargetPlatform), false, isServerLocal);

            // The stored server comes from the panel: the server box for an external database,
            // otherwise the preferred local SQL instance. It is an empty string when
            // LocalDBNotFoundException reports no local instance.
            if (rdbExternalDB.Checked)
                _serverName = txtExtDBServer.Text;
            else
                try
                { _serverName = Base.DB.Administrative.GetPrefferedLocalSqlInstance(); }
                catch (Base.DB.LocalDBNotFoundException) { _serverName = ""; }
            _fullDbName = dbName;
            txtWorkingDB.Text = WorkingDBText;

            // The refresh is started without await, so this method returns before the grid has
            // been reloaded.
            UpdateDbGrid_Async(server, isServerLocal); // Solo refreshes DB list -> do no insert Async method 'SetServerConnected(true)'
        }

        /// <summary>
        /// Acts only when exactly one grid row is selected. ConnectDB is called before any field
        /// changes, so an exception from it, handled in btnSelectDB_Click, leaves the previous
        /// working database in place. On success the server, full name and languages are taken over
        /// and the panel closes.
        /// </summary>
        private void SelectDB()
        {
            SelectedElementCollection sel = grdDatabases.PrimaryGrid.GetSelectedRows();
            if (sel.Count == 1)
            {
                GridRow r = sel[0] as GridRow;

                // Necemo da se povezujemo tek sad. Ovde treba da se selektuje database
                isServerLocal = !rdbExternalDB.Checked;
                string server = txtExtDBServer.Text;
                string dbNameWithoutPrefix = (string)r[colNameWithoutPrefix].Value;
                string dbName = (string)r[colNameWithPrefix].Value;

                new Mssqldbcreator().ConnectDB(
                    server,
                    dbNameWithoutPrefix,
                    Cache.StdProperties,
                    SelectedPlatform,
                    false,
                    isServerLocal);
                _serverName = server;
                _fullDbName = dbName;
                txtWorkingDB.Text = WorkingDBText;
                
                FillLangs(_serverName, isServerLocal,_fullDbName);
                expSplitter.Expanded = false;
            }
        }

        /// <summary>
        /// The chosen folder is written to BaseSettings.ConfigFolder before LoadSettings runs,
        /// because LoadSettings reads the folder from there. A settings source of sql then starts
        /// ConvertSPFDbToPM. The loaded message appears only when LoadSettings returned true.
        /// </summary>
        private void SmapFolderSelect()
        {
            FolderBrowserDialog fd = new FolderBrowserDialog();
            fd.SelectedPath = txtSmapFolder.Text;

            if (fd.ShowDialog() == DialogResult.OK)
            {
                txtSmapFolder.Text = fd.SelectedPath;
                Base.BaseSettings.ConfigFolder = fd.SelectedPath;
                bool ok = LoadSettings();
                if (SMAP.Base.Settings.SettingsFileSource == SMAP.Base.Settings.ESettingFileSource.sql)
                    ConvertSPFDbToPM();

                if (ok)
                {
                    MsgBox.Create().Show(this, LocalLRS.GetStr("stdPartsWizWizardInfoLoaded", "#Standard Parts settings were loaded."), FindForm().Text);
                }
            }
        }

        /// <summary>
        /// Cancelling the dialog keeps the current text; StdPartsFolderSelect below works the same
        /// way for the parts folder.
        /// </summary>
        private void WorkingFolderSelect()
        {
            FolderBrowserDialog fd = new FolderBrowserDialog();
            fd.SelectedPath = txtWorkingFolder.Text;
            if ((fd.ShowDialog() == DialogResult.OK))
            {
                txtWorkingFolder.Text = fd.SelectedPath;
            }
        }

        private void StdPartsFolderSelect()
        {
            FolderBrowserDialog fd = new FolderBrowserDialog();
            fd.SelectedPath = txtPartsFolder.Text;
            if ((fd.ShowDialog() == DialogResult.OK))
            {
                txtPartsFolder.Text = fd.SelectedPath;
            }
        }

        /// <summary>
        /// Takes the short name and adds the prefix before asking the server.
        /// </summary>
        private bool DBExists(string server, bool isServerLocal, string dbName)
        {
            return new Mssqldbcreator().DBExists(server, isServerLocal, prefix + dbName);
        }

        /// <summary>
        /// Remembers the typed server as the last external one and reloads the grid. The server is
        /// treated as local only when the local radio button is checked.
        /// </summary>
        async private Task Connect_Async()
        {
            externalServerName = txtExtDBServer.Text;
            await UpdateDbGrid_Async(txtExtDBServer.Text, rdbLocalDB.Checked);
        }

        /// <summary>
        /// Does nothing when the external radio button was just unchecked. Otherwise it empties the
        /// grid, marks the server as disconnected and puts back the last external server. If there
        /// is one, it tests the connection before listing the databases, so an unreachable server
        /// gives a message in the server box. The server box is then enabled, which can return
        /// focus to it through EnabledChanged.
        /// </summary>
        async private Task ExternalDBSelect_Async()
        {
            if (rdbExternalDB.Checked)
            {
                grdDatabases.PrimaryGrid.Rows.Clear();
                SetServerConnected(false, "");
                txtExtDBServer.Text = externalServerName;
                if (!string.IsNullOrEmpty(txtExtDBServer.Text))
                {
                    if (new Mssqldbcreator().TestServerConnection(txtExtDBServer.Text, 1, false))
                    {
                        await UpdateDbGrid_Async(txtExtDBServer.Text, false);
                    }
                    else
                        SetServerConnected(false, LocalLRS.GetStr("stdPartsExtServerNotAvailable", "#The SQL Server is not reachable"));
                }

                txtExtDBServer.Enabled = true;
                lblExtDBServer.Enabled = true;
                lnkConnect.Enabled = true;
            }
        }

        /// <summary>
        /// For the local radio button, the server box gets the instance from
        /// GetLocalServerInstance, which may show a choice dialog or a warning. The connection is
        /// then tested and the grid reloaded. Finally the box is disabled, since a local server is
        /// not typed.
        /// </summary>
        async private Task LocalDBSelect_Async()
        {
            if (rdbLocalDB.Checked)
            {
                grdDatabases.PrimaryGrid.Rows.Clear();
                txtExtDBServer.Text = GetLocalServerInstance();
                if (new Mssqldbcreator().TestServerConnection(txtExtDBServer.Text, 1, true))
                {
                    await UpdateDbGrid_Async(txtExtDBServer.Text, true);
                }
                else
                    SetServerConnected(false, LocalLRS.GetStr("stdPartsExtServerNotAvailable", "#The SQL Server is not reachable"));

                txtExtDBServer.Enabled = false;
                lblExtDBServer.Enabled = false;
                lnkConnect.Enabled = false;
            }
        }

        /// <summary>
        /// Saves only when every check passes; either way the user gets a message with the outcome.
        /// </summary>
        private void ValidateAndSave()
        {
            if (ValidateForm())
            {
                SaveSettings();
                MsgBox.Create().Show(this, LocalLRS.GetStr("SaveSettingsOK", "#Settings have been saved successfully."), FindForm().Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                MsgBox.Create().Show(this, LocalLRS.GetStr("SaveSettingsErr", "#Saving settings failed."), FindForm().Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Fills in default values. An empty folder box gets c:\ followed by
        /// StandardPartsRootDefault, and the parts and working folders become its Standard parts
        /// and Working folder subfolders. A network path switches the panel to an external database
        /// and returns, leaving the server for the user to type. Otherwise the default database on
        /// the local instance is used. When that server answers, the grid refresh starts without
        /// await, a profile is made, and the database is created if it does not exist.
        /// </summary>
        private void SetDefault()
        {
            if (String.IsNullOrEmpty(txtSmapFolder.Text))
            {
                txtSmapFolder.Text = string.Format(@"c:\{0}", Base.BaseSettings.StandardPartsRootDefault);
            }
            txtPartsFolder.Text = System.IO.Path.Combine(txtSmapFolder.Text, "Standard parts");
            txtWorkingFolder.Text = System.IO.Path.Combine(txtSmapFolder.Text, "Working folder");
            chkReleaseGenerated.Checked = true;
            txtTCItemType.Text = "Design";
            chkAddVersionToGenerated.Checked = SelectedPlatform == Base.Settings.ETargetPlatform.Filesystem;

            FillPropertyComboBox();

            if (FileServer.IsNetworkPath(txtSmapFolder.Text))
            {
                rdbExternalDB.Checked = true;
                expSplitter.Expanded = true;
                txtExtDBServer.Text = "";
                txtExtDBServer.Select();
                isServerLocal = false;
                return;
            }

            expSplitter.Expanded = false;

            string defaultDbName = Base.BaseSettings.SettingsDefaultDBName;
            _fullDbName = prefix + defaultDbName;
            _serverName = GetLocalServerInstance();
            isServerLocal = true;
            txtWorkingDB.Text = WorkingDBText;
            Mssqldbcreator creator = new Mssqldbcreator();
            if (creator.TestServerConnection(_serverName, 3, isServerLocal))
            {
                UpdateDbGrid_Async(_serverName, isServerLocal);
                creator.CreateProfile(_serverName, isServerLocal, "", "");
                CreateNewDB(_serverName, isServerLocal, defaultDbName);
            }
            else
            {
                SetServerConnected(false, LocalLRS.GetStr("stdPartsExtServerNotAvailable", "#The SQL Server is not reachable"));
                // The local handler is detached while SetWorkingDB sets the radio buttons, so a
                // change of the local button does not start LocalDBSelect_Async; the external
                // handler still runs.
                rdbLocalDB.CheckedChanged -= rdbLocalDB_CheckedChanged;
                isServerLocal = false;
                SetWorkingDB(); //Stavlja checked=False u rdbLocalDB za localhost (iako je u Step2 default localhost) i triguje event za mozda poziv connect-a za external server (ako je external server localhost onda se salje tamo<-?)
                rdbLocalDB.CheckedChanged += rdbLocalDB_CheckedChanged;
                rdbExternalDB.Checked = true; //Omogucava rucno selektovanje external testom izmedu external ili puste reci za initial setup
            }

        }

        /// <summary>
        /// with no available SQL server shows error, if more (MSSQL2012, MSSQL2014 ...) shows dialog, else just perform query for first instance
        /// </summary>
        private string GetLocalServerInstance()
        {
            string serverName;

            List<System.Tuple<string, string, string>> availInstances = AlleVia.SMAP.Base.DB.Administrative.GetLocalServerInstances();
            // With several instances, the choice dialog decides, and cancelling it falls through
            // to the first instance. With exactly one instance, that instance is returned without
            // asking.
            if (availInstances.Count > 1)
            {
                frmLocalDBSelect localDBForm = new frmLocalDBSelect();

                if (localDBForm.ShowDialog(this) == DialogResult.OK)
                {
                    return localDBForm.SelectedInstanceName;
                }
            }

            if (availInstances.Count == 0)
            {
                string message = LocalLRS.GetStr("stdParts_serverInstanceNotFound", "#Local server instance not found");
                MsgBox.Create().Show(this, message, FindForm().Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return string.Empty;
            }

            serverName = availInstances[0].Item1;
            return serverName;
        }

        #region GUI Events

        /// <summary>
        /// Runs from both platform items' CheckedChanged, so one switch may run it twice; both runs
        /// produce the same layout and list.
        /// </summary>
        private void SwitchPlatform()
        {
            PlatformControlsVisible(SelectedPlatform);
            FillPropertyComboBox();
        }


        /// <summary>
        /// Reads the languages of the chosen database into Base.Settings.SupportedLanguages right
        /// away, before the settings are saved.
        /// </summary>
        private void FillLangs(string serverName, bool isLocalServer, string fullDbName)
        {
            Base.Settings.SupportedLanguages = new Mssqldbcreator().GetLanguages(
                serverName, fullDbName, isLocalServer);
        }
        #endregion

        /// <summary>
        /// Use for avoiding entering "-" in field itemNewDBName. Key characters that are not allowed
        /// </summary>
        public const string DB_Pattern = @"[^a-zA-Z_0-9 _]";
        /// <summary>
        /// A name with any character other than an ASCII letter, digit, underscore or space matches
        /// DB_Pattern and is refused, so my-db is rejected. my db passes and becomes my_db before
        /// CreateNewDB uses the panel's server and local choice.
        /// </summary>
        private void btnNewDB_Click(object sender, EventArgs e)
        {
            try
            {
                if (Regex.IsMatch(txtNewDBName.Text, DB_Pattern))
                {
                    MsgBox.Create().Show(this, 
                        LocalLRS.GetStr("strWrongChar"),
                        FindForm().Text,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning,
                        MessageBoxDefaultButton.Button1,
                        MessageBoxOptions.DefaultDesktopOnly,
                        null,
                        HelpNavigator.Index,
                        true);
                    return;
                }
                txtNewDBName.Text = txtNewDBName.Text.Replace(" ", "_");
                CreateNewDB(txtExtDBServer.Text, rdbLocalDB.Checked, txtNewDBName.Text);
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        private void btnSmapFolder_Click(object sender, EventArgs e)
        {
            try
            {
                SmapFolderSelect();
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        private void btnWorkingDB_Click(object sender, EventArgs e)
        {
            try
            {
                SetWorkingDB();
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        /// <summary>
        /// Keeps the main panel locked for exactly as long as the database panel is open.
        /// </summary>
        private void expSplitter_ExpandedChanged(object sender, DevComponents.DotNetBar.ExpandedChangeEventArgs e)
        {
            SetControlsAccessibilityDB(!expSplitter.Expanded);
        }

        /// <summary>
        /// The server box is remembered before the panel is disabled. When the panel is enabled
        /// again, EnabledChanged on the box returns focus to it through SetFocus.
        /// </summary>
        async private void lnkConnect_Click(object sender, EventArgs e)
        {
            try
            {
                LastFocusedControl = txtExtDBServer;
                SetControlsAccessibilityDBControls(false);
                await Connect_Async();
                SetControlsAccessibilityDBControls(true);
            }
            catch (Exception ex)
            {
                MsgBox.Create().Show(ex.ToString(),
                    MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        /// <summary>
        /// A platform mismatch gets its own localized message; other failures show the exception
        /// text.
        /// </summary>
        private void btnSelectDB_Click(object sender, EventArgs e)
        {
            try
            {
                SelectDB();
            }
            catch (AlleVia.SMAP.Base.DB.DBPlatformPellmell)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(this, LocalLRS.GetStr("DBPlatformPellmell", "#Database was created for another platform than the one you have selected."), FindForm().Text);
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        private void btnBack_Click(object sender, EventArgs e)
        {
            expSplitter.Expanded = false;
        }

        /// <summary>
        /// Raised on both check and uncheck; focus moves to the button only if it ended up checked.
        /// </summary>
        private async void rdbExternalDB_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                await ExternalDBSelect_Async();
                if (rdbExternalDB.Checked)
                    rdbExternalDB.Select();
            }
            catch (Exception ex)
            {
                MsgBox.Create().Show(ex.ToString(),
                    MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            try
            {
                ValidateAndSave();
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        /// <summary>
        /// Mirrors the external handler for the local radio button.
        /// </summary>
        private async void rdbLocalDB_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                await LocalDBSelect_Async();
                if (rdbLocalDB.Checked)
                    rdbLocalDB.Select();
            }
            catch (Exception ex)
            {
                MsgBox.Create().Show(ex.ToString(),
                    MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        private void btnDefault_Click(object sender, EventArgs e)
        {
            try
            {
                SetDefault();
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        private void rdbFilesystem_CheckedChanged(object sender, CheckBoxChangeEventArgs e)
        {
            try
            {
                SwitchPlatform();
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        private void rdbTeamcenter_CheckedChanged(object sender, CheckBoxChangeEventArgs e)
        {
            try
            {
                SwitchPlatform();
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        /// <summary>
        /// Enter loads settings from the typed folder the same way Browse does, including the
        /// change of the global ConfigFolder and the possible migration.
        /// </summary>
        private void txtSmapFolder_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                if (e.KeyChar == '\r') //Enter
                {
                    SMAP.Base.BaseSettings.ConfigFolder = txtSmapFolder.Text;
                    bool ok = LoadSettings();

                    if (SMAP.Base.Settings.SettingsFileSource == SMAP.Base.Settings.ESettingFileSource.sql)
                        ConvertSPFDbToPM();


                    if (ok)
                    {
                        MsgBox.Create().Show(this, LocalLRS.GetStr("stdPartsWizWizardInfoLoaded", "#Standard Parts settings were loaded."), FindForm().Text);
                    }
                }
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        /// <summary>
        /// Enter in the server box connects exactly as the connect link does.
        /// </summary>
        async private void txtExtDBServer_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                if (e.KeyChar == '\r')
                {
                    LastFocusedControl = txtExtDBServer;
                    SetControlsAccessibilityDBControls(false);
                    await Connect_Async();
                    SetControlsAccessibilityDBControls(true);
                }
            }
            catch (Exception ex)
            {
                MsgBox.Create().Show(ex.ToString(),
                    MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        private void btnPartsFolder_Click(object sender, EventArgs e)
        {
            try
            {
                StdPartsFolderSelect();
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        private void btnWorkingFolder_Click(object sender, EventArgs e)
        {
            try
            {
                WorkingFolderSelect();
            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        /// <summary>
        /// Runs on every edit, so clearing the folder box disables the dependent controls at once.
        /// </summary>
        private void txtSmapFolder_TextChanged(object sender, EventArgs e)
        {
            try
            {
                bool f = string.IsNullOrEmpty(txtSmapFolder.Text);
                SetControlsAccessibilityConfig(!f);

            }
            catch (Exception exc)
            {
                AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(exc.ToString(), MessageBoxIcon.Warning, FindForm().Text);
            }
        }

        /// <summary>
        /// Shows the administrator login dialog with this form's icon. It returns the entered name
        /// and password on OK and null otherwise, and every caller treats null as cancel.
        /// </summary>
        private Credentials RequestAdminCredentials()
        {
            frmDBCreator frm = new frmDBCreator();
            frm.Icon = this.FindForm().Icon;
            frm.Description = string.Format(LocalLRS.GetStr("dbCannotConnectSrv2", "#This operation needs administrator account. {0}Please enter administrator's user name and password."), "\r\n\r\n");
            if (frm.ShowDialog() == DialogResult.OK)
                return new Credentials(frm.User, frm.Password);
            else
                return null;
        }

        /// <summary>
        /// Immutable pair of user name and password handed to the list, profile and migration
        /// calls; ConvertSPFDbToPM uses empty strings for a local server.
        /// </summary>
        private class Credentials
        {
            public Credentials(string username, string password)
            {
                this.Username = username;
                this.Password = password;
            }

            public readonly string Username;
            public readonly string Password;
        }

		#region Enable newDBBtn and hightlight red mark
		/// <summary>
		/// The new-database button is enabled only when the typed name is not blank and the server
		/// is connected. Once the grid holds a list, the name must also differ from every listed
		/// short name, ignoring case, so with Parts listed, PARTS keeps the button disabled.
		/// </summary>
		private void NewDBButtonEnableDisable()
		{
			var input = txtNewDBName.Text.ToLower();
			bool disable = string.IsNullOrWhiteSpace(input);
			if (grdDatabases.PrimaryGrid.DataSource is DataTable dt)
				disable |= dt.AsEnumerable().Any(x => x.Field<string>(ColDBNameWithoutPrefix).ToLower() == input);

            disable |= !serverConnected;

			btnNewDB.Enabled = !disable;
		}

		private void txtNewDBName_TextChanged(object sender, EventArgs e)
		{
			NewDBButtonEnableDisable();
		}
		#endregion

		/// <summary>
		/// Lets a re-enabled server box take focus back if it was the control in use before a
		/// connect.
		/// </summary>
		private void txtExtDBServer_EnabledChanged(object sender, EventArgs e)
		{
            SetFocus((Control)sender);
		}

        /// <summary>
        /// Returns focus only to the control stored in LastFocusedControl, and only once that
        /// control is enabled. Clearing the field afterwards makes the return happen only once.
        /// </summary>
        private void SetFocus(Control enableChangedControl)
        {
            if (enableChangedControl.Enabled && LastFocusedControl == enableChangedControl)
            {
                LastFocusedControl.Focus();
                LastFocusedControl.Select();
                LastFocusedControl = null;
            }
        }
	}
}
