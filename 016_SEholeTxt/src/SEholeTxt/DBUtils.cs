/*
 * Converts the thread and pipe tables of an SQLite .sldedb library into a workbook, either from
 * the command line or, when started with no arguments, through HoleDBUI_Form.
 * SWHoleDatabaseMigrationToSE checks the arguments and opens the database. It then calls
 * populateTableHole and populateTablePipes; each reads its tables into lists, sorts them and hands
 * them to writeTextFile, which writes Begin/End-marked sections into holes.txt in the temp folder.
 * The hole pass must run first, because it creates or truncates that file and the pipe pass
 * appends to it. TxtToXlsxConv then converts the file and it is deleted. Static fields such as
 * helpflag and bIsUIApplication carry state between steps and decide whether help and message
 * boxes appear.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Collections.Generic;
using System.IO;
using System.Data.SQLite;
using System.Data;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Globalization;
using System.Threading;

namespace SEholeTxt
{
    /// <summary>
    /// Holds the entry point and every migration step as static members; the instance fields are
    /// only filled by the constructor.
    /// </summary>
    class DBUtils
    {
        /// <summary>
        /// Set only when Main starts the form; when true, failures and help are also shown in
        /// message boxes instead of only being written to the console.
        /// </summary>
        static bool bIsUIApplication = false;
        /// <summary>
        /// Set to true once the converter call and file deletion have run; it is never reset to
        /// false in this class.
        /// </summary>
        public static bool bIsMigComplete = false;

        public static int errorFlag = 0;
        /// <summary>
        /// 1 means the arguments were rejected and the help text should be shown;
        /// SWHoleDatabaseMigrationToSE resets it to 0 and sets it again while validating.
        /// </summary>
        public static int helpflag = 0;
        static String helpstring = " ";
        /// <summary>
        /// Base name of the database file, passed to the converter as the output name, e.g.
        /// lib.sldedb gives lib.
        /// </summary>
        public static String excelFileName = "";
        public static IDictionary<string, string> mapDataBaseNames = new Dictionary<string, string>();
        public static string strMigratedFilePath = "";

        /// <summary>
        /// ShowWindow command value that hides a window; used to hide the console before the form
        /// is run.
        /// </summary>
        private const int SW_HIDE = 0;
        [DllImport("kernel32.dll", EntryPoint = "GetConsoleWindow")]
        static extern IntPtr GetConsoleWindow();
        [DllImport("user32.dll", EntryPoint = "ShowWindow")]
        static extern bool ShowWindow(IntPtr hWnd, int nCmdShow);

        /// <summary>
        /// Intermediate text file in the user's temp folder, shared by the hole pass, the pipe
        /// pass, the converter and the final delete.
        /// </summary>
        public static string holefilepath = Path.GetTempPath() + "holes.txt";
        /// <summary>
        /// Each DBUtils instance builds its own form, which the constructor uses only to read
        /// holeFilePath.
        /// </summary>
        HoleDBUI_Form uiForm = new HoleDBUI_Form();

        public String mdbPath = " ";
        public String excelPath = " ";
        public string store_tabname = " ";

        public DBUtils()
        {
            // The form's holeFilePath becomes this instance's output folder.
            excelPath = uiForm.holeFilePath;
            store_tabname = "";
        }

        /// <summary>
        /// Returns an open connection to the SQLite file at strDBPath, or null if opening throws,
        /// so callers must test for null. The path is appended to the connection string as it
        /// stands.
        /// </summary>
        public static SQLiteConnection OpenDataBase(String strDBPath)
        {
            SQLiteConnection connDB = new SQLiteConnection("Data Source=" + strDBPath);
            try
            {
                connDB = new SQLiteConnection("Data Source=" + strDBPath);
                connDB.Open();
            }
            catch (Exception ex)
            {
                connDB = null;
                System.Console.WriteLine("Failed to open DataBase");
                // Only the form version shows a box; the console version relies on the line
                // written above.
                if (bIsUIApplication)
                {
                    System.Windows.Forms.MessageBox.Show(Resource1.strOpenDBFailed, Resource1.strMessageTitle, System.Windows.Forms.MessageBoxButtons.OK);
                }
            }
            return connDB;
        }

        /// <summary>
        /// Turns text into an SQL string literal by doubling each single quote and wrapping the
        /// result in single quotes, e.g. O'Neil becomes 'O''Neil'.
        /// </summary>
        public static String StringCoats(String strString)
        {
            strString = strString.Replace("'", "''");
            strString = "'" + strString + "'";
            return strString;
        }

        /// <summary>
        /// Runs SELECT * on the named table and returns the open reader. It returns null when the
        /// name is empty or the query throws, for example when the table does not exist; callers
        /// treat null as a missing table.
        /// </summary>
        public static SQLiteDataReader QueryIDName(SQLiteConnection connDB, String strTableName)
        {
            SQLiteDataReader data = null;
            try
            {
                String strSQL = "";

                if (strTableName != "")
                {
                    // The name is quoted as an identifier with embedded double quotes doubled, so
                    // a"b becomes "a""b".
                    strSQL = "SELECT * FROM \"" + strTableName.Replace("\"", "\"\"") + "\"";
                }
                else
                {
                    return null;
                }
                SQLiteCommand cmd = new SQLiteCommand(strSQL, connDB);
                data = cmd.ExecuteReader();
            }
            catch (Exception ex)
            {
                System.Console.WriteLine("Failed to fetch data from database.");
                data = null;
            }
            return data;
        }

        /// <summary>
        /// AssemblyResolve handler that looks for satellite resource assemblies in a resdlls folder
        /// beside the executable. It returns null for requests other than the executable's own
        /// .resources, so normal resolution continues for them. It first tries the folder named
        /// after the requested culture's LCID in four hex digits, then that of the parent culture;
        /// e.g. en-US (1033) looks in resdlls\0409, then resdlls\0009.
        /// </summary>
        private static Assembly ResolveAssembly(object sender, ResolveEventArgs args)
        {
            String sExeName = Path.GetFileNameWithoutExtension(
                System.Windows.Forms.Application.ExecutablePath);
            AssemblyName resourceName = new AssemblyName(args.Name);
            if (!resourceName.Name.Equals(sExeName + ".resources",
                 StringComparison.OrdinalIgnoreCase))
                return null;
            String sCurrentDirectory = Path.GetDirectoryName(
                 System.Windows.Forms.Application.ExecutablePath);
            // File name is the executable's name with .resources.dll, e.g. App.exe gives
            // App.resources.dll.
            String sResourceFileName = Path.GetFileName(
            Path.ChangeExtension(System.Windows.Forms.Application.ExecutablePath,
            ".resources.dll"));
            String sCurrentCultureSubdirPath =
                Path.Combine(sCurrentDirectory, "resdlls",
                resourceName.CultureInfo.LCID.ToString("x4"), sResourceFileName);
            // A missing or unloadable file is ignored so the parent culture's folder can be tried.
            try
            {
                return Assembly.LoadFrom(sCurrentCultureSubdirPath);
            }
            catch (Exception ignored)
            {
                //  do nothing
            }
            String sParentCultureSubdirPath =
                Path.Combine(sCurrentDirectory, "resdlls",
                resourceName.CultureInfo.Parent.LCID.ToString("x4"), sResourceFileName);
            try
            {
                return Assembly.LoadFrom(sParentCultureSubdirPath);
            }
            catch (Exception ignored)
            {
                //  do nothing
            }

            return null;
        }

        /// <summary>
        /// Entry point. With any arguments it runs one console migration and waits for a key; with
        /// none it hides the console and runs HoleDBUI_Form. The resolver is hooked before any
        /// localized resource is read.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // A single space marks an argument that was not given; the output folder starts empty
            // instead, which later fails the directory check.
            string mdb_path = " ";
            String temp_excel_path = "";
            string store_tabname = " ";
            int j = 0;

            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(ResolveAssembly);
            String strCultureName = CultureInfo.CurrentCulture.Name;
            // Resource1 strings follow CurrentUICulture, so it is set from the user's formatting
            // culture.
            Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(strCultureName);
            // kernel32/user32 exist only on Windows; elsewhere there is no console window to hide.
            IntPtr handle = Environment.OSVersion.Platform == PlatformID.Win32NT ? GetConsoleWindow() : IntPtr.Zero;

            // Arguments are classified by content, not position. Any argument containing .sldedb
            // is the database; any other argument containing a backslash is the output folder; the
            // last argument, if reached, is the standard name. E.g. C:\db\lib.sldedb C:\out DIN
            // yields those three values in that order.
            for (j = 0; j < args.Length; j++)
            {
                if (args[j] != "/?")
                {
                    if (args[j].Contains(".sldedb"))
                    {
                        mdb_path = args[j];
                    }
                    if (args[j].EndsWith("\\") || args[j].Contains("\\"))
                    {
                        if (args[j].Contains(".sldedb") == false)
                            temp_excel_path = args[j];
                    }
                    if (j == (args.Length - 1))
                        store_tabname = args[j];
                }
                else
                {
                    // Help was asked for; the scan stops, so later arguments are not classified.
                    helpflag = 1;
                    break;
                }
            }
            if (args.Length != 0)
            {
                // Every command line, /? included, goes through the migration, which validates the
                // collected values itself.
                SWHoleDatabaseMigrationToSE(ref mdb_path, ref temp_excel_path, ref store_tabname, strCultureName, ref bIsMigComplete);
            }
            if (args.Length == 0)
            {
                strCultureName = CultureInfo.CurrentCulture.Name;
                Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(strCultureName);
                if (handle != IntPtr.Zero)
                    ShowWindow(handle, SW_HIDE);
                // Both flags are set so that this class and the form each show message boxes.
                bIsUIApplication = true;
                HoleDBUI_Form.bIsUIApplication = true;
                Application.Run(new HoleDBUI_Form());
            }
            else
            {
                // Keeps the console open until a key is pressed so the printed messages stay
                // visible.
                Console.ReadKey();
            }
        }
       
        /// <summary>
        /// Validates the paths and standard name, writes holes.txt from the hole and pipe tables,
        /// converts it and deletes it. It returns false only for the GB standard or when the
        /// database cannot be opened. Other failures, including exceptions, print a message, may
        /// show help, and still return true, so callers must check bIsMigComplete to know whether
        /// the workbook step ran.
        /// </summary>
        public static bool SWHoleDatabaseMigrationToSE(ref String mdbPath, ref String excelPath, ref string store_tabname, string strCultureName, ref bool bIsMigComplete)
        {
            // Each run starts without help; the form runs one standard after another.
            helpflag = 0;
            try
            {
                // A single space is the default that Main and the fields use for an unset value,
                // so any argument still equal to it counts as missing.
                if (mdbPath == " " || store_tabname == " " || excelPath == " ")
                {
                    System.Console.WriteLine("Please enter correct arguments ");
                    helpflag = 1;
                }
                // The output folder must already exist; an empty or missing folder sets helpflag.
                getExcelPathExist(ref excelPath, ref helpflag);
                // GB is refused case-insensitively before any database work and without showing
                // help.
                if (store_tabname.ToLower() == ("gb"))
                {
                    System.Console.WriteLine("GB standard is not supported");
                    return false;
                }
                if (helpflag == 0 && mdbPath.Contains(".sldedb"))
                {
                    System.Console.WriteLine("Please wait ...");
                    if (helpflag != 1)
                    {
                        // If the connection cannot be opened, OpenDataBase has already reported it
                        // and the method returns false below.
                        SQLiteConnection connDB = OpenDataBase(mdbPath);
                        if (connDB != null)
                        {
                            // Order matters: flag 0 makes writeTextFile create or truncate
                            // holes.txt, and flag 1 in the next call appends the pipe sections to
                            // it.
                            populateTableHole(connDB, store_tabname, 0, holefilepath, strCultureName);
                            populateTablePipes(connDB, store_tabname, 1, holefilepath, strCultureName);
                            excelFileName = Path.GetFileNameWithoutExtension(mdbPath);
                            // The converter reads the text file and writes its output into
                            // excelPath under excelFileName.
                            TxtToXlsxConv.ConvertHolestxtToXlsxFile(ref holefilepath, ref store_tabname, ref excelPath, ref excelFileName);
                            // The temporary file is removed only after the converter call returns;
                            // an exception there skips the delete and leaves the file in place.
                            File.Delete(holefilepath);
                            bIsMigComplete = true;
                            System.Console.WriteLine("The Hole database Library is successfully created in {0}", excelPath);
                        }
                        else
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    // An empty path, as opposed to the default single space, gets its own message,
                    // which the form also shows.
                    if (mdbPath == "")
                    {
                        System.Console.WriteLine("Please enter the SLDEDB file path");
                        if (bIsUIApplication)
                        {
                            System.Windows.Forms.MessageBox.Show(Resource1.strsldedbpath, Resource1.strMessageTitle, System.Windows.Forms.MessageBoxButtons.OK);
                        }
                    }
                    helpflag = 1;
                }
            }
            catch (Exception ex)
            {
                // Any exception from the steps above, not only from opening the database, ends up
                // here; help is still evaluated afterwards.
                System.Console.WriteLine("Failed to open database.");
            }

            // In the form version the help box is followed by Application.Exit, which ends the
            // form's message loop.
            if (helpflag == 1)
            {
                helpstring = Resource1.HelpString;
                System.Console.WriteLine(helpstring);
                if (bIsUIApplication)
                {
                    System.Windows.Forms.MessageBox.Show(helpstring, Resource1.strMessageTitle, System.Windows.Forms.MessageBoxButtons.OK);
                    System.Windows.Forms.Application.Exit();
                }
            }
            return true;
        }


        /// <summary>
        /// Sets helpflag to 1 when excelPath is not an existing directory; it never clears the
        /// flag.
        /// </summary>
        public static void getExcelPathExist(ref String excelPath, ref int helpflag)
        {
            if (Directory.Exists(excelPath) == false)
            {
                helpflag = 1;
            }
        }


        /// <summary>
        /// Loads the whole reader into a DataTable just to count rows and columns, which consumes
        /// the reader.
        /// </summary>
        public static void getTableInfo(ref currentTableInfo info, ref SQLiteDataReader dataReader)
        {
            DataTable dt = new DataTable();
            dt.Load(dataReader);
            info.m_total_rows = dt.Rows.Count;
            info.m_total_columns = dt.Columns.Count;
        }

        public static void printTableNotExist(String temp)
        {
            System.Console.WriteLine("Please enter the correct Database name ");
            System.Console.Write(temp);
            System.Console.WriteLine(" Table does not exist");
        }

        /// <summary>
        /// Reads every row and adds a taperedPipe to arrayList for rows whose SERIES is a known
        /// pipe thread; rows with any other series are skipped. NPSM gives inch straight, NPT inch
        /// tapered, G, Rp and Rd metric straight, and Rc metric tapered.
        /// </summary>
        public static void loadPipeData(ref SQLiteDataReader dataReader, ref ArrayList arrayList)
        {
            string[] npsm_standards = { "NPSM" };
            string[] straight_threads = { "G", "Rp", "Rd" };
            string[] NPT = { "NPT" };
            string[] Rc = { "Rc" };

            if (dataReader.HasRows)
            {
                while (dataReader.Read())
                {
                    double ex_thd_hgt;
                    string thd_type;
                    taperedPipe tapered_pipe = new taperedPipe();
                    thd_type = dataReader["SERIES"].ToString();
                    tapered_pipe.m_thrd_family = thd_type.ToString();

                    ex_thd_hgt = 0;
                    // An empty SERIES with a THD_DESC starting with G is treated as series G.
                    if ((thd_type == "") && (dataReader["THD_DESC"].ToString().StartsWith("G")))  //for 2017 versions of gdb files
                    {
                        thd_type = "G";
                        tapered_pipe.m_thrd_family = thd_type;
                    }
                    if (thd_type != "")
                    {
                        for (int j = 0; j < npsm_standards.Length; j++)
                        {
                            if (thd_type == npsm_standards[j])
                            {
                                tapered_pipe.m_inch_flag = 1;
                                tapered_pipe.m_straight_pipe = 1;
                                break;
                            }
                        }
                        for (int j = 0; j < NPT.Length; j++)
                        {
                            if (thd_type == NPT[j])
                            {
                                tapered_pipe.m_inch_flag = 1;
                                tapered_pipe.m_tapered_pipe = 1;
                                break;
                            }
                        }
                        for (int j = 0; j < straight_threads.Length; j++)
                        {
                            if (thd_type == straight_threads[j])
                            {
                                tapered_pipe.m_metric_flag = 1;
                                tapered_pipe.m_straight_pipe = 1;
                                break;
                            }
                        }
                        for (int j = 0; j < Rc.Length; j++)
                        {
                            if (thd_type == Rc[j])
                            {
                                tapered_pipe.m_metric_flag = 1;
                                tapered_pipe.m_tapered_pipe = 1;
                                break;
                            }
                        }
                        // Straight rows take their sizes from the THD_ columns; tapered rows take
                        // theirs from DIAMETER, PITCH_DIA, THD_LENGTH, TAP_DRILL and THD_DEPTH.
                        if (tapered_pipe.m_straight_pipe == 1)
                        {
                            tapered_pipe.m_nominal_dia = Convert.ToDouble(dataReader["THD_DIA"], CultureInfo.InvariantCulture);
                            tapered_pipe.m_internal_minori_diam = Convert.ToDouble(dataReader["THD_MINORI"], CultureInfo.InvariantCulture);
                            tapered_pipe.m_external_minor_diameter = Convert.ToDouble(dataReader["THD_MINOR"], CultureInfo.InvariantCulture);
                            tapered_pipe.m_thread_types = dataReader["THD_DESC"].ToString();
                            arrayList.Add(tapered_pipe);
                        }
                        else if (tapered_pipe.m_tapered_pipe == 1)
                        {
                            tapered_pipe.m_out_pipe_dia = Convert.ToDouble(dataReader["DIAMETER"], CultureInfo.InvariantCulture);
                            tapered_pipe.m_nominal_dia = tapered_pipe.m_out_pipe_dia;
                            double thd_pitch_dia = Convert.ToDouble(dataReader["PITCH_DIA"], CultureInfo.InvariantCulture);
                            // Thread height is the outside diameter minus the pitch diameter,
                            // rounded below to five decimals; e.g. 10.5 and 9.8 give
                            // 0.7000000000000002 before rounding and 0.7 after.
                            ex_thd_hgt = tapered_pipe.m_nominal_dia - thd_pitch_dia;
                            tapered_pipe.m_ext_thd = Convert.ToDouble(dataReader["THD_LENGTH"], CultureInfo.InvariantCulture);
                            tapered_pipe.m_inside_dia = Convert.ToDouble(dataReader["TAP_DRILL"], CultureInfo.InvariantCulture);
                            tapered_pipe.m_int_thrds = Convert.ToDouble(dataReader["THD_DEPTH"], CultureInfo.InvariantCulture);
                            tapered_pipe.m_thd_hgt = Math.Round(ex_thd_hgt, 5);
                            // External and internal names are both SIZE plus the series, e.g. 1/2
                            // and NPT give "1/2 NPT".
                            tapered_pipe.m_thrd_external = dataReader["SIZE"].ToString() + " " + thd_type;
                            tapered_pipe.m_thrd_internal = tapered_pipe.m_thrd_external;
                            arrayList.Add(tapered_pipe);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads pipe rows from the AI and DIN thread and tap drill tables plus the two tables of
        /// the chosen standard, sorts them with myPipeClass and appends them to the text file.
        /// storeTabName here is the bare name, e.g. DIN. If any of the six tables cannot be
        /// queried, a message is printed and no pipe section is written. For AI or DIN the
        /// standard's tables are read twice, and a repeated row is dropped only when the sort puts
        /// it right after a matching written row.
        /// </summary>
        public static void populateTablePipes(SQLiteConnection conDb, string storeTabName, int pipe_flag, string out_file_path, string strCultureName)
        {
            ArrayList pipeList = new ArrayList();
            bool flag = true;
            string tabName = storeTabName;

            ArrayList table_name = new ArrayList() { "AI_DATA_THRD",
                                    "AI_DATA_HW_PIPETAPDRILLS",
                                    "DIN_DATA_THRD",
                                    "DIN_DATA_HW_PIPETAPDRILLS"
                                  };
            table_name.Add(storeTabName + "_DATA_THRD");
            table_name.Add(tabName + "_DATA_HW_PIPETAPDRILLS");
            SQLiteDataReader pipeReader = null;
            for (int i = 0; i < (table_name.Count); i++)
            {
                pipeReader = QueryIDName(conDb, table_name[i].ToString());
                if (pipeReader == null)
                {
                    flag = false;
                    printTableNotExist(storeTabName);
                    break;
                }
                loadPipeData(ref pipeReader, ref pipeList);
            }
            if (flag == true)
            {
                IComparer comparer = new myPipeClass();
                pipeList.Sort(comparer);
                writeTextFile(pipeList, pipe_flag, out_file_path, strCultureName, storeTabName);
            }
        }

        /// <summary>
        /// Writes one hole row: three diameters in N3 format for strCultureName, then the thread
        /// type and family, separated by ";\t\t". E.g. 6 prints as 6.000 under en-US and as 6,000
        /// under de-DE; N3 also groups digits, so 1234.5 becomes 1,234.500.
        /// </summary>
        public static void writeGrid(StreamWriter filehole, GridRow i, string strCultureName)
        {
            CultureInfo CInfo = CultureInfo.CreateSpecificCulture(strCultureName);
            filehole.Write(i.m_nominal_dia.ToString("N3", CInfo) + ";\t\t");
            filehole.Write(i.m_internal_minori_diam.ToString("N3", CInfo) + ";\t\t");
            filehole.Write(i.m_external_minor_diameter.ToString("N3", CInfo) + ";\t\t");
            filehole.Write(i.m_threadtypes.ToString() + ";\t\t");
            filehole.Write(i.m_family.ToString());
            filehole.WriteLine();
        }
        /// <summary>
        /// Writes the metric section between BeginMetric and EndMetric. For holes (pipe_flag 0)
        /// only rows flagged metric are written. For pipes (pipe_flag 1) it delegates to the
        /// straight and tapered printers with the metric selector 1. Any other flag gives an empty
        /// section.
        /// </summary>
        public static void printMetricData(ArrayList arraylist, ref StreamWriter filehole, int pipe_flag, string strCultureName)
        {
            filehole.WriteLine("BeginMetric");
            double metric_diameter = 0;
            String thd_family_l = " ";
            if (pipe_flag == 0)
            {
                foreach (GridRow i in arraylist)
                {
                    if (i.m_metric_flag == 1)
                    {
                        // A row is skipped only when both its diameter and family equal those of
                        // the last row written; e.g. rows 6.0/M, 6.0/M, 6.0/Mx0.75 write the first
                        // and third. Since tracking starts at 0 and a space, a first row of
                        // diameter 0 is written only if its family is not a space.
                        if (metric_diameter != i.m_nominal_dia)
                        {
                            writeGrid(filehole, i, strCultureName);

                            metric_diameter = i.m_nominal_dia;
                            thd_family_l = i.m_family;
                        }
                        else
                        {
                            if (thd_family_l != (i.m_family))
                            {
                                writeGrid(filehole, i, strCultureName);
                                metric_diameter = i.m_nominal_dia;
                                thd_family_l = i.m_family;
                            }
                        }
                    }
                }
            }
            else if (pipe_flag == 1)
            {
                printStriaghtPipe(arraylist, filehole, 1);
                printTaperedPipe(arraylist, filehole, 1);
            }
            filehole.WriteLine("EndMetric");
        }
        /// <summary>
        /// Writes the sorted rows into out_file_path and picks sections by exact, case-sensitive
        /// table name. The hole pass (pipe_flag 0) passes names ending in _DATA_THRD; the pipe pass
        /// (pipe_flag 1) passes bare names. Inch-only standards get an inch section, metric
        /// standards a metric one, and AI or AM get both, inch first. A name in none of the lists
        /// writes no section.
        /// </summary>
        public static void writeTextFile(ArrayList arraylist, int pipe_flag, String out_file_path, string strCultureName, string storeTabName)
        {
            string[] dinInch = { "HCOILIN_DATA_THRD", "DME_DATA_THRD", "PCS_DATA_THRD", "Progressive_DATA_THRD", "Superior_DATA_THRD" };
            string[] dmm = { "BSI_DATA_THRD", "DIN_DATA_THRD", "ISO_DATA_THRD", "JIS_DATA_THRD", "KS_DATA_THRD", "IS_DATA_THRD", "AS_DATA_THRD", "HASCOM_DATA_THRD", "HCOILMM_DATA_THRD" };
            string[] tabInch = { "HCOILIN", "DME", "PCS", "Progressive", "Superior" };
            string[] tabDmm = { "BSI", "DIN", "ISO", "JIS", "KS", "IS", "AS", "HASCOM", "HCOILMM" };

            if (pipe_flag == 0)
            {
                // Creates or truncates the file, so any content from an earlier run is lost.
                StreamWriter filehole = new StreamWriter(out_file_path);
                for (int k = 0; k < dinInch.Length; k++)
                {
                    if (storeTabName == dinInch[k])
                    {
                        printInchData(arraylist, ref filehole, pipe_flag, strCultureName);
                    }
                }
                for (int k = 0; k < dmm.Length; k++)
                {
                    if (storeTabName == dmm[k])
                    {
                        printMetricData(arraylist, ref filehole, pipe_flag, strCultureName);
                    }
                }
                // populateTableHole hands over AM_DATA_THRD after an AI run, because its loop
                // replaces the name, so this branch is what the AI standard reaches.
                if (storeTabName == "AI_DATA_THRD" || storeTabName == "AM_DATA_THRD")
                {
                    printInchData(arraylist, ref filehole, pipe_flag, strCultureName);
                    printMetricData(arraylist, ref filehole, pipe_flag, strCultureName);

                }
                filehole.Close();
            }
            else if (pipe_flag == 1)
            {
                StreamWriter filehole = null;
                // Appending keeps the hole sections written by the earlier pass.
                if (File.Exists(out_file_path) == false)
                {
                    filehole = new StreamWriter(out_file_path);
                }
                else
                {
                    filehole = new StreamWriter(out_file_path, true);
                }
                for (int k = 0; k < tabInch.Length; k++)
                {
                    if (storeTabName == tabInch[k])
                    {
                        printInchData(arraylist, ref filehole, pipe_flag, strCultureName);
                    }
                }
                for (int k = 0; k < tabDmm.Length; k++)
                {
                    if (storeTabName == tabDmm[k])
                    {
                        printMetricData(arraylist, ref filehole, pipe_flag, strCultureName);
                    }
                }
                if (storeTabName == "AI" || storeTabName == "AM")
                {
                    printInchData(arraylist, ref filehole, pipe_flag, strCultureName);
                    printMetricData(arraylist, ref filehole, pipe_flag, strCultureName);

                }
                filehole.Close();
            }
        }
        /// <summary>
        /// Writes the inch section between BeginInch and EndInch. For holes an inch row is written
        /// only when its diameter or family differs from the last row written, as for metric rows.
        /// </summary>
        private static void printInchData(ArrayList arraylist, ref StreamWriter filehole, int pipe_flag, string strCultureName)
        {
            filehole.WriteLine("BeginInch");
            double Inch_Diameter = 0;
            String thd_family_v = " ";
            // Holes use the same skip rule as the metric section; pipes go to the straight and
            // tapered printers with selector 0, which picks inch rows.
            if (pipe_flag == 0)
            {
                int cnt1 = 0;
                foreach (GridRow i in arraylist)
                {
                    if (i.m_inch_flag == 1)
                    {
                        if (Inch_Diameter != i.m_nominal_dia)
                        {
                            writeGrid(filehole, i, strCultureName);
                            Inch_Diameter = i.m_nominal_dia;
                            thd_family_v = i.m_family;
                            cnt1++;
                            continue;
                        }
                        else
                        {
                            if (thd_family_v != (i.m_family))
                            {
                                writeGrid(filehole, i, strCultureName);
                                Inch_Diameter = i.m_nominal_dia;
                                thd_family_v = i.m_family;
                                continue;
                            }
                        }
                    }
                }
            }
            else if (pipe_flag == 1)
            {
                printStriaghtPipe(arraylist, filehole, 0);
                printTaperedPipe(arraylist, filehole, 0);
            }
            filehole.WriteLine("EndInch");
        }

        /// <summary>
        /// Writes one tapered pipe row with the values from DIAMETER, THD_LENGTH, TAP_DRILL and
        /// THD_DEPTH, then the computed height, the two thread names and the family. Numbers use
        /// plain ToString and so the current culture, unlike writeGrid. PadRight(2) only widens
        /// values shorter than two characters, e.g. 6 becomes "6 ".
        /// </summary>
        public static void writeTapered(StreamWriter filePipe, taperedPipe i)
        {
            filePipe.Write(i.m_out_pipe_dia.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_ext_thd.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_inside_dia.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_int_thrds.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_thd_hgt.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_thrd_external.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_thrd_internal.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_thrd_family.ToString().PadRight(2));
            filePipe.WriteLine();
        }

        /// <summary>
        /// Writes one straight pipe row from THD_DIA, THD_MINORI, THD_MINOR, THD_DESC and the
        /// series, formatted like writeTapered.
        /// </summary>
        public static void writeStraight(StreamWriter filePipe, taperedPipe i)
        {
            filePipe.Write(i.m_nominal_dia.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_internal_minori_diam.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_external_minor_diameter.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_thread_types.ToString().PadRight(2) + ";\t\t");
            filePipe.Write(i.m_thrd_family.ToString().PadRight(2));
            filePipe.WriteLine();
        }

        /// <summary>
        /// Writes BeginTaperPipe/EndTaperPipe around the tapered rows of one system: flag 0 selects
        /// inch rows, flag 1 metric rows, and any other value none. As in the hole printers, a row
        /// is skipped when its outside diameter and family both equal those of the last row
        /// written.
        /// </summary>
        public static void printTaperedPipe(ArrayList arraylist, StreamWriter filehole, int flag)
        {
            int m = 0;
            int n = 0;
            double tap = 0;
            string thd_fam = " ";
            filehole.WriteLine("BeginTaperPipe");

            if (flag == 0)
            {
                m = 1;
            }
            else if (flag == 1)
            {
                n = 1;
            }
            foreach (taperedPipe i in arraylist)
            {
                if (((i.m_tapered_pipe == 1) && (m == 1) && (i.m_inch_flag == 1)) ||
                    ((i.m_tapered_pipe == 1) && (n == 1) && (i.m_metric_flag == 1)))
                {
                    if (tap != i.m_out_pipe_dia)
                    {
                        writeTapered(filehole, i);
                        tap = i.m_out_pipe_dia;
                        thd_fam = i.m_thrd_family;

                    }
                    else
                    {
                        if (thd_fam != (i.m_thrd_family))
                        {
                            writeTapered(filehole, i);
                            tap = i.m_out_pipe_dia;
                            thd_fam = i.m_thrd_family;
                        }
                    }
                }
            }
            filehole.WriteLine("EndTaperPipe");
        }

        /// <summary>
        /// Same as printTaperedPipe for straight rows, with BeginStraightPipe/EndStraightPipe
        /// markers and the nominal diameter as the compared value.
        /// </summary>
        public static void printStriaghtPipe(ArrayList arraylist, StreamWriter filehole, int flag)
        {
            int m = 0;
            int n = 0;
            double straight = 0;
            string thd_fam = " ";
            filehole.WriteLine("BeginStraightPipe");

            if (flag == 0)
            {
                m = 1;
            }
            else if (flag == 1)
            {
                n = 1;
            }
            foreach (taperedPipe i in arraylist)
            {
                if (((i.m_straight_pipe == 1) && (m == 1) && (i.m_inch_flag == 1)) ||
                    ((i.m_straight_pipe == 1) && (n == 1) && (i.m_metric_flag == 1)))
                {
                    if (straight != i.m_nominal_dia)
                    {
                        writeStraight(filehole, i);
                        straight = i.m_nominal_dia;
                        thd_fam = i.m_thrd_family;

                    }
                    else
                    {
                        if (thd_fam != (i.m_thrd_family))
                        {
                            writeStraight(filehole, i);
                            straight = i.m_nominal_dia;
                            thd_fam = i.m_thrd_family;
                        }
                    }
                }
            }
            filehole.WriteLine("EndStraightPipe");
        }

        /// <summary>
        /// Derives m_family for thread types starting with M. One containing a space keeps the
        /// whole text as family; one containing x becomes Mx plus the text between the first x and
        /// any next x; any other becomes M. E.g. M10x1.25 gives Mx1.25 and M10 gives M.
        /// </summary>
        public static bool checkMseries(ref GridRow gridData, ref int ifmorgornone, ref int cnt)
        {
            char[] thread = { ' ', 'x' };
            int i;
            int thread_change = 0;
            i = 0;
            if (gridData.m_threadtypes.StartsWith("M"))
            {
                for (; i < (thread.Length); i++)
                {
                    thread_change = 0;
                    if ((gridData.m_threadtypes.Contains(thread[i].ToString())) && (i == 0))
                    {
                        gridData.m_family = gridData.m_threadtypes;
                        ifmorgornone = 1;
                        break;
                    }
                    else if ((gridData.m_threadtypes.Contains(thread[i].ToString())) && (i == 1))
                    {
                        string[] Mx_thread = gridData.m_threadtypes.Split(thread[i]);
                        string temp_m = "Mx" + Mx_thread[1];
                        gridData.m_family = temp_m;
                        ifmorgornone = 1;
                        break;
                    }
                    thread_change = 1;
                }
                if (thread_change == 1)
                {
                    gridData.m_family = "M";
                    ifmorgornone = 1;
                    thread_change = 0;
                }
            }
            // ifmorgornone is shared with the caller and not cleared here, so once an earlier
            // check has matched, this and every later check count and return true; the caller only
            // tests cnt for zero.
            if (ifmorgornone == 1)
            {
                cnt = cnt + 1;
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Sets family PG for thread types containing Pg anywhere; the test is case-sensitive, so
        /// PG alone does not match.
        /// </summary>
        public static bool checkPGseries(ref GridRow gridData, ref int ifmorgornone, ref int cnt)
        {
            if (gridData.m_threadtypes.Contains("Pg"))
            {
                gridData.m_family = "PG";
                ifmorgornone = 1;
            }
            if (ifmorgornone == 1)
            {
                cnt = cnt + 1;
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Derives m_family for thread types starting with G: the text before the first '-' when
        /// there is one, otherwise the text before the first '/', otherwise the whole text. E.g.
        /// G1/2 gives G1 and G1/2-A gives G1/2.
        /// </summary>
        public static bool checkGseries(ref GridRow gridData, ref int ifmorgornone, ref int cnt)
        {
            string gFamily;
            int thread_change = 0;
            int i;
            char[] thread = new char[] { '-', '/' };
            i = 0;
            if (gridData.m_threadtypes.StartsWith("G"))
            {
                i = 0;

                for (; i < (thread.Length); i++)
                {
                    thread_change = 0;
                    if (gridData.m_threadtypes.Contains(thread[i].ToString()))
                    {
                        gFamily = gridData.m_threadtypes.Split(thread[i])[0];
                        gridData.m_family = gFamily;
                        ifmorgornone = 1;
                        break;

                    }
                    else if ((gridData.m_threadtypes.Contains(thread[i].ToString())))
                    {
                        gFamily = gridData.m_threadtypes.Split(thread[i])[0];
                        gridData.m_family = gFamily;
                        ifmorgornone = 1;
                        break;
                    }
                    thread_change = 1;
                }
                if (thread_change == 1)
                {
                    gridData.m_family = gridData.m_threadtypes;
                    ifmorgornone = 1;
                    thread_change = 0;
                }
            }
            if (ifmorgornone == 1)
            {
                cnt = cnt + 1;
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Sets family ST for thread types starting with ST.
        /// </summary>
        public static bool checkSTseries(ref GridRow gridData, ref int ifmorgornone, ref int cnt)
        {
            if (gridData.m_threadtypes.StartsWith("ST"))
            {
                gridData.m_family = "ST";
                ifmorgornone = 1;
            }
            if (ifmorgornone == 1)
            {
                cnt = cnt + 1;
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Reads every row into a GridRow and adds it to arrayList1 when tab_cnt is 0 or to
        /// arrayList2 when it is 1; any other value drops the row.
        /// </summary>
        public static void loadHoleData(ref SQLiteDataReader dataReader, ref ArrayList arrayList1, ref ArrayList arrayList2, ref int tab_cnt)
        {
            string[] Uncoarse = { "NSC", "UNC", "UNF", "UN", "UNM", "NSF", "UNS" };
            string[] Mseries = { "M", "PG", "Tr", "G", "AL", "Cu", "Kst", "ST", "R" };
            int ifmorgornone = 0;

            while (dataReader.Read())
            {
                GridRow gridData = new GridRow();
                gridData.m_size = dataReader["SIZE"].ToString();
                gridData.m_nominal_dia = Convert.ToDouble(dataReader["THD_DIA"], CultureInfo.InvariantCulture);
                gridData.m_advance = Convert.ToDouble(dataReader["ADVANCE"], CultureInfo.InvariantCulture);
                gridData.m_internal_minori_diam = Convert.ToDouble(dataReader["THD_MINORI"], CultureInfo.InvariantCulture);
                gridData.m_external_minor_diameter = Convert.ToDouble(dataReader["THD_MINOR"], CultureInfo.InvariantCulture);
                gridData.m_tapDrill = Convert.ToDouble(dataReader["TAP_DRILL"], CultureInfo.InvariantCulture);
                gridData.m_tpu = Convert.ToDouble(dataReader["TPU"], CultureInfo.InvariantCulture);
                // KEY is parsed from its text as a 16-bit integer, so a value outside -32768 to
                // 32767 throws.
                gridData.m_key = Convert.ToInt16(dataReader["KEY"].ToString(), CultureInfo.InvariantCulture);
                gridData.m_thd_desc = dataReader["THD_DESC"].ToString();

                gridData.m_threadtypes = dataReader["FULL_SIZE"].ToString();
                gridData.m_thread_family = dataReader["SERIES"].ToString();
                gridData.m_enabled = Convert.ToBoolean(dataReader["ENABLED"]);
                int cnt = 0;
                ifmorgornone = 0;
                // With an empty SERIES the family is derived from FULL_SIZE by the four checks in
                // order, and a later match overwrites m_family. If none match, FULL_SIZE itself
                // becomes the family.
                if (gridData.m_thread_family == "")    //for 2017 versions of gdb files
                {
                    checkMseries(ref gridData, ref ifmorgornone, ref cnt);
                    checkGseries(ref gridData, ref ifmorgornone, ref cnt);
                    checkPGseries(ref gridData, ref ifmorgornone, ref cnt);
                    checkSTseries(ref gridData, ref ifmorgornone, ref cnt);
                    if (cnt == 0)
                    {
                        gridData.m_family = gridData.m_threadtypes;
                    }
                }

                else
                {
                    gridData.m_family = gridData.m_thread_family;
                }
                // Metric is decided by prefix, so any family starting with M, G, R and so on is
                // metric, e.g. Mx1.25. Inch needs an exact match with one of the unified names and
                // is checked only when metric was not set. Rows matching neither keep GridRow's
                // initial flags.
                for (int k = 0; k < (Mseries.Length); k++)
                {
                    if (gridData.m_family.StartsWith(Mseries[k]))
                    {
                        gridData.m_metric_flag = 1;
                        gridData.m_inch_flag = 0;
                    }
                }
                if (gridData.m_metric_flag != 1)
                {
                    for (int k = 0; k < (Uncoarse.Length); k++)
                    {
                        if (gridData.m_family == Uncoarse[k])
                        {
                            gridData.m_metric_flag = 0;
                            gridData.m_inch_flag = 1;
                        }
                    }
                }
                if (tab_cnt == 0)
                {
                    arrayList1.Add(gridData);
                }
                else if (tab_cnt == 1)
                {
                    arrayList2.Add(gridData);
                }
            }
        }

        /// <summary>
        /// Reads the chosen standard's thread table, sorts it with comparerClass and writes the
        /// hole sections, replacing the text file. For AI it also reads AM_DATA_THRD: AI rows fill
        /// the first list and AM rows the second, each is sorted alone, and then they are joined AI
        /// first. storeTabName is replaced by the second name while looping, so writeTextFile gets
        /// AM_DATA_THRD for AI and otherwise the suffixed name, e.g. DIN_DATA_THRD.
        /// </summary>
        public static void populateTableHole(SQLiteConnection conDb, string storeTabName, int pipe_flag, string out_file_path, string strCultureName)
        {
            ArrayList arraylist1 = new ArrayList();
            ArrayList arraylist2 = new ArrayList();
            SQLiteDataReader holeReader;

            bool flag = true;
            string table_name_ss = " ";
            int tab_cnt = 0;
            if (storeTabName == "AI")
            {
                storeTabName = storeTabName + "_DATA_THRD";
                table_name_ss = "AM_DATA_THRD";
            }
            else
            {
                storeTabName = storeTabName + "_DATA_THRD";
                table_name_ss = storeTabName;
            }
            if (storeTabName == "AI_DATA_THRD")
            {
                // In the AI case a table that cannot be queried prints a message and stops the
                // loop, and no file is written.
                while (tab_cnt < 2)
                {
                    Console.WriteLine("Table name : " + storeTabName);
                    holeReader = QueryIDName(conDb, storeTabName);
                    if (holeReader == null)
                    {
                        Console.WriteLine("DataReader null..");
                    }
                    if (holeReader != null)
                    {
                        storeTabName = table_name_ss;
                        // An empty table is skipped but still advances tab_cnt, so the next table
                        // goes into the second list.
                        if (holeReader.HasRows)
                        {
                            loadHoleData(ref holeReader, ref arraylist1, ref arraylist2, ref tab_cnt);
                        }
                        tab_cnt = tab_cnt + 1;
                    }
                    else
                    {
                        flag = false;
                        printTableNotExist(storeTabName);
                        break;
                    }
                }
                if (flag == true)
                {
                    IComparer comparer = new comparerClass();
                    arraylist1.Sort(comparer);
                    arraylist2.Sort(comparer);
                    arraylist1.AddRange(arraylist2);
                    writeTextFile(arraylist1, pipe_flag, out_file_path, strCultureName, storeTabName);
                }
            }
            else
            {
                // For other standards a failed query returns at once, so the hole pass writes no
                // file and the pipe pass then creates it.
                while (tab_cnt < 1)
                {
                    Console.WriteLine("Table name : " + storeTabName);
                    holeReader = QueryIDName(conDb, storeTabName);
                    if (holeReader == null)
                    {
                        Console.WriteLine("DataReader null..");
                        return;
                    }
                    if (holeReader != null)
                    {
                        storeTabName = table_name_ss;
                        if (holeReader.HasRows)
                        {
                            loadHoleData(ref holeReader, ref arraylist1, ref arraylist2, ref tab_cnt);
                        }
                        tab_cnt = tab_cnt + 1;
                    }
                    else
                    {
                        flag = false;
                        printTableNotExist(storeTabName);
                        break;
                    }
                }
                if (flag == true)
                {
                    IComparer comparer = new comparerClass();
                    // arraylist2 is always empty here, since only one table is read with tab_cnt
                    // 0.
                    arraylist1.Sort(comparer);
                    arraylist2.Sort(comparer);
                    arraylist1.AddRange(arraylist2);
                    writeTextFile(arraylist1, pipe_flag, out_file_path, strCultureName, storeTabName);
                }
            }
        }
    }
}
