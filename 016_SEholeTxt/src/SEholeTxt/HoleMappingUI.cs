/*
 * Edits the "Hole Table mapping" section of SolidWorks2SE.ini through a form with seventeen text
 * boxes, one per hole standard. The INI path is rebuilt from the Solid Edge install path on every
 * load and every save. On Load, each box except GB takes the file name (without extension) of its
 * DBUtils.mapDataBaseNames entry if there is one, and otherwise the current INI value; GB always
 * comes from the INI. The result is saved straight back. OK saves the boxes again and closes the
 * form. INIReadWrite_class reads and rewrites the whole file once for each key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.IO;

using DocumentFormat.OpenXml;



namespace SEholeTxt
{
    #region UI Form
    /// <summary>
    /// The text boxes carry the values between Load, user edits and saving; the only other state is
    /// the static iniFIlePath.
    /// </summary>
    public class HoleMappingUI : Form
    {
        public HoleMappingUI()
        {
            // Creates the controls and subscribes HoleMappingUI_Load and Btn_OKINI_Click, so this
            // must run before any handler touches a text box.
            InitializeComponent();
        }

        private void Btn_OKINI_Click(object sender, EventArgs e)
        {
            // Saving runs before Close. If the INI is read-only, WriteDatabaseNamesToINI shows its
            // message and returns, and the form still closes with the edits unsaved.
            WriteDatabaseNamesToINI();
            Close();
        }

        /// <summary>
        /// Static, so every instance of the form shares it; getIniPathExist overwrites it at the
        /// start of both Load and WriteDatabaseNamesToINI.
        /// </summary>
        public static string iniFIlePath = "";

        /// <summary>
        /// Fills whichever string is passed by ref; both callers pass the static field of the same
        /// name, so the path is rebuilt on every load and every save. Solid Edge's InstallData
        /// ProgID must be registered, or CreateObject throws; in Load that happens outside the try.
        /// </summary>
        public void getIniPathExist(ref string iniFIlePath)
        {
            //Active Solid Edge Install Data instance
            dynamic installData = Microsoft.VisualBasic.Interaction.CreateObject("SolidEdge.InstallData");

            //Get SolidWorks Tranlators directory settings Preferences\Translators\SolidWorks2SE.ini need to exist
            string[] installPath = ((string)installData.GetInstalledPath()).Split('\\');

            //Get the installed path for solid edge
            string filePath = null;
            var newCollection = new List<string>();
            // The loop stops one short of the end, dropping the last path segment. For example,
            // "C:\Program Files\Solid Edge\Program" splits into four parts, and only "C:",
            // "Program Files" and "Solid Edge" are kept.
            for (int i = 0; i < installPath.Length - 1; i++)
            {
                //Remove the System.String.Empty if any
                var value = Convert.ToString(installPath[i], System.Globalization.CultureInfo.InvariantCulture);
                // Doubled backslashes yield empty parts in Split; skipping them stops the join
                // from producing "\\" runs.
                if (!string.IsNullOrEmpty(value))
                {
                    newCollection.Add(value);
                }
            }

            filePath = string.Join(@"\", newCollection.ToArray());
            newCollection.Clear();
            newCollection = null;
            // Continuing the example, the result is "C:\Program Files\Solid
            // Edge\Preferences\Translators\SolidWorks2SE.ini".
            iniFIlePath = filePath + @"\Preferences\Translators\SolidWorks2SE.ini";

        }

        /// <summary>
        /// Fills each text box from the database map or the INI, then saves everything back. A
        /// missing Solid Edge registration throws from getIniPathExist before the try below is
        /// entered.
        /// </summary>
        private void HoleMappingUI_Load(object sender, EventArgs e)
        {
            //Get the preferences\translators\iniFile fullPath 
            getIniPathExist(ref iniFIlePath);

            //Create an instance to loop thru the ini properties
            INIReadWrite_class SEDBProperties = new INIReadWrite_class(iniFIlePath);

            if (iniFIlePath.EndsWith("SolidWorks2SE.ini"))
            {
                try
                {
                    #region If mapDatabaseNames Contain a key value then get the data
                    // A map entry wins over the INI. The stored value is a path, and only its base
                    // name is shown; for example, "D:\data\ansi_inch.xyz" shows "ansi_inch".
                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("ANSI_in"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["ANSI_in"];

                        // extract the db name minus extension 
                        txt_AnsiInch.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        // if this is empty, spaces or null then get the data from the ini file
                        string AnsiEnglish = SEDBProperties.Read("Hole Table mapping", "swStandardAnsiInch");
                        // Read returns "" when the section or key is absent, and trims the value
                        // and caps it at 254 characters. A blank box is then saved as an empty
                        // "swStandardAnsiInch=" line.
                        txt_AnsiInch.Text = AnsiEnglish;
                    }

                    // Every standard below follows the same pattern: its map key is checked first,
                    // then its swStandard INI key.
                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("ANSI_mm"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["ANSI_mm"];

                        // extract the db name minus extension 
                        txt_AnsiMetric.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string AnsiMetric = SEDBProperties.Read("Hole Table mapping", "swStandardAnsiMetric");
                        txt_AnsiMetric.Text = AnsiMetric;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("BSI"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["BSI"];

                        // extract the db name minus extension 
                        txt_BSI.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string BSI = SEDBProperties.Read("Hole Table mapping", "swStandardBSI");
                        txt_BSI.Text = BSI;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("DME"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["DME"];

                        // extract the db name minus extension 
                        txt_DME.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string DME = SEDBProperties.Read("Hole Table mapping", "swStandardDME");
                        txt_DME.Text = DME;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("DIN"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["DIN"];

                        // extract the db name minus extension 
                        txt_DIN.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string DIN = SEDBProperties.Read("Hole Table mapping", "swStandardDIN");
                        txt_DIN.Text = DIN;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("ISO"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["ISO"];

                        // extract the db name minus extension 
                        txt_ISO.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string ISO = SEDBProperties.Read("Hole Table mapping", "swStandardISO");
                        txt_ISO.Text = ISO;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("JIS"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["JIS"];

                        // extract the db name minus extension 
                        txt_JIS.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string JIS = SEDBProperties.Read("Hole Table mapping", "swStandardJIS");
                        txt_JIS.Text = JIS;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("PCS"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["PCS"];

                        // extract the db name minus extension 
                        txt_PCS.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string PCS = SEDBProperties.Read("Hole Table mapping", "swStandardPCS");
                        txt_PCS.Text = PCS;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("Progressive"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["Progressive"];

                        // extract the db name minus extension 
                        txt_PROGRESSIVE.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string PROGRESSIVE = SEDBProperties.Read("Hole Table mapping", "swStandardProgressive");
                        txt_PROGRESSIVE.Text = PROGRESSIVE;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("Superior"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["Superior"];

                        // extract the db name minus extension 
                        txt_SUPERIOR.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string SUPERIOR = SEDBProperties.Read("Hole Table mapping", "swStandardSuperior");
                        txt_SUPERIOR.Text = SUPERIOR;
                    }

                    // GB is the only standard with no map lookup, so the INI value is read and
                    // later written back as is, apart from the trimming done by Read.
                    string GB = SEDBProperties.Read("Hole Table mapping", "swStandardGB");
                    txt_GB.Text = GB;

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("KS"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["KS"];

                        // extract the db name minus extension 
                        txt_KS.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string KS = SEDBProperties.Read("Hole Table mapping", "swStandardKS");
                        txt_KS.Text = KS;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("IS"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["IS"];

                        // extract the db name minus extension 
                        txt_IS.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string IS = SEDBProperties.Read("Hole Table mapping", "swStandardIS");
                        txt_IS.Text = IS;
                    }

                    // The AS standard is shown in the lower-case txt_as box.
                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("AS"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["AS"];

                        // extract the db name minus extension 
                        txt_as.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string AS = SEDBProperties.Read("Hole Table mapping", "swStandardAS");
                        txt_as.Text = AS;
                    }

                    // Helicoil keys use the "_mm"/"_in" suffixes like ANSI but feed boxes named
                    // Metric/Inch.
                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("Helicoil_mm"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["Helicoil_mm"];

                        // extract the db name minus extension 
                        txt_HelicoilMetric.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string HelicoilMetric = SEDBProperties.Read("Hole Table mapping", "swStandardHelicoilMetric");
                        txt_HelicoilMetric.Text = HelicoilMetric;
                    }

                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("Helicoil_in"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["Helicoil_in"];

                        // extract the db name minus extension 
                        txt_HelicoilInch.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        string HelicoilInch = SEDBProperties.Read("Hole Table mapping", "swStandardHelicoilInch");
                        txt_HelicoilInch.Text = HelicoilInch;
                    }

                    // Two map keys can feed the HASCO box. "HASCO" is checked first, so "HASCOM"
                    // is used only when "HASCO" is absent.
                    if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("HASCO"))
                    {
                        // get the db path name
                        var dbName = DBUtils.mapDataBaseNames["HASCO"];

                        // extract the db name minus extension 
                        txt_HascoMetric.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else if (DBUtils.mapDataBaseNames.Count() != 0 && DBUtils.mapDataBaseNames.ContainsKey("HASCOM"))
                    {
                        var dbName = DBUtils.mapDataBaseNames["HASCOM"];

                        // extract the db name minus extension 
                        txt_HascoMetric.Text = Path.GetFileNameWithoutExtension(dbName);
                    }
                    else
                    {
                        // This is the last box filled. The save right after this block means a
                        // mapped name replaces the INI value as soon as the form opens, even if OK
                        // is never pressed. If the INI is read-only, that save shows its message
                        // during Load.
                        string HascoMetric = SEDBProperties.Read("Hole Table mapping", "swStandardHascoMetric");
                        txt_HascoMetric.Text = HascoMetric;
                    }
                    #endregion

                    // Write the names back to the ini file
                    WriteDatabaseNamesToINI();
                }
                catch (Exception err)
                {
                    // An exception from a Read, a map lookup or the save ends Load here. The
                    // message is only held in a local, so boxes not yet filled keep what
                    // InitializeComponent set. If the failure comes before the save, nothing is
                    // written.
                    string msg = err.Message;
                }
            }
            else
            {
                //load string resource file
                System.Windows.Forms.MessageBox.Show(Resource1.strIniFile, Resource1.strMessageTitle, MessageBoxButtons.OK);
                return;
            }
        }

        /// <summary>
        /// this function writes back standard mapping of SolidWorks2se.ini file
        /// </summary>
        public void WriteDatabaseNamesToINI()
        {

            // The path is rebuilt here, not taken from the static field alone, which means another
            // Solid Edge InstallData object is created on every save.
            getIniPathExist(ref iniFIlePath);

            //Check if file is not readonly
            FileInfo iniInfoRO = new FileInfo(iniFIlePath);
            // Checking ReadOnly flag
            if (iniInfoRO.IsReadOnly == true)
            {
                // FileInfo.IsReadOnly is also true when the file does not exist, so a missing INI
                // gets this message too and no file is created.
                MessageBox.Show(Resource1.strINIReadOnly, Resource1.strHoleMappingTitle, MessageBoxButtons.OK);
                return;
            }

            //Create an instance to loop thru the ini properties
            INIReadWrite_class SEDBProperties = new INIReadWrite_class(iniFIlePath);

            if (iniFIlePath.EndsWith("SolidWorks2SE.ini"))
            {
                // The same seventeen keys that Load reads are written here. Each Write rereads and
                // rewrites the whole file. It replaces the first matching key in the section in
                // place, adds a new key after the section's last non-blank line, and appends the
                // section at the end of the file if the section is absent.
                SEDBProperties.Write("Hole Table mapping", "swStandardAnsiInch", txt_AnsiInch.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardAnsiMetric", txt_AnsiMetric.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardBSI", txt_BSI.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardDME", txt_DME.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardDIN", txt_DIN.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardISO", txt_ISO.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardJIS", txt_JIS.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardPCS", txt_PCS.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardProgressive", txt_PROGRESSIVE.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardSuperior", txt_SUPERIOR.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardGB", txt_GB.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardKS", txt_KS.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardIS", txt_IS.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardAS", txt_as.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardHelicoilMetric", txt_HelicoilMetric.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardHelicoilInch", txt_HelicoilInch.Text);
                SEDBProperties.Write("Hole Table mapping", "swStandardHascoMetric", txt_HascoMetric.Text);
            }
            else
            {
                //load string resource file
                System.Windows.Forms.MessageBox.Show(Resource1.strIniFile, Resource1.strMessageTitle, MessageBoxButtons.OK);
                return;
            }
        }

        /// <summary>
        /// Disposes the designer container, if one was set, before the base Form releases its
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(HoleMappingUI));
            this.label1 = new System.Windows.Forms.Label();
            this.txt_AnsiInch = new System.Windows.Forms.TextBox();
            this.txt_AnsiMetric = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txt_BSI = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txt_DME = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txt_DIN = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txt_ISO = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.txt_JIS = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.txt_as = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.txt_IS = new System.Windows.Forms.TextBox();
            this.label9 = new System.Windows.Forms.Label();
            this.txt_KS = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.txt_GB = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.txt_SUPERIOR = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.txt_PROGRESSIVE = new System.Windows.Forms.TextBox();
            this.label13 = new System.Windows.Forms.Label();
            this.txt_PCS = new System.Windows.Forms.TextBox();
            this.label14 = new System.Windows.Forms.Label();
            this.txt_HelicoilMetric = new System.Windows.Forms.TextBox();
            this.label15 = new System.Windows.Forms.Label();
            this.txt_HelicoilInch = new System.Windows.Forms.TextBox();
            this.label16 = new System.Windows.Forms.Label();
            this.txt_HascoMetric = new System.Windows.Forms.TextBox();
            this.label17 = new System.Windows.Forms.Label();
            this.btn_OKINI = new System.Windows.Forms.Button();
            this.INIFileFolderBrw = new System.Windows.Forms.FolderBrowserDialog();
            this.INIFileBrw = new System.Windows.Forms.OpenFileDialog();
            this.label18 = new System.Windows.Forms.Label();
            this.label26 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // txt_AnsiInch
            // 
            resources.ApplyResources(this.txt_AnsiInch, "txt_AnsiInch");
            this.txt_AnsiInch.Name = "txt_AnsiInch";
            // 
            // txt_AnsiMetric
            // 
            resources.ApplyResources(this.txt_AnsiMetric, "txt_AnsiMetric");
            this.txt_AnsiMetric.Name = "txt_AnsiMetric";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // txt_BSI
            // 
            resources.ApplyResources(this.txt_BSI, "txt_BSI");
            this.txt_BSI.Name = "txt_BSI";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // txt_DME
            // 
            resources.ApplyResources(this.txt_DME, "txt_DME");
            this.txt_DME.Name = "txt_DME";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // txt_DIN
            // 
            resources.ApplyResources(this.txt_DIN, "txt_DIN");
            this.txt_DIN.Name = "txt_DIN";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // txt_ISO
            // 
            resources.ApplyResources(this.txt_ISO, "txt_ISO");
            this.txt_ISO.Name = "txt_ISO";
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // txt_JIS
            // 
            resources.ApplyResources(this.txt_JIS, "txt_JIS");
            this.txt_JIS.Name = "txt_JIS";
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // txt_as
            // 
            resources.ApplyResources(this.txt_as, "txt_as");
            this.txt_as.Name = "txt_as";
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            // 
            // txt_IS
            // 
            resources.ApplyResources(this.txt_IS, "txt_IS");
            this.txt_IS.Name = "txt_IS";
            // 
            // label9
            // 
            resources.ApplyResources(this.label9, "label9");
            this.label9.Name = "label9";
            // 
            // txt_KS
            // 
            resources.ApplyResources(this.txt_KS, "txt_KS");
            this.txt_KS.Name = "txt_KS";
            // 
            // label10
            // 
            resources.ApplyResources(this.label10, "label10");
            this.label10.Name = "label10";
            // 
            // txt_GB
            // 
            resources.ApplyResources(this.txt_GB, "txt_GB");
            this.txt_GB.Name = "txt_GB";
            // 
            // label11
            // 
            resources.ApplyResources(this.label11, "label11");
            this.label11.Name = "label11";
            // 
            // txt_SUPERIOR
            // 
            resources.ApplyResources(this.txt_SUPERIOR, "txt_SUPERIOR");
            this.txt_SUPERIOR.Name = "txt_SUPERIOR";
            // 
            // label12
            // 
            resources.ApplyResources(this.label12, "label12");
            this.label12.Name = "label12";
            // 
            // txt_PROGRESSIVE
            // 
            resources.ApplyResources(this.txt_PROGRESSIVE, "txt_PROGRESSIVE");
            this.txt_PROGRESSIVE.Name = "txt_PROGRESSIVE";
            // 
            // label13
            // 
            resources.ApplyResources(this.label13, "label13");
            this.label13.Name = "label13";
            // 
            // txt_PCS
            // 
            resources.ApplyResources(this.txt_PCS, "txt_PCS");
            this.txt_PCS.Name = "txt_PCS";
            // 
            // label14
            // 
            resources.ApplyResources(this.label14, "label14");
            this.label14.Name = "label14";
            // 
            // txt_HelicoilMetric
            // 
            resources.ApplyResources(this.txt_HelicoilMetric, "txt_HelicoilMetric");
            this.txt_HelicoilMetric.Name = "txt_HelicoilMetric";
            // 
            // label15
            // 
            resources.ApplyResources(this.label15, "label15");
            this.label15.Name = "label15";
            // 
            // txt_HelicoilInch
            // 
            resources.ApplyResources(this.txt_HelicoilInch, "txt_HelicoilInch");
            this.txt_HelicoilInch.Name = "txt_HelicoilInch";
            // 
            // label16
            // 
            resources.ApplyResources(this.label16, "label16");
            this.label16.Name = "label16";
            // 
            // txt_HascoMetric
            // 
            resources.ApplyResources(this.txt_HascoMetric, "txt_HascoMetric");
            this.txt_HascoMetric.Name = "txt_HascoMetric";
            // 
            // label17
            // 
            resources.ApplyResources(this.label17, "label17");
            this.label17.Name = "label17";
            // 
            // btn_OKINI
            // 
            resources.ApplyResources(this.btn_OKINI, "btn_OKINI");
            this.btn_OKINI.Name = "btn_OKINI";
            this.btn_OKINI.UseVisualStyleBackColor = true;
            this.btn_OKINI.Click += new System.EventHandler(this.Btn_OKINI_Click);
            // 
            // INIFileFolderBrw
            // 
            resources.ApplyResources(this.INIFileFolderBrw, "INIFileFolderBrw");
            // 
            // INIFileBrw
            // 
            this.INIFileBrw.FileName = "openFileDialog1";
            resources.ApplyResources(this.INIFileBrw, "INIFileBrw");
            // 
            // label18
            // 
            resources.ApplyResources(this.label18, "label18");
            this.label18.Name = "label18";
            // 
            // label26
            // 
            resources.ApplyResources(this.label26, "label26");
            this.label26.Name = "label26";
            // 
            // HoleMappingUI
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.label26);
            this.Controls.Add(this.label18);
            this.Controls.Add(this.btn_OKINI);
            this.Controls.Add(this.txt_HascoMetric);
            this.Controls.Add(this.label17);
            this.Controls.Add(this.txt_HelicoilInch);
            this.Controls.Add(this.label16);
            this.Controls.Add(this.txt_HelicoilMetric);
            this.Controls.Add(this.label15);
            this.Controls.Add(this.txt_as);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.txt_IS);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.txt_KS);
            this.Controls.Add(this.label10);
            this.Controls.Add(this.txt_GB);
            this.Controls.Add(this.label11);
            this.Controls.Add(this.txt_SUPERIOR);
            this.Controls.Add(this.label12);
            this.Controls.Add(this.txt_PROGRESSIVE);
            this.Controls.Add(this.label13);
            this.Controls.Add(this.txt_PCS);
            this.Controls.Add(this.label14);
            this.Controls.Add(this.txt_JIS);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.txt_ISO);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.txt_DIN);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.txt_DME);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.txt_BSI);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.txt_AnsiMetric);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txt_AnsiInch);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "HoleMappingUI";
            this.ShowIcon = false;
            this.Load += new System.EventHandler(this.HoleMappingUI_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.ComponentModel.IContainer components;
        private Label label1;
        /// <summary>
        /// txt_AnsiInch through txt_HascoMetric each hold one swStandard value. Load fills them,
        /// and WriteDatabaseNamesToINI saves them under the matching key.
        /// </summary>
        private TextBox txt_AnsiInch;
        private TextBox txt_AnsiMetric;
        private Label label2;
        private TextBox txt_BSI;
        private Label label3;
        private TextBox txt_DME;
        private Label label4;
        private TextBox txt_DIN;
        private Label label5;
        private TextBox txt_ISO;
        private Label label6;
        private TextBox txt_JIS;
        private Label label7;
        private TextBox txt_as;
        private Label label8;
        private TextBox txt_IS;
        private Label label9;
        private TextBox txt_KS;
        private Label label10;
        /// <summary>
        /// Filled only from the INI key swStandardGB, never from DBUtils.mapDataBaseNames.
        /// </summary>
        private TextBox txt_GB;
        private Label label11;
        private TextBox txt_SUPERIOR;
        private Label label12;
        private TextBox txt_PROGRESSIVE;
        private Label label13;
        private TextBox txt_PCS;
        private Label label14;
        private TextBox txt_HelicoilMetric;
        private Label label15;
        private TextBox txt_HelicoilInch;
        private Label label16;
        /// <summary>
        /// Filled from the "HASCO" or "HASCOM" map entry, or from swStandardHascoMetric.
        /// </summary>
        private TextBox txt_HascoMetric;
        private Label label17;
        /// <summary>
        /// Its Click is wired to Btn_OKINI_Click in InitializeComponent.
        /// </summary>
        private Button btn_OKINI;
        private FolderBrowserDialog INIFileFolderBrw;
        private OpenFileDialog INIFileBrw;
        private Label label18;
        private Label label26;
    }
    #endregion
}
