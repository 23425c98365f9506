/*
 * Installs standard-part catalog zip files from a source folder into a target folder. When no
 * source is set, the default source is a catalog folder on the first optical drive. The Install
 * button runs installParts on a worker thread. installParts turns every selected catalog and norm
 * pair into a file-name regex with composeZipName. collectCatalogs sorts the matching source files
 * into single matches, ambiguous matches held in the shared cllDoubleCatalogs field, and missing
 * names. unzipCatalog sorts the chosen zips by version, asks once before overwriting, then
 * extracts each zip's part list, parts, previews, delivery database and navigation data into
 * version-named folders. When old parts are to be removed, it uses MasterUpList.xml to delete
 * earlier versions.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using System.Xml;

using DialogResult = System.Windows.Forms.DialogResult;
using MSG = AlleVia.Common.Messaging.MSG;

namespace AlleVia.Common.UserInterfaces.Administrator.Library
{
    /// <summary>
    /// The CAD combo decides which catalogs and norms are offered. The Install button starts a run.
    /// cadType and cllDoubleCatalogs are read by the worker thread as well as by the UI handlers.
    /// </summary>
    public class ctrInstallLibraries : UserControl
    {
        // /= Variables =/
        // 3D Standard part catalogs
        //001	Fasteners.
        //002	Bearings.
        //003	Pins.
        //004	Profiles.
        //009	Plant Design.
        private string strSFolderOnCD = "Libraries - Kataloge - Librerie";
        /// <summary>
        /// These keys name folders under the target folder. If the lookups return the literals
        /// shown, a catalog of version 2.80 lands in target\3D-Standard_Parts_V2.80\Parent_Parts,
        /// previews in target\Previews and navigation data in target\Navigation.
        /// </summary>
        private string strPreviews = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "strPreviews", "Previews"];
        private string strVisNavFolder = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "strVisNavFolder", "Navigation"];
        private string strWiz3DStandardParts = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "strWiz3DStandardParts", "3D-Standard_Parts"];
        /// <summary>
        /// Every extraction warning starts with this text, followed by the zip name and the error
        /// description.
        /// </summary>
        private string strWizInstalFailed = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "wizInstalFailed", "Installing standard parts failed!"];
        private string strWizParentParts = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "strWizParentParts", "Parent_Parts"];
        /// <summary>
        /// Shown at the end of every run that gets past the two folder checks, even when no zip was
        /// installed.
        /// </summary>
        private string strFinished = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "strWizFinished", "#Finished"];
        //CAD types
        private const int CAD_SOLIDEDGE = 1;
        /// <summary>
        /// Choosing this type does three things: it adds "-SW" before ".zip" in the searched names,
        /// it disables catalogs 001 to 004, and it disables the CNS and IS norms.
        /// </summary>
        private const int CAD_SLDWORKS = 4;
        //Catalogs
        private bool b001;
        /// <summary>
        /// These flags, together with b001 above, say which catalogs the current CAD type offers.
        /// setCheckBoxes sets them, and setEnabledToCatalog copies them onto the catalog
        /// checkboxes.
        /// </summary>
        private bool b002;
        private bool b003;
        private bool b004;
        private bool b009;
        /// <summary>
        /// Holds source file names that matched one pattern together with at least one other file.
        /// collectCatalogs fills it during one installParts run, and the list is reset at the start
        /// of each run.
        /// </summary>
        private List<string> cllDoubleCatalogs;
        private bool bInstallParts;
        //Specification
        //001-Fasteners-DIN-Vx.xxx(-SW).zip
        //001-Fasteners-ANSI-Vx.xxx(-SW).zip
        //001-Fasteners-UNI-Vx.xxx(-SW).zip
        //001-Fasteners-JIS-Vx.xxx(-SW).zip
        //001-Fasteners-GB-Vx.xxx(-SW).zip
        //001-Fasteners-GOST-Vx.xxx(-SW).zip
        //001-Fasteners-CSN-Vx.xxx(-SW).zip
        //001-Fasteners-ISO-Vx.xxx(-SW).zip
        //001-Fasteners-BS-Vx.xxx(-SW).zip
        //001-Fasteners-KS-Vx.xxx(-SW).zip
        //001-Fasteners-CNS-Vx.xxx(-SW).zip
        //001-Fasteners-IS-Vx.xxx(-SW).zip
        //002-Bearings-DIN-Vx.xxx(-SW).zip
        //002-Bearings-CSN-Vx.xxx(-SW).zip
        //002-Bearings-ISO-Vx.xxx(-SW).zip
        //002-Bearings-KS-Vx.xxx(-SW).zip
        //002-Bearings-UNI-Vx.xxx(-SW).zip
        //002-Bearings-BS-Vx.xxx(-SW).zip
        //002-Bearings-GB-Vx.xxx(-SW).zip
        //002-Bearings-GOST-Vx.xxx(-SW).zip
        //002-Bearings-JIS-Vx.xxx(-SW).zip
        //002-Bearings-ANSI-Vx.xxx(-SW).zip
        //002-Bearings-DIN-Vx.xxx(-SW).zip
        //002-Bearings-IS-Vx.xxx(-SW).zip
        //003-Pins-DIN-Vx.xxx(-SW).zip
        //003-Pins-CSN-Vx.xxx(-SW).zip
        //003-Pins-ISO-Vx.xxx(-SW).zip
        //003-Pins-KS-Vx.xxx(-SW).zip
        //003-Pins-UNI-Vx.xxx(-SW).zip
        //003-Pins-BS-Vx.xxx(-SW).zip
        //003-Pins-GB-Vx.xxx(-SW).zip
        //003-Pins-GOST-Vx.xxx(-SW).zip
        //003-Pins-JIS-Vx.xxx(-SW).zip
        //003-Pins-ANSI-Vx.xxx(-SW).zip
        //003-Pins-DIN-Vx.xxx(-SW).zip
        //003-Pins-IS-Vx.xxx(-SW).zip
        //004-Profiles-CSN-Vx.xxx(-SW).zip
        //004-Profiles-ISO-Vx.xxx(-SW).zip
        //004-Profiles-KS-Vx.xxx(-SW).zip
        //004-Profiles-UNI-Vx.xxx(-SW).zip
        //004-Profiles-BS-Vx.xxx(-SW).zip
        //004-Profiles-GB-Vx.xxx(-SW).zip
        //004-Profiles-GOST-Vx.xxx(-SW).zip
        //004-Profiles-JIS-Vx.xxx(-SW).zip
        //004-Profiles-ANSI-Vx.xxx(-SW).zip
        //004-Profiles-DIN-Vx.xxx(-SW).zip
        //004-Profiles-IS-Vx.xxx(-SW).zip
        //009-Plant_Design-DIN-Vx.xxx(-SW).zip
        //009-Plant_Design-CSN-Vx.xxx(-SW).zip
        //009-Plant_Design-ISO-Vx.xxx(-SW).zip
        //009-Plant_Design-KS-Vx.xxx(-SW).zip
        //009-Plant_Design-UNI-Vx.xxx(-SW).zip
        //009-Plant_Design-BS-Vx.xxx(-SW).zip
        //009-Plant_Design-GB-Vx.xxx(-SW).zip
        //009-Plant_Design-GOST-Vx.xxx(-SW).zip
        //009-Plant_Design-JIS-Vx.xxx(-SW).zip
        //009-Plant_Design-ANSI-Vx.xxx(-SW).zip
        //009-Plant_Design-DIN-Vx.xxx(-SW).zip
        //009-Plant_Design-IS-Vx.xxx(-SW).zip
        //999-Demo_Parts.zip
        //Delimeter between catalog name parts
        private string CAT_NAME_SEPARATOR = "-";
        //001|002|003|004|009

        //Version of Catalog
        private string CAT_VERSION_PATERN = "V[1-9]{1}\\d*\\.\\d{2}";
        //Selected CAD type
        private int _cadType = CAD_SOLIDEDGE;
        /// <summary>
        /// Indexed by catalog number minus one, so 1 gives "001-Fasteners" and 9 gives
        /// "009-Plant_Design" at index 8; the four empty slots keep 9 at that index. Index 9 holds
        /// the demo catalog, which composeZipName picks for number 999. The version pattern above
        /// matches text such as "V2.80": a nonzero digit, any further digits, a dot and exactly two
        /// digits.
        /// </summary>
        private string[] CATS_PREFIX = {
            //01
		"001-Fasteners", //02

                                   "002-Bearings", //03

                                                   "003-Pins", //04

                                                               "004-Profiles", //05
		//Not defined
		"",            //06
		//Not defined
		"",            //07
		//Not defined
		"",            //08
		//Not defined
		"",            //09

                               "009-Plant_Design" //10

                                                 , "999-Demo_Parts" };
        //Standard suffixes
        private string[] NORM_NAMES = {
            //01
		"DIN", //02

                       "ANSI", //03

                               "UNI", //04

                                      "JIS", //05

                                             "GB", //06

                                                   "GOST", //07

                                                           "CSN", //08

                                                                  "ISO", //09

                                                                         "BS", //10

                                                                               "KS", //11

                                                                                     "CNS", //12

                                                                                            "IS"}; //Controls
        private System.ComponentModel.IContainer components;
        private AlleVia.Common.UserInterfaces.DotNetBar.PanelToolbar barLibrary;
        private DevComponents.DotNetBar.ButtonItem btnInstall;
        /// <summary>
        /// When checked, unzipCatalog warns about catalogs below version 702. It also removes the
        /// earlier versions of each extracted part, as listed in that catalog's MasterUpList.xml.
        /// </summary>
        private DevComponents.DotNetBar.CheckBoxItem chkDeleteMultiparts;
        private DevComponents.DotNetBar.ItemPanel ipnlStandards;
        private DevComponents.DotNetBar.LabelItem lblStandards;
        private DevComponents.DotNetBar.CheckBoxItem chkDIN;
        private DevComponents.DotNetBar.CheckBoxItem chkANSI;
        private DevComponents.DotNetBar.CheckBoxItem chkUNI;
        private DevComponents.DotNetBar.CheckBoxItem chkCSN;
        private DevComponents.DotNetBar.CheckBoxItem chkBS;
        private DevComponents.DotNetBar.CheckBoxItem chkJIS;
        private DevComponents.DotNetBar.CheckBoxItem chkGB;
        private DevComponents.DotNetBar.CheckBoxItem chkGOST;
        private DevComponents.DotNetBar.CheckBoxItem chkISO;
        private DevComponents.DotNetBar.CheckBoxItem chkKS;
        private DevComponents.DotNetBar.ItemPanel ipnlLibrary;
        private DevComponents.DotNetBar.LabelItem lblLibrary;
        private DevComponents.DotNetBar.CheckBoxItem chk001Fasteners;
        private DevComponents.DotNetBar.CheckBoxItem chk002Bearings;
        private DevComponents.DotNetBar.CheckBoxItem chk003Pins;
        private DevComponents.DotNetBar.CheckBoxItem chk009PlantDesing;
        private DevComponents.DotNetBar.LabelX lblSourceFolder;
        private DevComponents.DotNetBar.LabelX lblDestinationFolder;
        internal System.Windows.Forms.ImageList imlIcon;
        private DevComponents.DotNetBar.LabelItem lblAppType;
        /// <summary>
        /// Item names "1" and "4" are parsed into cadType by cmbCAD_SelectedIndexChanged, so they
        /// must equal the CAD_ constants.
        /// </summary>
        private DevComponents.DotNetBar.ComboBoxItem cmbCAD;
        /// <summary>
        /// When checked, several source zips matching one catalog and norm pattern are reduced to
        /// the highest version per name; otherwise all of them are installed.
        /// </summary>
        private DevComponents.DotNetBar.Controls.CheckBoxX chkHighestVersions;
        /// <summary>
        /// Its Folder is trimmed before use, while the target folder's path is used as entered.
        /// </summary>
        private AlleVia.Common.UserInterfaces.Primitives.FolderBrowser flbBrowseSource;
        private AlleVia.Common.UserInterfaces.Primitives.FolderBrowser flbBrowseTarget;
        private DevComponents.DotNetBar.CheckBoxItem chk004Profiles;
        /// <summary>
        /// Hidden by InitializeComponent. When checked, it adds catalog 999 to the run and stops
        /// setEnabledToCatalog from changing the catalog checkboxes.
        /// </summary>
        private DevComponents.DotNetBar.CheckBoxItem chk999Demo;
        private LangRes langRes;
        /// <summary>
        /// Shown by btnInstall_Click and hidden by HideProgress, which installParts posts back from
        /// its finally block.
        /// </summary>
        private DevComponents.DotNetBar.CircularProgressItem circProgress;
        private DevComponents.DotNetBar.CheckBoxItem chkCNS;
        private DevComponents.DotNetBar.CheckBoxItem chkIS;

        //Install libraries
        public ctrInstallLibraries()
        {
            // The controls must exist before InitValues sets label texts, fills the combo and
            // applies the catalog state.
            InitializeComponent();
            InitValues();
        }
        /* CAD type: solid Edge or Solid Works */
        private int cadType
        {
            get { return _cadType; }
            set { _cadType = value; }
        }
        /* Function initialize values from Settings */
        private void InitValues()
        {
            // Set label texts.
            lblLibrary.Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "wizLabelLibrary", "Library"];
            lblStandards.Text = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "wizLabelStandards", "Standards"];
            //add combo items
            fillCADCombo();
            //setChecboxes
            setCheckBoxes(cadType);
            //setEnableState
            setEnabledToCatalog();

            // Applies only while no source folder is set. The default is the first optical drive's
            // root plus the catalog folder name, e.g. "D:\" + "Libraries - Kataloge - Librerie".
            // Without an optical drive the folder stays empty, and installParts will ask for one.
            if (flbBrowseSource.Folder.Length == 0) {
                String sCDROM = getCDROM();
                if (!String.IsNullOrEmpty(sCDROM)) {
                    flbBrowseSource.Folder = sCDROM + strSFolderOnCD;
                }
            }
        }
        
        /// <summary>
        /// Item names carry the CAD type numbers 1 and 4. Selecting index 0 makes Solid Edge the
        /// shown default, matching the initial _cadType.
        /// </summary>
        private void fillCADCombo()
        {
            cmbCAD.Items.Clear();
            cmbCAD.Items.Add(new DevComponents.DotNetBar.ComboBoxItem("1", "Solid Edge"));
            cmbCAD.Items.Add(new DevComponents.DotNetBar.ComboBoxItem("4", "SOLIDWORKS"));
            cmbCAD.SelectedIndex = 0;
        }

        /// <summary>
        /// Returns the Name of the first drive reported as CDRom, a root path such as "D:\" that
        /// already ends with a separator. Returns an empty string when there is no such drive.
        /// </summary>
        private string getCDROM()
        {
            DriveInfo[] drives = DriveInfo.GetDrives();
            foreach (DriveInfo drive in drives)
            {
                if (drive.DriveType == DriveType.CDRom)
                {
                    return drive.Name;
                }
            }
            return "";
        }

        /// <summary>
        /// Enables and checks every catalog its b00x flag allows, and disables and clears the rest.
        /// It then unchecks every norm, so after a CAD change the user has to pick norms again.
        /// </summary>
        private void setEnabledToCatalog()
        {
            // This test reduces to !b009 || !chk999Demo.Checked. setCheckBoxes always sets b009 to
            // true, so the catalog checkboxes are left unchanged only while the demo catalog is
            // checked.
            if ((b009 && !chk999Demo.Checked) || !b009)
            {
                //Set checkboxes enable status
                //001
                //Catalog installation maybe execute
                if (b001)
                {
                    chk001Fasteners.Enabled = true;
                    chk001Fasteners.Checked = true;
                }
                else
                {
                    chk001Fasteners.Enabled = false;
                    chk001Fasteners.Checked = false;
                }
                //002
                //Catalog installation maybe execute
                if (b002)
                {
                    chk002Bearings.Enabled = true;
                    chk002Bearings.Checked = true;
                }
                else
                {
                    chk002Bearings.Enabled = false;
                    chk002Bearings.Checked = false;
                }
                //003
                //Catalog installation maybe execute
                if (b003)
                {
                    chk003Pins.Enabled = true;
                    chk003Pins.Checked = true;
                }
                else
                {
                    chk003Pins.Enabled = false;
                    chk003Pins.Checked = false;
                }
                //004
                //Catalog installation maybe execute
                if (b004)
                {
                    chk004Profiles.Enabled = true;
                    chk004Profiles.Checked = true;
                }
                else
                {
                    chk004Profiles.Enabled = false;
                    chk004Profiles.Checked = false;
                }
                //009
                //Catalog installation maybe execute
                if (b009)
                {
                    chk009PlantDesing.Enabled = true;
                    chk009PlantDesing.Checked = true;
                }
                else
                {
                    chk009PlantDesing.Enabled = false;
                    chk009PlantDesing.Checked = false;
                }
            }
            //c00x suppliers
            //CNS
            chkCNS.Checked = false;
            //CSN
            chkCSN.Checked = false;
            //ISO
            chkISO.Checked = false;
            //KS
            chkKS.Checked = false;
            //UNI
            chkUNI.Checked = false;
            //BS
            chkBS.Checked = false;
            //GB
            chkGB.Checked = false;
            //GOST
            chkGOST.Checked = false;
            //JIS
            chkJIS.Checked = false;
            //ANSI
            chkANSI.Checked = false;
            //DIN
            chkDIN.Checked = false;
            //IS
            chkIS.Checked = false;
            //Not exist catalogs
            chkCNS.Enabled = cadType != CAD_SLDWORKS;
            // CNS, set just above, and IS are the only norms disabled for SOLIDWORKS.
            chkIS.Enabled = cadType != CAD_SLDWORKS;
        }

        /// <summary>
        /// Runs on the worker thread started by btnInstall_Click. It validates both folders and
        /// lists the source file names once. It then builds one pattern per selected catalog and
        /// norm pair, and lets collectCatalogs split matches into targets, ambiguous names and
        /// missing names. After warning about missing files it passes full paths to unzipCatalog.
        /// The finally block posts HideProgress and enableForm to the UI thread on every exit,
        /// including the early returns.
        /// </summary>
        private void installParts()
        {
            try
            {
                //Collections
                List<string> cllTarget = new List<string>();
                // Readable names of patterns that matched no file; they are shown together in one
                // warning.
                List<string> cllMised = new List<string>();
                string source = null;
                string target = null;
                string strMisedZips = null;
                //Collecton 
                List<string> cllAllCatalogsInFolder = new List<string>();
                // Reset here because collectCatalogs appends to this field, not to a local list.
                cllDoubleCatalogs = new List<string>();
                if (flbBrowseSource.Folder.Length != 0)
                {
                    source = flbBrowseSource.Folder.Trim();
                }
                else
                {
                    MSG.Info(Constants.LRS_NAMESPACE, "wizSelectSourcePath");
                    // Returning here still runs the finally block, so the spinner is hidden and
                    // the control re-enabled.
                    return ;
                }
                if (flbBrowseTarget.Folder.Length != 0)
                {
                    target = flbBrowseTarget.Folder;
                }
                else
                {
                    MSG.Info(Constants.LRS_NAMESPACE, "wizSelectStandardPath");
                    return ;
                }

                //collect information about catalogs
                try
                {
                    // Collects file names only, without the directory. If the folder cannot be
                    // listed, the exception is swallowed, the list stays empty, and every pattern
                    // is then reported as missing.
                    foreach (string fileName in Directory.GetFiles(source))
                    {
                        cllAllCatalogsInFolder.Add(Path.GetFileName(fileName));
                    }
                }
                catch { }
                //Catalogs
                List<int> CatNums = new List<int>();
                //The cat's suppliers
                List<norms_enum> CatNorms = new List<norms_enum>();
                //Fill filter lists

                if (chk999Demo.Checked)
                    CatNums.Add(999);
                if (chk001Fasteners.Checked)
                    CatNums.Add(001);
                if (chk002Bearings.Checked)
                    CatNums.Add(002);
                if (chk003Pins.Checked)
                    CatNums.Add(003);
                if (chk004Profiles.Checked)
                    CatNums.Add(004);
                if (chk009PlantDesing.Checked)
                    CatNums.Add(009);
                // Each norm checkbox maps to a norms_enum value, whose integer indexes NORM_NAMES
                // in composeZipName.
                if (chkDIN.Checked)
                    CatNorms.Add(norms_enum.din);
                if (chkANSI.Checked)
                    CatNorms.Add(norms_enum.ansi);
                if (chkUNI.Checked)
                    CatNorms.Add(norms_enum.uni);
                if (chkJIS.Checked)
                    CatNorms.Add(norms_enum.jis);
                if (chkGB.Checked)
                    CatNorms.Add(norms_enum.gb);
                if (chkGOST.Checked)
                    CatNorms.Add(norms_enum.gost);
                if (chkCSN.Checked)
                    CatNorms.Add(norms_enum.csn);
                if (chkISO.Checked)
                    CatNorms.Add(norms_enum.iso);
                if (chkBS.Checked)
                    CatNorms.Add(norms_enum.bs);
                if (chkKS.Checked)
                    CatNorms.Add(norms_enum.ks);
                if (chkCNS.Checked)
                    CatNorms.Add(norms_enum.cns);
                if (chkIS.Checked)
                    CatNorms.Add(norms_enum.is_norm);
                //Load catalog names
                foreach (int catnum in CatNums)
                {
                    // The number of patterns is catalogs times norms: Fasteners and Bearings with
                    // DIN and ISO give four. With no norm checked, no pattern is built and only
                    // the finished message appears. The demo pattern ignores the norm, so it is
                    // built once for each checked norm.
                    foreach (norms_enum norm in CatNorms)
                    {
                        //divide static Catalog name pattern and variables
                        collectCatalogs(composeZipName(catnum, norm, cadType), source, ref cllMised, cllAllCatalogsInFolder, ref cllTarget);
                    }
                }
                bInstallParts = true;
                // Several matches for one pattern are reduced to the highest version per name only
                // when this option is on; otherwise every one of them is added below.
                if (chkHighestVersions.Checked && cllDoubleCatalogs.Count != 0)
                {
                    cllDoubleCatalogs = getCatalogsWithTheHighestVersion(cllDoubleCatalogs);
                }
                if (bInstallParts)
                {
                    if (cllMised.Count != 0)
                    {
                        // Missing names are listed one per line after this heading, e.g.
                        // "001-Fasteners-ISO-V#.zip".
                        strMisedZips = Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "wizMisedZips", "These files could not be found:"];
                        foreach (string p in cllMised)
                            strMisedZips += "\n\r" + p;
                        MSG.ShowText(MSG.Type.Warning, strMisedZips);
                    }
                    //append highest catalogs, need if catalog was chosen for install with strict definded version
                    if (cllDoubleCatalogs.Count != 0)
                    {
                        // collectCatalogs kept ambiguous matches out of cllTarget; they join it
                        // here as full source paths.
                        for (int i = 0; i <= cllDoubleCatalogs.Count - 1; i ++)
                        {
                            cllTarget.Add(Path.Combine(source, cllDoubleCatalogs[i]));
                        }
                    }
                    if (cllTarget.Count != 0)
                    {
                        // The control is disabled through BeginInvoke because this method does not
                        // run on the UI thread; the finally block re-enables it.
                        this.BeginInvoke(new dlgAction(disableForm));
                        unzipCatalog(cllTarget, target);
                    }
                }
                MSG.ShowText(MSG.Type.Information, strFinished);
            }
            finally
            {
                this.BeginInvoke(new dlgAction(HideProgress));
                this.BeginInvoke(new dlgAction(enableForm));
            }
        }
        /* hides progress */
        private void HideProgress()
        {
            // Stops and hides the spinner, then recalculates the toolbar layout after the
            // visibility change.
            circProgress.Visible = false;
            circProgress.IsRunning = false;
            this.barLibrary.RecalcLayout();
        }
        /* disable the form */
        private void disableForm()
        {
            // Posted from the worker before extraction, so the whole control, Install button
            // included, is unusable until enableForm runs.
            this.Enabled = false;
        }
        /*
         * When Editing is complete, Enable Main App Form
         */
        private void enableForm()
        {
            this.Enabled = true;
        }
        /* Get catalogs with the highest version from collectcion inCatalogs */
        private List<string> getCatalogsWithTheHighestVersion(List<string> inCatalogs)
        {
            // Groups names by their text with the version removed, and keeps the highest version
            // in each group. Example: "001-Fasteners-DIN-V2.80.zip" and
            // "001-Fasteners-DIN-V2.95.zip" share the key "001-Fasteners-DIN-V", with versions 280
            // and 295. The SortedList orders them by that integer, and the last entry, V2.95, is
            // returned.
            List<string> ret = new List<string>();
            //key - Cat name wihtout version, data - sorted list of all versions
            Dictionary<string, SortedList> dicCat = new Dictionary<string, SortedList>();
            //fill sorted lists
            foreach (string b in inCatalogs)
            {
                string strVer = getVersionOnly(b);
                // Replace removes the version text and GetFileNameWithoutExtension drops ".zip",
                // so "-SW" files form separate groups, e.g. "001-Fasteners-DIN-V-SW".
                string strCatShort = Path.GetFileNameWithoutExtension(b.Replace(strVer, ""));
                if (!dicCat.ContainsKey(strCatShort))
                {
                    dicCat.Add(strCatShort, new SortedList());
                }
                // Keys are integers, so V10.05 (1005) sorts above V2.80 (280).
                dicCat[strCatShort].Add(getVersionInt(strVer), b);
            }
            //pick up highest
            foreach (KeyValuePair<string, SortedList> pair in dicCat)
            {
                ret.Add(pair.Value.GetByIndex(pair.Value.Count - 1).ToString());
            }
            return ret;
        }

        /*
         * Collect catalog names basing at cat's name parts
         */
        private void collectCatalogs(string strCatRegex, string strSource, ref List<string> cllMised, List<string> cllAllCatalogsInFolder, ref List<string> cllCatalogs)
        {
            //Finded file in folder amount
            int FileFindetAmont = 0;
            //Find file index
            int FileFindetIndex = 0;
            //regexp exemplar
            Regex regexExemplar = new Regex(strCatRegex);
            //If FileFind more than 1 take version number int(version) and ind file in collection
            FileFindetAmont = 0;
            // Tests every source file name against strCatRegex and appends each match to
            // cllDoubleCatalogs. With exactly one match, that entry is removed again and the
            // file's full path goes to cllCatalogs. With none, a readable name goes to cllMised.
            // With two or more, the matches stay in cllDoubleCatalogs for installParts to resolve.
            // An index of -1 means no match.
            FileFindetIndex = -1;
            //Get files which match from selected folder
            for (int i = 0; i <= cllAllCatalogsInFolder.Count - 1; i ++)
            {
                // The pattern starts with ^ and ends with the escaped ".zip" but has no end
                // anchor, so only the start of the name has to fit.
                if (regexExemplar.Match(cllAllCatalogsInFolder[i]).Success)
                {
                    FileFindetAmont += 1;
                    FileFindetIndex = i;
                    try
                    {
                        cllDoubleCatalogs.Add(cllAllCatalogsInFolder[i]);
                    }
                    catch { }
                }
            }
            //Add find files to massive
            if (FileFindetAmont < 2)
            {
                //Last catalog was added
                if (FileFindetAmont == 1)
                {
                    try
                    {
                        // Removes the single entry just added for this pattern, because an
                        // unambiguous match goes straight to cllCatalogs.
                        cllDoubleCatalogs.RemoveAt(cllDoubleCatalogs.Count - 1);
                    }
                    catch { }
                }
                // For a missing catalog, the pattern becomes a readable name: the version pattern
                // turns into "V#", "\." into "." and "^" is dropped. So "^001-Fasteners-DIN-" +
                // version pattern + "\.zip" is reported as "001-Fasteners-DIN-V#.zip".
                if (FileFindetIndex != -1)
                {
                    if (File.Exists(Path.Combine(strSource, cllAllCatalogsInFolder[FileFindetIndex])))
                    {
                        cllCatalogs.Add(Path.Combine(strSource, cllAllCatalogsInFolder[FileFindetIndex]));
                    }
                }
                else
                {
                    //Catalog is absent in folder
                    cllMised.Add(strCatRegex.Replace(CAT_VERSION_PATERN, "V#").Replace("\\.", ".").Replace("^", "").Replace("&", ""));
                }
            }
        }

        /*
         * Pick up cat number, cat norm and CAD type and make zip catalog name
         * (catnum, norm, cadtype)
         */

        private string composeZipName(int catnum, norms_enum norm, int cadtype)
        {
            //Catalog zip file "static" name pattern
            //To use several standards in the same file name,
            //current code supports only "Prefix / Norm",
            //while a new format of file name should look like this: 001-Fasteners-BS-DIN-V2.80.ZIP
            string strResultCatName = "^";
            // The result is "^" + prefix + "-" + norm + "-" + version pattern, then "-SW" for
            // SOLIDWORKS, then "\.zip". Example: catalog 2, norms_enum.iso and Solid Edge give
            // "^002-Bearings-ISO-V[1-9]{1}\d*\.\d{2}\.zip", which matches
            // "002-Bearings-ISO-V3.10.zip". Catalog 999 leaves the norm out.
            if (catnum == 999)
            {
                strResultCatName += CATS_PREFIX[9];
                strResultCatName += CAT_NAME_SEPARATOR;
            }
            else
            {
                // The catalog number minus one indexes CATS_PREFIX, and the norms_enum integer
                // indexes NORM_NAMES.
                strResultCatName += CATS_PREFIX[catnum - 1];
                strResultCatName += CAT_NAME_SEPARATOR;
                strResultCatName += NORM_NAMES[(int)norm];
                strResultCatName += CAT_NAME_SEPARATOR;
            }
            strResultCatName += CAT_VERSION_PATERN;
            // Add SW's catalogs special suffix
            if (cadtype == CAD_SLDWORKS)
            {
                strResultCatName += CAT_NAME_SEPARATOR;
                strResultCatName += "SW";
            }
            // Regexp keeps "." symbol
            strResultCatName += "\\.zip";
            return strResultCatName;
        }


        /*
         * Set checkbox enable status
         * (catType[cadproduct number])
         */

        private void setCheckBoxes(int cadtype)
        {
            //Set default states
            b001 = true;
            // Every catalog starts allowed. For SOLIDWORKS only 009 stays allowed, so
            // setEnabledToCatalog then enables just Plant Design.
            b002 = true;
            b003 = true;
            b004 = true;
            b009 = true;

            if (cadtype == CAD_SLDWORKS)
            {
                b001 = false;
                b002 = false;
                b003 = false;
                b004 = false;
                //009 exist in both CADs zip's
            }
        }

        /*
         *  Unzip catalog
         *  (cllCatalogName[list of catalogs which will be deploied], StandardFolder[specified standard directory])
         */

        private void unzipCatalog(List<string> cllCatalogName, string StandardFolder)
        {
            //  Collections
            List<string> cllFilesFromZip = null;
            //  Unzip var
            bool bOverDelete = true;
            // Installs each zip into StandardFolder\<3D prefix>_V<version>\<parent parts>. The
            // steps run in order: .lis list, listed parts (after optional deletion of old
            // versions), previews, .lis removal, delivery database, navigation data. A nonzero
            // Unzip result in the list, parts, preview-content or inner-zip steps shows a warning
            // and returns, so later catalogs are not installed. Exceptions thrown inside the
            // previews, delivery and navigation blocks are swallowed.
            int UnzipResult = 0;
            //  Number of all base version from Solid Edge or SolidWorks
            int MinimumVersion = 702;
            //  "int" variant of Base version
            int BaseVersion;
            //  Catalog version (can be in form Vx.xx or Vxx.xxx, temp var for read action)
            string cVersion = null;
            //   When old cat with lower version are in the destination dir - bOldMulExist = True
            bool bOldMulExist = false;
            //   Collecton 
            List<string> cllAllFilesInStandard = null;
            //   If are check Delete old Mul's - check if catalog version less then "base version constant (702)" before unzill
            if (chkDeleteMultiparts.Checked == true)
            {
                // Any catalog whose version number is below 702 sets bOldMulExist, e.g. V7.01
                // gives 701. Installation continues either way.
                for (int i = 0; i <= cllCatalogName.Count - 1; i ++)
                {
                    cVersion = getVersionOnly(cllCatalogName[i]);
                    if (getVersionInt(cVersion) < MinimumVersion)
                    {
                        bOldMulExist = true;
                    }
                }
            }
            //   Widget warning when install too old catalog
            if (cadType == CAD_SOLIDEDGE & bOldMulExist)
            {
                // Only informs, and only for Solid Edge; no catalog is skipped.
                MSG.Info(Constants.LRS_NAMESPACE, "wizDeleteOldOnly");
            }
            //Order catalogs in ASC
            orderCatalogs(ref cllCatalogName);
            //provide install libreries and delete Mul's
            //If the same version of catalog are installed
            //Dialog that reinstal current version
            bOverDelete = overwriteAlreadyInstalledCats(cllCatalogName, Path.Combine(StandardFolder, strWiz3DStandardParts + "_V"));
            // orderCatalogs has already sorted the list, so older versions are extracted before
            // newer ones. The single answer from overwriteAlreadyInstalledCats gates the whole
            // loop: No skips every catalog, not only the one already installed.
            try
            {
                // One Zipper serves all steps. Only ZipFilename, UnzipToFolder and FilesToProcess
                // change between steps, and the code treats an Unzip result of 0 as success.
                Zipper objZip = new Zipper();
                objZip.EncryptionPassword = "CATALOG-ZIP-PASSWORD";
                objZip.PreservePaths = false;
                for (int i = 0; i <= cllCatalogName.Count - 1; i ++)
                {
                    //Unzip install file
                    if (bOverDelete)
                    {
                        //Fill collection of files in cat for load
                        cllFilesFromZip = new List<string>();
                        // Unzip files.lis from complex path
                        objZip.UnzipToFolder = Path.Combine(StandardFolder, Path.Combine(strWiz3DStandardParts + "_V" + getVersionOnly(cllCatalogName[i]), strWizParentParts));
                        // ZipFilename is set again at each step because the previews, delivery and
                        // navigation steps point it at inner zips.
                        objZip.ZipFilename = cllCatalogName[i];
                        // The list file is named after the zip, e.g. "001-Fasteners-DIN-V2.80.lis"
                        // inside "001-Fasteners-DIN-V2.80.zip", and is extracted into the version
                        // folder.
                        objZip.FilesToProcess = Path.GetFileNameWithoutExtension(cllCatalogName[i]) + ".lis";
                        UnzipResult = objZip.Unzip();
                        if (UnzipResult != 0)
                        {
                            MSG.ShowText(MSG.Type.Warning, strWizInstalFailed + "\n\rzip: " + objZip.ZipFilename + "\n\rerror: " + getErrorMesForZip(objZip, UnzipResult));
                            return ;
                        }
                        //extract files.lis
                        cllFilesFromZip = FillCollOfFiles(Path.Combine(Path.Combine(StandardFolder, Path.Combine(strWiz3DStandardParts + "_V" + getVersionOnly(cllCatalogName[i]), strWizParentParts)), Path.GetFileNameWithoutExtension(cllCatalogName[i]) + ".lis"));
                        // FillCollOfFiles reads the extracted .lis as XML. An empty result skips
                        // both the deletion and the extraction of parts for this catalog.
                        if (cllFilesFromZip.Count > 0)
                        {
                            //Delete Mul's from standard dir (use files from zip)
                            if (chkDeleteMultiparts.Checked == true)
                            {
                                //Collect all old multiparts for delete
                                cllAllFilesInStandard = new List<string>();
                                cllAllFilesInStandard.AddRange(Directory.GetFiles(StandardFolder, "*", SearchOption.AllDirectories));
                                // getMasterUpList extracts MasterUpList.xml from this zip into the
                                // user app-data folder. deleteOldFile deletes that copy once its
                                // loop completes.
                                deleteOldFile(StandardFolder, cllFilesFromZip, cllAllFilesInStandard, getVersionOnly(cllCatalogName[i]), getMasterUpList(cllCatalogName[i]));
                            }
                            for (int j = 0; j <= cllFilesFromZip.Count - 1; j ++)
                            {
                                // Each listed file is extracted alone into the folder set for the
                                // .lis step, which is still the current UnzipToFolder.
                                objZip.FilesToProcess = cllFilesFromZip[j];
                                UnzipResult = objZip.Unzip();
                                if (UnzipResult != 0)
                                {
                                    MSG.ShowText(MSG.Type.Warning, strWizInstalFailed + "\n\rzip: " + objZip.ZipFilename + "\n\rerror: " + getErrorMesForZip(objZip, UnzipResult));
                                    return ;
                                }
                            }
                        }
                        //unzip previews.zip
                        try
                        {
                            // The catalog carries either previews.zip or previews2.zip. The first
                            // one that extracts into the version folder decides the target folder,
                            // Previews or Previews2. That inner zip is then opened and all its
                            // files ("*.*") are extracted.
                            objZip.FilesToProcess = "previews.zip";
                            //Get the type of zip (can be previews.zip / previews2.zip)
                            //Unzip previews.zip
                            UnzipResult = objZip.Unzip();
                            if (UnzipResult == 0)
                            {
                                objZip.ZipFilename = Path.Combine(Path.Combine(StandardFolder, Path.Combine(strWiz3DStandardParts + "_V" + getVersionOnly(cllCatalogName[i]), strWizParentParts)), "previews.zip");
                                objZip.FilesToProcess = "*.*";
                                objZip.UnzipToFolder = getPreviewFolder(StandardFolder);
                            }
                                //unzip previews2.zip
                            else
                            {
                                objZip.FilesToProcess = "previews2.zip";
                                if (objZip.Unzip() != 0)
                                {
                                    // Neither preview zip could be extracted, so control jumps
                                    // past the preview steps to the .lis removal.
                                    goto previewsDone;
                                }
                                objZip.ZipFilename = Path.Combine(Path.Combine(StandardFolder, Path.Combine(strWiz3DStandardParts + "_V" + getVersionOnly(cllCatalogName[i]), strWizParentParts)), "previews2.zip");
                                objZip.FilesToProcess = "*.*";
                                objZip.UnzipToFolder = getPreview2Folder(StandardFolder);
                            }
                            //extract jpgs from 
                            UnzipResult = objZip.Unzip();
                            //Extract error
                            if (UnzipResult != 0)
                            {
                                MSG.ShowText(MSG.Type.Warning, strWizInstalFailed + "\n\rzip: " + objZip.ZipFilename + "\n\rerror: " + getErrorMesForZip(objZip, UnzipResult));
                                return ;
                            }
                            // Takes PrevUpList.xml from the inner preview zip into the preview
                            // folder; this result is not checked. The inner zip is then deleted
                            // with its read-only flag cleared.
                            objZip.FilesToProcess = "PrevUpList.xml";
                            objZip.Unzip();
                            deleteFile(objZip.ZipFilename, true);
                        }
                        catch { }
                        //delete List from standard (LIS)
                        previewsDone:
                        try
                        {
                            // The .lis only drove the part extraction and is removed from the
                            // version folder.
                            deleteFile(Path.Combine(Path.Combine(StandardFolder, Path.Combine(strWiz3DStandardParts + "_V" + getVersionOnly(cllCatalogName[i]), strWizParentParts)), Path.GetFileNameWithoutExtension(cllCatalogName[i]) + ".lis"), false);
                        }
                        catch { }
                        //unzip delivery db
                        try
                        {
                            objZip.ZipFilename = cllCatalogName[i];
                            objZip.UnzipToFolder = Path.Combine(StandardFolder, Path.Combine(strWiz3DStandardParts + "_V" + getVersionOnly(cllCatalogName[i]), strWizParentParts));
                            // deliverydb.zip is optional. If it is absent, the step is skipped. If
                            // present, its contents go into the version folder and the inner zip
                            // is deleted.
                            objZip.FilesToProcess = "deliverydb.zip";
                            UnzipResult = objZip.Unzip();
                            if (UnzipResult == 0)
                            {
                                objZip.ZipFilename = Path.Combine(Path.Combine(StandardFolder, Path.Combine(strWiz3DStandardParts + "_V" + getVersionOnly(cllCatalogName[i]), strWizParentParts)), "deliverydb.zip");
                                objZip.FilesToProcess = "*.*";
                                objZip.UnzipToFolder = Path.Combine(StandardFolder, Path.Combine(strWiz3DStandardParts + "_V" + getVersionOnly(cllCatalogName[i]), strWizParentParts));
                                UnzipResult = objZip.Unzip();
                                if (UnzipResult != 0)
                                {
                                    MSG.ShowText(MSG.Type.Warning, strWizInstalFailed + "\n\rzip: " + objZip.ZipFilename + "\n\rerror: " + getErrorMesForZip(objZip, UnzipResult));
                                    return ;
                                }
                                deleteFile(Path.Combine(Path.Combine(StandardFolder, Path.Combine(strWiz3DStandardParts + "_V" + getVersionOnly(cllCatalogName[i]), strWizParentParts)), "deliverydb.zip"), false);
                            }
                        }
                        catch { }
                        //unzip Navigation folder
                        try
                        {
                            string strVisNavPath = Path.Combine(StandardFolder, strVisNavFolder);
                            if (!Directory.Exists(strVisNavPath))
                            {
                                // The navigation folder is shared by all catalogs and versions, so
                                // it is created only once.
                                Directory.CreateDirectory(strVisNavPath);
                            }
                            objZip.ZipFilename = cllCatalogName[i];
                            objZip.UnzipToFolder = Path.Combine(StandardFolder, strVisNavFolder);
                            objZip.FilesToProcess = "navigation.zip";
                            UnzipResult = objZip.Unzip();
                            if (UnzipResult != 0)
                            {
                                // A catalog without navigation.zip ends its iteration here. This
                                // is the last step, so nothing else is skipped for it.
                                continue;
                            }
                            // UnzipToFolder still holds the navigation folder, so this path is the
                            // inner zip just extracted there.
                            objZip.ZipFilename = Path.Combine(objZip.UnzipToFolder, "navigation.zip");
                            objZip.FilesToProcess = "*.*";
                            objZip.UnzipToFolder = Path.Combine(StandardFolder, strVisNavFolder);
                            UnzipResult = objZip.Unzip();
                            if (UnzipResult != 0)
                            {
                                MSG.ShowText(MSG.Type.Warning, strWizInstalFailed + "\n\rzip: " + objZip.ZipFilename + "\n\rerror: " + getErrorMesForZip(objZip, UnzipResult));
                                return ;
                            }
                            deleteFile(objZip.ZipFilename, false);
                        }
                        catch (Exception ex)
                        { }
                    }
                }
            }
            catch (Exception err)
            {
                // Any exception outside the inner try blocks ends the whole run and shows the
                // exception text.
                MSG.ShowText(MSG.Type.Warning, strWizInstalFailed +"\n\r" + err.ToString());
            }
        }
        /* Delete files that isn't correspondent to install zip file 
            * (sFile[path to deleting file], force delete without warning)
            */
        private void deleteFile(string sFile, bool forceDelete)
        {
            // Does nothing when the file is absent. With forceDelete, the read-only flag is
            // cleared first. A failed delete is swallowed, so callers cannot tell whether the file
            // is gone.
            if (File.Exists(sFile))
            {
                if (forceDelete)
                {
                    setFileAccess(sFile, false);
                }
                try
                {
                    File.Delete(sFile);
                }
                catch { }
            }
        }

        /* Set file attribute read only
    * (sFile[file full path], ReadOnly[read only false/true])
    */
        private void setFileAccess(string sFile, bool ReadOnly)
        {
            // Sets or clears only the ReadOnly bit and keeps the other attributes:
            // ReadOnly|Archive becomes Archive when ReadOnly is false. Errors are ignored.
            try
            {
                FileAttributes sFileAttribute;
                if (ReadOnly)
                {
                    sFileAttribute = File.GetAttributes(sFile) | FileAttributes.ReadOnly;
                }
                else
                {
                    sFileAttribute = File.GetAttributes(sFile) & ~FileAttributes.ReadOnly;
                }
                File.SetAttributes(sFile, sFileAttribute);
            }
            catch { }
        }

        /*  Delete old file with version lower then sVersion and
            *  which file name exist in cllFileForDelete
            *  (sPartFolderName[path to delete folder], cllFileForDelete[collection with files wich will be deleted], 
            *  cllAllFilesInStanda [all file folder], sVersion[standard catalog version], bhas past to MasterUpList.xml)
            */

        private void deleteOldFile(string delStandardFolder, List<string> cllFileForDelete, List<string> cllAllFilesInStanda, string version, string sMasterUpList)
        {
            //Collect all catalogs in destination folder
            List<string> cllAllSubCats = new List<string>();
            //Collect all folders in folder with version lower then "version"
            List<string> cllFolderForDelete = null;
            //Dataset
            DataSet dsMasterUpList = new DataSet();
            //massve of filename - version string that can be deleted (update downlist)
            List<FileAVersion> versions = null;
            // Deletes earlier versions of the parts just extracted, using MasterUpList.xml. The
            // chain is part name → ID_MP in MPNames → ID_Hist of MPHistory rows with ID_VER_MAX 0
            // → every MPHistory row of those histories as a name and version pair. Each pair's
            // file is removed from Parent_Parts of installed version folders at or below that
            // version, and from StandardFolder\Parent_Parts. If the XML cannot be read, every
            // lookup finds nothing and no part is deleted.
            try
            {
                readXml(dsMasterUpList, sMasterUpList);
                // Only direct subfolders of the standard folder are checked as version folders.
                cllAllSubCats.AddRange(Directory.GetDirectories(delStandardFolder));
            }
            catch { }
            try
            {
                //Delete multiparts (files named as in cllFileForDelete) and their older versions
                //Get id by hysatory (without recurcion)
                for (int i = 0; i <= cllFileForDelete.Count - 1; i ++)
                {
                    versions = getHistRowsForDelete(dsMasterUpList, getHistoryNumbers(dsMasterUpList, getFileID(dsMasterUpList, cllFileForDelete[i])));
                    //delete all other parts version woth the current version or lower
                    for (int j = 0; j <= versions.Count - 1; j ++)
                    {
                        cllFolderForDelete = new List<string>();
                        // A fresh list for each pair, because getFolderWithLowVersion only appends
                        // to it.
                        getFolderWithLowVersion(cllAllSubCats, ref cllFolderForDelete, versions[j].Version);
                        for (int k = 0; k <= cllFolderForDelete.Count - 1; k ++)
                        {
                            if (File.Exists(Path.Combine(Path.Combine(cllFolderForDelete[k], strWizParentParts), versions[j].FileName)))
                            {
                                deleteFile(Path.Combine(Path.Combine(cllFolderForDelete[k], strWizParentParts), versions[j].FileName), false);
                            }
                        }
                    }
                    //delete from current folder
                    if (Directory.Exists(Path.Combine(delStandardFolder, strWizParentParts)))
                    {
                        for (int j = 0; j <= versions.Count - 1; j ++)
                        {
                            if (File.Exists(Path.Combine(Path.Combine(delStandardFolder, strWizParentParts), versions[j].FileName)))
                            {
                                deleteFile(Path.Combine(Path.Combine(delStandardFolder, strWizParentParts), versions[j].FileName), false);
                            }
                        }
                    }
                }
                // When the loop completes, the temporary MasterUpList.xml copy is removed.
                deleteFile(sMasterUpList, false);
            }
            catch { }
        }

        /*  Get all standards folders with version less then version
            *  (cllAll[all folders in standard], cllNew[collections of folders with version lower then "version"], version[catalogs version])
            */

        private void getFolderWithLowVersion(List<string> cllAll, ref List<string> cllNew, string version)
        {
            string strTempStandardVer = null;
            // Keeps subfolders whose name contains the 3D prefix and whose version is at or below
            // the given one. With version "2.90" (290), folders ending _V2.80 (280) and _V2.90 are
            // kept, and _V3.00 (300) is not.
            for (int i = 0; i <= cllAll.Count - 1; i ++)
            {
                if (Path.GetFileName(cllAll[i]).Contains(strWiz3DStandardParts))
                {
                    strTempStandardVer = getVersionOnly(cllAll[i] + "XXXX");
                    if (getVersionInt(strTempStandardVer) <= getVersionInt(version))
                    {
                        cllNew.Add(cllAll[i]);
                    }
                }
            }
        }

        /*  Get files ID_MP from MasterUpList.xml by FileName
            *  (use MasterUpList.xml)
            *  (dsMUL[source dataset], FileName[file name])
    */

        private int getFileID(DataSet dsMUL, string FileName)
        {
            // Returns ID_MP of the MPNames row whose Name equals FileName. Single quotes are
            // doubled for the filter expression, so O'Ring becomes 'O''Ring'. Returns 0 if the
            // table or row is missing or the value does not convert.
            try
            {
                return Convert.ToInt32(dsMUL.Tables["MPNames"].Select("Name='" + (FileName ?? "").Replace("'", "''") + "'")[0]["ID_MP"]);
            }
            catch { }
            return 0;
        }

        /*  Get ID_Hist from MasterUpList.xml by file ID_MP wich hasn't version MAX
        *  (dsMUL[dataset source], ID_MP[file ID])
        */

        private List<int> getHistoryNumbers(DataSet dsMUL, int ID_MP)
        {
            // Collects the distinct ID_Hist values of MPHistory rows with this ID_MP and
            // ID_VER_MAX equal to 0, in first-seen order. The dictionary serves only as a set. Any
            // error returns the IDs gathered so far.
            List<int> idNumbers = new List<int>();
            try
            {
                DataRow[] drCollection = null;
                Dictionary<int, byte> idDuplicates = new Dictionary<int, byte>();
                int i = 0;
                drCollection = dsMUL.Tables["MPHistory"].Select("ID_MP=" + ID_MP + " AND ID_VER_MAX=0");
                for (i = 0; i <= drCollection.Length - 1; i ++)
                {
                    int id_hist = Convert.ToInt32(drCollection[i]["ID_Hist"]);
                    if (!idDuplicates.ContainsKey(id_hist))
                    {
                        idDuplicates.Add(id_hist, 1);
                        idNumbers.Add(id_hist);
                    }
                }
            }
            catch { }
            return idNumbers;
        }

        /*  Get rows for delete from old versions
        *  (dataset source [MasterUplist)]), cllHist[collection ID_hist)]
        *   return MasterUpList.xml rows
    */
        private List<FileAVersion> getHistRowsForDelete(DataSet dsMUL, List<int> cllHist)
        {
            // For each history ID, every MPHistory row becomes a name and version pair through
            // getFileNameByID and getVersionByID. FileAVersion compares both fields, so a repeated
            // pair is added once. An error stops collection and returns what was gathered.
            List<FileAVersion> versions = new List<FileAVersion>();
            try
            {
                DataRow[] drCollection = null;
                Dictionary<FileAVersion, byte> histDuplicates = new Dictionary<FileAVersion, byte>();
                int i = 0;
                int j = 0;
                for (i = 0; i <= cllHist.Count - 1; i ++)
                {
                    drCollection = dsMUL.Tables["MPHistory"].Select("ID_Hist=" + cllHist[i]);
                    for (j = 0; j <= drCollection.Length - 1; j ++)
                    {
                        FileAVersion file = new FileAVersion();
                        file.FileName = getFileNameByID(dsMUL, Convert.ToInt32(drCollection[j]["ID_MP"]));
                        file.Version = getVersionByID(dsMUL, Convert.ToInt32(drCollection[j]["ID_VER_MAX"]));
                        if (!histDuplicates.ContainsKey(file))
                        {
                            histDuplicates.Add(file, 1);
                            versions.Add(file);
                        }
                    }
                }
            }
            catch { }
            return versions;
        }

        /* Get file name from MasterUp file by id
    * ({source dataset], ID_MP[file id])
    */
        private string getFileNameByID(DataSet dsMUL, int ID_MP)
        {
            try
            {
                // Matches ID_MP against a quoted value and returns "" when no row matches.
                return dsMUL.Tables["MPNames"].Select("ID_MP='" + ID_MP + "'")[0]["Name"].ToString();
            }
            catch { }
            return "";
        }

        /*  Getversion by id
        *  (dataset source, ID_Ver[file ID])
    */

        private string getVersionByID(DataSet dsMUL, int ID_Ver)
        {
            try
            {
                // Resolves the MPVersion text of the Versions row with this ID, or "" when there
                // is none; getFolderWithLowVersion then treats "" as version 0.
                return dsMUL.Tables["Versions"].Select("ID_VER='" + ID_Ver + "'")[0]["MPVersion"].ToString();
            }
            catch { }
            return "";
        }

        /*  Get "MasterUpList.xml" file wtih full path
        *  (CatalogName[required zip file name])
    */

        private string getMasterUpList(string CatalogName)
        {
            // Extracts MasterUpList.xml from the catalog zip into Application.UserAppDataPath and
            // returns that path without checking the Unzip result.
            Zipper objZip = new Zipper();
            objZip.EncryptionPassword = "CATALOG-ZIP-PASSWORD";
            objZip.PreservePaths = false;
            objZip.UnzipToFolder = Application.UserAppDataPath;
            objZip.ZipFilename = CatalogName;
            objZip.FilesToProcess = "MasterUpList.xml";
            objZip.Unzip();
            return Path.Combine(Application.UserAppDataPath, "MasterUpList.xml");
        }

        /* Getpreview full path
        * (folder where standards stored)
    */

        private string getPreviewFolder(string StandardFolder)
        {
            return Path.Combine(StandardFolder, strPreviews);
        }

        /* get previewv2 full path
        * (StandardFolder[staqndard folder])
    */
        private string getPreview2Folder(string StandardFolder)
        {
            // Unlike Previews, this folder name is a fixed literal and is not looked up in LRS.
            return Path.Combine(StandardFolder, "Previews2");
        }



        /* Load collection of files from XML file
                * ( File[full path of load file, like files.lis])
    */

        private List<string> FillCollOfFiles(string File)
        {
            // Reads the file as XML into a DataSet and returns every column value of the first row
            // of the first table as a file name. Any error returns the names read so far, usually
            // none.
            List<string> cllFilesFromZip = new List<string>();
            DataSet dsCollectionOfFiles = new DataSet();
            try
            {
                readXml(dsCollectionOfFiles, File);
                for (int i = 0; i <= dsCollectionOfFiles.Tables[0].Rows[0].ItemArray.Length - 1; i ++)
                {
                    cllFilesFromZip.Add(dsCollectionOfFiles.Tables[0].Rows[0].ItemArray[i].ToString());
                }
            }
            catch { }
            return cllFilesFromZip;
        }

        /* Read XML file into dataset without resolving external entities
    */
        private void readXml(DataSet ds, string file)
        {
            // DTDs are ignored and no resolver is set, so no external DTD or entity is fetched
            // while the DataSet infers its tables.
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.DtdProcessing = DtdProcessing.Ignore;
            settings.XmlResolver = null;
            using (XmlReader reader = XmlReader.Create(file, settings))
            {
                ds.ReadXml(reader);
            }
        }

        /*  Get unzip fail reason
        *  (zip zipclass[class obgect], errcode[error code])
    */

        private string getErrorMesForZip(Zipper zip, int errcode)
        {
            try
            {
                // If the description lookup throws, the bare numeric code is returned instead.
                return zip.GetErrorDescription(0, errcode);
            }
            catch (Exception ex)
            {
                return errcode.ToString();
            }
        }

        /*  
        * If the same version of catalog are installed,
        * Dialog that reinstal current version
        * (cllCatalogName[standard catalogs], StdPathHead[standard catalog folder])
    */

        private bool overwriteAlreadyInstalledCats(List<string> cllCatalogName, string StdPathHead)
        {
            // StdPathHead ends with "_V", so appending a version such as "2.80" gives an installed
            // folder name. The first catalog whose Parent_Parts folder exists triggers one Yes/No
            // prompt, and its answer is returned for the whole batch. If no such folder exists,
            // the result is true.
            int i = 0;
            for (i = 0; i <= cllCatalogName.Count - 1; i ++)
            {
                if (Directory.Exists(Path.Combine(StdPathHead + getVersionOnly(cllCatalogName[i]), strWizParentParts)))
                    // Restore standard formerly installed
                    return MSG.Info(MSG.Buttons.YesNo, Constants.LRS_NAMESPACE, "wizCatalogIsInstalled") == DialogResult.Yes;
            }
            return true;
        }

        /* Order catalogs by "up" - first catalog is the oldest one
        *  (cllCat[collection catalog names])
    */
        private void orderCatalogs(ref List<string> cllCat)
        {
            // Rebuilds the list sorted by the key "version%path". It empties the list from the end
            // while filling the SortedList, then strips each key up to the first '%'. The keys are
            // strings, so ordering is textual: "2.80%…" comes before "2.95%…", and for equal
            // versions the path decides.
            int i = 0;
            SortedList stList = new SortedList();
            for (i = cllCat.Count - 1; i >= 0; i  += -1)
            {
                stList.Add(getVersionOnly(cllCat[i]) + "%" + cllCat[i], getVersionOnly(cllCat[i]) + "%" + cllCat[i]);
                cllCat.RemoveAt(i);
            }
            for (i = 0; i <= stList.Count - 1; i ++)
            {
                cllCat.Add(stList.GetByIndex(i).ToString().Substring(stList.GetByIndex(i).ToString().IndexOf('%') + 1));
            }
        }

        /*  Extract version ("xx.xx" or "xxx.xxx") from zip file name
        *  (File[path to zip file])
    */

        private string getVersionOnly(string File)
        {
            // Returns the first version match without its leading "V", so "…-V2.80.zip" gives
            // "2.80". With no match, Substring(1) on the empty match throws.
            Regex regexExemplar = new Regex(CAT_VERSION_PATERN);
            return regexExemplar.Match(File).Value.Substring(1);
        }
        /*  Get number version from catalog contein string  "xx.xx" or "xxx.xxx"
        * (version[string contein catalog version])
    */

        private int getVersionInt(string version)
        {
            try
            {
                // Drops the dot, so "2.80" gives 280 and "10.05" gives 1005. The pattern fixes two
                // decimals, so these integers compare like the versions. Empty or non-numeric text
                // gives 0.
                return Convert.ToInt32(version.Replace(".", ""));
            }
            catch { }
            return 0;
        }

        /* Button install
        */
        private void btnInstall_Click(System.Object sender, System.EventArgs e)
        {
            // The spinner is shown on the UI thread before the worker starts. installParts runs on
            // its own thread and posts its enable, disable and hide steps back with BeginInvoke.
            circProgress.Visible = true;
            circProgress.IsRunning = true;
            this.barLibrary.RecalcLayout();
            //Run load parts
            Thread foMyThread = new Thread(new ThreadStart(this.installParts));
            // A new Thread is a foreground thread by default, so the process waits for it before
            // exiting.
            foMyThread.Start();
        }

        private void cmbCAD_SelectedIndexChanged(object sender, EventArgs e)
        {
            // With no selection Solid Edge is assumed; otherwise the item's Name ("1" or "4") is
            // parsed. Both checkbox steps re-run so the catalogs and norms match the new type.
            if (cmbCAD.SelectedItem == null)
            {
                cadType = CAD_SOLIDEDGE;
            }
            else
            {
                cadType = Convert.ToInt32((cmbCAD.SelectedItem as DevComponents.DotNetBar.ComboBoxItem).Name);
            }
            setCheckBoxes(cadType);
            setEnabledToCatalog();
        }

        protected override void Dispose(bool disposing)
        {
            // The container owns imlIcon and langRes, which were created with it in
            // InitializeComponent.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout: a top toolbar with spinner, Install button, CAD combo and old-parts
        /// option; norm and catalog panels docked left; source and target folder pickers on the
        /// right. The demo checkbox starts hidden, and "highest versions only" starts checked. Norm
        /// checkboxes and the combo are marked LRSOption.None, and the spinner Exclude.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ctrInstallLibraries));
            this.ipnlStandards = new DevComponents.DotNetBar.ItemPanel();
            this.lblStandards = new DevComponents.DotNetBar.LabelItem();
            this.chkDIN = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkANSI = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkUNI = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkCSN = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkBS = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkJIS = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkGB = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkGOST = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkISO = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkKS = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkCNS = new DevComponents.DotNetBar.CheckBoxItem();
            this.ipnlLibrary = new DevComponents.DotNetBar.ItemPanel();
            this.lblLibrary = new DevComponents.DotNetBar.LabelItem();
            this.chk999Demo = new DevComponents.DotNetBar.CheckBoxItem();
            this.chk001Fasteners = new DevComponents.DotNetBar.CheckBoxItem();
            this.chk002Bearings = new DevComponents.DotNetBar.CheckBoxItem();
            this.chk003Pins = new DevComponents.DotNetBar.CheckBoxItem();
            this.chk004Profiles = new DevComponents.DotNetBar.CheckBoxItem();
            this.chk009PlantDesing = new DevComponents.DotNetBar.CheckBoxItem();
            this.lblSourceFolder = new DevComponents.DotNetBar.LabelX();
            this.lblDestinationFolder = new DevComponents.DotNetBar.LabelX();
            this.imlIcon = new System.Windows.Forms.ImageList(this.components);
            this.chkHighestVersions = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.langRes = new LangRes(this.components);
            this.flbBrowseTarget = new AlleVia.Common.UserInterfaces.Primitives.FolderBrowser();
            this.flbBrowseSource = new AlleVia.Common.UserInterfaces.Primitives.FolderBrowser();
            this.barLibrary = new AlleVia.Common.UserInterfaces.DotNetBar.PanelToolbar();
            this.circProgress = new DevComponents.DotNetBar.CircularProgressItem();
            this.btnInstall = new DevComponents.DotNetBar.ButtonItem();
            this.lblAppType = new DevComponents.DotNetBar.LabelItem();
            this.cmbCAD = new DevComponents.DotNetBar.ComboBoxItem();
            this.chkDeleteMultiparts = new DevComponents.DotNetBar.CheckBoxItem();
            this.chkIS = new DevComponents.DotNetBar.CheckBoxItem();
            ((System.ComponentModel.ISupportInitialize)(this.langRes)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.barLibrary)).BeginInit();
            this.SuspendLayout();
            // 
            // ipnlStandards
            // 
            this.ipnlStandards.BackgroundStyle.BackColor = System.Drawing.SystemColors.Control;
            this.ipnlStandards.BackgroundStyle.BorderColor = System.Drawing.SystemColors.Control;
            this.ipnlStandards.BackgroundStyle.Class = "ItemPanel";
            this.ipnlStandards.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ipnlStandards.ContainerControlProcessDialogKey = true;
            this.ipnlStandards.Dock = System.Windows.Forms.DockStyle.Left;
            this.ipnlStandards.DragDropSupport = true;
            this.ipnlStandards.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.lblStandards,
            this.chkDIN,
            this.chkANSI,
            this.chkUNI,
            this.chkCSN,
            this.chkBS,
            this.chkJIS,
            this.chkGB,
            this.chkGOST,
            this.chkISO,
            this.chkKS,
            this.chkCNS,
            this.chkIS});
            this.ipnlStandards.ItemSpacing = 2;
            this.ipnlStandards.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.ipnlStandards.LicenseKey = "DOTNETBAR-LICENSE-KEY";
            this.ipnlStandards.Location = new System.Drawing.Point(0, 40);
            this.langRes.SetLRSable(this.ipnlStandards, LRSOption.Default);
            this.ipnlStandards.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.ipnlStandards.Name = "ipnlStandards";
            this.ipnlStandards.Size = new System.Drawing.Size(125, 440);
            this.ipnlStandards.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.ipnlStandards.TabIndex = 1;
            // 
            // lblStandards
            // 
            this.langRes.SetLRSable(this.lblStandards, LRSOption.Default);
            this.lblStandards.Name = "lblStandards";
            this.lblStandards.PaddingBottom = 4;
            this.lblStandards.PaddingLeft = 8;
            this.lblStandards.PaddingTop = 8;
            this.lblStandards.Text = "Standards";
            // 
            // chkDIN
            // 
            this.langRes.SetLRSable(this.chkDIN, LRSOption.None);
            this.chkDIN.Name = "chkDIN";
            this.chkDIN.Text = "DIN";
            // 
            // chkANSI
            // 
            this.langRes.SetLRSable(this.chkANSI, LRSOption.None);
            this.chkANSI.Name = "chkANSI";
            this.chkANSI.Text = "ANSI";
            // 
            // chkUNI
            // 
            this.langRes.SetLRSable(this.chkUNI, LRSOption.None);
            this.chkUNI.Name = "chkUNI";
            this.chkUNI.Text = "UNI";
            // 
            // chkCSN
            // 
            this.langRes.SetLRSable(this.chkCSN, LRSOption.None);
            this.chkCSN.Name = "chkCSN";
            this.chkCSN.Text = "CSN";
            // 
            // chkBS
            // 
            this.langRes.SetLRSable(this.chkBS, LRSOption.None);
            this.chkBS.Name = "chkBS";
            this.chkBS.Text = "BS";
            // 
            // chkJIS
            // 
            this.langRes.SetLRSable(this.chkJIS, LRSOption.None);
            this.chkJIS.Name = "chkJIS";
            this.chkJIS.Text = "JIS";
            // 
            // chkGB
            // 
            this.langRes.SetLRSable(this.chkGB, LRSOption.None);
            this.chkGB.Name = "chkGB";
            this.chkGB.Text = "GB";
            // 
            // chkGOST
            // 
            this.langRes.SetLRSable(this.chkGOST, LRSOption.None);
            this.chkGOST.Name = "chkGOST";
            this.chkGOST.Text = "GOST";
            // 
            // chkISO
            // 
            this.langRes.SetLRSable(this.chkISO, LRSOption.None);
            this.chkISO.Name = "chkISO";
            this.chkISO.Text = "ISO";
            // 
            // chkKS
            // 
            this.langRes.SetLRSable(this.chkKS, LRSOption.None);
            this.chkKS.Name = "chkKS";
            this.chkKS.Text = "KS";
            // 
            // chkCNS
            // 
            this.langRes.SetLRSable(this.chkCNS, LRSOption.None);
            this.chkCNS.Name = "chkCNS";
            this.chkCNS.Text = "CNS";
            // 
            // ipnlLibrary
            // 
            this.ipnlLibrary.BackgroundStyle.BackColor = System.Drawing.SystemColors.Control;
            this.ipnlLibrary.BackgroundStyle.BorderColor = System.Drawing.SystemColors.Control;
            this.ipnlLibrary.BackgroundStyle.Class = "ItemPanel";
            this.ipnlLibrary.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ipnlLibrary.ContainerControlProcessDialogKey = true;
            this.ipnlLibrary.Dock = System.Windows.Forms.DockStyle.Left;
            this.ipnlLibrary.DragDropSupport = true;
            this.ipnlLibrary.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.lblLibrary,
            this.chk999Demo,
            this.chk001Fasteners,
            this.chk002Bearings,
            this.chk003Pins,
            this.chk004Profiles,
            this.chk009PlantDesing});
            this.ipnlLibrary.ItemSpacing = 2;
            this.ipnlLibrary.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.ipnlLibrary.LicenseKey = "DOTNETBAR-LICENSE-KEY";
            this.ipnlLibrary.Location = new System.Drawing.Point(125, 40);
            this.langRes.SetLRSable(this.ipnlLibrary, LRSOption.Default);
            this.ipnlLibrary.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.ipnlLibrary.Name = "ipnlLibrary";
            this.ipnlLibrary.Size = new System.Drawing.Size(140, 440);
            this.ipnlLibrary.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.ipnlLibrary.TabIndex = 2;
            // 
            // lblLibrary
            // 
            this.langRes.SetLRSable(this.lblLibrary, LRSOption.Default);
            this.lblLibrary.Name = "lblLibrary";
            this.lblLibrary.PaddingBottom = 4;
            this.lblLibrary.PaddingLeft = 8;
            this.lblLibrary.PaddingTop = 8;
            this.lblLibrary.Text = "Library";
            // 
            // chk999Demo
            // 
            this.langRes.SetLRSable(this.chk999Demo, LRSOption.Default);
            this.chk999Demo.Name = "chk999Demo";
            this.chk999Demo.Text = "Demo";
            this.chk999Demo.Visible = false;
            // 
            // chk001Fasteners
            // 
            this.langRes.SetLRSable(this.chk001Fasteners, LRSOption.Default);
            this.chk001Fasteners.Name = "chk001Fasteners";
            this.chk001Fasteners.Text = "Fasteners";
            // 
            // chk002Bearings
            // 
            this.langRes.SetLRSable(this.chk002Bearings, LRSOption.Default);
            this.chk002Bearings.Name = "chk002Bearings";
            this.chk002Bearings.Text = "Bearings";
            // 
            // chk003Pins
            // 
            this.langRes.SetLRSable(this.chk003Pins, LRSOption.Default);
            this.chk003Pins.Name = "chk003Pins";
            this.chk003Pins.Text = "Pins";
            // 
            // chk004Profiles
            // 
            this.langRes.SetLRSable(this.chk004Profiles, LRSOption.Default);
            this.chk004Profiles.Name = "chk004Profiles";
            this.chk004Profiles.Text = "Profiles";
            // 
            // chk009PlantDesing
            // 
            this.langRes.SetLRSable(this.chk009PlantDesing, LRSOption.Default);
            this.chk009PlantDesing.Name = "chk009PlantDesing";
            this.chk009PlantDesing.Text = "Plant Design";
            // 
            // lblSourceFolder
            // 
            this.lblSourceFolder.AutoSize = true;
            this.lblSourceFolder.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblSourceFolder.Location = new System.Drawing.Point(295, 55);
            this.langRes.SetLRSable(this.lblSourceFolder, LRSOption.Default);
            this.lblSourceFolder.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.lblSourceFolder.Name = "lblSourceFolder";
            this.lblSourceFolder.Size = new System.Drawing.Size(196, 19);
            this.lblSourceFolder.TabIndex = 3;
            this.lblSourceFolder.Text = "Select source installation folder:";
            // 
            // lblDestinationFolder
            // 
            this.lblDestinationFolder.AutoSize = true;
            this.lblDestinationFolder.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblDestinationFolder.Location = new System.Drawing.Point(295, 170);
            this.langRes.SetLRSable(this.lblDestinationFolder, LRSOption.Default);
            this.lblDestinationFolder.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.lblDestinationFolder.Name = "lblDestinationFolder";
            this.lblDestinationFolder.Size = new System.Drawing.Size(232, 19);
            this.lblDestinationFolder.TabIndex = 4;
            this.lblDestinationFolder.Text = "Select destination parent parts folder:";
            // 
            // imlIcon
            // 
            this.imlIcon.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlIcon.ImageStream")));
            this.langRes.SetLRSable(this.imlIcon, LRSOption.Default);
            this.imlIcon.TransparentColor = System.Drawing.Color.Transparent;
            this.imlIcon.Images.SetKeyName(0, "24_InstallStdParts.ico");
            // 
            // chkHighestVersions
            // 
            this.chkHighestVersions.AutoSize = true;
            this.chkHighestVersions.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkHighestVersions.Checked = true;
            this.chkHighestVersions.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkHighestVersions.CheckValue = "Y";
            this.chkHighestVersions.Location = new System.Drawing.Point(305, 125);
            this.langRes.SetLRSable(this.chkHighestVersions, LRSOption.Default);
            this.chkHighestVersions.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.chkHighestVersions.Name = "chkHighestVersions";
            this.chkHighestVersions.Size = new System.Drawing.Size(285, 19);
            this.chkHighestVersions.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.chkHighestVersions.TabIndex = 9;
            this.chkHighestVersions.Text = "Install only the highest versions of zip files";
            // 
            // langRes
            // 
            this.langRes.ControlClass = "ctrInstallLibraries";
            this.langRes.Namespace = "AlleVia.Common.UserInterfaces";
            this.langRes.Parent = this;
            // 
            // flbBrowseTarget
            // 
            this.flbBrowseTarget.AllowEdit = false;
            this.flbBrowseTarget.AllowNewFolder = true;
            this.flbBrowseTarget.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.flbBrowseTarget.Folder = "";
            this.flbBrowseTarget.Location = new System.Drawing.Point(285, 200);
            this.langRes.SetLRSable(this.flbBrowseTarget, LRSOption.Default);
            this.flbBrowseTarget.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.flbBrowseTarget.Name = "flbBrowseTarget";
            this.flbBrowseTarget.Size = new System.Drawing.Size(470, 30);
            this.flbBrowseTarget.TabIndex = 11;
            // 
            // flbBrowseSource
            // 
            this.flbBrowseSource.AllowEdit = false;
            this.flbBrowseSource.AllowNewFolder = true;
            this.flbBrowseSource.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.flbBrowseSource.Folder = "";
            this.flbBrowseSource.Location = new System.Drawing.Point(285, 85);
            this.langRes.SetLRSable(this.flbBrowseSource, LRSOption.Default);
            this.flbBrowseSource.Margin = new System.Windows.Forms.Padding(5, 5, 5, 5);
            this.flbBrowseSource.Name = "flbBrowseSource";
            this.flbBrowseSource.Size = new System.Drawing.Size(470, 30);
            this.flbBrowseSource.TabIndex = 10;
            // 
            // barLibrary
            // 
            this.barLibrary.Dock = System.Windows.Forms.DockStyle.Top;
            this.barLibrary.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.barLibrary.IsMaximized = false;
            this.barLibrary.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.circProgress,
            this.btnInstall,
            this.lblAppType,
            this.cmbCAD,
            this.chkDeleteMultiparts});
            this.barLibrary.Location = new System.Drawing.Point(0, 0);
            this.langRes.SetLRSable(this.barLibrary, LRSOption.Default);
            this.barLibrary.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.barLibrary.Name = "barLibrary";
            this.barLibrary.RoundCorners = false;
            this.barLibrary.Size = new System.Drawing.Size(776, 40);
            this.barLibrary.Stretch = true;
            this.barLibrary.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.barLibrary.TabIndex = 0;
            this.barLibrary.TabStop = false;
            // 
            // circProgress
            // 
            this.langRes.SetLRSable(this.circProgress, LRSOption.Exclude);
            this.circProgress.Name = "circProgress";
            this.circProgress.ProgressBarType = DevComponents.DotNetBar.eCircularProgressType.Dot;
            this.circProgress.Visible = false;
            // 
            // btnInstall
            // 
            this.btnInstall.Icon = ((System.Drawing.Icon)(resources.GetObject("btnInstall.Icon")));
            this.langRes.SetLRSable(this.btnInstall, LRSOption.Default);
            this.btnInstall.Name = "btnInstall";
            this.btnInstall.Text = "Install";
            this.btnInstall.Tooltip = "Start libraries installation";
            this.btnInstall.Click += new System.EventHandler(this.btnInstall_Click);
            // 
            // lblAppType
            // 
            this.lblAppType.BeginGroup = true;
            this.langRes.SetLRSable(this.lblAppType, LRSOption.Default);
            this.lblAppType.Name = "lblAppType";
            this.lblAppType.PaddingLeft = 4;
            this.lblAppType.Text = "Application:";
            // 
            // cmbCAD
            // 
            this.cmbCAD.ComboWidth = 128;
            this.cmbCAD.DropDownHeight = 106;
            this.cmbCAD.ItemHeight = 22;
            this.langRes.SetLRSable(this.cmbCAD, LRSOption.None);
            this.cmbCAD.Name = "cmbCAD";
            this.cmbCAD.SelectedIndexChanged += new System.EventHandler(this.cmbCAD_SelectedIndexChanged);
            // 
            // chkDeleteMultiparts
            // 
            this.chkDeleteMultiparts.BeginGroup = true;
            this.langRes.SetLRSable(this.chkDeleteMultiparts, LRSOption.Default);
            this.chkDeleteMultiparts.Name = "chkDeleteMultiparts";
            this.chkDeleteMultiparts.Text = "Delete old parent parts";
            // 
            // chkIS
            // 
            this.langRes.SetLRSable(this.chkIS, LRSOption.None);
            this.chkIS.Name = "chkIS";
            this.chkIS.Text = "IS";
            // 
            // ctrInstallLibraries
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.flbBrowseTarget);
            this.Controls.Add(this.flbBrowseSource);
            this.Controls.Add(this.chkHighestVersions);
            this.Controls.Add(this.lblDestinationFolder);
            this.Controls.Add(this.lblSourceFolder);
            this.Controls.Add(this.ipnlLibrary);
            this.Controls.Add(this.ipnlStandards);
            this.Controls.Add(this.barLibrary);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.langRes.SetLRSable(this, LRSOption.Default);
            this.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.Name = "ctrInstallLibraries";
            this.Size = new System.Drawing.Size(776, 480);
            ((System.ComponentModel.ISupportInitialize)(this.langRes)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.barLibrary)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #region Nested type: FileAVersion

        /// <summary>
        /// Name and version pair from MasterUpList.xml. As a struct it uses value equality over
        /// both strings, so getHistRowsForDelete can use it as a dictionary key to drop duplicates.
        /// </summary>
        private struct FileAVersion
        {
            public string FileName;
            public string Version;
        }

        #endregion

        /// <summary>
        /// Parameterless callback used to post UI changes from the worker thread with BeginInvoke.
        /// </summary>
        private delegate void dlgAction();

        /// <summary>
        /// Values double as indexes into NORM_NAMES (din 0 gives "DIN", is_norm 11 gives "IS"), so
        /// both must keep the same order. The name is_norm avoids the keyword "is".
        /// </summary>
        private enum norms_enum
        {
            din = 0,
            ansi = 1,
            uni = 2,
            jis = 3,
            gb = 4,
            gost = 5,
            csn = 6,
            iso = 7,
            bs = 8,
            ks = 9,
            cns = 10,
            is_norm = 11
        }
    }
}
