/*
 * Collects two paths, a SolidWorks hole database file (.sldedb) and an output folder, then runs
 * DBUtils.SWHoleDatabaseMigrationToSE once for each checked standard in the checkbox panel. On
 * load the form restores the paths saved in application settings, while the populate-default
 * button asks SolidWorks and Solid Edge through COM automation where their files live, starting
 * either program if needed and quitting only an instance it started. The Run button and the
 * checkboxes are enabled only while both text boxes are non-empty. After a run, static flags on
 * TxtToXlsxConv and the shared bIsMigComplete decide which message is shown and whether the hole
 * mapping dialog opens.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Application = SolidEdge.Framework.Interop.Application;
using ApplicationGlobalConstants = SolidEdge.Framework.Interop.ApplicationGlobalConstants;
using DocumentFormat.OpenXml;
using System.Security.Principal;
using System.Security.AccessControl;
using System.Security;


namespace SEholeTxt
{
    public partial class HoleDBUI_Form : Form
    {
        /// <summary>
        /// Passed by ref to each migration call, so any value the migration writes back carries
        /// over to the next checked standard.
        /// </summary>
        public string isSldedbFilePath = " ";
        public string holeFilePath = " ";
        /// <summary>
        /// Set from each checked box's Text just before the migration call, and read again after
        /// it.
        /// </summary>
        public string stdTabname = " ";
        /// <summary>
        /// The Solid Edge COM instance shared by the static helpers; startSE fills it, and it is
        /// reset to null after this code quits Solid Edge.
        /// </summary>
        private static Application application = null;
        /// <summary>
        /// Copies of the folder box taken at Run time; SetPathForCurrentRun stores them as the
        /// settings restored on the next load.
        /// </summary>
        public static string _strTxtFrmUI_SE = " ";
        public static string _strTxtFrmUI_SW = " ";
        /// <summary>
        /// Message boxes in startSE, in the Solid Edge lookup's catch block and in the settings
        /// helpers appear only while this is true.
        /// </summary>
        public static bool bIsUIApplication = false;
        public static string _strTxtFromUI_SE = " ";
        public static string _strTxtFromUI_SW = " ";
        /// <summary>
        /// True once this code has started Solid Edge itself, which tells
        /// GetOutputDirFromSEHolePath to quit that instance afterwards.
        /// </summary>
        public static bool isSEStarted = false;
        /// <summary>
        /// Written by the migration through its ref argument and read after the loop to decide
        /// whether the run succeeded.
        /// </summary>
        public static bool bIsMigComplete = false;
        /// <summary>
        /// Gains one line per migrated standard; it is never cleared, so lines from earlier runs
        /// stay.
        /// </summary>
        StringBuilder arrayStr = new StringBuilder();
        public static string _strSERegistryPath;

        public HoleDBUI_Form()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Replaces both text boxes with paths read live from Solid Edge and SolidWorks, refreshes
        /// their tooltips, then toggles the checkboxes and revalidates the Run button.
        /// </summary>
        public void getDefaultPath()
        {
            string strSEPath = "";
            string strSWPath = "";

            int result = 0;
            if (result == 0)
            {
                // Each lookup may launch its program and waits a second after doing so, which is
                // why the caller shows a wait cursor.
                strSEPath = GetOutputDirFromSEHolePath();
                strSWPath = GetSldedbFilePathFromSW();
            }

            textBox_MigratedSWXDatabaseFile.Text = strSEPath;
            toolTipMigratedSldedbFilePath.SetToolTip(textBox_MigratedSWXDatabaseFile, textBox_MigratedSWXDatabaseFile.Text);

            textBox_SWXHoledatabaseFile.Text = strSWPath;
            tooltipSWFilePath.SetToolTip(textBox_SWXHoledatabaseFile, textBox_SWXHoledatabaseFile.Text);

            // A lookup that failed returns "", which leaves the checkboxes disabled.
            if (!(String.IsNullOrEmpty(textBox_MigratedSWXDatabaseFile.Text) || String.IsNullOrEmpty(textBox_SWXHoledatabaseFile.Text)))
            {
                chkEnable();
            }
            else
            {
                chkDisable();
            }

            // Runs after the checkbox toggle, so Run can stay disabled while the checkboxes are
            // enabled, for example when the folder is not writable.
            EnableOrDisableRunBtn();
        }

        private void TextBox1_TextChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Returns the path of swbrowser.sldedb under the SolidWorks install folder, or "" if
        /// SolidWorks cannot be reached, after showing a message.
        /// </summary>
        private string GetSldedbFilePathFromSW()
        {
            string strSWPath = "";
            try
            {
                interop.sldWorks.SldWorks swApp = null;
                Boolean swAppWasRunning = false;
                try
                {
                    // GetActiveObject throws when no SolidWorks instance is registered, and the
                    // catch then starts a new one; if that also fails, the outer catch reports it.
                    swApp = (interop.sldWorks.SldWorks)Marshal.GetActiveObject("SldWorks.Application");
                    if (swApp != null)
                        swAppWasRunning = true;
                }
                catch (Exception) { swApp = (interop.sldWorks.SldWorks)Microsoft.VisualBasic.Interaction.CreateObject("SldWorks.Application"); }

                swApp.Visible = false;
                Thread.Sleep(1000);

                // If GetExecutablePath returned C:\Prog\SW, the result is C:\Prog\SW\Toolbox\data
                // utilities\lang\English\swbrowser.sldedb, and GetFullPath then normalises it.
                strSWPath = swApp.GetExecutablePath() + "\\Toolbox\\data utilities\\lang\\English\\swbrowser.sldedb";
                strSWPath = System.IO.Path.GetFullPath(strSWPath);

                // Only an instance launched here is closed, so a SolidWorks session the user
                // already had keeps running.
                if (!swAppWasRunning && swApp != null)
                {
                    swApp.ExitApp();
                    swApp = null;
                }
            }
            catch
            {
                MessageBox.Show(Resource1.strMsg_SolidWorksNotStarted, Resource1.strMessageTitle, MessageBoxButtons.OK);
            }

            return strSWPath;
        }

        /// <summary>
        /// Derives the Solid Edge hole folder from the materials folder by replacing \Materials
        /// with \Holes, so ...\Preferences\Materials becomes ...\Preferences\Holes; every
        /// occurrence of \Materials in the path is replaced.
        /// </summary>
        private string GetOutputDirFromSEHolePath()
        {
            string strDirOutputFromSE = "";
            try
            {
                if (application == null)
                {
                    startSE();
                    isSEStarted = true;
                }

                // startSE catches its own errors and leaves application null, so this second check
                // is what detects a failed launch.
                if (application == null)
                {
                    MessageBox.Show(Resource1.strMsg_SolidEdgeNotStarted, Resource1.strMessageTitle, MessageBoxButtons.OK);
                    return "";
                }

                _strSERegistryPath = application.RegistryPath;
                application.GetMaterialTable().GetMaterialsFolderPath(out strDirOutputFromSE);
                strDirOutputFromSE = strDirOutputFromSE.Replace(@"\Materials", @"\Holes");

                object objGlobalVar;
                objGlobalVar = null;
                application.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalHoleSizeFile, ref objGlobalVar);
                // Quitting and clearing the instance makes the next call launch Solid Edge again
                // instead of using a closed COM object.
                if (isSEStarted)
                {
                    quitUtility();
                    application = null;
                }
            }
            catch
            {
                if (bIsUIApplication)
                {
                    MessageBox.Show(Resource1.strMsg_SolidEdgeNotStarted, Resource1.strMessageTitle, MessageBoxButtons.OK);
                }
            }

            return strDirOutputFromSE;
        }

        /// <summary>
        /// Needs application to be non-null; calling it when no instance is held throws.
        /// </summary>
        public static void quitUtility()
        {
            application.Quit();
        }

        /// <summary>
        /// Creates a new Solid Edge instance through its ProgID, hidden and with alerts turned off
        /// so that no dialog blocks automation, then waits one second; on failure application stays
        /// null.
        /// </summary>
        public static void startSE()
        {
            try
            {
                application = (Application)Microsoft.VisualBasic.Interaction.CreateObject("SolidEdge.Application");
                application.Visible = false;
                application.DisplayAlerts = false;
                Thread.Sleep(1000);
            }
            catch (Exception)
            {
                Console.WriteLine("Could not start solid Edge");
                if (bIsUIApplication)
                {
                    MessageBox.Show(Resource1.strMsg_SolidEdgeNotStarted, Resource1.strMessageTitle, MessageBoxButtons.OK);
                }
            }
        }

        /// <summary>
        /// The out values are reset first, so a settings read that throws leaves both paths empty
        /// and isFound false; the stored paths are returned even on a first run.
        /// </summary>
        private void GetStoredPathFromLastRun(ref string strDirOutputFromSE, ref string strHoleSldedbPathFromSW, ref bool isFound)
        {
            strDirOutputFromSE = "";
            strHoleSldedbPathFromSW = "";
            isFound = false;

            try
            {
                if ((bool)SEholeTxt.Properties.Settings.Default.IsFirstRun == true)
                {
                    isFound = false;
                }
                else
                {
                    isFound = true;
                }

                strDirOutputFromSE = (string)SEholeTxt.Properties.Settings.Default.HOLE_DB_SE_PATH;
                strHoleSldedbPathFromSW = (string)SEholeTxt.Properties.Settings.Default.HOLE_DB_SWX_PATH;
            }
            catch
            {
                if (bIsUIApplication)
                {
                    MessageBox.Show(Resource1.strUnableOpenProperty, Resource1.strMessageTitle, MessageBoxButtons.OK);
                }
            }
        }

        /// <summary>
        /// Persists the Run-time copies of both paths and clears IsFirstRun, so that the next load
        /// restores these paths.
        /// </summary>
        private static void SetPathForCurrentRun()
        {
            try
            {
                SEholeTxt.Properties.Settings.Default.HOLE_DB_SE_PATH = _strTxtFrmUI_SE;
                SEholeTxt.Properties.Settings.Default.HOLE_DB_SWX_PATH = _strTxtFrmUI_SW;
                SEholeTxt.Properties.Settings.Default.IsFirstRun = false;
                SEholeTxt.Properties.Settings.Default.Save();
            }
            catch
            {
                if (bIsUIApplication)
                {
                    MessageBox.Show(Resource1.strUnableOpenProperty, Resource1.strMessageTitle, MessageBoxButtons.OK);
                }
            }
        }

        /// <summary>
        /// Lets the user pick the .sldedb file; any exception inside the dialog block is swallowed
        /// without a message.
        /// </summary>
        private void Btn_SWXDatabasefile_Click(object sender, EventArgs e)
        {
            btn_SWXDatabasefile.UseMnemonic = true;
            try
            {
                SWSldedbFilePathDLG.Filter = "sldedb files (*.sldedb)|*.sldedb";
                SWSldedbFilePathDLG.Title = Resource1.strOpenFile;
                DialogResult result = SWSldedbFilePathDLG.ShowDialog();

                // Read before the dialog result is checked; it is only used when the user pressed
                // OK.
                string strFileName = Path.GetExtension(SWSldedbFilePathDLG.FileName);
                string Sldedb = ".sldedb";

                if (result == DialogResult.OK)
                {
                    // The comparison is exact and case-sensitive, so a file ending in .SLDEDB is
                    // rejected with a message.
                    if (Sldedb != strFileName)
                    {
                        MessageBox.Show(Resource1.strsldedbFileInfo, Resource1.strMessage, MessageBoxButtons.OK);
                        return;
                    }

                    textBox_SWXHoledatabaseFile.Text = SWSldedbFilePathDLG.FileName;

                    if (String.IsNullOrEmpty(textBox_SWXHoledatabaseFile.Text))
                    {
                        MessageBox.Show(Resource1.strFillSldedbPath, Resource1.strMessageTitle, MessageBoxButtons.OK);
                        return;
                    }

                    tooltipSWFilePath.SetToolTip(textBox_SWXHoledatabaseFile, textBox_SWXHoledatabaseFile.Text);
                }
            }
            catch (Exception)
            {
            }

            // Also runs after a cancelled dialog, and enables Run directly without the existence
            // and writability checks in EnableOrDisableRunBtn.
            if (!(String.IsNullOrEmpty(textBox_MigratedSWXDatabaseFile.Text) || String.IsNullOrEmpty(textBox_SWXHoledatabaseFile.Text)))
            {
                btn_Run.Enabled = true;
                chkEnable();
            }
        }

        /// <summary>
        /// Acts only on the panel's direct CheckBox children; chkDisable and chkEnable below walk
        /// the same set.
        /// </summary>
        public void checkAll()
        {
            foreach (Control c in ChkBoxStd_Panel.Controls)
            {
                if (c is CheckBox)
                {
                    CheckBox cb = (CheckBox)c;
                    if (!cb.Checked)
                    {
                        cb.Checked = true;
                    }
                }
            }
        }

        public void chkDisable()
        {
            foreach (Control c in ChkBoxStd_Panel.Controls)
            {
                if (c is CheckBox)
                {
                    CheckBox cb = (CheckBox)c;
                    if (cb.Enabled)
                    {
                        cb.Enabled = false;
                    }
                }
            }
        }

        public void chkEnable()
        {
            foreach (Control c in ChkBoxStd_Panel.Controls)
            {
                if (c is CheckBox)
                {
                    CheckBox cb = (CheckBox)c;
                    if (!cb.Enabled)
                    {
                        cb.Enabled = true;
                    }
                }
            }
        }

        private void Btn_CheckAllStd_Click(object sender, EventArgs e)
        {
            checkAll();
        }

        /// <summary>
        /// Clears every checkbox in the panel, the counterpart of checkAll.
        /// </summary>
        private void Btn_UnCheckAllStd_Click(object sender, EventArgs e)
        {
            foreach (Control c in ChkBoxStd_Panel.Controls)
            {
                if (c is CheckBox)
                {
                    CheckBox cb = (CheckBox)c;
                    if (cb.Checked)
                    {
                        cb.Checked = false;
                    }
                }
            }
        }

        /// <summary>
        /// Run starts disabled, and each failed check shows one message and returns, leaving it
        /// disabled; the order is file suffix, file existence, folder existence and folder
        /// writability.
        /// </summary>
        private void EnableOrDisableRunBtn()
        {
            btn_Run.Enabled = false;
            string SWX_Hole_DatabasePath = textBox_SWXHoledatabaseFile.Text;
            string Migrated_xd_DatabasePath = textBox_MigratedSWXDatabaseFile.Text;

            if (!(String.IsNullOrEmpty(SWX_Hole_DatabasePath)))
            {
                // Case-sensitive suffix test against the resource string, unlike the Contains test
                // in Btn_Run_Click.
                if (!SWX_Hole_DatabasePath.EndsWith(Resource1.strExtension_SLDEDB))
                {
                    MessageBox.Show(Resource1.strInvalidSWXHoleDatabaseFile, Resource1.strMessageTitle, MessageBoxButtons.OK);
                    return;
                }

                if (!File.Exists(SWX_Hole_DatabasePath))
                {
                    MessageBox.Show(Resource1.strImproperDoc + "\n" + SWX_Hole_DatabasePath, Resource1.strDocumentError, MessageBoxButtons.OK);
                    return;
                }
            }

            if (!(String.IsNullOrEmpty(Migrated_xd_DatabasePath)))
            {
                if (!Directory.Exists(Migrated_xd_DatabasePath))
                {
                    MessageBox.Show(Resource1.strImproperDoc + "\n" + Migrated_xd_DatabasePath, Resource1.strDocumentError, MessageBoxButtons.OK);
                    return;
                }

                if (!IsWriteable(new DirectoryInfo(Migrated_xd_DatabasePath)))
                {
                    MessageBox.Show(Resource1.strReadOnly, Resource1.strMessageTitle, MessageBoxButtons.OK);
                    return;
                }
            }

            // An empty path skips its own checks above, but it still keeps Run disabled here.
            if (String.IsNullOrEmpty(SWX_Hole_DatabasePath) || String.IsNullOrEmpty(Migrated_xd_DatabasePath))
            {
                return;
            }
            else
            {
                btn_Run.Enabled = true;
            }
        }

        /// <summary>
        /// Reads the explicit and inherited ACL rules as SIDs and considers only the rules for the
        /// current user's SID or one of that user's groups; an empty rule list gives false.
        /// </summary>
        public static bool IsWriteable(DirectoryInfo me)
        {
            AuthorizationRuleCollection rules;
            WindowsIdentity identity;
            try
            {
                rules = me.GetAccessControl().GetAccessRules(true, true, typeof(SecurityIdentifier));
                identity = WindowsIdentity.GetCurrent();
            }
            catch (UnauthorizedAccessException)
            {
                return false;
            }
            catch (PlatformNotSupportedException)
            {
                // No ACLs on this platform (Mono): the file system itself decides when the files are written.
                return true;
            }

            var isAllow = false;
            var sidOfCurrent = identity.User.Value;
            foreach (FileSystemAccessRule rule in rules)
            {
                if (rule.IdentityReference.ToString() == sidOfCurrent || identity.Groups.Contains(rule.IdentityReference))
                {
                    // Any matching Deny rule that includes any write right returns false at once,
                    // so a deny wins whether it comes before or after an allow.
                    if (rule.FileSystemRights.HasFlag(FileSystemRights.Write) ||
                        rule.FileSystemRights.HasFlag(FileSystemRights.WriteAttributes)
                        || rule.FileSystemRights.HasFlag(FileSystemRights.WriteData)
                        || rule.FileSystemRights.HasFlag(FileSystemRights.AppendData)
                        || rule.FileSystemRights.HasFlag(FileSystemRights.WriteData))
                    {
                        if (rule.AccessControlType == AccessControlType.Deny)
                        {
                            return false;
                        }
                    }

                    // FileSystemRights.Write already contains WriteData, AppendData and
                    // WriteAttributes, so this amounts to an Allow rule holding full Write; an
                    // allow rule granting only WriteData is not enough to return true.
                    if (rule.FileSystemRights.HasFlag(FileSystemRights.Write) &&
                        rule.FileSystemRights.HasFlag(FileSystemRights.WriteAttributes)
                        && rule.FileSystemRights.HasFlag(FileSystemRights.WriteData)
                        && rule.FileSystemRights.HasFlag(FileSystemRights.AppendData)
                        && rule.FileSystemRights.HasFlag(FileSystemRights.WriteData)
                        && rule.AccessControlType == AccessControlType.Allow)
                    {
                        isAllow = true;
                    }
                }
            }

            return isAllow;
        }

        private void Btn_Reset_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// The folder picker opens at the current folder box value, or at the user's Personal
        /// folder when the box is empty; a true result from Show is taken as a selection, and
        /// FileName is used as the folder path.
        /// </summary>
        private void Btn_MigratedSWXDatabasefile_Click(object sender, EventArgs e)
        {
            btn_MigratedSWXDatabasefile.UseMnemonic = true;
            String strSEDatabasefile = "";
            if (!String.IsNullOrEmpty(textBox_MigratedSWXDatabaseFile.Text))
            {
                strSEDatabasefile = textBox_MigratedSWXDatabaseFile.Text;
            }
            else
            {
                strSEDatabasefile = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }

            vistaBStyleFolderBrw.FolderSelectDialog dialog = new vistaBStyleFolderBrw.FolderSelectDialog
            {
                InitialDirectory = strSEDatabasefile,
                Title = Resource1.strSelFolder
            };
            if (dialog.Show(Handle))
            {
                textBox_MigratedSWXDatabaseFile.Text = dialog.FileName;
                toolTipMigratedSldedbFilePath.SetToolTip(textBox_MigratedSWXDatabaseFile, textBox_MigratedSWXDatabaseFile.Text);
            }

            // Like the file button, this enables Run and the checkboxes directly once both boxes
            // are non-empty.
            if (!(String.IsNullOrEmpty(textBox_MigratedSWXDatabaseFile.Text) || String.IsNullOrEmpty(textBox_SWXHoledatabaseFile.Text)))
            {
                btn_Run.Enabled = true;
                chkEnable();
            }
        }

        private void Btn_Run_Click(object sender, EventArgs e)
        {
            // Contains accepts ".sldedb" anywhere in the path, not only as the suffix.
            if (textBox_SWXHoledatabaseFile.Text.Contains(".sldedb") && textBox_MigratedSWXDatabaseFile.Text != string.Empty)
            {
                if (!Directory.Exists(textBox_MigratedSWXDatabaseFile.Text) && textBox_MigratedSWXDatabaseFile.Text != string.Empty)
                {
                    MessageBox.Show(Resource1.strFillMigratedPath, Resource1.strMessageTitle, MessageBoxButtons.OK);
                    return;
                }

                btn_Run.UseMnemonic = true;
                // Copied before the loop, so SetPathForCurrentRun saves the values the user
                // entered, not values the migration may rewrite through its ref arguments.
                _strTxtFrmUI_SE = textBox_MigratedSWXDatabaseFile.Text;
                _strTxtFrmUI_SW = textBox_SWXHoledatabaseFile.Text;

                Cursor.Current = Cursors.WaitCursor;

                isSldedbFilePath = textBox_SWXHoledatabaseFile.Text;
                holeFilePath = textBox_MigratedSWXDatabaseFile.Text;
                DBUtils.strMigratedFilePath = textBox_MigratedSWXDatabaseFile.Text;

                btn_Run.Enabled = true;
                DBUtils Dbutil = new DBUtils();

                string culture_Code = System.Globalization.CultureInfo.CurrentCulture.Name;

                int stdChkCount = 0;
                // The conversion only ever sets its two failure flags: each run starts with them clear.
                TxtToXlsxConv.bIsCreateXLSX = false;
                TxtToXlsxConv.bIsValidFile = false;
                // Checked boxes are migrated in the panel's control order, each using its Text as
                // the standard name.
                foreach (Control chkbox in ChkBoxStd_Panel.Controls)
                {
                    if (chkbox is CheckBox)
                    {
                        CheckBox chk = (CheckBox)chkbox;
                        if (chk.Checked)
                        {
                            stdTabname = chk.Text.ToString();

                            // A false result returns straight away: no completion message, no
                            // saved paths, and the standards already done stay migrated.
                            if (!DBUtils.SWHoleDatabaseMigrationToSE(ref isSldedbFilePath, ref holeFilePath, ref stdTabname, culture_Code, ref bIsMigComplete))
                            {
                                return;
                            }

                            // Compared after the call, which may have changed stdTabname; an AI
                            // entry adds 2, so checking ISO and AI reports 3.
                            if (stdTabname == "AI")
                            {
                                stdChkCount++;
                            }

                            stdChkCount++;
                            arrayStr.AppendLine(stdTabname);
                        }
                    }
                }

                // Saved whenever the loop finishes, before the outcome below is known.
                SetPathForCurrentRun();
                bool isCreatedXLSX = TxtToXlsxConv.bIsCreateXLSX;
                bool bInvalidFile = TxtToXlsxConv.bIsValidFile;

                // Success needs the migration's completion flag and neither failure flag; the
                // invalid-file flag is tested before the XLSX flag, so its message wins when both
                // are set, and with no flag set nothing is shown.
                if (bIsMigComplete == true && isCreatedXLSX != true && bInvalidFile != true)
                {
                    // The count is appended straight after the resource text.
                    DialogResult res = MessageBox.Show(Resource1.strMigFileComp + stdChkCount, Resource1.strMessageTitle, MessageBoxButtons.OK);
                    stdChkCount = 0;

                    if (res == DialogResult.OK)
                    {
                        btn_HoleMapping.UseMnemonic = true;
                        HoleMappingUI HoleMappingUI_Form = new HoleMappingUI();
                        HoleMappingUI_Form.ShowDialog();
                    }
                }
                else if (bInvalidFile == true)
                {
                    MessageBox.Show(Resource1.strSWXInvalidFile, Resource1.strMessageTitle, MessageBoxButtons.OK);
                    chkDisable();
                }
                else if (isCreatedXLSX == true)
                {
                    MessageBox.Show(Resource1.strMigFailed, Resource1.strMessageTitle, MessageBoxButtons.OK);
                    chkDisable();
                }
            }
            else
            {
                // An empty folder box is reported first; otherwise the file path is the problem.
                if (textBox_MigratedSWXDatabaseFile.Text == string.Empty)
                {
                    MessageBox.Show(Resource1.strFillMigratedPath, Resource1.strMessageTitle, MessageBoxButtons.OK);
                }
                else
                {
                    MessageBox.Show(Resource1.strFillSldedbPath, Resource1.strMessageTitle, MessageBoxButtons.OK);
                }
            }
        }

        /// <summary>
        /// Opens the mapping dialog modally without running a migration first.
        /// </summary>
        private void Btn_HoleMapping_Click(object sender, EventArgs e)
        {
            btn_HoleMapping.UseMnemonic = true;
            HoleMappingUI HoleMappingUI_Form = new HoleMappingUI();
            HoleMappingUI_Form.ShowDialog();
        }

        private void Btn_PopulateDefault_Click(object sender, EventArgs e)
        {
            btn_PopulateDefault.UseMnemonic = true;
            // Shown because getDefaultPath may launch Solid Edge and SolidWorks, each followed by
            // a one-second wait.
            Cursor.Current = Cursors.WaitCursor;
            getDefaultPath();
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Checks every standard first, then restores the saved paths; both boxes must be non-empty
        /// to enable the checkboxes and Run, and no file or folder validation happens here.
        /// </summary>
        private void HoleDBUI_Form_Load(object sender, EventArgs e)
        {
            string strDirOutputFromSE = "";
            string strHoleSldedbPathFromSW = "";
            bool isFound = false;
            checkAll();
            GetStoredPathFromLastRun(ref strDirOutputFromSE, ref strHoleSldedbPathFromSW, ref isFound);
            textBox_MigratedSWXDatabaseFile.Text = strDirOutputFromSE;
            textBox_SWXHoledatabaseFile.Text = strHoleSldedbPathFromSW;
            toolTipMigratedSldedbFilePath.SetToolTip(textBox_MigratedSWXDatabaseFile, textBox_MigratedSWXDatabaseFile.Text);
            tooltipSWFilePath.SetToolTip(textBox_SWXHoledatabaseFile, textBox_SWXHoledatabaseFile.Text);

            if (!(String.IsNullOrEmpty(textBox_MigratedSWXDatabaseFile.Text) || String.IsNullOrEmpty(textBox_SWXHoledatabaseFile.Text)))
            {
                chkEnable();
                btn_Run.Enabled = true;
            }
            else
            {
                chkDisable();
                btn_Run.Enabled = false;
            }
        }

        private void HoleDBUI_KeyDown(object sender, KeyEventArgs e)
        {
            // Works from any focused control because KeyPreview is set on the form, so the form
            // sees keys first.
            if (e.KeyCode == Keys.Escape)
            {
                Close();
            }
        }
    }
}
